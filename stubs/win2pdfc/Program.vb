' Stand-in for win2pdfc.exe, the XPS-to-PDF converter that the Win2PDF printer driver installs
' (a host program, not part of this project's sources). Win2PDF Desktop runs it as
'     win2pdfc.exe "in.xps" "out.pdf" [1 "" "" "" "" 1 1]
' where the optional trailing arguments ask for PDF/A output. This stand-in hands the conversion
' on to Debian's xpstopdf (package libgxps-utils); for PDF/A, Ghostscript then rewrites that PDF
' as PDF/A-1b with an sRGB output intent. The exit code is that of the program that failed, or 0
' (2 for a usage error).
Imports System.Diagnostics
Imports System.IO

Module Program
    ' Ghostscript's sRGB profile, the output intent of PDF/A output.
    Private Const Profile As String = "/usr/share/color/icc/ghostscript/srgb.icc"

    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: win2pdfc.exe in.xps out.pdf [PDF/A arguments]")
            Return 2
        End If
        Dim xps As String = ToLocalPath(args(0))
        Dim pdf As String = ToLocalPath(args(1))
        If args.Length = 2 Then Return RunTool("xpstopdf", Quote(xps) & " " & Quote(pdf), "libgxps-utils")
        Dim plain As String = pdf & ".xpstopdf"
        Try
            Dim exitCode As Integer = RunTool("xpstopdf", Quote(xps) & " " & Quote(plain), "libgxps-utils")
            If exitCode <> 0 Then Return exitCode
            Dim intent As String = "[/_objdef {icc} /type /stream /OBJ pdfmark [{icc} <</N 3>> /PUT pdfmark " &
                "[{icc} (" & Profile & ") (r) file /PUT pdfmark [/_objdef {intent} /type /dict /OBJ pdfmark " &
                "[{intent} <</Type /OutputIntent /S /GTS_PDFA1 /DestOutputProfile {icc} /OutputConditionIdentifier (sRGB)>> /PUT pdfmark " &
                "[{Catalog} <</OutputIntents [{intent}]>> /PUT pdfmark"
            Return RunTool("gs", "-q -dBATCH -dNOPAUSE -dPDFA=1 -dPDFACompatibilityPolicy=1 -sColorConversionStrategy=RGB -sDEVICE=pdfwrite " &
                "--permit-file-read=" & Profile & " -o " & Quote(pdf) & " -c " & Quote(intent) & " -f " & Quote(plain), "ghostscript")
        Finally
            File.Delete(plain)
        End Try
    End Function

    ''' <summary>Runs a Debian program of package and returns its exit code (1 when it cannot be run).</summary>
    Private Function RunTool(program As String, arguments As String, package As String) As Integer
        Dim psi As New ProcessStartInfo(program, arguments) With {
            .UseShellExecute = False,
            .CreateNoWindow = True
        }
        Try
            Using p As Process = Process.Start(psi)
                p.WaitForExit()
                If p.ExitCode <> 0 Then
                    Console.Error.WriteLine("win2pdfc: " & program & " failed with exit code " & p.ExitCode)
                End If
                Return p.ExitCode
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("win2pdfc: could not run " & program & " (package " & package & "): " & ex.Message)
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
