Option Strict On
''' <summary>
''' Sends a file to a printer as it is.
''' </summary>
Public Class RawPrinterHelper
    ''' <summary>
    ''' Queues the file's bytes on the printer as one job named docname (the file name when none
    ''' is given), through CUPS: lp -d printer -t docname file; the queue reads the file's type
    ''' itself. False when the printer or the file does not exist or lp fails.
    ''' </summary>
    Public Shared Function SendFileToPrinter(printer As String, file As String, docname As String) As Boolean
        If String.IsNullOrEmpty(printer) OrElse Not IO.File.Exists(file) Then Return False
        Dim args As New List(Of String) From {"-d", printer}
        If Not String.IsNullOrEmpty(docname) Then args.AddRange({"-t", docname})
        args.AddRange({"--", IO.Path.GetFullPath(file)})
        Dim info As New ProcessStartInfo("lp", String.Join(" ", args.Select(AddressOf Quote))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .CreateNoWindow = True}
        Try
            Using p = Process.Start(info)
                Dim errors = p.StandardError.ReadToEndAsync()
                Console.WriteLine(p.StandardOutput.ReadToEnd().Trim())
                p.WaitForExit()
                If p.ExitCode <> 0 Then Console.WriteLine(errors.Result.Trim())
                Return p.ExitCode = 0
            End Using
        Catch ex As ComponentModel.Win32Exception
            ' No lp: there is no print system to send to.
            Console.WriteLine(ex.Message)
            Return False
        End Try
    End Function

    ' One argument as Mono's Process splits them: in double quotes, with \ and " escaped.
    Private Shared Function Quote(arg As String) As String
        Return """" & arg.Replace("\", "\\").Replace("""", "\""") & """"
    End Function
End Class
