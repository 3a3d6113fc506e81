''' <summary>
''' Printing to the stand-in PDF printer (stubs/win2pdf-printer.sh, started by .ci/run). As with the
''' real driver, the PDFFileName setting names the file the next printed PDF goes to.
''' </summary>
Public Class PrintingTests
    Inherits ProgramTest

    Private Function PrintTo(name As String) As String
        ' Writes the PDFFileName value through the VB settings store under the section the printer
        ' reads. The path returned is the file to wait for.
        Interaction.SaveSetting("BriviRex", "Win2PDF", "PDFFileName", Out(name))
        Return Out(name)
    End Function

    <Fact>
    Public Sub PrintPdf_ThePagesAsked_ArriveAsAPdf()
        Dim a = MakePdf("a.pdf", "page one", "page two", "page three")
        Dim printed = PrintTo("printed.pdf")
        ' Printing pages 2 to 3 yields a 2-page PDF. Its first page carries exactly one image.
        Assert.Equal(0, Run("PrInTpDf", a, "Win2PDF", "2", "3"))
        Assert.True(Arrived(printed))
        Using doc = UglyToad.PdfPig.PdfDocument.Open(printed)
            Assert.Equal(2, doc.NumberOfPages)
            Assert.Single(doc.GetPage(1).GetImages())
        End Using
    End Sub

    <Fact>
    Public Sub PrintPdf_UnknownPrinter_RangeBeyondTheDocument_OrPrintingForbidden_Fail()
        Dim a = MakePdf("a.pdf", "page one", "page two")
        ' Both an unknown printer and a range of 5 to 9 on a 2-page document exit 5.
        Assert.Equal(5, Run("PrInTpDf", a, "No Such Printer"))
        Assert.Equal(5, Run("PrInTpDf", a, "Win2PDF", "5", "9"))
        ' The user password is empty, so the file opens without a prompt. Printing is still
        ' refused with the permissions message.
        Assert.Equal(0, Run("EnCrYpT", a, Out("noprint.pdf"), "fffffff8", "128aes", "owner", ""))
        Dim output As String = Nothing
        Assert.Equal(5, RunOutput(output, "PrInTpDf", Out("noprint.pdf"), "Win2PDF"))
        Assert.Contains("Document permissions don't allow printing", output)
    End Sub

    <Fact>
    Public Sub RawPrint_SendsTheFileAsOneJob()
        Dim a = MakePdf("a.pdf", "raw page")
        ' Through the program this verb exits 5, so the helper is called directly below.
        Assert.Equal(5, Run("PRINTPDFDIRECT", a, "Win2PDF"))
        Dim printed = PrintTo("raw.pdf")
        ' The PDF goes out as one job named "raw job". The printed result's first page contains
        ' the original page's text.
        Assert.True(RawPrinterHelper.SendFileToPrinter("Win2PDF", a, "raw job"))
        Assert.True(Arrived(printed))
        Assert.Contains("raw page", Pages(printed)(0))
        ' The real printer takes XPS sent raw.
        printed = PrintTo("xps.pdf")
        ' A job name of Nothing is accepted.
        Assert.True(RawPrinterHelper.SendFileToPrinter("Win2PDF", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "box.xps"), Nothing))
        Assert.True(Arrived(printed))
        Assert.Equal(2, Pages(printed).Length)
        ' An unknown printer gives False rather than an exception.
        Assert.False(RawPrinterHelper.SendFileToPrinter("No Such Printer", a, Nothing))
    End Sub

    <Fact>
    Public Sub ClipboardImage_LargerThanTheMargins_PrintsScaledToTheirWidthAndCentred()
        ' Pd_PrintPage draws this private shared image. It is set before the call and cleared
        ' right after, so no later test sees it.
        Dim printImage = GetType(DesktopModule).GetField("Print_Image", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Using picture As New Drawing.Bitmap(1300, 900), page As New Drawing.Bitmap(850, 1100)
            Using g = Drawing.Graphics.FromImage(picture)
                g.Clear(Drawing.Color.Red)
            End Using
            printImage.SetValue(Nothing, picture)
            Using g = Drawing.Graphics.FromImage(page)
                g.Clear(Drawing.Color.White)
                ' The margin box is 650 x 900 at (100, 100). The 1300-wide picture is scaled by
                ' 650 / 1300 = 0.5, and 900 * 0.5 = 450 high, which is centred at 100 + (900 -
                ' 450) / 2 = 325.
                CallPrivate("Pd_PrintPage", Nothing, New Drawing.Printing.PrintPageEventArgs(g, New Drawing.Rectangle(100, 100, 650, 900), New Drawing.Rectangle(0, 0, 850, 1100), Nothing))
            End Using
            printImage.SetValue(Nothing, Nothing)
            ' Half size, 650 x 450, from (100, 325).
            Assert.Equal(Drawing.Color.Red.ToArgb(), page.GetPixel(110, 335).ToArgb())
            ' (740, 765) lies just inside the image's far corner at (750, 775). (425, 315) lies
            ' above its top edge at 325.
            Assert.Equal(Drawing.Color.Red.ToArgb(), page.GetPixel(740, 765).ToArgb())
            Assert.Equal(Drawing.Color.White.ToArgb(), page.GetPixel(425, 315).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub TextToPdf_PrintsEachPageInThePaperAsked()
        Dim txt = Out("notes.txt")
        IO.File.WriteAllText(txt, "first page text" & vbLf & vbTab & "indented" & vbFormFeed & "second page text")
        ' Through the program the verb exits 5, so the converter class is used directly.
        Assert.Equal(5, Run("FIXEDTXT2PDF", txt, Out("notes.pdf")))
        ' The form feed starts a second page. A4 landscape is about 842 x 595 points, which the
        ' ranges allow for by rounding.
        Assert.True(New txt2pdf().convert(txt, Out("notes.pdf"), "A4-LANDSCAPE"))
        Using doc = UglyToad.PdfPig.PdfDocument.Open(Out("notes.pdf"))
            Assert.Equal(2, doc.NumberOfPages)
            Assert.InRange(doc.GetPage(1).Width, 840, 843)
            Assert.InRange(doc.GetPage(1).Height, 594, 596)
        End Using
        Assert.Contains("first page text", Pages(Out("notes.pdf"))(0))
        Assert.Contains("second page text", Pages(Out("notes.pdf"))(1))

        ' Every line of a text longer than a page prints, from the one-inch margin.
        IO.File.WriteAllText(Out("lines.txt"), String.Concat(Enumerable.Range(1, 120).Select(Function(i) "line " & i.ToString("000") & vbLf)))
        ' With no paper argument and 120 lines, the text runs past one page.
        Assert.True(New txt2pdf().convert(Out("lines.txt"), Out("lines.pdf")))
        Dim printed = String.Join(" ", Pages(Out("lines.pdf")))
        Assert.All(Enumerable.Range(1, 120), Sub(i) Assert.Contains("line " & i.ToString("000"), printed))
        Using doc = UglyToad.PdfPig.PdfDocument.Open(Out("lines.pdf"))
            ' The first letter's baseline starts about 72 points, one inch, from the left edge.
            Assert.InRange(doc.GetPage(1).Letters(0).StartBaseLine.X, 70, 75)
        End Using
    End Sub
End Class
