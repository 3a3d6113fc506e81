Namespace Win2PDFDesktop
    ''' <summary>
    ''' Makes a PDF from an image file, one page per image frame.
    ''' </summary>
    Public Class TiffToPdf
        Public Shared Function convert(image As String, pdf As String, pdfa As Boolean, a As Single, b As Single) As Boolean
            Throw New NotImplementedException("Pages to images and images to PDF")
        End Function
    End Class
End Namespace
