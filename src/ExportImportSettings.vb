''' <summary>
''' Writes all the program's settings to a .win2pdfsettings file, and reads them back.
''' </summary>
Public Class ExportImportSettings
    Public Shared Function ExportSettings(file As String) As Boolean
        Throw New NotImplementedException("Settings export/import, auto-naming and licence removal")
    End Function

    Public Shared Function ImportSettings(file As String) As Boolean
        Throw New NotImplementedException("Settings export/import, auto-naming and licence removal")
    End Function
End Class
