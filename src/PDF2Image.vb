' Renders PDF pages to raster images with the Docotic library and builds image-only PDFs from
' those renders. DocoticPDFToImage maps an ImageFormat value to drawing options (compression,
' grayscale or bitonal, and a white or transparent background). It then saves one page, every page
' as separate files, or, for TIFF formats with page 0, one multi-page TIFF. ImagePDF picks a TIFF
' format from a colour-mode string, renders the whole source into a temporary multi-page TIFF
' through DocoticPDFToImage, and passes it with the first page's size to TiffToPdf.convert. Option
' Compare Text makes the Select Case string matches case-insensitive.
Option Compare Text

Imports System.IO
Imports BitMiracle.Docotic
Imports BitMiracle.Docotic.Pdf

Public Class PDF2Image
    ''' <summary>
    ''' Formats ending in Transparent drop the white background, Gray sets grayscale and Mono sets
    ''' bitonal output; JPEG has no transparent variant.
    ''' </summary>
    Public Enum ImageFormat
        JPEG
        JPEGGray
        PNG
        PNGGray
        TIFF
        TIFFMono
        TIFFGray
        TIFFTransparent
        TIFFMonoTransparent
        TIFFGrayTransparent
        PNGTransparent
        PNGGrayTransparent
    End Enum

    ''' <summary>
    ''' pagenum is 1-based for a single page, and 0 means all pages. There is no declared return
    ''' type, but the value returned is a Boolean that is True only when destfilename exists and is
    ''' non-empty afterwards.
    ''' </summary>
    Public Shared Function DocoticPDFToImage(pdffile As String, destfilename As String,
            pagenum As Int32,
            format As ImageFormat,
            Optional xresolution As Int32 = 300, Optional yresolution As Int32 = 300)

        Try

            ' Deleting any earlier file first keeps the final existence check from reporting a
            ' stale file as success.
            If File.Exists(destfilename) Then
                File.Delete(destfilename)
            End If

            LicenseManager.AddLicenseData("XXXXX-XXXXX-XXXXX-XXXXX-XXXXX", "Example Licensee (licensee.example)")

            Using pdf As New PdfDocument(pdffile, New PdfStandardDecryptionHandler(DesktopModule._password))

                ' A rejected resolution skips all rendering and, since the output was already
                ' deleted, the function returns False.
                If xresolution <= 0 OrElse yresolution <= 0 OrElse xresolution > MAX_RESOLUTION OrElse yresolution > MAX_RESOLUTION Then
                    DisplayError(String.Format("invalid resolution for pdf {0}",
                        pdffile
                        ), False)
                    Exit Try
                End If

                ' Any page number above the page count goes to the error branch, e.g. pagenum 6 on
                ' a 5-page file is reported with both numbers.
                If pagenum <= pdf.PageCount Then
                    Dim drawOptions As PdfDrawOptions = PdfDrawOptions.Create()

                    ' White is the default background; the transparent cases below set it to
                    ' Nothing.
                    drawOptions.BackgroundColor = New PdfRgbColor(255, 255, 255)

                    drawOptions.HorizontalResolution = xresolution
                    drawOptions.VerticalResolution = yresolution
                    Select Case format
                        Case ImageFormat.JPEG
                            drawOptions.Compression = ImageCompressionOptions.CreateJpeg()
                        Case ImageFormat.JPEGGray
                            drawOptions.Compression = ImageCompressionOptions.CreateJpeg().SetGrayscale()
                        Case ImageFormat.PNG
                            drawOptions.Compression = ImageCompressionOptions.CreatePng()
                        Case ImageFormat.PNGGray
                            drawOptions.Compression = ImageCompressionOptions.CreatePng().SetGrayscale()
                        Case ImageFormat.TIFF
                            drawOptions.Compression = ImageCompressionOptions.CreateTiff()
                        Case ImageFormat.PNGTransparent
                            drawOptions.BackgroundColor = Nothing
                            drawOptions.Compression = ImageCompressionOptions.CreatePng()
                        Case ImageFormat.PNGGrayTransparent
                            drawOptions.BackgroundColor = Nothing
                            drawOptions.Compression = ImageCompressionOptions.CreatePng().SetGrayscale()
                        Case ImageFormat.TIFFTransparent
                            drawOptions.BackgroundColor = Nothing
                            drawOptions.Compression = ImageCompressionOptions.CreateTiff()
                        Case ImageFormat.TIFFGray
                            drawOptions.Compression = ImageCompressionOptions.CreateTiff().SetGrayscale()
                        Case ImageFormat.TIFFGrayTransparent
                            drawOptions.BackgroundColor = Nothing
                            drawOptions.Compression = ImageCompressionOptions.CreateTiff().SetGrayscale()
                        Case ImageFormat.TIFFMono
                            drawOptions.Compression = ImageCompressionOptions.CreateTiff().SetBitonal()
                        Case ImageFormat.TIFFMonoTransparent
                            drawOptions.BackgroundColor = Nothing
                            drawOptions.Compression = ImageCompressionOptions.CreateTiff().SetBitonal()
                    End Select

                    ' Only page 0 with a TIFF format takes the multi-page path; page 0 with JPEG
                    ' or PNG falls through to the per-page files below.
                    If (pagenum = 0) Then

                        If (format = ImageFormat.TIFF OrElse
                            format = ImageFormat.TIFFMono OrElse
                            format = ImageFormat.TIFFGray OrElse
                            format = ImageFormat.TIFFTransparent OrElse
                            format = ImageFormat.TIFFMonoTransparent OrElse
                            format = ImageFormat.TIFFGrayTransparent
                            ) Then

                            ' save any resolution as multi-page tiff
                            Try
                                pdf.SaveAsTiff(destfilename, drawOptions)
                            Catch ex As OutOfMemoryException
                                ' On running out of memory the resolution is halved once, e.g. 300
                                ' to 150, and saving is retried. If the retry fails too, the
                                ' exception escapes this inner Try and reaches the outer handler.
                                drawOptions.HorizontalResolution /= 2
                                drawOptions.VerticalResolution /= 2
                                DisplayError(String.Format("Out of memory, reducing resolution to {0}",
                                    drawOptions.HorizontalResolution
                                    ), False)
                                pdf.SaveAsTiff(destfilename, drawOptions)
                            Catch ex As Exception
                                DisplayException(ex)
                            End Try

                            ' Exit Try skips the per-page saving below so the multi-page TIFF is
                            ' not overwritten.
                            Exit Try

                        End If

                    End If

                    If pagenum > 0 Then
                        ' extracting single page
                        pdf.Pages(pagenum - 1).Save(destfilename, drawOptions)
                    Else
                        ' A single-page document keeps the given name instead of a numbered one.
                        If pdf.PageCount = 1 Then
                            pdf.Pages(0).Save(destfilename, drawOptions)
                        Else
                            ' extract all pages as separate image files
                            Dim path As String = IO.Path.GetDirectoryName(destfilename)
                            Dim basename As String = IO.Path.GetFileNameWithoutExtension(destfilename)
                            Dim ext As String = IO.Path.GetExtension(destfilename)
                            For i As Integer = 1 To pdf.PageCount
                                ' Each page gets a numbered name in the same folder, e.g. out.png
                                ' becomes out.1.png, out.2.png. Because destfilename is
                                ' reassigned, the final check looks only at the last page's file.
                                destfilename = IO.Path.Combine(path, String.Concat(basename, ".", i.ToString, ext))
                                pdf.Pages(i - 1).Save(destfilename, drawOptions)
                            Next
                        End If
                    End If

                Else
                    DisplayError(String.Format("invalid page number for pdf {0}, page number {1}, number of pages {2}",
                        pdffile,
                        pagenum,
                        pdf.PageCount
                        ), False)
                End If

            End Using
        Catch ex As Exception
            DisplayException(ex)
        End Try
        ' Reached on every path, including after errors, so any failure shows up as a missing or
        ' empty file.
        Return _
            File.Exists(destfilename) AndAlso
            My.Computer.FileSystem.GetFileInfo(destfilename).Length > 0

    End Function

    ''' <summary>
    ''' format selects the colour mode: "mono", "gray"/"grayscale" or "color"; anything else prints
    ''' a notice and falls back to colour. bPDFA requests PDF/A output and is forced on when the
    ''' source already declares PDF/A conformance. The result is True only when both the TIFF render
    ''' and TiffToPdf.convert succeed and permissions allow modification.
    ''' </summary>
    Public Shared Function ImagePDF(sourcepdf As String, destpdf As String, format As String, bPDFA As Boolean) As Boolean
        Dim result As Boolean = False

        ' make temp file name
        Dim tmptif As String = MyGetTempFileName() & ".tif"
        Try


            Dim tiffformat As PDF2Image.ImageFormat
            Select Case format
                Case "mono"
                    tiffformat = PDF2Image.ImageFormat.TIFFMono
                Case "grayscale", "gray"
                    tiffformat = PDF2Image.ImageFormat.TIFFGray
                Case Else
                    If Not format.Equals("color") Then
                        Console.WriteLine($"invalid color mode {format}, using color")
                    End If
                    tiffformat = PDF2Image.ImageFormat.TIFF
            End Select

            ' convert to tiff
            If PDF2Image.DocoticPDFToImage(sourcepdf, tmptif, 0, tiffformat) Then
                ' convert tiff to pdf
                Dim width_pts As Integer
                Dim height_pts As Integer
                Dim tooRestricted = False
                ' The source is opened again after rendering to read its conformance, permissions
                ' and first-page size; that size is what gets passed to convert.
                Using pdf As New PdfDocument(sourcepdf, New PdfStandardDecryptionHandler(DesktopModule._password))
                    If pdf.GetPdfaConformance() <> PdfaConformance.None Then
                        bPDFA = True
                    End If
                    If Not pdf.GrantedPermissions.ModifyContents Then
                        DisplayError("Document permissions do Not allow conversion", False)
                        tooRestricted = True
                    End If
                    height_pts = pdf.Pages(0).Height
                    width_pts = pdf.Pages(0).Width
                End Using
                ' When permissions deny changes, convert is never called and result stays False.
                If Not tooRestricted AndAlso Win2PDFDesktop.TiffToPdf.convert(tmptif, destpdf, bPDFA, width_pts, height_pts) Then
                    result = True
                End If
            End If
        Catch ex As Exception
            DisplayException(ex)
        Finally
            ' Also when reading the source or converting throws.
            If File.Exists(tmptif) Then File.Delete(tmptif)
        End Try
        ' By this point the temporary TIFF has already been removed in Finally, whichever path was
        ' taken.
        Return result
    End Function
End Class
