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

    ''' <summary>
    ''' Replaces each non-empty search word with the text GetSearchField finds for it; a direction
    ''' of 1 takes the line below the word.
    ''' </summary>
    Public Shared Sub GetSearchFields(pdf As PdfDocument, ByRef search1 As String, ByRef search2 As String, ByRef search3 As String,
                                      dir1 As Integer, dir2 As Integer, dir3 As Integer, len1 As Integer, len2 As Integer, len3 As Integer)
        If search1 <> "" Then search1 = GetSearchField(pdf, search1, len1, False, dir1 = 1)
        If search2 <> "" Then search2 = GetSearchField(pdf, search2, len2, False, dir2 = 1)
        If search3 <> "" Then search3 = GetSearchField(pdf, search3, len3, False, dir3 = 1)
    End Sub

    ''' <summary>
    ''' The text that follows word on the line where it is found, or with below the line under it,
    ''' cut to len characters when len > 0. The first match counts; with multiple, every match,
    ''' joined by spaces. "" when the word is not found.
    ''' </summary>
    Public Shared Function GetSearchField(pdf As PdfDocument, word As String, len As Integer, multiple As Boolean, below As Boolean) As String
        Dim found As New List(Of String)
        If word = "" Then Return ""
        For Each page As PdfPage In pdf.Pages
            Dim lines = page.GetTextWithFormatting().Split({vbCrLf, vbLf}, StringSplitOptions.None)
            For i = 0 To lines.Length - 1
                Dim at = lines(i).IndexOf(word, StringComparison.Ordinal)
                If at < 0 Then Continue For
                Dim value = If(below, If(i + 1 < lines.Length, lines(i + 1), ""), lines(i).Substring(at + word.Length)).Trim()
                If len > 0 AndAlso value.Length > len Then value = value.Substring(0, len)
                If value.Length > 0 Then
                    If Not multiple Then Return value
                    found.Add(value)
                End If
            Next
        Next
        Return String.Join(" ", found)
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
