''' <summary>
''' Tells how many files were renamed; Cancel undoes the renaming.
''' </summary>
Public Class AutoRenameConfirmation
    Inherits Form

    Public _message As String

    Public Sub New()
        Throw New NotImplementedException("Settings export/import, auto-naming and licence removal")
    End Sub
End Class
