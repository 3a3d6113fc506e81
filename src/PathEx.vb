Imports System.Security

''' <summary>
''' Decides whether a path is fixed to a drive or UNC root. Only the characters are inspected; the
''' file system is never accessed.
''' </summary>
Public Class PathEx
    ' Summary:
    '     Returns a value indicating whether the specified path is fixed to a specific
    '     drive or UNC path.
    '
    ' Parameters:
    '   path:
    '     The path to test.
    '
    ' Returns:
    '     true if path is fully qualified; otherwise, false.
    '
    ' Exceptions:
    '   System.ArgumentNullException:
    '     path is null.
    Public Shared Function IsPathFullyQualified(ByVal path As String) As Boolean
        If path Is Nothing Then
            Throw New ArgumentNullException("path")
        End If

        Return IsPartiallyQualified(path) = False
    End Function
    ''' <summary>
    ''' Returns True for relative paths, including "\foo" and "C:foo". "C:\foo", "\\server\share"
    ''' and "\\?\..." return False.
    ''' </summary>
    Friend Shared Function IsPartiallyQualified(ByVal path As String) As Boolean
        If path.Length < 2 Then
            ' It isn't fixed, it must be relative.  There is no way to specify a fixed
            ' path with one character (or less).
            Return True
        End If

        ' A path that starts with one separator is rooted but has no drive, so it counts as
        ' partial unless a second separator or "?" follows.
        If IsDirectorySeparator(path(0)) Then
            ' There is no valid way to specify a relative path with two initial slashes or
            ' \? as ? isn't valid for drive relative paths and \??\ is equivalent to \\?\
            Return Not ((path(1) = "?"c) OrElse IsDirectorySeparator(path(1)))
        End If

        ' The only way to specify a fixed path that doesn't begin with two slashes
        ' is the drive, colon, slash format- i.e. C:\
        Return Not ((path.Length >= 3) _
            AndAlso (path(1) = System.IO.Path.VolumeSeparatorChar) _
            AndAlso IsDirectorySeparator(path(2)) _
            AndAlso IsValidDriveChar(path(0)))
    End Function
    Friend Shared Function IsDirectorySeparator(ByVal c As Char) As Boolean
        Return ((c = System.IO.Path.DirectorySeparatorChar) OrElse (c = System.IO.Path.AltDirectorySeparatorChar))
    End Function
    ''' <summary>
    ''' Only ASCII letters are accepted as drive letters.
    ''' </summary>
    Friend Shared Function IsValidDriveChar(ByVal value As Char) As Boolean
        Return (((value >= "A"c) AndAlso (value <= "Z"c)) OrElse ((value >= "a"c) AndAlso (value <= "z"c)))
    End Function
End Class
