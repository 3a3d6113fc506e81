Namespace Win2PDFDesktop
    ''' <summary>
    ''' Makes a PDF smaller; src may be the same file as dest.
    ''' </summary>
    Public Class CompressAllTechniques
        Public Shared Function DocoticCompressPDF(src As String, quality As Integer, dest As String, jpeg2000 As Boolean) As Boolean
            Throw New NotImplementedException("Encryption, watermarks, signatures and compression")
        End Function
    End Class
End Namespace
