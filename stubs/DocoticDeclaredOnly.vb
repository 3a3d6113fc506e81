' Stand-in for the outside PDF library (BitMiracle.Docotic.Pdf), continued: what is only declared.
' The calls here are reached by nothing the program runs and throw NotImplementedException; the
' XMP string and the paper sizes are plain declarations.

Namespace BitMiracle.Docotic.Pdf

#Region "Canvas"

    Partial Public NotInheritable Class PdfCanvas
        Public Sub DrawString(charCodes As Integer())
            Throw New NotImplementedException()
        End Sub
        Public Sub DrawImage(image As PdfImage, x As Double, y As Double, angle As Double)
            Throw New NotImplementedException()
        End Sub
    End Class

#End Region

#Region "Page objects"

    ' PdfPage.GetObjects gives no images.
    Public NotInheritable Class PdfPaintedImage
        Inherits PdfPageObject
        Friend Sub New()
            MyBase.New(PdfPageObjectType.Image, PdfClipRegion.Empty)
        End Sub
        Public ReadOnly Property Position As PdfPoint
        Public ReadOnly Property TransformationMatrix As PdfMatrix
        Public ReadOnly Property Brush As PdfBrushInfo
        Public ReadOnly Property Image As PdfImage
    End Class

    Partial Public NotInheritable Class PdfTextData
        Public Function GetCharCodes() As Integer()
            Throw New NotImplementedException()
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

