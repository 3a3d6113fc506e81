' Stand-in for the outside PDF library (BitMiracle.Docotic.Pdf), continued: the members whose work
' comes with later issues. They are declared so the program compiles; option classes hold their
' values, and the calls that would do the work throw NotImplementedException naming the issue.
' Canvas.DrawString(x, y, text) already draws, through PDFsharp.
Imports PdfSharp.Drawing

Namespace BitMiracle.Docotic.Pdf

    Friend Module PendingIssue
        Public Const Text As String = "Text, search, content fields and bookmarks"
        Public Const Encryption As String = "Encryption, watermarks, signatures and compression"
        Public Const Images As String = "Pages to images and images to PDF"
        Public Const Conversions As String = "Document conversions: office, web, XPS, OCR"
    End Module

    Partial Public NotInheritable Class PdfDocument
        Public Sub New(path As String, handler As PdfPublicKeyDecryptionHandler)
            Throw New NotImplementedException(PendingIssue.Encryption)
        End Sub

        Public Function CreateXObject(page As PdfPage) As PdfXObject
            Throw New NotImplementedException(PendingIssue.Encryption)
        End Function

        Public Sub SignAndSave(options As PdfSigningOptions, path As String, saveOptions As PdfSaveOptions)
            Throw New NotImplementedException(PendingIssue.Encryption)
        End Sub

        Public Sub SaveAsTiff(path As String, options As PdfDrawOptions)
            Throw New NotImplementedException(PendingIssue.Images)
        End Sub
    End Class

    Partial Public NotInheritable Class PdfPage
        Public Function GetObjects(options As PdfObjectExtractionOptions) As IList(Of PdfPageObject)
            Throw New NotImplementedException(PendingIssue.Text)
        End Function

        Public Function AddSignatureField(x As Double, y As Double, width As Double, height As Double) As PdfSignatureField
            Throw New NotImplementedException(PendingIssue.Encryption)
        End Function

        Public Sub Save(path As String, options As PdfDrawOptions)
            Throw New NotImplementedException(PendingIssue.Images)
        End Sub
    End Class

#Region "Canvas"

    Public NotInheritable Class PdfCanvas
        Private ReadOnly _page As PdfPage

        Friend Sub New(page As PdfPage)
            _page = page
        End Sub

        ''' <summary>Draws text in 12-point DejaVu Sans, its top left corner x, y points from the page's top left.</summary>
        Public Sub DrawString(x As Double, y As Double, text As String)
            DejaVuFontResolver.Install()
            Using gfx = XGraphics.FromPdfPage(_page.Inner, XGraphicsPdfPageOptions.Append)
                gfx.DrawString(text, New XFont("DejaVu Sans", 12), XBrushes.Black, x, y, XStringFormats.TopLeft)
            End Using
            _page.Owner.MarkChanged()
        End Sub

        Private Shared Function Pending() As Exception
            Return New NotImplementedException(PendingIssue.Text)
        End Function

        Public Sub DrawString(charCodes As Integer())
            Throw Pending()
        End Sub
        Public Sub SaveState()
            Throw Pending()
        End Sub
        Public Sub RestoreState()
            Throw Pending()
        End Sub
        Public Sub TranslateTransform(offsetX As Double, offsetY As Double)
            Throw Pending()
        End Sub
        Public Sub Transform(matrix As PdfMatrix)
            Throw Pending()
        End Sub
        Public Sub ResetTransform()
            Throw Pending()
        End Sub
        Public Sub DrawImage(image As PdfImage, x As Double, y As Double, angle As Double)
            Throw Pending()
        End Sub
        Public Sub DrawXObject(xObject As PdfXObject, x As Double, y As Double, width As Double, height As Double, angle As Double)
            Throw New NotImplementedException(PendingIssue.Encryption)
        End Sub
        Public Sub AppendLineTo(point As PdfPoint)
            Throw Pending()
        End Sub
        Public Sub AppendCurveTo(firstControl As PdfPoint, secondControl As PdfPoint, [end] As PdfPoint)
            Throw Pending()
        End Sub
        Public Sub AppendRectangle(rectangle As PdfRectangle)
            Throw Pending()
        End Sub
        Public Sub ClosePath()
            Throw Pending()
        End Sub
        Public Sub SetClip(mode As PdfFillMode)
            Throw Pending()
        End Sub
        Public Sub FillPath(mode As PdfFillMode)
            Throw Pending()
        End Sub
        Public Sub FillAndStrokePath(mode As PdfFillMode)
            Throw Pending()
        End Sub
        Public Sub StrokePath()
            Throw Pending()
        End Sub
        Public Sub ResetPath()
            Throw Pending()
        End Sub

        Public ReadOnly Property TransformationMatrix As PdfMatrix
            Get
                Throw Pending()
            End Get
        End Property
        Public ReadOnly Property Brush As PdfBrush
            Get
                Throw Pending()
            End Get
        End Property
        Public ReadOnly Property Pen As PdfPen
            Get
                Throw Pending()
            End Get
        End Property
        Public WriteOnly Property CurrentPosition As PdfPoint
            Set(value As PdfPoint)
                Throw Pending()
            End Set
        End Property
        Public WriteOnly Property TextPosition As PdfPoint
            Set(value As PdfPoint)
                Throw Pending()
            End Set
        End Property
        Public WriteOnly Property TextRenderingMode As PdfTextRenderingMode
            Set(value As PdfTextRenderingMode)
                Throw Pending()
            End Set
        End Property
        Public WriteOnly Property Font As PdfFont
            Set(value As PdfFont)
                Throw Pending()
            End Set
        End Property
        Public WriteOnly Property FontSize As Double
            Set(value As Double)
                Throw Pending()
            End Set
        End Property
        Public WriteOnly Property CharacterSpacing As Double
            Set(value As Double)
                Throw Pending()
            End Set
        End Property
        Public WriteOnly Property WordSpacing As Double
            Set(value As Double)
                Throw Pending()
            End Set
        End Property
        Public WriteOnly Property TextHorizontalScaling As Double
            Set(value As Double)
                Throw Pending()
            End Set
        End Property
    End Class

    ' Brushes and pens come only from a canvas, whose Brush and Pen throw for now.
    Public NotInheritable Class PdfBrush
        Friend Sub New()
        End Sub
        Public Property Color As PdfColor
        Public Property Opacity As Integer
        Public Property Pattern As PdfPattern
    End Class

    Public NotInheritable Class PdfPen
        Friend Sub New()
        End Sub
        Public Property Color As PdfColor
        Public Property Opacity As Integer
        Public Property Pattern As PdfPattern
        Public Property DashPattern As PdfDashPattern
        Public Property EndCap As PdfLineCap
        Public Property LineJoin As PdfLineJoin
        Public Property MiterLimit As Double
        Public Property Width As Double
    End Class

    Public MustInherit Class PdfColor
    End Class

    Public NotInheritable Class PdfRgbColor
        Inherits PdfColor
        Private ReadOnly _red, _green, _blue As Integer
        Public Sub New(red As Integer, green As Integer, blue As Integer)
            _red = red
            _green = green
            _blue = blue
        End Sub
    End Class

    Public NotInheritable Class PdfPattern
        Friend Sub New()
        End Sub
    End Class

    Public NotInheritable Class PdfDashPattern
        Friend Sub New()
        End Sub
    End Class

    Public Enum PdfLineCap
        ButtEnd
        Round
        ProjectingSquare
    End Enum

    Public Enum PdfLineJoin
        Miter
        Round
        Bevel
    End Enum

    Public Enum PdfFillMode
        Winding
        Alternate
    End Enum

    Public Enum PdfTextRenderingMode
        Fill
        Stroke
        FillAndStroke
    End Enum

    Public NotInheritable Class PdfMatrix
        Friend Sub New()
        End Sub
    End Class

    Public NotInheritable Class PdfFont
        Friend Sub New()
        End Sub
    End Class

    Public NotInheritable Class PdfImage
        Friend Sub New()
        End Sub
    End Class

#End Region

#Region "Page objects"

    ' Page objects come only from PdfPage.GetObjects, which throws for now.
    Public NotInheritable Class PdfObjectExtractionOptions
        Public Property FlattenMarkedContent As Boolean
        Public Property FlattenXObjects As Boolean
    End Class

    Public Enum PdfPageObjectType
        Text
        Image
        Path
    End Enum

    Public Enum PdfDrawMode
        Fill
        Stroke
        FillAndStroke
    End Enum

    Public MustInherit Class PdfPageObject
        Friend Sub New()
        End Sub
        Public ReadOnly Property Type As PdfPageObjectType
        Public ReadOnly Property ClipRegion As PdfClipRegion
    End Class

    Public NotInheritable Class PdfClipRegion
        Friend Sub New()
        End Sub
        Public ReadOnly Property IntersectedPaths As IList(Of PdfPath)
    End Class

    Public NotInheritable Class PdfBrushInfo
        Friend Sub New()
        End Sub
        Public ReadOnly Property Color As PdfColor
        Public ReadOnly Property Opacity As Integer
        Public ReadOnly Property Pattern As PdfPattern
    End Class

    Public NotInheritable Class PdfPenInfo
        Friend Sub New()
        End Sub
        Public ReadOnly Property Color As PdfColor
        Public ReadOnly Property Opacity As Integer
        Public ReadOnly Property Pattern As PdfPattern
        Public ReadOnly Property DashPattern As PdfDashPattern
        Public ReadOnly Property EndCap As PdfLineCap
        Public ReadOnly Property LineJoin As PdfLineJoin
        Public ReadOnly Property MiterLimit As Double
        Public ReadOnly Property Width As Double
    End Class

    Public NotInheritable Class PdfPath
        Inherits PdfPageObject
        Public ReadOnly Property TransformationMatrix As PdfMatrix
        Public ReadOnly Property PaintMode As PdfDrawMode
        Public ReadOnly Property Brush As PdfBrushInfo
        Public ReadOnly Property Pen As PdfPenInfo
        Public ReadOnly Property Subpaths As IList(Of PdfSubpath)
        Public ReadOnly Property ClipMode As PdfFillMode?
        Public ReadOnly Property FillMode As PdfFillMode?
    End Class

    Public NotInheritable Class PdfPaintedImage
        Inherits PdfPageObject
        Public ReadOnly Property Position As PdfPoint
        Public ReadOnly Property TransformationMatrix As PdfMatrix
        Public ReadOnly Property Brush As PdfBrushInfo
        Public ReadOnly Property Image As PdfImage
    End Class

    Public NotInheritable Class PdfTextData
        Inherits PdfPageObject
        Public ReadOnly Property Bounds As PdfRectangle
        Public ReadOnly Property Position As PdfPoint
        Public ReadOnly Property RenderingMode As PdfTextRenderingMode
        Public ReadOnly Property Brush As PdfBrushInfo
        Public ReadOnly Property Pen As PdfPenInfo
        Public ReadOnly Property Font As PdfFont
        Public ReadOnly Property FontSize As Double
        Public ReadOnly Property CharacterSpacing As Double
        Public ReadOnly Property WordSpacing As Double
        Public ReadOnly Property HorizontalScaling As Double
        Public ReadOnly Property TransformationMatrix As PdfMatrix

        Public Function GetText() As String
            Throw New NotImplementedException(PendingIssue.Text)
        End Function

        Public Function GetCharCodes() As Integer()
            Throw New NotImplementedException(PendingIssue.Text)
        End Function
    End Class

    Public NotInheritable Class PdfSubpath
        Friend Sub New()
        End Sub
        Public ReadOnly Property Segments As IList(Of PdfPathSegment)
    End Class

    Public Enum PdfPathSegmentType
        Point
        Line
        Bezier
        Rectangle
        Close
    End Enum

    Public MustInherit Class PdfPathSegment
        Friend Sub New()
        End Sub
        Public ReadOnly Property Type As PdfPathSegmentType
    End Class

    Public NotInheritable Class PdfPointSegment
        Inherits PdfPathSegment
        Public ReadOnly Property Value As PdfPoint
    End Class

    Public NotInheritable Class PdfLineSegment
        Inherits PdfPathSegment
        Public ReadOnly Property Start As PdfPoint
        Public ReadOnly Property [End] As PdfPoint
    End Class

    Public NotInheritable Class PdfBezierSegment
        Inherits PdfPathSegment
        Public ReadOnly Property Start As PdfPoint
        Public ReadOnly Property FirstControl As PdfPoint
        Public ReadOnly Property SecondControl As PdfPoint
        Public ReadOnly Property [End] As PdfPoint
    End Class

    Public NotInheritable Class PdfRectangleSegment
        Inherits PdfPathSegment
        Public ReadOnly Property Bounds As PdfRectangle
    End Class

#End Region

#Region "Encryption, watermarks and signatures"

    Public NotInheritable Class PdfPublicKeyDecryptionHandler
        Private ReadOnly _keyStore, _password As String
        Public Sub New(keyStore As String, password As String)
            _keyStore = keyStore
            _password = password
        End Sub
    End Class

    ''' <summary>Holds the settings; saving with it throws for now.</summary>
    Public NotInheritable Class PdfStandardEncryptionHandler
        Private ReadOnly _ownerPassword, _userPassword As String
        Public Sub New(ownerPassword As String, userPassword As String)
            _ownerPassword = ownerPassword
            _userPassword = userPassword
        End Sub
        Public Property Algorithm As PdfEncryptionAlgorithm = PdfEncryptionAlgorithm.Aes_256
        Public ReadOnly Property UserPermissions As New PdfPermissions(PdfPermissionFlags.All, False)
    End Class

    Public NotInheritable Class PdfXObject
        Friend Sub New()
        End Sub
        Public Property DrawOnBackground As Boolean
    End Class

    Public Enum PdfDigestAlgorithm
        Sha256
    End Enum

    Public Enum PdfSignatureFormat
        Pkcs7Detached
    End Enum

    Public NotInheritable Class PdfSignatureField
        Friend Sub New()
        End Sub
    End Class

    Public NotInheritable Class PdfSignatureAppearanceOptions
        Friend Sub New()
        End Sub
        Public Property IncludeName As Boolean
        Public Property IncludeReason As Boolean
        Public Property IncludeDate As Boolean
    End Class

    Public NotInheritable Class PdfSigningOptions
        Private ReadOnly _certificatePath, _password As String
        Public Sub New(certificatePath As String, password As String)
            _certificatePath = certificatePath
            _password = password
        End Sub
        Public Property DigestAlgorithm As PdfDigestAlgorithm
        Public Property Format As PdfSignatureFormat
        Public Property Reason As String
        Public Property Location As String
        Public Property ContactInfo As String
        Public Property Field As PdfSignatureField
        Public ReadOnly Property Appearance As New PdfSignatureAppearanceOptions()
    End Class

    Public Class DigitalSignatureException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

#End Region

#Region "Pages to images"

    Public NotInheritable Class PdfDrawOptions
        Private Sub New()
        End Sub
        Public Shared Function Create() As PdfDrawOptions
            Return New PdfDrawOptions()
        End Function
        Public Property BackgroundColor As PdfColor
        Public Property HorizontalResolution As Double = 72
        Public Property VerticalResolution As Double = 72
        Public Property Compression As ImageCompressionOptions = ImageCompressionOptions.CreatePng()
    End Class

    ''' <summary>Image format (JPEG, PNG or TIFF) and colour depth of rendered pages.</summary>
    Public NotInheritable Class ImageCompressionOptions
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
        Public Function SetBitonal() As ImageCompressionOptions
            _bitonal = True
            Return Me
        End Function
    End Class

#End Region

    ''' <summary>An XMP metadata value.</summary>
    Public NotInheritable Class XmpString
        Friend Sub New()
        End Sub
    End Class

    Public Enum PdfPaperSize
        Letter
        LetterSmall
        Tabloid
        Legal
        A2
        A3
        A4
        A4Small
        A5
        Csheet
        Dsheet
        Esheet
    End Enum

End Namespace

Namespace BitMiracle.Docotic.Pdf.HtmlToPdf

    Public NotInheritable Class HtmlEngineOptions
        ''' <summary>The folder of the browser used for conversion.</summary>
        Public Property Path As String
    End Class

    Public NotInheritable Class HtmlPageOptions
        Friend Sub New()
        End Sub
        Public Sub SetSize(size As PdfPaperSize, landscape As Boolean)
            Me.Size = size
            Me.Landscape = landscape
        End Sub
        Friend Property Size As PdfPaperSize = PdfPaperSize.A4
        Friend Property Landscape As Boolean
        Public Property MarginLeft As Double
        Public Property MarginTop As Double
        Public Property MarginRight As Double
        Public Property MarginBottom As Double
        Public Property HeaderTemplate As String
        Public Property FooterTemplate As String
    End Class

    Public NotInheritable Class HtmlConversionOptions
        Public ReadOnly Property Page As New HtmlPageOptions()
        ''' <summary>Milliseconds.</summary>
        Public Property Timeout As Integer
    End Class

    Public NotInheritable Class HtmlConverter
        Implements IDisposable

        Private Sub New()
        End Sub

        Public Shared Function CreateAsync(options As HtmlEngineOptions) As Task(Of HtmlConverter)
            Throw New NotImplementedException(PendingIssue.Conversions)
        End Function

        Public Function CreatePdfAsync(url As Uri, options As HtmlConversionOptions) As Task(Of PdfDocument)
            Throw New NotImplementedException(PendingIssue.Conversions)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class HtmlConverterException
        Inherits Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
