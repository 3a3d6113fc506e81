' Stand-in for win2pdfc.exe, the XPS-to-PDF converter that the Win2PDF printer driver installs
' (a host program, not part of this project's sources). Win2PDF Desktop runs it as
'     win2pdfc.exe "in.xps" "out.pdf" [1 "" "" "" "" 1 1]
' where the optional trailing arguments ask for PDF/A output. This stand-in hands the conversion
' on to Debian's xpstopdf (package libgxps-utils). The PDF/A arguments are accepted and ignored:
' xpstopdf writes ordinary PDF only. The exit code is xpstopdf's (2 for a usage error).
Imports System.Diagnostics
Imports System.IO

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: win2pdfc.exe in.xps out.pdf [PDF/A arguments, ignored]")
            Return 2
        End If
        Dim xps As String = ToLocalPath(args(0))
        Dim pdf As String = ToLocalPath(args(1))
        Dim psi As New ProcessStartInfo("xpstopdf", Quote(xps) & " " & Quote(pdf)) With {
            .UseShellExecute = False,
            .CreateNoWindow = True
        }
        Try
            Using p As Process = Process.Start(psi)
                p.WaitForExit()
                If p.ExitCode <> 0 Then
                    Console.Error.WriteLine("win2pdfc: xpstopdf failed with exit code " & p.ExitCode)
                End If
                Return p.ExitCode
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("win2pdfc: could not run xpstopdf (package libgxps-utils): " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>Windows-style paths from the caller become paths xpstopdf can open.</summary>
    Private Function ToLocalPath(p As String) As String
        If Path.DirectorySeparatorChar = "/"c Then p = p.Replace("\"c, "/"c)
        Return p
    End Function

    Private Function Quote(s As String) As String
        Return """" & s.Replace("\", "\\").Replace("""", "\""") & """"
    End Function
End Module
