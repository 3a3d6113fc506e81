Option Compare Text
Imports System.Drawing.Printing
Imports System.IO

''' <summary>
''' Prints a text file through the PDF printer as a monospaced document and waits for the PDF to
''' appear; convert sets up the page, and PrintDocument1_PrintPage consumes stringToPrint one page
''' per call.
''' </summary>
Public Class txt2pdf

    ''' <summary>
    ''' Text not yet printed; convert loads the whole file here, and each PrintPage call cuts off
    ''' what it placed on the page.
    ''' </summary>
    Private stringToPrint As String = ""
    ''' <summary>
    ''' Keeps its value across convert calls, so an out-of-range fontsize reuses the last accepted
    ''' size.
    ''' </summary>
    Private default_font_size As Integer = 12

    Public Function convert(txtfile As String, pdffilename As String, Optional papersize As String = Nothing,
                            Optional fontsize As Integer = 12, Optional leftmargin As Integer = -1,
                            Optional topmargin As Integer = -1, Optional rightmargin As Integer = -1,
                            Optional bottommargin As Integer = -1) As Boolean

        Dim oldDefaultPrinter As Object = Nothing
        Dim printOK As Boolean = False
        Try
            ' The previous default printer returned here is restored in Finally, even when
            ' printing fails.
            oldDefaultPrinter = SetPDFPrinter()

            Dim pd As New PrintDocument
            AddHandler pd.PrintPage, AddressOf PrintDocument1_PrintPage

            ' StandardPrintController prints without the progress dialog that the default
            ' controller shows.
            pd.PrintController = New Printing.StandardPrintController

            ' Sizes are in hundredths of an inch, the unit PaperSize uses; with no papersize, or
            ' an unknown name, Letter at 850 by 1100 is used.
            Dim paperWidth As Int32 = 850
            Dim paperHeight As Int32 = 1100

            If papersize IsNot Nothing Then

                Select Case papersize.ToUpper
                    Case "LETTER"
                        paperWidth = 850
                        paperHeight = 1100

                    Case "LETTER-LANDSCAPE", "LANDSCAPE"
                        paperWidth = 1100
                        paperHeight = 850

                    Case "LEGAL"
                        paperWidth = 850
                        paperHeight = 1400

                    Case "LEGAL-LANDSCAPE"
                        paperWidth = 1400
                        paperHeight = 850

                    Case "TABLOID"
                        paperWidth = 1100
                        paperHeight = 1700

                    Case "TABLOID-LANDSCAPE"
                        paperWidth = 1700
                        paperHeight = 1100

                    Case "A2"
                        paperWidth = 1654
                        paperHeight = 2339

                    Case "A2-LANDSCAPE"
                        paperWidth = 2339
                        paperHeight = 1654

                    Case "A3"
                        paperWidth = 1169
                        paperHeight = 1654

                    Case "A3-LANDSCAPE"
                        paperWidth = 1654
                        paperHeight = 1169

                    Case "A4"
                        paperWidth = 827
                        paperHeight = 1169

                    Case "A4-LANDSCAPE"
                        paperWidth = 1169
                        paperHeight = 827
                    Case "A5"
                        paperWidth = 583
                        paperHeight = 827

                    Case "A5-LANDSCAPE"
                        paperWidth = 827
                        paperHeight = 583
                    Case "CSHEET", "ANSI-C"
                        paperWidth = 1700
                        paperHeight = 2200

                    Case "CSHEET-LANDSCAPE", "ANSI-C-LANDSCAPE"
                        paperWidth = 2200
                        paperHeight = 1700

                    Case "DSHEET", "ANSI-D"
                        paperWidth = 2200
                        paperHeight = 3400

                    Case "DSHEET-LANDSCAPE", "ANSI-D-LANDSCAPE"
                        paperWidth = 3400
                        paperHeight = 2200

                    Case "ESHEET", "ANSI-E"
                        paperWidth = 3400
                        paperHeight = 4400

                    Case "ESHEET-LANDSCAPE", "ANSI-E-LANDSCAPE"
                        paperWidth = 4400
                        paperHeight = 3400

                    Case Else
                        Console.WriteLine("Unknown paper size " & papersize)
                End Select
            End If
            ' RawKind 0 marks the size as custom so the given width and height apply; it is set on
            ' both the document and the printer settings.
            Dim pageSize As New PaperSize("custom", paperWidth, paperHeight)
            pd.DefaultPageSettings.PaperSize.RawKind = 0
            pd.DefaultPageSettings.PaperSize = pageSize

            If leftmargin >= 0 Then
                ' A value of -1 keeps the printer's margin; otherwise the value is scaled by
                ' 72/100, e.g. 100 becomes CInt(7200 / 100) = 72.
                Dim margin = CInt(leftmargin * 72 / 100)
                pd.DefaultPageSettings.Margins.Left = margin
                pd.PrinterSettings.DefaultPageSettings.Margins.Left = margin
            End If

            If topmargin >= 0 Then
                Dim margin = CInt(topmargin * 72 / 100)
                pd.DefaultPageSettings.Margins.Top = margin
                pd.PrinterSettings.DefaultPageSettings.Margins.Top = margin
            End If

            If rightmargin >= 0 Then
                Dim margin = CInt(rightmargin * 72 / 100)
                pd.DefaultPageSettings.Margins.Right = margin
                pd.PrinterSettings.DefaultPageSettings.Margins.Right = margin
            End If

            If bottommargin >= 0 Then
                Dim margin = CInt(bottommargin * 72 / 100)
                pd.DefaultPageSettings.Margins.Bottom = margin
                pd.PrinterSettings.DefaultPageSettings.Margins.Bottom = margin
            End If

            pd.DocumentName = Path.GetFileNameWithoutExtension(txtfile)
            ' Accepted sizes are 4 to 72 points; 0 or below is ignored silently, other values
            ' print a message, and both keep the previous size.
            If fontsize >= 4 AndAlso fontsize <= 72 Then
                default_font_size = fontsize
            ElseIf fontsize > 0 Then
                Console.WriteLine("Invalid font size")
            End If
            stringToPrint = File.ReadAllText(txtfile)


            ' The print-to-file output takes the target name with a .pdfs extension, e.g. out.pdf
            ' becomes out.pdfs, leaving the .pdf name for the final file.
            pd.PrinterSettings.PrintFileName = Path.ChangeExtension(pdffilename, ".pdfs")
            pd.PrinterSettings.PrintToFile = True
            pd.PrinterSettings.DefaultPageSettings.PaperSize.RawKind = 0
            pd.PrinterSettings.DefaultPageSettings.PaperSize = pageSize

            ' The PDF printer writes the PDF to this name after Print returns, then clears it.
            SaveSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, REGSTR_PDFPOSTFILENAME, pdffilename)
            pd.Print()
            ' Polls every 100 ms until the printer clears the value, which signals that the PDF
            ' has been written.
            Do While GetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, REGSTR_PDFPOSTFILENAME) <> ""
                Threading.Thread.Sleep(100)
            Loop
            ' Success needs the PDF to exist and be non-empty; an exception is shown and leaves
            ' this False.
            printOK = File.Exists(pdffilename) AndAlso My.Computer.FileSystem.GetFileInfo(pdffilename).Length > 0
        Catch ex As Exception
            DisplayException(ex)
        Finally
            If oldDefaultPrinter IsNot Nothing Then
                SetDefaultPrinter(CStr(oldDefaultPrinter))
            End If
        End Try
        Return printOK
    End Function

    Private Sub PrintDocument1_PrintPage(sender As System.Object, e As System.Drawing.Printing.PrintPageEventArgs)
        ' Print each page of the file until complete.

        ' Mono's print graphics draws text one unit to a point, while the margins and the measuring
        ' are in 1/100 inch; scaled, a unit is 1/100 inch there too.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then e.Graphics.ScaleTransform(0.72F, 0.72F)

        ' Number of characters 
        Dim intReturn As Integer = 0
        ' Receives the number of lines that fit from MeasureString; it is not used further.
        Dim pageLine As Integer = 0
        Dim printFont As New Font(FontFamily.GenericMonospace, default_font_size, GraphicsUnit.Point)

        Dim sf As New StringFormat(StringFormat.GenericTypographic)
        Dim sz As SizeF = e.Graphics.MeasureString("a", printFont, e.MarginBounds.Size, sf)
        ' Tab stops every four character widths, 28 of them, measured with the typographic format
        ' so no padding is added.
        Dim tabDistance As Single = 4 * sz.Width
        Dim tabStops(27) As Single
        For i = 0 To 27
            tabStops(i) = tabDistance
        Next
        sf.SetTabStops(0, tabStops)

        ' intReturn receives how many characters of the remaining text fit inside the margin box.
        e.Graphics.MeasureString(stringToPrint, printFont, e.MarginBounds.Size, sf, intReturn, pageLine)
        ' A form feed within the part that fits ends the page early, so the page is drawn up to it
        ' and the form feed itself is skipped. Example: 500 characters fit and a form feed sits at
        ' index 120, so 120 characters are drawn and 121 are removed.
        Dim idx As Integer = stringToPrint.IndexOf(vbFormFeed, 0, intReturn)
        If idx >= 0 Then
            Dim page As String = stringToPrint.Remove(idx)
            e.Graphics.DrawString(page, printFont, Brushes.Black, e.MarginBounds, sf)
            intReturn = idx + 1
        Else
            ' Draws all the remaining text clipped to the margin box; only the intReturn
            ' characters that fit are then removed.
            e.Graphics.DrawString(stringToPrint, printFont, Brushes.Black, e.MarginBounds, sf)
        End If
        stringToPrint = stringToPrint.Substring(intReturn)
        ' Another page is requested while text remains, so an empty file gives one blank page.
        e.HasMorePages = stringToPrint.Length > 0
        printFont.Dispose()
        sf.Dispose()
    End Sub
End Class
