''' <summary>
''' Asks for the password of an encrypted PDF.
''' </summary>
Public Class EnterPDFPassword
    Inherits Form

    Public Property Password As String = ""

    Public Sub New(prompt As String)
        Throw New NotImplementedException("Preview window, its dialogs, and opening files")
    End Sub
End Class
