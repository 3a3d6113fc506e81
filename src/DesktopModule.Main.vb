' Parses the command line of the desktop program and dispatches each verb to a PDF edit, a format
' conversion, printing, settings or a dialog, returning an integer that becomes the process exit
' code. When the executable sits in the system directory it does no work itself: it relaunches the
' copy under the spooler driver folder with the same arguments and passes back that copy's output
' and exit code. Otherwise the first argument selects a branch. Most branches check the argument
' count, get a working path from GetWebTempFile, gate the work on CenterWindow and sometimes
' IsWin2PDFProInstalled, and then release the path with DeleteWebTemp. The shared fields
' originalfile and activefile feed a preview loop that repeats while SaveChanges returns Abort,
' and SETLICENSE re-enters Main with its remaining arguments.
Option Compare Text

Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

Partial Public Class DesktopModule
    ''' <summary>
    ''' STAThread puts Main on a single-threaded apartment, which the clipboard access and the
    ''' Windows Forms dialogs used on several paths need. The return value is the exit code: 0
    ''' unless a branch stores a failure code, a page count or the signing result in e.
    ''' </summary>
    <STAThread>
    Public Shared Function Main(ByVal args() As String) As Integer
        ' e stays 0 unless a branch writes to it. Any branch that sets nothing, such as VERSION or
        ' an ImportSettings double-click, therefore reports success.
        Dim e As Integer = 0
        ' Cleared on every entry, including the re-entry made by SETLICENSE. In this method only
        ' the ENCRYPT branch assigns it again.
        _password = ""
        ' Both sides are upper-cased because String.Equals compares ordinally and ignores Option
        ' Compare Text. For example, "C:\WINDOWS\SYSTEM32" matches "C:\Windows\System32" only
        ' after both are upper-cased.
        If Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location.ToUpper()).Equals(Environment.SystemDirectory.ToUpper()) Then
            WriteToEventLog(String.Format("launching from printer driver folder {0}, args {1}", System.Reflection.Assembly.GetExecutingAssembly.Location, If(args.Length > 0, args(0), "")), EventLogEntryType.Information, WIN2PDF_DESKTOP_VERSION, "Application")
            Dim program As String
            ' The spooler driver subfolder depends on the operating system's bitness, not on the
            ' bitness of this process.
            If Environment.Is64BitOperatingSystem Then
                program = Environment.SystemDirectory & "\\spool\\drivers\\x64\\3\\win2pdfd.exe "
            Else
                program = Environment.SystemDirectory & "\\spool\\drivers\\w32x86\3\\win2pdfd.exe "
            End If
            ' Rebuilds one command-line string from the parsed arguments. Each argument gets a
            ' leading space, arguments containing a space are wrapped in quotes, and an empty
            ' argument becomes a pair of quotes. For example, {print, a b.pdf, ""} becomes: print
            ' "a b.pdf" "". An argument with no space is appended bare, and VB concatenation
            ' treats the initial Nothing as an empty string.
            Dim argfile As String = Nothing
            For Each a In args
                If a.Contains(" ") Then
                    argfile = argfile & " """ & a & """"
                ElseIf a.Equals("") Then
                    argfile = argfile & " """""
                Else
                    argfile = argfile & " " & a
                End If
            Next
            Dim ps As New Process
            Dim psi As New ProcessStartInfo(program, argfile)
            ' Redirecting standard output requires UseShellExecute to be False, so the child is
            ' started directly rather than through the shell.
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            ps.StartInfo = psi
            ps.Start()
            Dim s As String
            ' The whole output is read before WaitForExit. Waiting first could stall if the child
            ' filled the redirected pipe and blocked on the write.
            Using pso As StreamReader = ps.StandardOutput
                s = pso.ReadToEnd()
            End Using

            ' The child's text goes to this console, and its exit code becomes this process's exit
            ' code, so callers see the relaunched copy's result unchanged.
            Console.WriteLine(s)
            ps.WaitForExit()
            Return ps.ExitCode
        Else
            ' This Try catches any exception a branch does not handle itself, such as an
            ' InvalidCastException from CInt or CBool on a non-numeric argument. The exception
            ' ends up at the Catch below with e = -1.
            Try
                If (args.Length > 0) Then
                    ' Under Option Compare Text, Select Case matches the verb without regard to
                    ' case, so the ToUpper here does not change which Case runs. The later
                    ' args(0).Equals checks are ordinal and case-sensitive, so they react only to
                    ' one exact spelling of the verb.
                    Select Case args(0).ToUpper
                        Case "SETLICENSE"
                            If (args.Length >= 2) Then
                                ' Only the fixed 23-character key is accepted. On a match
                                ' applicense is set and the remaining arguments are run as a fresh
                                ' command line. With fewer than two arguments nothing happens and
                                ' e stays 0.
                                If args(1).Length = 23 AndAlso args(1).Equals("XXXXX-XXXXX-XXXXX-XXXXX") Then
                                    ' An upper bound of args.Length - 3 gives args.Length - 2
                                    ' elements. For example, SETLICENSE key APPEND a b c (6
                                    ' arguments) yields a 4-element array holding APPEND a b c.
                                    ' With exactly two arguments the array is empty, and the
                                    ' re-entry takes the no-argument clipboard/preview path.
                                    Dim NewArgs(args.Length - 3) As String
                                    Array.Copy(args, 2, NewArgs, 0, args.Length - 2)
                                    applicense = True
                                    ' The recursive call resets _password, but applicense keeps
                                    ' the value set just above. The inner result becomes this
                                    ' call's result.
                                    e = Main(NewArgs)
                                Else
                                    ' A wrong key gives the literal code 5 and no message.
                                    e = 5
                                End If
                            End If
                        Case "MAIL"
                            If (args.Length >= 2) Then
                                HideWindowIfNotCMD()
                                ' Drops the MAIL verb and passes the remaining arguments to
                                ' MailMain, whose return value becomes the exit code. For example,
                                ' MAIL x y gives {x, y}.
                                Dim NewArgs(args.Length - 2) As String
                                Array.Copy(args, 1, NewArgs, 0, args.Length - 1)
                                e = Win2PDF_Desktop.StartupModule.MailMain(NewArgs)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "APPEND"
                            If (args.Length = 4) Then
                                ' Both inputs get working paths from GetWebTempFile, and args(3)
                                ' is the merged output. Exactly four arguments are required.
                                Dim fr1 As String = GetWebTempFile(args(1), False, True)
                                Dim fr2 As String = GetWebTempFile(args(2), False, True)
                                ' The merge runs before any licence check. A failed merge gives
                                ' code 5 and skips the licence step entirely.
                                If Not DocoticMergeDocuments(fr1, fr2, args(3)) Then
                                    e = 5
                                Else
                                    ' Only the exact spelling ApPeNd skips CenterWindow.
                                    ' Otherwise, when CenterWindow returns False, the already
                                    ' written output gets a trailer PDF from the printer driver
                                    ' directory appended and LICENSE_ERROR is shown, while e stays
                                    ' 0.
                                    If Not args(0).Equals("ApPeNd") Then
                                        If Not CenterWindow() Then
                                            ExtractAndAppendTrailerPDF(GetPrinterDriverDirectory(), args(3))
                                            DisplayError(LICENSE_ERROR, False)
                                        End If
                                    End If
                                End If
                                ' Both working paths are released whatever the merge result was.
                                DeleteWebTemp(fr1)
                                DeleteWebTemp(fr2)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "SPLITPAGES", "SPLITPAGESDELETE"
                            ' Four arguments split with the last flag False. Five arguments take
                            ' the flag from args(4) through CBool, which accepts True/False or a
                            ' number; any other text throws and reaches the outer Catch.
                            If args.Length = 4 Then
                                Dim fr As String = GetWebTempFile(args(1), False, False)
                                ' Here the licence is checked before splitting, so an unlicensed
                                ' run writes nothing and returns 5.
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf DocoticSplitPDF(fr, args(2), args(3), False) Then
                                    ' The SPLITPAGESDELETE variant deletes the caller's original
                                    ' args(1), not the working copy, and only after a successful
                                    ' split. A failed split leaves the original in place and
                                    ' returns ERROR_FILE_NOT_FOUND.
                                    If args(0).ToUpper = "SPLITPAGESDELETE" Then
                                        File.Delete(args(1))
                                    End If
                                Else
                                    e = ERROR_FILE_NOT_FOUND
                                End If
                                DeleteWebTemp(fr)
                            ElseIf args.Length = 5 Then
                                Dim fr As String = GetWebTempFile(args(1), False, False)
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf DocoticSplitPDF(fr, args(2), args(3), CBool(args(4))) Then
                                    If args(0).ToUpper = "SPLITPAGESDELETE" Then
                                        File.Delete(args(1))
                                    End If
                                Else
                                    e = ERROR_FILE_NOT_FOUND
                                End If
                                DeleteWebTemp(fr)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "SPLITPAGESAFTERSEARCH", "SPLITPAGESBEFORESEARCH"
                            If (args.Length = 4) Then
                                Dim fr As String = GetWebTempFile(args(1), False, False)
                                ' The verb alone decides whether the split falls after or before
                                ' the page where args(3) is found. Both verbs share the rest of
                                ' this branch.
                                Dim after As Boolean = args(0).ToUpper = "SPLITPAGESAFTERSEARCH"
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not DocoticSplitWithSearch(fr, args(2), args(3), after) Then
                                    ' A failed search-and-split is reported as
                                    ' ERROR_SCOPE_NOT_FOUND rather than an access or file error.
                                    e = ERROR_SCOPE_NOT_FOUND
                                End If
                                DeleteWebTemp(fr)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "DOCINFO"
                            If (args.Length = 4) Then
                                Dim fs = GetWebTempFile(args(1), False, False)
                                ' The exact spelling DoCiNfO runs the same DocoticSetDocumentInfo
                                ' call without the CenterWindow check. Either path passes Nothing
                                ' for the last five values, so only args(2) and args(3) are
                                ' supplied.
                                If Not args(0).Equals("DoCiNfO") Then
                                    If Not CenterWindow() Then
                                        DisplayError(LICENSE_ERROR, False)
                                        e = 5
                                    ElseIf Not DocoticSetDocumentInfo(fs, args(2), args(3), Nothing,
                                                           Nothing, Nothing, Nothing, Nothing) Then
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                Else
                                    If Not DocoticSetDocumentInfo(fs, args(2), args(3), Nothing,
                                                           Nothing, Nothing, Nothing, Nothing) Then
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                End If
                                DeleteWebTemp(fs)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "SCALE"
                            ' SCALE does no work and always returns ERROR_FILE_NOT_FOUND, with no
                            ' message.
                            e = ERROR_FILE_NOT_FOUND
                        Case "EXTRACTPAGES"
                            If args.Length = 5 Then
                                Dim fr As String = GetWebTempFile(args(1), False, False)
                                ' args(2) and args(3) go through CInt, so non-numeric text throws
                                ' to the outer Catch. As with APPEND, the extraction into args(4)
                                ' runs first, and an unlicensed result gets the trailer appended
                                ' with e left at 0.
                                If Not DocoticExtractPages(fr, CInt(args(2)), CInt(args(3)), args(4)) Then
                                    e = ERROR_ACCESS_DENIED
                                ElseIf Not CenterWindow() Then
                                    ExtractAndAppendTrailerPDF(GetPrinterDriverDirectory(), args(4))
                                    DisplayError(LICENSE_ERROR, False)
                                End If
                                DeleteWebTemp(fr)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "DELETEPAGES"
                            If args.Length = 5 Then
                                Dim fr As String = GetWebTempFile(args(1), False, False)
                                ' Same shape as EXTRACTPAGES: delete first, then append the
                                ' trailer to args(4) when CenterWindow returns False.
                                If Not DocoticDeletePages(fr, CInt(args(2)), CInt(args(3)), args(4)) Then
                                    e = ERROR_ACCESS_DENIED
                                ElseIf Not CenterWindow() Then
                                    ExtractAndAppendTrailerPDF(GetPrinterDriverDirectory(), args(4))
                                    DisplayError(LICENSE_ERROR, False)
                                End If
                                DeleteWebTemp(fr)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "ROTATEPAGES"
                            If (args.Length = 5) Then
                                Dim ft = GetWebTempFile(args(1), False, False)
                                ' ROTATEPAGES checks the licence before the rotation, so an
                                ' unlicensed run produces no output and returns 5.
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not DocoticRotatePage(ft, CInt(args(2)), CInt(args(3)), args(4)) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                                DeleteWebTemp(ft)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "EXTRACTTEXT"
                            ' With four arguments the last numeric parameter is -1. With five it
                            ' comes from CInt(args(4)). The exact spelling ExTrAcTtExT skips the
                            ' CenterWindow check in both forms.
                            If (args.Length = 4) Then
                                Dim ft = GetWebTempFile(args(1), False, True)
                                If Not args(0).Equals("ExTrAcTtExT") Then
                                    If Not CenterWindow() Then
                                        DisplayError(LICENSE_ERROR, False)
                                        e = 5
                                    ElseIf Not DocoticExtractText(ft, args(2), CInt(args(3)), -1) Then
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                Else
                                    If Not DocoticExtractText(ft, args(2), CInt(args(3)), -1) Then
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                End If
                                DeleteWebTemp(ft)
                            ElseIf (args.Length = 5) Then
                                Dim ft = GetWebTempFile(args(1), False, True)
                                If Not args(0).Equals("ExTrAcTtExT") Then
                                    If Not CenterWindow() Then
                                        DisplayError(LICENSE_ERROR, False)
                                        e = 5
                                    ElseIf Not DocoticExtractText(ft, args(2), CInt(args(3)), CInt(args(4))) Then
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                Else
                                    If Not DocoticExtractText(ft, args(2), CInt(args(3)), CInt(args(4))) Then
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                End If
                                DeleteWebTemp(ft)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "PRINTPDF", "PRINTPDFACTUALSIZE", "PRINT", "PRINTACTUALSIZE", "PRINTDOC", "PRINTDOCX", "PRINTRTF", "PRINTODT", "PRINTTXT", "PRINTHTML", "PRINTSVG", "PRINTXPS", "PRINTTIFF", "PRINTJPG", "PRINTPNG", "PRINTBMP", "PRINTGIF"
                            ' file starts empty so that the existence test below fails cleanly
                            ' when only the verb is given.
                            Dim file As String = ""
                            Dim psize As PrintSize = PrintSize.FitPage
                            Dim isdoc As Boolean = False
                            If args.Length > 1 Then
                                file = GetWebTempFile(args(1), False, True)
                            End If
                            ' Only the two ACTUALSIZE verbs switch from FitPage to ActualSize.
                            ' Every other print verb, including the image and document ones,
                            ' prints fit-to-page.
                            If args(0).ToUpper = "PRINTPDFACTUALSIZE" OrElse args(0).ToUpper = "PRINTACTUALSIZE" Then
                                psize = PrintSize.ActualSize
                            End If
                            ' The word-processor and text formats are marked as documents so that
                            ' they can be refused when IsWin2PDFProInstalled is False.
                            If args(0).ToUpper = "PRINTDOC" OrElse args(0).ToUpper = "PRINTDOCX" _
                                            OrElse args(0).ToUpper = "PRINTRTF" OrElse args(0).ToUpper = "PRINTODT" _
                                            OrElse args(0).ToUpper = "PRINTTXT" Then
                                isdoc = True
                            End If
                            ' Checks run in a fixed order: Pro requirement, then file existence,
                            ' then argument count. For example, PRINTDOC with a missing file and
                            ' too many arguments reports the Pro error first, if Pro is absent.
                            If isdoc AndAlso Not IsWin2PDFProInstalled() Then
                                DisplayError(String.Format(PRO_REQUIRED_ERROR), False)
                                e = 5
                            ElseIf Not IO.File.Exists(file) Then
                                DisplayError("file not found", False)
                                e = ERROR_FILE_NOT_FOUND
                            ElseIf args.Length = 2 Then
                                ' Only the exact spelling PrInTpDf skips CenterWindow. Every other
                                ' spelling of every print verb is licence-checked.
                                If Not args(0).Equals("PrInTpDf") AndAlso Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not PdfPrintHelper.ShowPrintDialog(file) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            ElseIf args.Length = 3 Then
                                If Not args(0).Equals("PrInTpDf") AndAlso Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not PdfPrintHelper.PrintDirect(file, args(2), -1, -1, Nothing, psize) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            ElseIf args.Length = 4 Then
                                If Not args(0).Equals("PrInTpDf") AndAlso Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not PdfPrintHelper.PrintDirect(file, args(2), -1, -1, args(3), psize) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            ElseIf args.Length = 5 Then
                                If Not args(0).Equals("PrInTpDf") AndAlso Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not PdfPrintHelper.PrintDirect(file, args(2), CInt(args(3)), CInt(args(4)), Nothing, psize) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            ElseIf args.Length = 6 Then
                                If Not args(0).Equals("PrInTpDf") AndAlso Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not PdfPrintHelper.PrintDirect(file, args(2), CInt(args(3)), CInt(args(4)), args(5), psize) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                            ' Runs on every outcome, including the empty path left when no file
                            ' argument was given.
                            DeleteWebTemp(file)
                        Case "PRINTPDFDIRECT", "PRINTXPSDIRECT"
                            Dim fi As String = ""
                            If args.Length > 1 Then
                                ' The third GetWebTempFile flag is True only for PRINTPDFDIRECT,
                                ' so the XPS variant asks for its working copy differently.
                                fi = GetWebTempFile(args(1), False, args(0).ToUpper = "PRINTPDFDIRECT")
                            End If
                            If Not File.Exists(fi) Then
                                DisplayError("file not found", False)
                                e = ERROR_FILE_NOT_FOUND
                            ElseIf args.Length = 3 Then
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not RawPrinterHelper.SendFileToPrinter(args(2), fi, Nothing) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            ElseIf args.Length = 4 Then
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not RawPrinterHelper.SendFileToPrinter(args(2), fi, args(3)) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            ElseIf args.Length = 5 Then
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                Else
                                    ' With five or six arguments a second working path receives
                                    ' pages args(3) to args(4). That extract, not the whole file,
                                    ' is sent to the printer, and it is released right after the
                                    ' send.
                                    Dim tfile = GetWebTempFile(args(1), True, False)
                                    If DocoticExtractPages(fi, CInt(args(3)), CInt(args(4)), tfile) Then
                                        If Not RawPrinterHelper.SendFileToPrinter(args(2), tfile, Nothing) Then
                                            e = ERROR_ACCESS_DENIED
                                        End If
                                    Else
                                        ' A failed page extraction is reported as an invalid range
                                        ' and returns ERROR_ACCESS_DENIED without sending
                                        ' anything.
                                        DisplayError("Invalid page range", False)
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                    DeleteWebTemp(tfile)
                                End If
                            ElseIf args.Length = 6 Then
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                Else
                                    Dim tfile = GetWebTempFile(args(1), True, False)
                                    If DocoticExtractPages(fi, CInt(args(3)), CInt(args(4)), tfile) Then
                                        If Not RawPrinterHelper.SendFileToPrinter(args(2), tfile, args(5)) Then
                                            e = ERROR_ACCESS_DENIED
                                        End If
                                    Else
                                        DisplayError("Invalid page range", False)
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                    DeleteWebTemp(tfile)
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                            DeleteWebTemp(fi)
                        Case "PREVIEWPDF"
                            If args.Length = 1 OrElse args.Length = 2 Then
                                ' With no file the preview starts empty. With a file, originalfile
                                ' keeps the caller's path and activefile holds the working copy
                                ' that the preview and SaveChanges act on.
                                If args.Length = 1 Then
                                    originalfile = ""
                                    activefile = ""
                                Else
                                    originalfile = args(1)
                                    activefile = GetWebTempFile(args(1), True, True)
                                End If
                                ' The preview reopens each time SaveChanges returns Abort. A
                                ' failed preview in any pass sets ERROR_ACCESS_DENIED, and later
                                ' passes never clear it.
                                Do
                                    If Not PdfPrintHelper.ShowPrintPreview() Then
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                Loop While SaveChanges(originalfile, activefile) = DialogResult.Abort
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "COMPRESS"
                            If args.Length = 4 Then
                                Dim fc As String = GetWebTempFile(args(1), False, False)
                                ' The value 50 is overwritten by TryParse. On success it holds the
                                ' parsed value, so "75" gives quality 75; on failure the branch
                                ' reports a usage error instead.
                                Dim quality As Integer = 50
                                If Not Integer.TryParse(args(2), quality) Then
                                    e = ERROR_INVALID_PARAMETER
                                    DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                    DisplayUsage()
                                ElseIf Not Win2PDFDesktop.CompressAllTechniques.DocoticCompressPDF(fc, quality, args(3), False) Then
                                    e = ERROR_ACCESS_DENIED
                                ElseIf Not args(0).Equals("CoMpReSs") Then
                                    If Not CenterWindow() Then
                                        ExtractAndAppendTrailerPDF(GetPrinterDriverDirectory(), args(3))
                                        DisplayError(LICENSE_ERROR, False)
                                    End If
                                End If
                                DeleteWebTemp(fc)
                            ElseIf args.Length = 5 Then
                                Dim fc As String = GetWebTempFile(args(1), False, False)
                                Dim quality As Integer = 50
                                If Not Integer.TryParse(args(2), quality) Then
                                    e = ERROR_INVALID_PARAMETER
                                    DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                    DisplayUsage()
                                ElseIf Not Win2PDFDesktop.CompressAllTechniques.DocoticCompressPDF(fc, quality, args(3), CBool(args(4))) Then
                                    e = ERROR_ACCESS_DENIED
                                ElseIf Not args(0).Equals("CoMpReSs") Then
                                    If Not CenterWindow() Then
                                        ExtractAndAppendTrailerPDF(GetPrinterDriverDirectory(), args(3))
                                        DisplayError(LICENSE_ERROR, False)
                                    End If
                                End If
                                DeleteWebTemp(fc)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "IMAGEPDF", "IMAGEPDFA"
                            If args.Length = 4 Then
                                ' IMAGEPDFA differs from IMAGEPDF only by the pdfa flag.
                                Dim pdfa As Boolean = args(0).ToUpper = "IMAGEPDFA"
                                Dim fc As String = GetWebTempFile(args(1), False, True)
                                If Not PDF2Image.ImagePDF(fc, args(2), args(3), pdfa) Then
                                    e = ERROR_ACCESS_DENIED
                                ElseIf Not args(0).Equals("ImAgEpDf") Then
                                    If Not CenterWindow() Then
                                        ' The trailer is appended to args(2), the second argument
                                        ' passed to ImagePDF, and only when the spelling is not
                                        ' exactly ImAgEpDf and CenterWindow returns False.
                                        ExtractAndAppendTrailerPDF(GetPrinterDriverDirectory(), args(2))
                                        DisplayError(LICENSE_ERROR, False)
                                    End If
                                End If
                                DeleteWebTemp(fc)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "CONVERT", "CONVERTWAIT", "CONVERTWITHPRINT"
                            If (args.Length = 2) OrElse (args.Length = 3) Then
                                ' Conversion runs only when CenterWindow returns True. Otherwise
                                ' the branch shows LICENSE_ERROR and returns 5 without touching
                                ' the input.
                                If CenterWindow() Then
                                    Dim fc As String = args(1)
                                    ' By default the output sits beside the input with a .pdf
                                    ' extension. For example, C:\docs\report.docx gives
                                    ' C:\docs\report.pdf.
                                    Dim pdf As String = System.IO.Path.ChangeExtension(fc, ".pdf")
                                    If args.Length = 3 Then
                                        pdf = args(2)
                                        ' A relative output name is joined to the current
                                        ' directory. For example, out.pdf run from C:\work becomes
                                        ' C:\work\out.pdf. The input path fc is passed on as
                                        ' given.
                                        If Not Win2PDF_Desktop.PathEx.IsPathFullyQualified(pdf) Then
                                            pdf = System.IO.Directory.GetCurrentDirectory() & System.IO.Path.DirectorySeparatorChar & pdf
                                        End If
                                    End If
                                    Dim wait As Boolean = args(0).ToUpper = "CONVERTWAIT"
                                    ' CONVERTWITHPRINT goes through ShellPrintFileNameToWin2PDF
                                    ' with True. The other two verbs use PrintFileNameToWin2PDF,
                                    ' and only CONVERTWAIT passes wait = True. A failure in either
                                    ' path returns -1.
                                    If args(0).ToUpper = "CONVERTWITHPRINT" Then
                                        If Not ShellPrintFileNameToWin2PDF(fc, pdf, True) Then
                                            e = -1
                                        End If
                                    Else
                                        If Not PrintFileNameToWin2PDF(fc, pdf, wait) Then
                                            e = -1
                                        End If
                                    End If
                                Else
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "PDF2JPG", "PDF2JPEG", "PDF2JPEGGRAY", "PDF2JPGGRAY", "PDF2TIFF", "PDF2TIFFMONO", "PDF2TIFFGRAY",
                             "PDF2PNG", "PDF2PNGGRAY", "PDF2PNGTRANSPARENT", "PDF2PNGGRAYTRANSPARENT", "PDF2TIFFTRANSPARENT",
                             "PDF2TIFFMONOTRANSPARENT", "PDF2TIFFGRAYTRANSPARENT"

                            ' Four to seven arguments are accepted. An odd count (5 or 7) carries
                            ' a page range in args(3) and args(4). Six or seven arguments end with
                            ' the X and Y resolution, which otherwise defaults to 300 by 300.
                            If (args.Length = 4) OrElse (args.Length = 5) OrElse (args.Length = 6) OrElse (args.Length = 7) Then
                                Dim XRes As Integer = 300
                                Dim YRes As Integer = 300
                                Dim bypassLicense As Boolean = False
                                Dim pdfReadyForConversion As String

                                Dim pdfname As String = GetWebTempFile(args(1), False, True)

                                ' The page range is copied into a new file named pdfname plus
                                ' PDFTEMP_EXTENSION. The result of DocoticExtractPages is not
                                ' checked, so a bad range shows up only when the conversion fails.
                                If args.Length = 5 OrElse args.Length = 7 Then
                                    pdfReadyForConversion = pdfname & PDFTEMP_EXTENSION
                                    DocoticExtractPages(pdfname, CInt(args(3)), CInt(args(4)), pdfReadyForConversion)
                                    ' Assigning 0 stores the string "0" in args(3). The conversion
                                    ' call below then reads CInt(args(3)) as 0 whenever a range
                                    ' was extracted. Example: PDF2PNG in.pdf out.png 2 5 150 150
                                    ' extracts pages 2 to 5, passes 0, and renders at 150 by 150.
                                    args(3) = 0
                                    If args.Length = 7 Then
                                        XRes = CInt(args(5))
                                        YRes = CInt(args(6))
                                    End If
                                Else
                                    If args.Length = 6 Then
                                        XRes = CInt(args(4))
                                        YRes = CInt(args(5))
                                    End If
                                    pdfReadyForConversion = pdfname
                                End If

                                Dim imageFormat As PDF2Image.ImageFormat
                                Select Case args(0).ToUpper
                                    Case "PDF2JPG", "PDF2JPEG"
                                        ' Each format has one exact spelling that skips
                                        ' CenterWindow. PDF2JPEG and PDF2JPEGGRAY can never equal
                                        ' those spellings, so they are always licence-checked.
                                        bypassLicense = args(0).Equals("PdF2JpG")
                                        imageFormat = PDF2Image.ImageFormat.JPEG
                                    Case "PDF2JPGGRAY", "PDF2JPEGGRAY"
                                        bypassLicense = args(0).Equals("PdF2JpGgRaY")
                                        imageFormat = PDF2Image.ImageFormat.JPEGGray
                                    Case "PDF2TIFF"
                                        bypassLicense = args(0).Equals("PdF2TiFf")
                                        imageFormat = PDF2Image.ImageFormat.TIFF
                                    Case "PDF2TIFFMONO"
                                        bypassLicense = args(0).Equals("PdF2TiFfMoNo")
                                        imageFormat = PDF2Image.ImageFormat.TIFFMono
                                    Case "PDF2TIFFGRAY"
                                        bypassLicense = args(0).Equals("PdF2TiFfGrAy")
                                        imageFormat = PDF2Image.ImageFormat.TIFFGray
                                    Case "PDF2PNG"
                                        bypassLicense = args(0).Equals("PdF2PnG")
                                        imageFormat = PDF2Image.ImageFormat.PNG
                                    Case "PDF2PNGGRAY"
                                        bypassLicense = args(0).Equals("PdF2PnGgRaY")
                                        imageFormat = PDF2Image.ImageFormat.PNGGray
                                    Case "PDF2PNGTRANSPARENT"
                                        bypassLicense = args(0).Equals("PdF2PnGtRaNsPaReNt")
                                        imageFormat = PDF2Image.ImageFormat.PNGTransparent
                                    Case "PDF2PNGGRAYTRANSPARENT"
                                        bypassLicense = args(0).Equals("PdF2PnGgRaYtRaNsPaReNt")
                                        imageFormat = PDF2Image.ImageFormat.PNGGrayTransparent
                                    Case "PDF2TIFFTRANSPARENT"
                                        bypassLicense = args(0).Equals("PdF2TiFfTrAnSpArEnT")
                                        imageFormat = PDF2Image.ImageFormat.TIFFTransparent
                                    Case "PDF2TIFFMONOTRANSPARENT"
                                        bypassLicense = args(0).Equals("PdF2TiFfMoNoTrAnSpArEnT")
                                        imageFormat = PDF2Image.ImageFormat.TIFFMonoTransparent
                                    Case "PDF2TIFFGRAYTRANSPARENT"
                                        bypassLicense = args(0).Equals("PdF2TiFfGrAyTrAnSpArEnT")
                                        imageFormat = PDF2Image.ImageFormat.TIFFGrayTransparent
                                End Select

                                If Not bypassLicense AndAlso Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not PDF2Image.DocoticPDFToImage(pdfReadyForConversion, args(2), CInt(args(3)), imageFormat, XRes, YRes) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                                ' The extension test ensures only the range file made above is
                                ' deleted, whatever the outcome. When no range was given,
                                ' pdfReadyForConversion is pdfname itself.
                                If pdfReadyForConversion.EndsWith(PDFTEMP_EXTENSION) AndAlso File.Exists(pdfReadyForConversion) Then
                                    File.Delete(pdfReadyForConversion)
                                End If
                                DeleteWebTemp(pdfname)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "TIFF2PDF", "JPG2PDF", "PNG2PDF", "BMP2PDF", "GIF2PDF", "IMAGE2PDF", "TIFF2PDFA", "JPG2PDFA", "PNG2PDFA", "BMP2PDFA", "GIF2PDFA", "IMAGE2PDFA"
                            ' The licence is checked before the argument count here, so an
                            ' unlicensed run gets LICENSE_ERROR even when the argument count is
                            ' wrong.
                            If Not CenterWindow() Then
                                DisplayError(LICENSE_ERROR, False)
                                e = 5
                            ElseIf (args.Length = 3) OrElse (args.Length = 5) Then
                                Dim pdfa As Boolean = False
                                Dim xres As Integer = 0
                                Dim yres As Integer = 0
                                ' Any verb whose upper-cased name contains PDFA requests PDF/A.
                                ' String.Contains is ordinal, which is why ToUpper is applied
                                ' first.
                                If args(0).ToUpper.Contains("PDFA") Then
                                    pdfa = True
                                End If
                                ' Resolution stays 0 by 0 unless five arguments supply args(3) and
                                ' args(4).
                                If args.Length = 5 Then
                                    xres = CInt(args(3))
                                    yres = CInt(args(4))
                                End If
                                Dim fr As String = GetWebTempFile(args(1), False, False)
                                If Win2PDFDesktop.TiffToPdf.convert(fr, args(2), pdfa, xres, yres) Then
                                    ' Only plain JPG2PDF recompresses its output in place at
                                    ' quality 50. The PDF/A variant and the other image formats
                                    ' keep the converter's output as written.
                                    If args(0).ToUpper = "JPG2PDF" Then
                                        If Not Win2PDFDesktop.CompressAllTechniques.DocoticCompressPDF(args(2), 50, args(2), True) Then
                                            e = ERROR_ACCESS_DENIED
                                            DisplayError("Error compressing PDF", False)
                                        End If
                                    End If
                                Else
                                    e = ERROR_ACCESS_DENIED
                                End If
                                DeleteWebTemp(fr)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "XPS2PDF", "XPS2PDFA"
                            If (args.Length = 3) Then
                                Dim pdfa As Boolean = False
                                If args(0).ToUpper = "XPS2PDFA" Then
                                    pdfa = True
                                End If
                                Dim fr As String = GetWebTempFile(args(1), False, False)
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not XPS2PDF(fr, args(2), pdfa) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                                DeleteWebTemp(fr)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "PDF2PDFA"
                            If (args.Length = 3) Then
                                Dim fr As String = GetWebTempFile(args(1), False, False)
                                ' The Pro check comes before the licence check, so a machine
                                ' without Pro sees PRO_REQUIRED_ERROR even if CenterWindow would
                                ' also fail.
                                If Not IsWin2PDFProInstalled() Then
                                    DisplayError(String.Format(PRO_REQUIRED_ERROR), False)
                                    e = 5
                                ElseIf Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not PDF2PDFA(fr, args(2)) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                                DeleteWebTemp(fr)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "DOCX2PDF", "DOC2PDF", "RTF2PDF", "TXT2PDF", "TEXT2PDF", "ODT2PDF"
                            If (args.Length = 3 OrElse (args.Length = 4)) Then
                                Dim docx As String = GetWebTempFile(args(1), False, False)
                                Dim landscape As Boolean = False
                                ' landscape is matched with ordinal String.Equals, so only the
                                ' exact lower-case word turns it on. Any other fourth argument is
                                ' ignored.
                                If args.Length = 4 AndAlso args(3).Equals("landscape") Then
                                    landscape = True
                                End If
                                If Not IsWin2PDFProInstalled() Then
                                    DisplayError(String.Format(PRO_REQUIRED_ERROR), False)
                                    e = 5
                                ElseIf Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not GemboxDOCX2PDF.GemboxDOCX2PDF.Convert(docx, args(2), "pdf", landscape) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                                DeleteWebTemp(docx)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "FIXEDTXT2PDF", "FORMATTEDTXT2PDF", "FIXEDTEXT2PDF", "FORMATTEDTEXT2PDF"
                            ' Allowed counts are 3, 4, 5 and 9; counts 6 to 8 are rejected.
                            ' args(3) is an upper-cased font name and args(4) a point size. The
                            ' four margins come only from a nine-argument call and otherwise stay
                            ' -1, with pt left at 0 when absent.
                            If (args.Length = 3) OrElse (args.Length = 4) OrElse (args.Length = 5) OrElse (args.Length = 9) Then
                                Dim txt As String = GetWebTempFile(args(1), False, False)
                                Dim font As String = Nothing
                                Dim pt As Integer = 0
                                Dim left As Integer = -1
                                Dim top As Integer = -1
                                Dim right As Integer = -1
                                Dim bottom As Integer = -1
                                If args.Length >= 4 Then
                                    font = args(3).ToUpper
                                End If
                                If args.Length >= 5 Then
                                    pt = CInt(args(4))
                                End If
                                If args.Length = 9 Then
                                    left = CInt(args(5))
                                    top = CInt(args(6))
                                    right = CInt(args(7))
                                    bottom = CInt(args(8))
                                End If
                                ' All four verbs reach the same convert call with the same
                                ' arguments; nothing in this branch tells the fixed and formatted
                                ' variants apart.
                                Dim c As New txt2pdf
                                If Not IsWin2PDFProInstalled() Then
                                    DisplayError(String.Format(PRO_REQUIRED_ERROR), False)
                                    e = 5
                                ElseIf Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not c.convert(txt, args(2), font, pt, left, top, right, bottom) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                                DeleteWebTemp(txt)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "PDF2DOCX", "PDF2DOC", "PDF2RTF", "PDF2ODT", "PDF2TXT"
                            If (args.Length = 3) Then
                                Dim pdf As String = GetWebTempFile(args(1), False, False)
                                If Not IsWin2PDFProInstalled() Then
                                    DisplayError(String.Format(PRO_REQUIRED_ERROR), False)
                                    e = 5
                                ElseIf Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not GemboxPDF2DOCX.GemboxPDF2DOCX.Convert(pdf, args(2), "") Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                                DeleteWebTemp(pdf)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "WEB2PDF"
                            ' The licence is checked whatever the argument count. Refusal also
                            ' opens the licence window. When licensed, only the bare verb starts
                            ' Web2PDF; extra arguments do nothing and return 0.
                            If Not CenterWindow() Then
                                DisplayError(LICENSE_ERROR, False)
                                DisplayLicenseWindow()
                                e = 5
                            Else
                                If (args.Length = 1) Then
                                    HideWindowIfNotCMD()
                                    Web2PDF()
                                End If
                            End If

                        Case "HTML2PDF", "SVG2PDF"
                            ' Input paths go straight to PrintHTMLPage without GetWebTempFile.
                            ' Because each ElseIf tests args.Length before AndAlso, only the call
                            ' for the actual count runs. Three arguments use paper letter with
                            ' zero sizes, four take the paper from args(3), five add one number,
                            ' nine add five, and eleven also pass args(9) and args(10).
                            If (args.Length = 3) OrElse (args.Length = 4) OrElse (args.Length = 5) OrElse (args.Length = 9) OrElse (args.Length = 11) Then

                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf args.Length = 11 AndAlso Not PrintHTMLPage(args(1), args(2), False, args(3),
                                    CInt(args(4)), CInt(args(5)), CInt(args(6)),
                                    CInt(args(7)), CInt(args(8)), args(9), args(10)) Then
                                    e = ERROR_ACCESS_DENIED
                                ElseIf args.Length = 9 AndAlso Not PrintHTMLPage(args(1), args(2), False, args(3),
                                    CInt(args(4)), CInt(args(5)), CInt(args(6)),
                                    CInt(args(7)), CInt(args(8)), Nothing, Nothing) Then
                                    e = ERROR_ACCESS_DENIED
                                ElseIf args.Length = 5 AndAlso Not PrintHTMLPage(args(1), args(2), False, args(3),
                                    CInt(args(4)), 0, 0,
                                    0, 0, Nothing, Nothing) Then
                                    e = ERROR_ACCESS_DENIED
                                ElseIf args.Length = 4 AndAlso Not PrintHTMLPage(args(1), args(2), False, args(3),
                                    0, 0, 0,
                                    0, 0, Nothing, Nothing) Then
                                    e = ERROR_ACCESS_DENIED
                                ElseIf args.Length = 3 AndAlso Not PrintHTMLPage(args(1), args(2), False, "letter",
                                    0, 0, 0,
                                    0, 0, Nothing, Nothing) Then
                                    e = ERROR_ACCESS_DENIED
                                End If

                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "ENCRYPT"

                            If args.Length = 7 Then
                                ' The password in args(5) is stored in the shared _password field
                                ' before the licence checks, so it is set even when the branch is
                                ' refused.
                                _password = args(5)
                                Dim fe As String = GetWebTempFile(args(1), False, False)
                                ' Not binds tighter than AndAlso, which binds tighter than OrElse.
                                ' The test is therefore (not EnCrYpT and CenterWindow False) or
                                ' Pro missing. The exact spelling EnCrYpT skips only the
                                ' CenterWindow check, and Pro is required in every case.
                                If Not args(0).Equals("EnCrYpT") AndAlso Not CenterWindow() OrElse
                                    Not IsWin2PDFProInstalled() Then
                                    DisplayError(String.Format("win2pdf desktop encrypt error, Win2PDF Pro not installed or licensed"), False)
                                    e = 5
                                ElseIf Not DocoticSecurePDF(fe, args(2), args(3), args(4), args(5), args(6)) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                                DeleteWebTemp(fe)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "WATERMARK"
                            If args.Length = 7 OrElse args.Length = 9 Then
                                ' Both the target and the second input get working paths. Seven
                                ' arguments pass empty strings for the last two values; nine take
                                ' them from args(7) and args(8).
                                Dim fw As String = GetWebTempFile(args(1), False, True)
                                Dim fwi As String = GetWebTempFile(args(2), False, True)
                                ' Same precedence as ENCRYPT: the exact spelling WaTeRmArK skips
                                ' CenterWindow, but a missing Pro install still refuses with
                                ' LICENSE_ERROR.
                                If Not args(0).Equals("WaTeRmArK") AndAlso Not CenterWindow() OrElse
                                    Not IsWin2PDFProInstalled() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf args.Length = 7 AndAlso Not DocoticWatermarkPDF(fw, fwi,
                                       args(3), args(4),
                                       CInt(args(5)), CInt(args(6)), "", "") Then
                                    e = ERROR_ACCESS_DENIED
                                ElseIf args.Length = 9 AndAlso Not DocoticWatermarkPDF(fw, fwi,
                                       args(3), args(4),
                                       CInt(args(5)), CInt(args(6)), args(7), args(8)) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                                DeleteWebTemp(fw)
                                DeleteWebTemp(fwi)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "MAKESEARCHABLE"
                            Dim file As String = ""
                            ' file is fetched whenever a path was given, but the two-argument form
                            ' below passes args(1) as both input and output instead of the working
                            ' copy.
                            If args.Length > 1 Then
                                file = GetWebTempFile(args(1), False, False)
                            End If
                            If args.Length = 2 Then
                                If Not args(0).Equals("MaKeSeArChAbLe") AndAlso Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not OcrAndMakeSearchable.OCRMain(args(1), args(1), MyGetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, REGSTR_OCR_LANGUAGE, "eng", RegistryValueOptions.None)) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            ElseIf args.Length = 3 Then
                                If Not args(0).Equals("MaKeSeArChAbLe") AndAlso Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not OcrAndMakeSearchable.OCRMain(file, args(2), MyGetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, REGSTR_OCR_LANGUAGE, "eng", RegistryValueOptions.None)) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            ElseIf args.Length = 4 Then
                                If Not args(0).Equals("MaKeSeArChAbLe") AndAlso Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                ElseIf Not OcrAndMakeSearchable.OCRMain(file, args(2), args(3)) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                            ' The length guard skips DeleteWebTemp when no file argument was given
                            ' and file is still empty.
                            If file.Length > 0 Then
                                DeleteWebTemp(file)
                            End If

                        Case "SETCONTENTFIELD", "GETCONTENTFIELD"
                            If (args.Length = 4) Then
                                ' Both verb names call SetContentField with the same three
                                ' arguments. Neither is licence-checked, and neither uses a
                                ' working copy.
                                If Not SetContentField(args(1), args(2), args(3)) Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "GETCONTENTSEARCH", "GETCONTENTSEARCHES", "GETCONTENTSEARCHBELOW"
                            If (args.Length = 4) OrElse (args.Length = 5) Then
                                ' GETCONTENTSEARCHES turns on multiple results and
                                ' GETCONTENTSEARCHBELOW turns on the below-line mode.
                                ' GETCONTENTSEARCH leaves both off.
                                Dim usemultiple As Boolean = args(0).ToUpper = "GETCONTENTSEARCHES"
                                Dim belowline As Boolean = args(0).ToUpper = "GETCONTENTSEARCHBELOW"
                                Dim tf As String = GetWebTempFile(args(1), False, False)
                                If args.Length = 4 Then
                                    ' Without a fifth argument the numeric value passed is 0.
                                    If Not GetContentSearchField(tf, args(2), args(3), 0, usemultiple, belowline) Then
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                Else
                                    If Not GetContentSearchField(tf, args(2), args(3), CInt(args(4)), usemultiple, belowline) Then
                                        e = ERROR_ACCESS_DENIED
                                    End If
                                End If
                                DeleteWebTemp(tf)
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "VERSION", "VER"
                            ' Prints the file version of the entry assembly and leaves e at 0.
                            Console.WriteLine(FileVersionInfo.GetVersionInfo(Assembly.GetEntryAssembly.Location).FileVersion)

                        Case "AUTONAMECONFIG"
                            If args.Length = 1 Then
                                HideWindowIfNotCMD()
                                DisplayAutoNameConfig()
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "BATCHCONVERT"
                            If (args.Length = 4) OrElse (args.Length = 5) OrElse (args.Length = 6) Then
                                ' rev defaults to individual. A fifth argument replaces it, and a
                                ' sixth sets recursive when it parses as the number 1, so "1" and
                                ' "1.0" both qualify. Non-numeric text makes CDbl throw to the
                                ' outer Catch.
                                Dim rev = "individual"
                                Dim recursive = False
                                If args.Length = 5 Then
                                    rev = args(4)
                                ElseIf args.Length = 6 Then
                                    rev = args(4)
                                    recursive = (CDbl(args(5)) = 1)
                                End If
                                If Not IsWin2PDFProInstalled() Then
                                    DisplayError(String.Format(PRO_REQUIRED_ERROR), False)
                                    e = 5
                                ElseIf Not CenterWindow() Then
                                    DisplayError(String.Format(LICENSE_ERROR_PRO), False)
                                    e = 5
                                ElseIf recursive Then
                                    ' A zero result from either folder conversion is reported as
                                    ' ERROR_BAD_FORMAT. args(2) is passed both as the second
                                    ' argument and as the last.
                                    If 0 = frmConvertFolder.ConvertFolderRecursive(Nothing, args(1), args(2), args(3), rev, args(2)) Then
                                        e = ERROR_BAD_FORMAT
                                    End If
                                Else
                                    If 0 = frmConvertFolder.ConvertFolder(Nothing, args(1), args(2), args(3), rev, args(2)) Then
                                        e = ERROR_BAD_FORMAT
                                    End If
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "WATCHCONVERT"
                            If (args.Length = 5) OrElse (args.Length = 6) Then
                                ' Both refusals show LICENSE_ERROR_PRO_SERVER. This branch calls
                                ' CenterWindows rather than CenterWindow.
                                If Not IsWin2PDFProInstalled() Then
                                    DisplayError(String.Format(LICENSE_ERROR_PRO_SERVER), False)
                                    e = 5
                                ElseIf Not CenterWindows() Then
                                    DisplayError(String.Format(LICENSE_ERROR_PRO_SERVER), False)
                                    e = 5
                                Else
                                    Dim fc As New frmConvertFolder(Nothing, False)
                                    Dim tod As Integer = 0
                                    ' An unparsable sixth argument leaves tod at 0, the same as
                                    ' when it is omitted.
                                    If args.Length = 6 AndAlso Not Integer.TryParse(args(5), tod) Then
                                        tod = 0
                                    End If
                                    If Not fc.WatchFolder(args(1), args(2), args(3), args(4), True, tod) Then
                                        e = ERROR_INVALID_PARAMETER
                                    End If
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "CONVERTTO"
                            If (args.Length = 4) OrElse (args.Length = 5) Then
                                ' convertto_requires_pro looks at the target format and the input
                                ' path. It picks which licence message is shown and whether a
                                ' missing Pro install refuses the job. The licence is checked
                                ' before Pro.
                                Dim revequirespro As Boolean = convertto_requires_pro(args(3), args(1))
                                If Not CenterWindow() Then
                                    If revequirespro Then
                                        DisplayError(String.Format(LICENSE_ERROR_PRO), False)
                                    Else
                                        DisplayError(String.Format(LICENSE_ERROR), False)
                                    End If
                                    e = 5
                                ElseIf revequirespro AndAlso Not IsWin2PDFProInstalled() Then
                                    DisplayError(String.Format(PRO_REQUIRED_ERROR), False)
                                    e = 5
                                Else
                                    Dim tr As Boolean = False
                                    Dim tfname As String
                                    ' Listed document and image extensions get a working path from
                                    ' GetWebTempFile. Web formats are used in place. Any other
                                    ' extension prints a notice but still carries on with the
                                    ' original path. Option Compare Text makes these matches
                                    ' case-insensitive.
                                    Select Case Path.GetExtension(args(1)).ToUpper
                                        Case ".PDF", ".BMP", ".DIB", ".TIF", ".TIFF", ".JPG", ".JPE", ".JPEG", ".JFIF", ".PNG", ".GIF", ".XPS", ".OXPS", ".DOCX", ".DOC", ".ODT", ".TXT", ".RTF"
                                            tfname = GetWebTempFile(args(1), False, False)
                                        Case ".HTML", ".HTM", ".MHTML", ".JS", ".SVG"
                                            tfname = args(1)
                                        Case Else
                                            Console.WriteLine("unknown input file {0}", args(1))
                                            tfname = args(1)
                                    End Select
                                    Dim landscape As Boolean = False
                                    If args.Length = 5 AndAlso args(4).Equals("landscape") Then
                                        landscape = True
                                    End If
                                    ' When GetWebTempFile returned a different path, the working
                                    ' file is renamed to end in the input's extension. For
                                    ' example, a working path T for report.docx becomes T.docx,
                                    ' and tr marks it for deletion. This comparison is also
                                    ' case-insensitive.
                                    If tfname <> args(1) Then
                                        Dim newname As String = tfname
                                        tr = True
                                        tfname = tfname & Path.GetExtension(args(1))
                                        File.Move(newname, tfname)
                                    End If
                                    Dim c As Boolean
                                    ' An unrecognised target format skips ConvertFile and reports
                                    ' ERROR_BAD_FORMAT, the same code as a failed conversion.
                                    If frmConvertFolder.ValidConvertFormat(args(3)) Then
                                        c = frmConvertFolder.ConvertFile(tfname, args(2), args(3), landscape)
                                    Else
                                        c = False
                                    End If
                                    If Not c Then
                                        e = ERROR_BAD_FORMAT
                                    End If
                                    If tr Then
                                        File.Delete(tfname)
                                    End If
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "EXPORTSETTINGS"
                            If (args.Length = 2) Then
                                ' A failed export returns ERROR_ACCESS_DENIED, whereas a failed
                                ' import below returns ERROR_BAD_FORMAT; both show the same
                                ' message.
                                If Not ExportImportSettings.ExportSettings(args(1)) Then
                                    DisplayError("Invalid settings file", False)
                                    e = ERROR_ACCESS_DENIED
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "IMPORTSETTINGS"
                            If (args.Length = 2) Then
                                If Not ExportImportSettings.ImportSettings(args(1)) Then
                                    DisplayError("Invalid settings file", False)
                                    e = ERROR_BAD_FORMAT
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "DISPLAYBATCHCONVERT"
                            If args.Length = 1 Then
                                HideWindowIfNotCMD()
                                DisplayConvertFolder()
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "DISPLAYWATCHCONVERT"
                            If args.Length = 1 Then
                                HideWindowIfNotCMD()
                                Dim fc As New frmConvertFolder(Nothing, True)
                                ' The dialog result does not affect e.
                                If fc.ShowDialog = DialogResult.OK Then
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "ADMINAUTONAMECONFIG"
                            If args.Length = 1 Then
                                ' Without elevation the verb alone is handed to StartAsAdmin, and
                                ' this process returns 0 without waiting for that result.
                                If IsRunAsAdmin() Then
                                    HideWindowIfNotCMD()
                                    DisplayAutoNameConfig()
                                Else
                                    StartAsAdmin(args(0))
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If

                        Case "REMOVELICENSE"
                            If args.Length = 1 Then
                                If IsRunAsAdmin() Then
                                    HideWindowIfNotCMD()
                                    RemoveLicense.Remove()
                                Else
                                    StartAsAdmin(args(0))
                                End If
                            Else
                                e = ERROR_INVALID_PARAMETER
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                            End If
                        Case "PAGECOUNT"
                            If args.Length = 2 Then
                                Try
                                    Dim tfile As String = GetWebTempFile(args(1), False, True)
                                    ' The exit code is the page count itself, and 0 on any failure
                                    ' or wrong argument count. A caller cannot tell an error from
                                    ' a zero-page result by the code alone.
                                    e = GetNumPages(tfile)
                                    DeleteWebTemp(tfile)
                                Catch ex As Exception
                                    DisplayError("File not found", False)
                                    e = 0
                                End Try
                            Else
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                                e = 0
                            End If

                        Case "SETPDFVERSION"
                            If args.Length = 4 Then
                                ' Any exception, including a licence refusal path that throws,
                                ' returns ERROR_FILE_NOT_FOUND with a "File not found" message
                                ' rather than reaching the outer Catch.
                                Dim tfile As String = ""
                                ' tfile is set to an empty string before the Try so the Finally
                                ' can call DeleteWebTemp even when GetWebTempFile throws.
                                Try
                                    tfile = GetWebTempFile(args(1), False, False)
                                    If Not CenterWindow() Then
                                        DisplayError(LICENSE_ERROR, False)
                                        e = 5
                                    ElseIf Not SetPDFVersion(tfile, args(2), args(3)) Then
                                        e = ERROR_BAD_FORMAT
                                    End If
                                Catch ex As Exception
                                    DisplayError("File not found", False)
                                    e = ERROR_FILE_NOT_FOUND
                                Finally
                                    DeleteWebTemp(tfile)
                                End Try
                            Else
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                                e = ERROR_INVALID_PARAMETER
                            End If
                        Case "SIGN"
                            ' Five to nine arguments are accepted. args(2) to args(4) are always
                            ' passed, and args(5) to args(8) fill the next four parameters in
                            ' order, with empty strings for absent ones and for the last four
                            ' parameters.
                            If args.Length = 5 OrElse args.Length = 6 OrElse args.Length = 7 OrElse args.Length = 8 OrElse args.Length = 9 Then
                                If Not CenterWindow() OrElse Not IsWin2PDFProInstalled() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                Else
                                    Dim tfile As String = GetWebTempFile(args(1), False, False)
                                    ' Here e is the code returned by DocoticSignPDF, not a flag
                                    ' set on failure, so the mapping below turns it into a
                                    ' message.
                                    Select Case args.Length
                                        Case 5
                                            e = DocoticSignPDF(tfile, args(2), args(3), args(4), "", "", "", "", "", "", "", "")
                                        Case 6
                                            e = DocoticSignPDF(tfile, args(2), args(3), args(4), args(5), "", "", "", "", "", "", "")
                                        Case 7
                                            e = DocoticSignPDF(tfile, args(2), args(3), args(4), args(5), args(6), "", "", "", "", "", "")
                                        Case 8
                                            e = DocoticSignPDF(tfile, args(2), args(3), args(4), args(5), args(6), args(7), "", "", "", "", "")
                                        Case 9
                                            e = DocoticSignPDF(tfile, args(2), args(3), args(4), args(5), args(6), args(7), args(8), "", "", "", "")
                                    End Select
                                    ' ERROR_FILE_NOT_FOUND and ERROR_BAD_FORMAT get specific
                                    ' messages. ERROR_SUCCESS stays silent, and any other code
                                    ' gets a generic failure message while still being returned
                                    ' unchanged.
                                    Select Case e
                                        Case ERROR_FILE_NOT_FOUND
                                            DisplayError("File not found", False)
                                        Case ERROR_BAD_FORMAT
                                            DisplayError("Invalid Certificate or Wrong Password", False)
                                        Case ERROR_SUCCESS
                                            'nop
                                        Case Else
                                            DisplayError("Could Not Sign PDF", False)
                                    End Select
                                    DeleteWebTemp(tfile)
                                End If
                            Else
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                                ' A wrong argument count in SIGN returns 5 rather than
                                ' ERROR_INVALID_PARAMETER.
                                e = 5
                            End If
                        Case "SIGNWITHSTAMP"
                            ' args(5) to args(8) always fill the last four parameters of
                            ' DocoticSignPDF, and the fifth parameter is always empty. args(9) to
                            ' args(11) fill the sixth to eighth parameters. For example, a
                            ' ten-argument call puts args(9) in the sixth parameter and leaves the
                            ' seventh and eighth empty.
                            If args.Length = 9 OrElse args.Length = 10 OrElse args.Length = 11 OrElse args.Length = 12 Then
                                If Not CenterWindow() OrElse Not IsWin2PDFProInstalled() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                Else
                                    Dim tfile As String = GetWebTempFile(args(1), False, False)
                                    Select Case args.Length
                                        Case 9
                                            e = DocoticSignPDF(tfile, args(2), args(3), args(4), "", "", "", "", args(5), args(6), args(7), args(8))
                                        Case 10
                                            e = DocoticSignPDF(tfile, args(2), args(3), args(4), "", args(9), "", "", args(5), args(6), args(7), args(8))
                                        Case 11
                                            e = DocoticSignPDF(tfile, args(2), args(3), args(4), "", args(9), args(10), "", args(5), args(6), args(7), args(8))
                                        Case 12
                                            e = DocoticSignPDF(tfile, args(2), args(3), args(4), "", args(9), args(10), args(11), args(5), args(6), args(7), args(8))
                                    End Select
                                    Select Case e
                                        Case ERROR_FILE_NOT_FOUND
                                            DisplayError("File not found", False)
                                        Case ERROR_BAD_FORMAT
                                            DisplayError("Invalid Certificate or Wrong Password", False)
                                        Case ERROR_SUCCESS
                                            'nop
                                        Case Else
                                            DisplayError("Could Not Sign PDF", False)
                                    End Select
                                    DeleteWebTemp(tfile)
                                End If
                            Else
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                                e = 5
                            End If
                        Case "DELETEBOOKMARKS"
                            If (args.Length = 3) Then
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                Else
                                    ' The licence check comes first. The working path is requested
                                    ' with True as the first flag, and a failed delete reports
                                    ' ERROR_FILE_NOT_FOUND.
                                    Dim fb = GetWebTempFile(args(1), True, False)
                                    If Not Outline.DeleteBookmarks(fb, args(2)) Then
                                        e = ERROR_FILE_NOT_FOUND
                                    End If
                                    DeleteWebTemp(fb)
                                End If
                            Else
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                                e = 5
                            End If
                        Case "ADDBOOKMARK"
                            If (args.Length = 5) Then
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                Else
                                    Dim pagenum As Integer
                                    ' The page number must parse as an integer above 0. Text such
                                    ' as "abc" or a value of 0 returns ERROR_INVALID_PARAMETER
                                    ' without a message and without touching the file.
                                    If Integer.TryParse(args(3), pagenum) Then
                                        If pagenum > 0 Then
                                            Dim fb = GetWebTempFile(args(1), True, False)
                                            If Not Outline.AddBookmark(fb, args(2), pagenum, args(4)) Then
                                                e = ERROR_FILE_NOT_FOUND
                                            End If
                                            DeleteWebTemp(fb)
                                        Else
                                            e = ERROR_INVALID_PARAMETER
                                        End If
                                    Else
                                        e = ERROR_INVALID_PARAMETER
                                    End If
                                End If
                            Else
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                                e = 5
                            End If
                        Case "ADDBOOKMARKAFTERSEARCH"
                            If (args.Length = 5) Then
                                If Not CenterWindow() Then
                                    DisplayError(LICENSE_ERROR, False)
                                    e = 5
                                Else
                                    Dim fb = GetWebTempFile(args(1), True, False)
                                    ' A failed search-and-add is reported as ERROR_FILE_NOT_FOUND,
                                    ' as in the other bookmark branches.
                                    If Not Outline.AddBookmarkAfterSearch(fb, args(2), args(3), args(4)) Then
                                        e = ERROR_FILE_NOT_FOUND
                                    End If
                                    DeleteWebTemp(fb)
                                End If
                            Else
                                DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                DisplayUsage()
                                e = 5
                            End If

                        Case Else
                            ' An unrecognised first argument is treated as a file path. A single
                            ' path is handled here; several paths are handed to child processes
                            ' further down.
                            If args.Length = 1 Then
                                ' Under Option Compare Text this Select Case ignores case, so a
                                ' .WIN2PDFSETTINGS file also reaches the import prompt.
                                Select Case System.IO.Path.GetExtension(args(0))
                                    Case ".win2pdfsettings"
                                        If MsgBox("Warning: All settings for all Win2PDF printers will be overwritten.",
                                                  CType(MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation, MsgBoxStyle), "Win2PDF Desktop - Import Settings") = MsgBoxResult.Ok Then
                                            ' The import result is not checked, and cancelling the
                                            ' prompt leaves e at 0.
                                            ExportImportSettings.ImportSettings(args(0))
                                        End If
                                    Case Else
                                        If directconvert_format_supported(System.IO.Path.GetExtension(args(0))) Then
                                            ' For a supported format the caller's path and its
                                            ' working copy prime the shared preview fields, and
                                            ' then the same SaveChanges loop as PREVIEWPDF runs.
                                            originalfile = args(0)
                                            activefile = GetWebTempFile(args(0), True, True)
                                            If IO.File.Exists(activefile) Then
                                                HideWindowIfNotCMD()
                                                Do
                                                    If Not PdfPrintHelper.ShowPrintPreview() Then
                                                        e = ERROR_ACCESS_DENIED
                                                    End If
                                                Loop While SaveChanges(originalfile, activefile) = DialogResult.Abort
                                            Else
                                                DisplayError("File does not exist: " & args(0), False)
                                                DisplayUsage()
                                                e = 5
                                            End If
                                        ElseIf System.IO.Path.GetExtension(args(0)) = "" Then
                                            ' A single word with no extension and no matching verb
                                            ' is treated as a mistyped command and returns
                                            ' ERROR_ACCESS_DENIED.
                                            DisplayError(COMMAND_LINE_ERROR & args(0), False)
                                            DisplayUsage()
                                            e = ERROR_ACCESS_DENIED
                                        ElseIf Not IO.File.Exists(args(0)) Then
                                            DisplayError("File does not exist: " & args(0), False)
                                            DisplayUsage()
                                            e = 5
                                        Else
                                            ' Existing files of other types are printed directly
                                            ' first. The shell print path is used only when
                                            ' PrintFileNameDirect returns False.
                                            If Not PrintFileNameDirect(args(0), "") Then
                                                PrintFileNameWithShell(args(0), False)
                                            End If
                                        End If
                                End Select
                            Else
                                HideWindowIfNotCMD()
                                ' Only the first argument's extension is tested. A first argument
                                ' with no extension rejects the whole list.
                                If Path.GetExtension(args(0)) = "" Then
                                    DisplayError(COMMAND_LINE_ERROR & String.Join(" ", args), False)
                                    DisplayUsage()
                                    e = ERROR_ACCESS_DENIED
                                Else
                                    ' Each existing file is passed alone to a new instance of the
                                    ' entry assembly, which then takes the single-path route
                                    ' above. Missing files are reported but do not change e.
                                    For i = 0 To args.Length - 1
                                        If File.Exists(args(i)) Then
                                            Process.Start(New ProcessStartInfo(System.Reflection.Assembly.GetEntryAssembly.Location, args(i)))
                                            ' The two-second pause spaces out the child launches.
                                            ' For example, a.pdf b.docx starts two children two
                                            ' seconds apart, and this process returns without
                                            ' waiting for either.
                                            Threading.Thread.Sleep(2000)
                                        Else
                                            DisplayError("File does not exist: " & args(i), False)
                                        End If
                                    Next
                                End If
                            End If
                    End Select
                Else
                    ' With no arguments, an image on the clipboard leads to a prompt. Yes prints
                    ' the clipboard, and No falls through to an empty preview loop like the
                    ' no-image case.
                    If My.Computer.Clipboard.ContainsImage Then
                        HideWindowIfNotCMD()
                        If MsgBox("Create PDF from clipboard?", MsgBoxStyle.YesNo, WIN2PDF_DESKTOP_VERSION).Equals(MsgBoxResult.Yes) Then
                            PrintClipboard()
                        Else
                            originalfile = ""
                            activefile = ""
                            Do
                                If Not PdfPrintHelper.ShowPrintPreview() Then
                                    e = ERROR_ACCESS_DENIED
                                End If
                            Loop While SaveChanges(originalfile, activefile) = DialogResult.Abort
                        End If
                    Else
                        HideWindowIfNotCMD()
                        ' Both shared fields are cleared so that the preview and SaveChanges start
                        ' with no source file.
                        originalfile = ""
                        activefile = ""
                        Do
                            If Not PdfPrintHelper.ShowPrintPreview() Then
                                e = ERROR_ACCESS_DENIED
                            End If
                        Loop While SaveChanges(originalfile, activefile) = DialogResult.Abort
                    End If
                End If
            Catch ex As Exception
                ' Any exception escaping a branch is shown by DisplayException and returns -1.
                ' Working paths from the failed branch are not released here.
                DisplayException(ex)
                e = -1
            End Try
            ' Also the return value for the recursive SETLICENSE call, so an outer call passes the
            ' inner result through unchanged.
            Return e
        End If
    End Function
End Class
