Imports System.IO

''' <summary>
''' Removes the program's licence.
''' </summary>
''' <remarks>
''' The licence is kept by the license helper, the printer driver's win2pdf.exe, which
''' CenterWindow also asks. The helper is run with -quiet -removelicense and the outcome is
''' written to the console. Nothing here records a licence, so a later licence check still asks
''' the helper.
''' </remarks>
Public Class RemoveLicense
    Public Const REMOVE_LICENSE_SWITCH As String = " -quiet -removelicense"

    Public Shared Sub Remove()
        Dim helper As String = DesktopModule.GetWin2PDFPath()
        ' GetWin2PDFPath gives the bare name when the helper is in neither folder.
        If Not File.Exists(helper) Then
            Console.WriteLine("The license was not removed: the license helper win2pdf.exe was not found.")
            WriteToEventLog("remove license: win2pdf.exe not found", EventLogEntryType.Error, WIN2PDF_DESKTOP_VERSION, "Application")
            Return
        End If

        ' MyShell gives -1 when the helper could not be started.
        Dim exitCode As Integer = CInt(MyShell(helper & REMOVE_LICENSE_SWITCH, True))
        If exitCode = 0 Then
            Console.WriteLine("The license was removed.")
        ElseIf exitCode < 0 Then
            Console.WriteLine("The license was not removed: the license helper could not be started.")
        Else
            Console.WriteLine("The license was not removed: the license helper returned " & exitCode & ".")
        End If
    End Sub
End Class
