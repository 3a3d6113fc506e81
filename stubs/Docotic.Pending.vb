' Stand-in for the outside PDF library (BitMiracle.Docotic.Pdf), continued: the members whose work
' comes with later issues. They are declared so the program compiles; option classes hold their
' values, and the calls that would do the work throw NotImplementedException naming the issue.

Namespace BitMiracle.Docotic.Pdf

    Friend Module PendingIssue
        Public Const Text As String = "Text, search, content fields and bookmarks"
    End Module

#Region "Canvas"

    Partial Public NotInheritable Class PdfCanvas
        Private Shared Function Pending() As Exception
            Return New NotImplementedException(PendingIssue.Text)
        End Function

        Public Sub DrawString(charCodes As Integer())
            Throw Pending()
        End Sub
        Public Sub DrawImage(image As PdfImage, x As Double, y As Double, angle As Double)
            Throw Pending()
        End Sub
    End Class

#End Region

#Region "Page objects"

    ' PdfPage.GetObjects gives no images yet.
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
            Throw New NotImplementedException(PendingIssue.Text)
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

