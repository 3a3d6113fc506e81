Imports System.Drawing

''' <summary>
''' Document conversions. Their verbs check the licence first, so they are run through the code's
''' own bypass spellings, through PAGECOUNT (which converts a non-PDF input first) or behind the
''' check through the function the verb ends in.
''' </summary>
Public Class ConversionTests
    Inherits ProgramTest

    ''' <summary>
    ''' The sample XPS file sits in a data folder beside the test binaries, so its path is built
    ''' from the application base directory and does not depend on the working directory.
    ''' </summary>
    Private Shared ReadOnly BoxXps As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "box.xps")

    <Fact>
    Public Sub Xps_IsConvertedByTheDriversConverter_AndMadeFromAPdf()
        ' PAGECOUNT converts a non-PDF input before counting, so a count of two shows that the XPS
        ' input was read through to its pages.
        Assert.Equal(2, Run("PAGECOUNT", BoxXps))
        Assert.True(frmConvertFolder.ValidConvertFormat("xps"))
        ' This is a round trip: a three-page PDF is written out as XPS and must count back to
        ' three pages, so no page is lost or merged.
        Assert.True(frmConvertFolder.ConvertFile(MakePdf("a.pdf", "one", "two", "three"), Out("a.xps"), "xps", False))
        Assert.Equal(3, Run("PAGECOUNT", Out("a.xps")))
    End Sub

    <Fact>
    Public Sub Html_WithAHeader_OnThePaperAsked_ARelativePath_AndAnUnreachableAddress()
        Dim html = Out("page.html")
        File.WriteAllText(html, "<html><body><p>Quarterly figures</p></body></html>")
        File.WriteAllText(Out("header.html"), "<span style='font-size:10px'>Report header</span>")
        ' The "a4" paper name sets the width checked below, and the header file's text must reach
        ' the same first page as the body text.
        Assert.True(DesktopModule.PrintHTMLPage(html, Out("page.pdf"), False, "a4", 30000, 36, 72, 36, 36, Out("header.html"), Nothing))
        Using doc = UglyToad.PdfPig.PdfDocument.Open(Out("page.pdf"))
            Dim page = doc.GetPage(1)
            ' CInt rounds the page width in points, so the A4 page checks as 596; a Letter page
            ' would give 612.
            Assert.Equal(596, CInt(page.Width))
            Assert.Contains("Report header", page.Text)
            Assert.Contains("Quarterly figures", page.Text)
        End Using
        ' The .invalid top-level name is reserved and never resolves, so the call must return
        ' False and leave no output file.
        Assert.False(DesktopModule.PrintHTMLPage("http://no-such-host.invalid/", Out("none.pdf"), False))
        Assert.False(File.Exists(Out("none.pdf")))

        ' CurrentDirectory is process-wide, so it is saved here and put back in Finally; otherwise
        ' later tests that resolve relative names would run in this test's folder.
        Dim cwd = Environment.CurrentDirectory
        Environment.CurrentDirectory = dir
        Try
            Assert.True(DesktopModule.PrintHTMLPage("page.html", Out("relative.pdf"), False))
        Finally
            Environment.CurrentDirectory = cwd
        End Try
    End Sub

    <Fact>
    Public Sub MakeSearchable_GivesTextToAScannedPage_AndFailsForAnUnknownLanguage()
        Dim scan = Out("scan.png")
        ' At the 150 dpi passed to convert below, 1275 by 1650 pixels is 8.5 by 11 inches, a
        ' Letter-sized scanned page.
        Using bmp As New Bitmap(1275, 1650)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                g.DrawString("Searchable words here", New Font("DejaVu Sans", 40), Brushes.Black, 100, 200)
            End Using
            bmp.Save(scan, Imaging.ImageFormat.Png)
        End Using
        Assert.True(Win2PDF_Desktop.Win2PDFDesktop.TiffToPdf.convert(scan, Out("scan.pdf"), False, 150, 150))
        ' A single empty string means one page with no text layer, so any text found after the
        ' next step came from recognition.
        Assert.Equal({""}, Pages(Out("scan.pdf")))

        Assert.Equal(0, Run("MaKeSeArChAbLe", Out("scan.pdf"), Out("text.pdf"), "eng"))
        ' Double spaces are collapsed because recognised text can have extra spacing between
        ' words.
        Assert.Contains("Searchable words here", Pages(Out("text.pdf"))(0).Replace("  ", " "))
        ' An unknown language code makes the verb exit with 5, and it must leave no output file.
        Assert.Equal(5, Run("MaKeSeArChAbLe", Out("scan.pdf"), Out("bad.pdf"), "xyz"))
        Assert.False(File.Exists(Out("bad.pdf")))
    End Sub

    <Fact>
    Public Sub Office_RtfAndText_ToPdf_InLandscapeWhenAsked_AndABrokenFileFails()
        File.WriteAllText(Out("note.txt"), "Plain text note")
        ' This is a minimal RTF document with one font table entry and one paragraph.
        File.WriteAllText(Out("memo.rtf"), "{\rtf1\ansi{\fonttbl\f0 Helvetica;}\f0 Rich text memo\par}")
        Assert.True(GemboxDOCX2PDF.GemboxDOCX2PDF.Convert(Out("memo.rtf"), Out("memo.docx.pdf"), "pdf", False))
        Assert.Contains("Rich text memo", Pages(Out("memo.docx.pdf"))(0))
        ' The last argument True asks for landscape, which is checked below as a page wider than
        ' it is tall.
        Assert.True(GemboxDOCX2PDF.GemboxDOCX2PDF.Convert(Out("note.txt"), Out("note.pdf"), "pdf", True))
        Using doc = UglyToad.PdfPig.PdfDocument.Open(Out("note.pdf"))
            Assert.True(doc.GetPage(1).Width > doc.GetPage(1).Height)
            Assert.Contains("Plain text note", doc.GetPage(1).Text)
        End Using
        File.WriteAllText(Out("broken.docx"), "not a word document")
        ' Plain text saved under a .docx name is not a Word document, so Convert must return
        ' False.
        Assert.False(GemboxDOCX2PDF.GemboxDOCX2PDF.Convert(Out("broken.docx"), Out("broken.pdf"), "pdf", False))
    End Sub

    <Fact>
    Public Sub Pdf_ToDocxAndText_KeepsEveryPage_AndAnUnknownKindIsRefused()
        Dim a = MakePdf("a.pdf", "First page words", "Second page words")
        Assert.True(GemboxPDF2DOCX.GemboxPDF2DOCX.Convert(a, Out("a.docx"), ""))
        Assert.True(GemboxDOCX2PDF.GemboxDOCX2PDF.Convert(Out("a.docx"), Out("back.pdf"), "pdf", False))
        ' Trim removes any whitespace the DOCX round trip adds around a page's text, so each
        ' page's words are compared on their own, in order.
        Assert.Equal({"First page words", "Second page words"}, Pages(Out("back.pdf")).Select(Function(t) t.Trim()))
        Assert.True(GemboxPDF2DOCX.GemboxPDF2DOCX.Convert(a, Out("a.txt"), ""))
        Dim text = File.ReadAllText(Out("a.txt"))
        Assert.Contains("First page words", text)
        Assert.Contains("Second page words", text)
        File.WriteAllText(Out("data.xyz"), "x")
        ' The .xyz extension has no conversion, so ConvertFile refuses it.
        Assert.False(frmConvertFolder.ConvertFile(Out("data.xyz"), Out("data.pdf"), "pdf", False))
    End Sub
End Class
