' Stand-in for the outside PDF library (BitMiracle.Docotic.Pdf), continued: images on pages, handing
' on to PDFsharp. Image files are read with System.Drawing (every frame of a multi-page TIFF); JPEG
' files go into the PDF as they are, other images as lossless PNG data.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports PdfSharp.Drawing

Namespace BitMiracle.Docotic.Pdf

    Partial Public NotInheritable Class PdfDocument
        ''' <summary>
        ''' The images of an image file (BMP, GIF, JPEG, PNG, TIFF), one per frame (page of a TIFF),
        ''' ready to draw with PdfCanvas.DrawImage. A JPEG keeps its compressed data; other images are
        ''' stored losslessly, with transparent pixels painted white, since PDF/A-1 allows no
        ''' transparency.
        ''' </summary>
        Public Function AddImages(path As String) As IList(Of PdfImage)
            If Not File.Exists(path) Then Throw New FileNotFoundException("The image file was not found: " & path, path)
            Dim images As New List(Of PdfImage)
            Dim source As Image
            Try
                source = Image.FromFile(path)
            Catch ex As OutOfMemoryException
                ' GDI+ reports a file it cannot decode as lack of memory.
                Throw New NotSupportedException("Not an image file that can be read: " & path, ex)
            End Try
            Using source
                Dim frames = If(source.FrameDimensionsList.Contains(FrameDimension.Page.Guid), source.GetFrameCount(FrameDimension.Page), 1)
                ' libgdiplus gives a TIFF's resolution without heeding its unit; 3 is centimetres.
                Dim unit = If(Type.GetType("Mono.Runtime") IsNot Nothing AndAlso source.PropertyIdList.Contains(&H128) AndAlso source.GetPropertyItem(&H128).Value(0) = 3, 2.54, 1)
                Dim dpiX = source.HorizontalResolution * unit, dpiY = source.VerticalResolution * unit
                ' libgdiplus gives a BMP 96 dpi whatever it stores: the pixels per metre of its header
                ' (BITMAPINFOHEADER or later, 40 bytes or more from byte 14) are read here.
                If source.RawFormat.Guid = ImageFormat.Bmp.Guid Then
                    Using reader As New BinaryReader(File.OpenRead(path))
                        reader.BaseStream.Position = 14
                        If reader.ReadInt32() >= 40 Then
                            reader.BaseStream.Position = 38
                            Dim x = reader.ReadInt32(), y = reader.ReadInt32()
                            If x > 0 AndAlso y > 0 Then dpiX = x * 0.0254 : dpiY = y * 0.0254
                        End If
                    End Using
                End If
                Dim add = Sub(image As XImage) images.Add(New PdfImage(image, source.Width, source.Height, dpiX, dpiY))
                If frames = 1 AndAlso source.RawFormat.Guid = ImageFormat.Jpeg.Guid Then
                    add(XImage.FromStream(New MemoryStream(File.ReadAllBytes(path))))
                    Return images
                End If
                For i As Integer = 0 To frames - 1
                    If frames > 1 Then source.SelectActiveFrame(FrameDimension.Page, i)
                    Using flat As New Bitmap(source.Width, source.Height, PixelFormat.Format24bppRgb)
                        Using g = Graphics.FromImage(flat)
                            g.Clear(Color.White)
                            g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
                            g.DrawImage(source, 0, 0, source.Width, source.Height)
                        End Using
                        Dim png As New MemoryStream()
                        flat.Save(png, ImageFormat.Png)
                        png.Position = 0
                        add(XImage.FromStream(png))
                    End Using
                Next
            End Using
            Return images
        End Function
    End Class

    ''' <summary>An image to draw; its resolution is the file's, 0 (or 96 for some formats) when the file gives none.</summary>
    Partial Public NotInheritable Class PdfImage
        Friend Sub New(image As XImage, width As Integer, height As Integer, horizontalResolution As Double, verticalResolution As Double)
            ' PDF/A-1 forbids /Interpolate true, PDFsharp's default.
            image.Interpolate = False
            Me.Image = image
            Me.Width = width
            Me.Height = height
            Me.DpiX = horizontalResolution
            Me.DpiY = verticalResolution
        End Sub

        Friend ReadOnly Property Image As XImage
        ''' <summary>In pixels.</summary>
        Public ReadOnly Property Width As Integer
        Public ReadOnly Property Height As Integer
        ''' <summary>In dots per inch.</summary>
        Public ReadOnly Property DpiX As Double
        Public ReadOnly Property DpiY As Double
    End Class

    Partial Public NotInheritable Class PdfCanvas
        ''' <summary>
        ''' Draws the image into the box whose top left corner is x, y (points from the page's top
        ''' left), turned angle degrees clockwise about that corner.
        ''' </summary>
        Public Sub DrawImage(image As PdfImage, x As Double, y As Double, width As Double, height As Double, angle As Double)
            Draw(image.Image, x, y, width, height, angle, XGraphicsPdfPageOptions.Append)
        End Sub
    End Class

End Namespace
