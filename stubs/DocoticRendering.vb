' Stand-in for the outside PDF library (BitMiracle.Docotic.Pdf), continued: drawing pages as images,
' handing on to PDFtoImage (PDFium, with SkiaSharp bitmaps) and to LibTiff.NET. JPEG is encoded by
' SkiaSharp; PNG is written here, since SkiaSharp has no grey-with-alpha PNG and no DPI.
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Text
Imports BitMiracle.LibTiff.Classic
Imports PDFtoImage
Imports SkiaSharp

Namespace BitMiracle.Docotic.Pdf

    Partial Public NotInheritable Class PdfDocument
        ''' <summary>Draws every page into one multi-page TIFF, in the options' colour depth.</summary>
        Public Sub SaveAsTiff(path As String, options As PdfDrawOptions)
            Using writer = ImageCompressionOptions.OpenTiff(path)
                For i As Integer = 0 To _pages.Count - 1
                    options.Compression.WriteTiff(writer, Render(_pages(i), options), i, _pages.Count)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' The page drawn at the options' resolution: page size in points / 72 × dpi pixels, crop box
        ''' and rotation as PDFium shows them, annotations and form fields included.
        ''' </summary>
        Friend Function Render(page As PdfPage, options As PdfDrawOptions) As PageImage
            Dim bytes = CurrentBytes()
            Dim index = _pages.IndexOf(page)
            Dim size = Conversion.GetPageSize(bytes, index, Nothing)
            Dim width = Math.Max(1, CInt(Math.Round(size.Width / 72 * options.HorizontalResolution)))
            Dim height = Math.Max(1, CInt(Math.Round(size.Height / 72 * options.VerticalResolution)))
            Dim rgb = TryCast(options.BackgroundColor, PdfRgbColor)
            Dim background = If(rgb Is Nothing, SKColors.Transparent, rgb.ToSKColor())
            Dim drawing As New RenderOptions(Dpi:=Math.Max(1, CInt(Math.Round(options.HorizontalResolution))), Width:=width, Height:=height,
                WithAnnotations:=True, WithFormFill:=True, BackgroundColor:=background)
            Using bitmap = Conversion.ToImage(bytes, index, Nothing, drawing)
                Dim info As New SKImageInfo(bitmap.Width, bitmap.Height, SKColorType.Rgba8888, SKAlphaType.Unpremul)
                Dim image As New PageImage With {.Width = info.Width, .Height = info.Height, .Rgba = New Byte(info.BytesSize - 1) {},
                    .DpiX = options.HorizontalResolution, .DpiY = options.VerticalResolution, .Transparent = rgb Is Nothing}
                Dim pinned = GCHandle.Alloc(image.Rgba, GCHandleType.Pinned)
                Try
                    Using pixmap = bitmap.PeekPixels()
                        If Not pixmap.ReadPixels(info, pinned.AddrOfPinnedObject(), info.RowBytes, 0, 0) Then
                            Throw New InvalidOperationException("The page could not be drawn.")
                        End If
                    End Using
                Finally
                    pinned.Free()
                End Try
                Return image
            End Using
        End Function
    End Class

    Partial Public NotInheritable Class PdfPage
        ''' <summary>Draws the page into one image file, in the options' format.</summary>
        Public Sub Save(path As String, options As PdfDrawOptions)
            options.Compression.Save(path, Owner.Render(Me, options))
        End Sub
    End Class

    Partial Public NotInheritable Class PdfRgbColor
        Friend Function ToSKColor() As SKColor
            Return New SKColor(CByte(_red), CByte(_green), CByte(_blue))
        End Function
    End Class

    ''' <summary>A drawn page: unpremultiplied RGBA rows, transparent where nothing was drawn without a background.</summary>
    Friend NotInheritable Class PageImage
        Public Width, Height As Integer
        Public Rgba As Byte()
        Public DpiX, DpiY As Double
        ''' <summary>Drawn with no background colour.</summary>
        Public Transparent As Boolean

        ''' <summary>Interleaved 8-bit samples: grey or RGB, then alpha if asked, else laid on white.</summary>
        Public Function Samples(gray As Boolean, alpha As Boolean) As Byte()
            Dim channels = If(gray, 1, 3) + If(alpha, 1, 0)
            Dim result = New Byte(Width * Height * channels - 1) {}
            For p As Integer = 0 To Width * Height - 1
                Dim r As Integer = Rgba(4 * p), g As Integer = Rgba(4 * p + 1), b As Integer = Rgba(4 * p + 2), a As Integer = Rgba(4 * p + 3)
                If Not alpha AndAlso a < 255 Then
                    r = (r * a + 255 * (255 - a) + 127) \ 255
                    g = (g * a + 255 * (255 - a) + 127) \ 255
                    b = (b * a + 255 * (255 - a) + 127) \ 255
                End If
                Dim at = p * channels
                If gray Then
                    result(at) = CByte((r * 299 + g * 587 + b * 114 + 500) \ 1000)
                Else
                    result(at) = CByte(r)
                    result(at + 1) = CByte(g)
                    result(at + 2) = CByte(b)
                End If
                If alpha Then result(at + channels - 1) = CByte(a)
            Next
            Return result
        End Function

    End Class

#Region "Pages to images"

    Public NotInheritable Class PdfDrawOptions
        Private Sub New()
        End Sub
        Public Shared Function Create() As PdfDrawOptions
            Return New PdfDrawOptions()
        End Function
        ''' <summary>Nothing draws on a transparent background (JPEG and bitonal TIFF lay it on white).</summary>
        Public Property BackgroundColor As PdfColor
        Public Property HorizontalResolution As Double = 72
        Public Property VerticalResolution As Double = 72
        Public Property Compression As ImageCompressionOptions = ImageCompressionOptions.CreatePng()
    End Class

    ''' <summary>Image format (JPEG, PNG or TIFF) and colour depth of rendered pages.</summary>
    Public NotInheritable Class ImageCompressionOptions
        Private Shared ReadOnly CrcTable As UInteger() = Enumerable.Range(0, 256).Select(
            Function(n)
                Dim c = CUInt(n)
                For k As Integer = 1 To 8
                    c = If((c And 1UI) <> 0, &HEDB88320UI Xor (c >> 1), c >> 1)
                Next
                Return c
            End Function).ToArray()
        Private ReadOnly _format As String
        Private _grayscale, _bitonal As Boolean

        Private Sub New(format As String)
            _format = format
        End Sub

        Public Shared Function CreateJpeg() As ImageCompressionOptions
            Return New ImageCompressionOptions("jpeg")
        End Function
        Public Shared Function CreatePng() As ImageCompressionOptions
            Return New ImageCompressionOptions("png")
        End Function
        Public Shared Function CreateTiff() As ImageCompressionOptions
            Return New ImageCompressionOptions("tiff")
        End Function

        Public Function SetGrayscale() As ImageCompressionOptions
            _grayscale = True
            Return Me
        End Function
        ''' <summary>Black and white: TIFF only (CCITT Group 4); other formats treat it as grayscale.</summary>
        Public Function SetBitonal() As ImageCompressionOptions
            _bitonal = True
            Return Me
        End Function

        Friend Sub Save(path As String, image As PageImage)
            If _format = "tiff" Then
                Using writer = OpenTiff(path)
                    WriteTiff(writer, image, 0, 1)
                End Using
            Else
                File.WriteAllBytes(path, Encoded(image))
            End If
        End Sub

        ''' <summary>The page as JPEG or PNG bytes, grey when grayscale or bitonal.</summary>
        Friend Function Encoded(image As PageImage) As Byte()
            Dim gray = _grayscale OrElse _bitonal
            Return If(_format = "jpeg", Jpeg(image, gray), Png(image, gray))
        End Function

        Private Shared Function Jpeg(image As PageImage, gray As Boolean) As Byte()
            Dim samples = image.Samples(gray, False)
            Dim bytes As Byte()
            Using bitmap As New SKBitmap(New SKImageInfo(image.Width, image.Height, If(gray, SKColorType.Gray8, SKColorType.Rgba8888), SKAlphaType.Opaque))
                Dim row = New Byte(bitmap.RowBytes - 1) {}
                For y As Integer = 0 To image.Height - 1
                    For x As Integer = 0 To image.Width - 1
                        If gray Then
                            row(x) = samples(y * image.Width + x)
                        Else
                            Array.Copy(samples, (y * image.Width + x) * 3, row, x * 4, 3)
                            row(x * 4 + 3) = 255
                        End If
                    Next
                    Marshal.Copy(row, 0, bitmap.GetPixels() + y * bitmap.RowBytes, row.Length)
                Next
                Using data = bitmap.Encode(SKEncodedImageFormat.Jpeg, 90)
                    bytes = data.ToArray()
                End Using
            End Using
            ' The JFIF header (APP0 right after SOI) records the resolution: units 1 = dots per inch.
            If bytes.Length > 17 AndAlso bytes(2) = &HFF AndAlso bytes(3) = &HE0 AndAlso Encoding.ASCII.GetString(bytes, 6, 4) = "JFIF" Then
                bytes(13) = 1
                bytes(14) = CByte(CInt(Math.Round(image.DpiX)) >> 8) : bytes(15) = CByte(CInt(Math.Round(image.DpiX)) And 255)
                bytes(16) = CByte(CInt(Math.Round(image.DpiY)) >> 8) : bytes(17) = CByte(CInt(Math.Round(image.DpiY)) And 255)
            End If
            Return bytes
        End Function

        ''' <summary>8-bit grey or RGB, with alpha when drawn with no background; DPI in pHYs.</summary>
        Private Shared Function Png(image As PageImage, gray As Boolean) As Byte()
            Dim alpha = image.Transparent
            Dim samples = image.Samples(gray, alpha)
            Dim stride = samples.Length \ image.Height
            Dim output As New MemoryStream()
            output.Write({137, 80, 78, 71, 13, 10, 26, 10}, 0, 8)
            Dim header As New MemoryStream()
            For Each value In {image.Width, image.Height}
                header.Write(BigEndian(CUInt(value)), 0, 4)
            Next
            header.Write({8, CByte(If(gray, 0, 2) Or If(alpha, 4, 0)), 0, 0, 0}, 0, 5)
            WriteChunk(output, "IHDR", header.ToArray())
            Dim physical As New MemoryStream()
            physical.Write(BigEndian(CUInt(Math.Round(image.DpiX / 0.0254))), 0, 4)
            physical.Write(BigEndian(CUInt(Math.Round(image.DpiY / 0.0254))), 0, 4)
            physical.WriteByte(1)
            WriteChunk(output, "pHYs", physical.ToArray())
            ' zlib: header, deflate of the filter-0 rows, Adler-32 of those rows.
            Dim zlib As New MemoryStream()
            zlib.Write({&H78, &H9C}, 0, 2)
            Dim s1 As UInteger = 1, s2 As UInteger = 0
            Using deflate As New DeflateStream(zlib, CompressionLevel.Optimal, True)
                For y As Integer = 0 To image.Height - 1
                    deflate.WriteByte(0)
                    s2 = (s2 + s1) Mod 65521UI
                    deflate.Write(samples, y * stride, stride)
                    For i As Integer = y * stride To y * stride + stride - 1
                        s1 = (s1 + samples(i)) Mod 65521UI
                        s2 = (s2 + s1) Mod 65521UI
                    Next
                Next
            End Using
            zlib.Write(BigEndian((s2 << 16) Or s1), 0, 4)
            WriteChunk(output, "IDAT", zlib.ToArray())
            WriteChunk(output, "IEND", {})
            Return output.ToArray()
        End Function

        Private Shared Function BigEndian(value As UInteger) As Byte()
            Return {CByte(value >> 24), CByte((value >> 16) And 255UI), CByte((value >> 8) And 255UI), CByte(value And 255UI)}
        End Function

        Private Shared Sub WriteChunk(output As Stream, type As String, data As Byte())
            Dim typed = Encoding.ASCII.GetBytes(type).Concat(data).ToArray()
            Dim crc = &HFFFFFFFFUI
            For Each b In typed
                crc = CrcTable(CInt((crc Xor b) And 255UI)) Xor (crc >> 8)
            Next
            output.Write(BigEndian(CUInt(data.Length)), 0, 4)
            output.Write(typed, 0, typed.Length)
            output.Write(BigEndian(crc Xor &HFFFFFFFFUI), 0, 4)
        End Sub

        Friend Shared Function OpenTiff(path As String) As Tiff
            Dim writer = Tiff.Open(path, "w")
            If writer Is Nothing Then Throw New IOException("Cannot write " & path)
            Return writer
        End Function

        ''' <summary>
        ''' One TIFF page: bitonal as 1-bit CCITT Group 4 (min-is-white, laid on white, threshold at
        ''' half grey), otherwise 8-bit grey or RGB, LZW, with alpha when drawn with no background.
        ''' </summary>
        Friend Sub WriteTiff(writer As Tiff, image As PageImage, page As Integer, pages As Integer)
            Dim gray = _grayscale OrElse _bitonal
            Dim alpha = Not _bitonal AndAlso image.Transparent
            Dim samples = image.Samples(gray, alpha)
            writer.SetField(TiffTag.IMAGEWIDTH, image.Width)
            writer.SetField(TiffTag.IMAGELENGTH, image.Height)
            writer.SetField(TiffTag.XRESOLUTION, image.DpiX)
            writer.SetField(TiffTag.YRESOLUTION, image.DpiY)
            writer.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH)
            writer.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
            If pages > 1 Then
                writer.SetField(TiffTag.SUBFILETYPE, FileType.PAGE)
                writer.SetField(TiffTag.PAGENUMBER, page, pages)
            End If
            If _bitonal Then
                writer.SetField(TiffTag.BITSPERSAMPLE, 1)
                writer.SetField(TiffTag.SAMPLESPERPIXEL, 1)
                writer.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISWHITE)
                writer.SetField(TiffTag.COMPRESSION, Compression.CCITTFAX4)
                writer.SetField(TiffTag.ROWSPERSTRIP, image.Height)
                Dim row = New Byte((image.Width + 7) \ 8 - 1) {}
                For y As Integer = 0 To image.Height - 1
                    Array.Clear(row, 0, row.Length)
                    For x As Integer = 0 To image.Width - 1
                        If samples(y * image.Width + x) < 128 Then row(x >> 3) = row(x >> 3) Or CByte(&H80 >> (x And 7))
                    Next
                    writer.WriteScanline(row, y)
                Next
            Else
                Dim channels = If(gray, 1, 3) + If(alpha, 1, 0)
                writer.SetField(TiffTag.BITSPERSAMPLE, 8)
                writer.SetField(TiffTag.SAMPLESPERPIXEL, channels)
                writer.SetField(TiffTag.PHOTOMETRIC, If(gray, Photometric.MINISBLACK, Photometric.RGB))
                If alpha Then writer.SetField(TiffTag.EXTRASAMPLES, 1, New Short() {CShort(ExtraSample.UNASSALPHA)})
                writer.SetField(TiffTag.COMPRESSION, Compression.LZW)
                writer.SetField(TiffTag.PREDICTOR, Predictor.HORIZONTAL)
                writer.SetField(TiffTag.ROWSPERSTRIP, writer.DefaultStripSize(0))
                For y As Integer = 0 To image.Height - 1
                    writer.WriteScanline(samples, y * image.Width * channels, y, 0)
                Next
            End If
            If Not writer.WriteDirectory() Then Throw New IOException("The TIFF page could not be written.")
        End Sub
    End Class

#End Region

End Namespace
