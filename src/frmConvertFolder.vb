Imports System.IO

''' <summary>
''' Converts files between formats, one at a time, a folder at a time, or as they arrive in a
''' watched folder.
''' </summary>
Public Class frmConvertFolder
    Inherits Form

    Public Sub New(owner As Form, watchMode As Boolean)
        Throw New NotImplementedException("Convert verbs and the batch/watch folder window")
    End Sub

    ''' <summary>
    ''' True for the target formats ConvertFile handles: pdf, textformatted, textunformatted,
    ''' docx, doc, rtf, odt, txt and xps (any case).
    ''' </summary>
    Public Shared Function ValidConvertFormat(fmt As String) As Boolean
        If String.IsNullOrEmpty(fmt) Then Return False
        Select Case fmt.ToLowerInvariant()
            Case "pdf", "textformatted", "textunformatted", "docx", "doc", "rtf", "odt", "txt", "xps"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Converts one file to fmt. "pdf" takes every kind directconvert_format_supported names;
    ''' the text and word-processing targets take a PDF, other inputs being made into a
    ''' temporary PDF first. Returns True only on success; failures are reported and give False.
    ''' </summary>
    Public Shared Function ConvertFile(src As String, dest As String, fmt As String, landscape As Boolean) As Boolean
        Try
            If String.IsNullOrEmpty(src) OrElse String.IsNullOrEmpty(dest) OrElse String.IsNullOrEmpty(fmt) Then Return False
            If Not File.Exists(src) Then
                DisplayError("input file not found: " & src, False)
                Return False
            End If
            Dim ext As String = Path.GetExtension(src).ToUpperInvariant()
            Dim target As String = fmt.ToLowerInvariant()

            If target = "pdf" Then
                If directconvert_image_format_supported(ext) Then
                    Return Win2PDFDesktop.TiffToPdf.convert(src, dest, False, 0, 0)
                End If
                Select Case ext
                    Case ".PDF"
                        If Not String.Equals(Path.GetFullPath(src), Path.GetFullPath(dest), StringComparison.OrdinalIgnoreCase) Then
                            File.Copy(src, dest, True)
                        End If
                        Return File.Exists(dest)
                    Case ".DOCX", ".DOC", ".ODT", ".TXT", ".RTF"
                        Return GemboxDOCX2PDF.GemboxDOCX2PDF.Convert(src, dest, "pdf", landscape)
                    Case ".XPS", ".OXPS"
                        Return XPS2PDF(src, dest)
                    Case ".HTML", ".HTM", ".MHTML", ".JS", ".SVG"
                        Return PrintHTMLPage(Path.GetFullPath(src), dest, False, If(landscape, "letter-landscape", "letter"))
                    Case Else
                        Return False
                End Select
            End If

            Select Case target
                Case "textformatted", "textunformatted", "docx", "doc", "rtf", "odt", "txt", "xps"
                Case Else
                    Return False
            End Select

            ' The remaining targets read a PDF; any other input is made into one first.
            Dim pdf As String = src
            Dim tempPdf As String = Nothing
            Try
                If ext <> ".PDF" Then
                    If Not directconvert_format_supported(ext) Then Return False
                    tempPdf = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".pdf")
                    If Not ConvertFile(src, tempPdf, "pdf", landscape) Then Return False
                    pdf = tempPdf
                End If

                Select Case target
                    Case "textformatted"
                        Return CBool(DocoticExtractText(pdf, dest, 1))
                    Case "textunformatted"
                        Return CBool(DocoticExtractText(pdf, dest, 0))
                    Case "xps"
                        Return PdfToXps(pdf, dest)
                    Case Else
                        ' GemboxPDF2DOCX takes the format from dest's extension, so a dest named
                        ' otherwise is written under a temporary name and moved.
                        If Path.GetExtension(dest).TrimStart("."c).ToLowerInvariant() = target Then
                            Return GemboxPDF2DOCX.GemboxPDF2DOCX.Convert(pdf, dest, "")
                        End If
                        Dim tmp As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & "." & target)
                        If Not GemboxPDF2DOCX.GemboxPDF2DOCX.Convert(pdf, tmp, "") Then Return False
                        If File.Exists(dest) Then File.Delete(dest)
                        File.Move(tmp, dest)
                        Return True
                End Select
            Finally
                If tempPdf IsNot Nothing AndAlso File.Exists(tempPdf) Then File.Delete(tempPdf)
            End Try
        Catch ex As Exception
            DisplayException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes pdf as an XPS document whose pages each hold the PDF page drawn as a 150 dpi image.
    ''' </summary>
    Private Shared Function PdfToXps(pdf As String, dest As String) As Boolean
        Const ns As String = "xmlns=""http://schemas.microsoft.com/xps/2005/06"""
        Dim options = BitMiracle.Docotic.Pdf.PdfDrawOptions.Create()
        options.HorizontalResolution = 150
        options.VerticalResolution = 150
        options.Compression = BitMiracle.Docotic.Pdf.ImageCompressionOptions.CreatePng()
        Using doc As New BitMiracle.Docotic.Pdf.PdfDocument(pdf, New BitMiracle.Docotic.Pdf.PdfStandardDecryptionHandler(_password)),
              zip As New IO.Compression.ZipArchive(File.Create(dest), IO.Compression.ZipArchiveMode.Create)
            Dim add = Sub(name As String, text As String)
                          Using w As New StreamWriter(zip.CreateEntry(name).Open())
                              w.Write(text)
                          End Using
                      End Sub
            add("[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types"">" &
                "<Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/>" &
                "<Default Extension=""fdseq"" ContentType=""application/vnd.ms-package.xps-fixeddocumentsequence+xml""/>" &
                "<Default Extension=""fdoc"" ContentType=""application/vnd.ms-package.xps-fixeddocument+xml""/>" &
                "<Default Extension=""fpage"" ContentType=""application/vnd.ms-package.xps-fixedpage+xml""/>" &
                "<Default Extension=""png"" ContentType=""image/png""/></Types>")
            add("_rels/.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
                "<Relationship Type=""http://schemas.microsoft.com/xps/2005/06/fixedrepresentation"" Target=""/FixedDocumentSequence.fdseq"" Id=""R0""/></Relationships>")
            add("FixedDocumentSequence.fdseq", "<FixedDocumentSequence " & ns & "><DocumentReference Source=""/Documents/1/FixedDocument.fdoc""/></FixedDocumentSequence>")
            Dim pages As New Text.StringBuilder
            For i As Integer = 1 To doc.PageCount
                Dim png As String = Path.GetTempFileName()
                doc.Pages(i - 1).Save(png, options)
                Using image = zip.CreateEntry("Resources/" & i & ".png").Open(), source = File.OpenRead(png)
                    source.CopyTo(image)
                End Using
                File.Delete(png)
                ' XPS measures in 1/96 inch, the PDF in points.
                Dim box As String = String.Format(Globalization.CultureInfo.InvariantCulture, "0,0,{0:0.##},{1:0.##}", doc.Pages(i - 1).Width * 96 / 72, doc.Pages(i - 1).Height * 96 / 72)
                Dim size = box.Split(","c)
                add("Documents/1/Pages/" & i & ".fpage", String.Format("<FixedPage Width=""{0}"" Height=""{1}"" {2} xml:lang=""en-US""><Path Data=""M 0,0 L {0},0 {0},{1} 0,{1} Z""><Path.Fill>" &
                    "<ImageBrush ImageSource=""/Resources/{3}.png"" Viewbox=""{4}"" ViewboxUnits=""Absolute"" Viewport=""{4}"" ViewportUnits=""Absolute""/></Path.Fill></Path></FixedPage>", size(2), size(3), ns, i, box))
                pages.Append("<PageContent Source=""/Documents/1/Pages/" & i & ".fpage""/>")
            Next
            add("Documents/1/FixedDocument.fdoc", "<FixedDocument " & ns & ">" & pages.ToString() & "</FixedDocument>")
        End Using
        Return File.Exists(dest) AndAlso New FileInfo(dest).Length > 0
    End Function

    Public Shared Function ConvertFolder(owner As Form, srcDir As String, dstDir As String, fmt As String, saveType As Integer, outDir As String) As Integer
        Throw New NotImplementedException("Convert verbs and the batch/watch folder window")
    End Function

    Public Shared Function ConvertFolderRecursive(owner As Form, srcDir As String, dstDir As String, fmt As String, saveType As Integer, outDir As String) As Integer
        Throw New NotImplementedException("Convert verbs and the batch/watch folder window")
    End Function

    Public Function WatchFolder(watch As String, done As String, output As String, fmt As String, run As Boolean, tod As Integer) As Boolean
        Throw New NotImplementedException("Convert verbs and the batch/watch folder window")
    End Function
End Class
