''' <summary>
''' Asks where to save the changed activefile; Abort shows the preview again.
''' </summary>
Public Class SaveChanges
    Inherits Form

    Public Sub New()
        Throw New NotImplementedException("Preview window, its dialogs, and opening files")
    End Sub
End Class
