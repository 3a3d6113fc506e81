Imports BitMiracle.Docotic.Pdf
Imports Microsoft.Win32

''' <summary>
''' Sets how PDFs are named automatically (the REGSTR_AUTO_NAME_* settings), and finds the text
''' that the names are built from.
''' </summary>
Public Class AutoNameConfig
    Inherits Form

    Public Sub New()
        Throw New NotImplementedException("Settings export/import, auto-naming and licence removal")
    End Sub

    Public Shared Function validFilename(s As String) As String
        Throw New NotImplementedException("Settings export/import, auto-naming and licence removal")
    End Function

    Public Shared Sub GetSearchFields(pdf As PdfDocument, ByRef search1 As String, ByRef search2 As String, ByRef search3 As String,
                                      dir1 As Integer, dir2 As Integer, dir3 As Integer, len1 As Integer, len2 As Integer, len3 As Integer)
        Throw New NotImplementedException("Text, search, content fields and bookmarks")
    End Sub

    Public Shared Function GetSearchField(pdf As PdfDocument, word As String, len As Integer, multiple As Boolean, below As Boolean) As String
        Throw New NotImplementedException("Text, search, content fields and bookmarks")
    End Function

    Public Shared Function BuildSampleFileName(template As String, content As String, search1 As String, search2 As String, search3 As String) As String
        Throw New NotImplementedException("Settings export/import, auto-naming and licence removal")
    End Function

    Public Shared Function MyGetValue(section As String, name As String, defaultValue As Object) As Object
        Throw New NotImplementedException("Settings export/import, auto-naming and licence removal")
    End Function

    Public Shared Sub MySetValue(section As String, name As String, value As Object, kind As RegistryValueKind)
        Throw New NotImplementedException("Settings export/import, auto-naming and licence removal")
    End Sub
End Class
