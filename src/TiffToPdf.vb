Imports System.IO
Imports BitMiracle.Docotic
Imports BitMiracle.Docotic.Pdf

Namespace Win2PDFDesktop
    ''' <summary>
    ''' Makes a PDF from an image file, one page per image frame.
    ''' </summary>
    Public Class TiffToPdf
        ''' <summary>
        ''' Writes pdf (PDF/A when pdfa) with one page per frame of image (every page of a multi-page
        ''' TIFF), each image filling its page. True when a non-empty pdf was written.
        ''' a and b give the page size. Its callers pass 0, 0 (each frame at its own resolution, 96 DPI
        ''' when it has none), a horizontal and vertical resolution in DPI (TIFF2PDF and the other
        ''' image verbs), or the first page's width and height in points of the PDF that ImagePDF has
        ''' just rendered into image at one resolution both ways. The last is told by its proportions:
        ''' a and b are taken as that page size when they differ and a : b is the first frame's width
        ''' : height within 2% (or its height : width, for a page turned when rendered); the
        ''' resolution that makes the first frame that size then serves every frame. Otherwise they
        ''' are the resolution, a page being pixels / resolution × 72 points; either being 0 or less
        ''' means no resolution is given.
        ''' </summary>
        Public Shared Function convert(image As String, pdf As String, pdfa As Boolean, a As Single, b As Single) As Boolean
            Try
                If File.Exists(pdf) Then
                    File.Delete(pdf)
                End If
                LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
                Using doc As New PdfDocument()
                    Dim images = doc.AddImages(image)
                    Dim first = images(0)
                    Dim near = Function(x As Double, y As Double) Math.Abs(x - y) <= 0.02 * Math.Max(x, y)
                    Dim dpiX As Double = a, dpiY As Double = b
                    If a > 0 AndAlso b > 0 AndAlso a <> b Then
                        If near(first.Width / a, first.Height / b) Then
                            dpiX = first.Width / a * 72
                            dpiY = first.Height / b * 72
                        ElseIf near(first.Width / b, first.Height / a) Then
                            dpiX = first.Width / b * 72
                            dpiY = first.Height / a * 72
                        End If
                    End If
                    For i As Integer = 0 To images.Count - 1
                        Dim frame = images(i)
                        Dim x = If(a > 0 AndAlso b > 0, dpiX, frame.DpiX)
                        Dim y = If(a > 0 AndAlso b > 0, dpiY, frame.DpiY)
                        Dim width = frame.Width / If(x > 0, x, 96) * 72
                        Dim height = frame.Height / If(y > 0, y, 96) * 72
                        Dim page = If(i = 0, doc.Pages(0), doc.AddPage())
                        page.MediaBox = New PdfRectangle(0, 0, width, height)
                        page.Canvas.DrawImage(frame, 0, 0, width, height, 0)
                    Next
                    doc.Info.Producer = GetPDFProducerString()
                    doc.Info.Creator = WIN2PDF_DESKTOP_VERSION
                    doc.Save(pdf, New PdfSaveOptions With {.ProducePdfA = pdfa, .UpdateCreator = False, .UpdateProducer = False})
                End Using
            Catch ex As Exception
                DisplayException(ex)
            End Try
            Return File.Exists(pdf) AndAlso New FileInfo(pdf).Length > 0
        End Function
    End Class
End Namespace
