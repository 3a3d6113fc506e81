' Stand-in for the outside PDF library (BitMiracle.Docotic.Pdf), continued: image recompression,
' handing on to PDFsharp. Images are decoded and encoded with System.Drawing (libgdiplus under Mono).
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports PS = PdfSharp.Pdf

Namespace BitMiracle.Docotic.Pdf

    Partial Public NotInheritable Class PdfDocument
        ''' <summary>
        ''' The image XObjects of the document, whether pages use them or not; inline images are not
        ''' included. The list belongs to the document as it is now and goes stale when it is saved.
        ''' </summary>
        Public Function GetImages() As IEnumerable(Of PdfImage)
            Return _doc.Internals.GetAllObjects().OfType(Of PS.PdfDictionary)().
                Where(Function(d) d.Stream IsNot Nothing AndAlso d.Elements.GetName("/Subtype") = "/Image").
                Select(Function(d) New PdfImage(Me, d)).ToList()
        End Function

        ''' <summary>
        ''' Flate-compresses, at the best compression, every stream that has no filter yet (metadata
        ''' excepted, as PDF/A wants it readable), and has the next save compress the content PDFsharp
        ''' writes itself.
        ''' </summary>
        Public Sub CompressStreams()
            _doc.Options.NoCompression = False
            _doc.Options.CompressContentStreams = True
            _doc.Options.FlateEncodeMode = PS.PdfFlateEncodeMode.BestCompression
            For Each d In _doc.Internals.GetAllObjects().OfType(Of PS.PdfDictionary)()
                If d.Stream Is Nothing OrElse d.Elements.ContainsKey("/Filter") OrElse d.Elements.GetName("/Type") = "/Metadata" Then Continue For
                Dim packed = PS.Filters.Filtering.FlateDecode.Encode(d.Stream.Value, PS.PdfFlateEncodeMode.BestCompression)
                If packed.Length < d.Stream.Value.Length Then
                    d.Stream.Value = packed
                    d.Elements("/Filter") = New PS.PdfName("/FlateDecode")
                    MarkChanged()
                End If
            Next
        End Sub
    End Class

    ''' <summary>An image XObject of a document, as GetImages gives it: its dictionary and stream.</summary>
    Partial Public NotInheritable Class PdfImage
        Private ReadOnly _owner As PdfDocument
        Private ReadOnly _dict As PS.PdfDictionary

        Friend Sub New(owner As PdfDocument, dictionary As PS.PdfDictionary)
            _owner = owner
            _dict = dictionary
            Width = _dict.Elements.GetInteger("/Width")
            Height = _dict.Elements.GetInteger("/Height")
        End Sub

        ''' <summary>
        ''' Stores the image as JPEG at quality (1 to 100). Done for JPEG images, and for 8-bit RGB or
        ''' gray images, Flate-compressed or not, without /SMask, /Mask or /Decode; others, and images
        ''' the new JPEG would not make smaller, stay as they are. True when the image was replaced.
        ''' </summary>
        Public Function RecompressWithJpeg(quality As Integer) As Boolean
            Dim components = ColorComponents()
            If components <> 1 AndAlso components <> 3 Then Return False
            Dim filters = FilterNames()
            Dim w = Width, h = Height
            If w <= 0 OrElse h <= 0 Then Return False
            Dim bitmap As Bitmap
            If filters.SequenceEqual({"/DCTDecode"}) Then
                Try
                    bitmap = New Bitmap(New MemoryStream(_dict.Stream.Value))
                Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is ExternalException
                    Return False
                End Try
            ElseIf filters.Length = 0 OrElse filters.SequenceEqual({"/FlateDecode"}) Then
                If _dict.Elements.GetInteger("/BitsPerComponent") <> 8 OrElse _dict.Elements.GetBoolean("/ImageMask") Then Return False
                If {"/SMask", "/Mask", "/Decode"}.Any(Function(k) _dict.Elements.ContainsKey(k)) Then Return False
                Dim raw = _dict.Stream.UnfilteredValue
                If raw.Length < w * h * components Then Return False
                bitmap = ToBitmap(raw, w, h, components)
            Else
                Return False
            End If
            Dim jpeg As Byte()
            Using bitmap
                If bitmap.Width <> w OrElse bitmap.Height <> h Then Return False
                jpeg = EncodeJpeg(bitmap, Math.Max(1, Math.Min(100, quality)))
            End Using
            ' A gray image may come back with three components; DeviceGray then becomes DeviceRGB.
            Dim written = JpegComponents(jpeg)
            Dim newSpace As String = Nothing
            If written <> components Then
                If written = 3 AndAlso _dict.Elements.GetName("/ColorSpace") = "/DeviceGray" Then newSpace = "/DeviceRGB" Else Return False
            End If
            If jpeg.Length >= _dict.Stream.Value.Length Then Return False
            _dict.Stream.Value = jpeg
            _dict.Elements("/Filter") = New PS.PdfName("/DCTDecode")
            _dict.Elements.Remove("/DecodeParms")
            If newSpace IsNot Nothing Then _dict.Elements("/ColorSpace") = New PS.PdfName(newSpace)
            _owner.MarkChanged()
            Return True
        End Function

        ''' <summary>The filter names, in order; empty when the stream is not filtered.</summary>
        Private Function FilterNames() As String()
            Dim filter = _dict.Elements("/Filter")
            If TypeOf filter Is PS.Advanced.PdfReference Then filter = DirectCast(filter, PS.Advanced.PdfReference).Value
            If TypeOf filter Is PS.PdfName Then Return {DirectCast(filter, PS.PdfName).Value}
            Dim list = TryCast(filter, PS.PdfArray)
            If list Is Nothing Then Return {}
            Return list.Elements.Select(Function(item) If(TryCast(item, PS.PdfName)?.Value, "?")).ToArray()
        End Function

        ''' <summary>1 or 3 for gray, RGB and ICC-based spaces of that many components; 0 for others.</summary>
        Private Function ColorComponents() As Integer
            Dim space = _dict.Elements("/ColorSpace")
            If TypeOf space Is PS.Advanced.PdfReference Then space = DirectCast(space, PS.Advanced.PdfReference).Value
            If TypeOf space Is PS.PdfName Then
                Select Case DirectCast(space, PS.PdfName).Value
                    Case "/DeviceGray" : Return 1
                    Case "/DeviceRGB" : Return 3
                End Select
            End If
            Dim list = TryCast(space, PS.PdfArray)
            If list IsNot Nothing AndAlso list.Elements.Count = 2 AndAlso list.Elements.GetName(0) = "/ICCBased" Then
                Dim profile = TryCast(list.Elements.GetObject(1), PS.PdfDictionary)
                If profile IsNot Nothing Then Return profile.Elements.GetInteger("/N")
            End If
            Return 0
        End Function

        ''' <summary>8-bit samples, row by row, as a 24-bit bitmap (gray as an 8-bit gray palette).</summary>
        Private Shared Function ToBitmap(raw As Byte(), w As Integer, h As Integer, components As Integer) As Bitmap
            Dim format = If(components = 3, PixelFormat.Format24bppRgb, PixelFormat.Format8bppIndexed)
            Dim bitmap As New Bitmap(w, h, format)
            If components = 1 Then
                Dim palette = bitmap.Palette
                For i As Integer = 0 To 255
                    palette.Entries(i) = Color.FromArgb(i, i, i)
                Next
                bitmap.Palette = palette
            End If
            Dim data = bitmap.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, format)
            Try
                Dim row(w * components - 1) As Byte
                For y As Integer = 0 To h - 1
                    Array.Copy(raw, y * row.Length, row, 0, row.Length)
                    If components = 3 Then
                        For x As Integer = 0 To row.Length - 1 Step 3
                            Dim red = row(x)
                            row(x) = row(x + 2)
                            row(x + 2) = red
                        Next
                    End If
                    Marshal.Copy(row, 0, data.Scan0 + y * data.Stride, row.Length)
                Next
            Finally
                bitmap.UnlockBits(data)
            End Try
            Return bitmap
        End Function

        Private Shared Function EncodeJpeg(bitmap As Bitmap, quality As Integer) As Byte()
            Dim codec = ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = ImageFormat.Jpeg.Guid)
            Using parameters As New EncoderParameters(1), stream As New MemoryStream()
                parameters.Param(0) = New EncoderParameter(Encoder.Quality, CLng(quality))
                bitmap.Save(stream, codec, parameters)
                Return stream.ToArray()
            End Using
        End Function

        ''' <summary>The component count in the JPEG's frame header; 0 when there is none.</summary>
        Private Shared Function JpegComponents(jpeg As Byte()) As Integer
            Dim i = 2
            While i + 9 < jpeg.Length AndAlso jpeg(i) = &HFF
                Dim marker = jpeg(i + 1)
                If marker >= &HC0 AndAlso marker <= &HCF AndAlso marker <> &HC4 AndAlso marker <> &HC8 AndAlso marker <> &HCC Then Return jpeg(i + 9)
                i += 2 + (CInt(jpeg(i + 2)) << 8 Or jpeg(i + 3))
            End While
            Return 0
        End Function
    End Class

End Namespace
