''' <summary>
''' Converts files between formats, one at a time, a folder at a time, or as they arrive in a
''' watched folder.
''' </summary>
Public Class frmConvertFolder
    Inherits Form

    Public Sub New(owner As Form, watchMode As Boolean)
        Throw New NotImplementedException("Convert verbs and the batch/watch folder window")
    End Sub

    Public Shared Function ValidConvertFormat(fmt As String) As Boolean
        Throw New NotImplementedException("Convert verbs and the batch/watch folder window")
    End Function

    Public Shared Function ConvertFile(src As String, dest As String, fmt As String, landscape As Boolean) As Boolean
        Throw New NotImplementedException("Convert verbs and the batch/watch folder window")
    End Function

    Public Shared Function ConvertFolder(owner As Form, srcDir As String, dstDir As String, fmt As String, saveType As Integer, outDir As String) As Integer
        Throw New NotImplementedException("Convert verbs and the batch/watch folder window")
    End Function

    Public Shared Function ConvertFolderRecursive(owner As Form, srcDir As String, dstDir As String, fmt As String, saveType As Integer, outDir As String) As Integer
        Throw New NotImplementedException("Convert verbs and the batch/watch folder window")
    End Function

    Public Function WatchFolder(watch As String, done As String, output As String, fmt As String, run As Boolean, tod As Integer) As Boolean
        Throw New NotImplementedException("Convert verbs and the batch/watch folder window")
    End Function
End Class
