''' <summary>
''' Removes the program's licence.
''' </summary>
Public Class RemoveLicense
    Public Shared Sub Remove()
        Throw New NotImplementedException("Settings export/import, auto-naming and licence removal")
    End Sub
End Class
