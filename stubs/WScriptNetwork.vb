' Stand-in for the Windows scripting network object (WScript.Network), for CreateObject. There is
' no COM here: Mono's CreateObject looks for a class carrying this ProgId in the calling assembly,
' then in the program's folder, whose WebDriverBiDi.dll crashes Mono's type loader; so
' Win2PDFDesktop.vbproj compiles this file into the program, where the search finds it first.
' Only SetDefaultPrinter is given, making a CUPS queue the default printer.
Imports System.Diagnostics
Imports System.Runtime.InteropServices

<ComVisible(True), ProgId("WScript.Network")>
Public Class WScriptNetwork
    ''' <summary>Makes the named CUPS printer the default: lpadmin -d, else lpoptions -d for this user.</summary>
    Public Sub SetDefaultPrinter(name As String)
        If String.IsNullOrEmpty(name) Then Throw New ArgumentException("No printer name.")
        If Run("lpadmin", name) <> 0 AndAlso Run("lpoptions", name) <> 0 Then
            Throw New COMException("The printer name is not valid: " & name, &H80070709)
        End If
    End Sub

    Private Shared Function Run(tool As String, name As String) As Integer
        Dim info As New ProcessStartInfo(tool, "-d """ & name.Replace("""", "\""") & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
        Try
            Using p = Process.Start(info)
                p.StandardOutput.ReadToEnd()
                p.StandardError.ReadToEnd()
                p.WaitForExit()
                Return p.ExitCode
            End Using
        Catch ex As ComponentModel.Win32Exception
            Return -1
        End Try
    End Function
End Class
