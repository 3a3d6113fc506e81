' Converts a chosen file to PDF, or prints it to the PDF printer, by one of several routes.
' OpenPrintFile sends a picked PDF to a preview loop and every other file to PrintFileNameDirect,
' falling back to PrintFileNameWithShell. PrintFileNameDirect tries ConvertFileNameDirect's
' in-process converters by extension, then registry print handlers through PrintFileNameDirectEx,
' ProcessSubkey and MyShell, then handlers of related extensions. Routes that print through a
' "print" verb switch the default printer to the PDF printer and put the previous one back
' afterwards. Option Compare Text makes the "=" and Select Case string tests here
' case-insensitive, but not String.Equals or String.Split.
Option Compare Text
Imports BitMiracle.Docotic.Pdf
Imports Microsoft.Win32
Imports System.Drawing.Printing

Imports System.Drawing.Imaging
Imports System.IO
Imports System.Security.Permissions
Imports System.Text
Imports System.Management
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Printing
Imports System.Net.Sockets
Imports Tesseract
Imports Win2PDF_Desktop.Win2PDFDesktop

Partial Public Class DesktopModule


    ''' <summary>
    ''' Runs win2pdfc.exe on xpsfile and judges success only by whether pdffile exists afterwards,
    ''' not by the tool's exit code. The tool is looked for in the printer driver directory first,
    ''' then beside the entry assembly.
    ''' </summary>
    Public Shared Function XPS2PDF(xpsfile As String, pdffile As String, Optional bPDFA As Boolean = False) As Boolean
        XPS2PDF = False
        Try

            ' The old output is removed first so the File.Exists check below can only see a file
            ' written by this run.
            If File.Exists(pdffile) Then
                File.Delete(pdffile)
            End If
            Dim cmd As String = GetPrinterDriverDirectory() & "\win2pdfc.exe"
            ' GetEntryAssembly can return Nothing, so the fallback folder is tried only when there
            ' is an entry assembly and the driver-directory copy is missing.
            If Not File.Exists(cmd) AndAlso Not System.Reflection.Assembly.GetEntryAssembly() Is Nothing Then
                Dim approot As String = Path.GetDirectoryName(
                    System.Reflection.Assembly.GetEntryAssembly().Location)
                If File.Exists(approot & "\win2pdfc.exe") Then
                    cmd = approot & "\win2pdfc.exe"
                End If
            End If
            ' Both paths are wrapped in double quotes so paths containing spaces reach the tool as
            ' single arguments.
            Dim args As String = """" & xpsfile & """ """ & pdffile & """"
            ' Extra fixed positional arguments are added only in PDF/A mode; PDF2PDFA passes True
            ' here.
            If bPDFA Then args = args & " 1 """"  """"  """"  """"  1  1"
            LaunchSilentProcessAndWait(cmd, args)
            If File.Exists(pdffile) Then
                XPS2PDF = True
            Else
                ' On failure only a console message is written and the result stays False.
                Console.WriteLine(String.Format("Failed to create {0} from {1}", pdffile, xpsfile))
            End If
        Catch ex As Exception
            ' Any exception is shown through DisplayException and the function returns False as
            ' preset.
            DisplayException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Converts a PDF to PDFA by converting to XPS then back to PDF using the win2pdfc utility
    ''' </summary>
    ''' <param name="pdffile">path to the PDF</param>
    ''' <param name="pdfafile">path to the target PDFA file</param>
    ''' <returns>true if the conversion was successsful</returns>
    Public Shared Function PDF2PDFA(pdffile As String, pdfafile As String) As Boolean
        ' Result starts False and is set True only if the target file exists at the end.
        PDF2PDFA = False
        Try

            If File.Exists(pdfafile) Then
                File.Delete(pdfafile)
            End If
            ' The intermediate XPS sits next to the target with ".xps" appended, for example
            ' out.pdf gives out.pdf.xps.
            Dim xpsfile = pdfafile & ".xps"
            ' Main is driven with a "convertto" argument array; a return of 0 counts as success.
            Dim ret As Integer = Main(New String() {"convertto", pdffile, xpsfile, "xps"})
            If ret = 0 Then
                If XPS2PDF(xpsfile, pdfafile, True) Then
                    ' The intermediate XPS is deleted only after the second step succeeds, so a
                    ' failed second step leaves it behind.
                    If File.Exists(xpsfile) Then File.Delete(xpsfile)
                Else
                    Console.WriteLine("PDF to PDFA, second conversion failed.")
                End If
            Else
                Console.WriteLine("PDF to PDFA, first conversion failed.")
            End If
            ' The target was deleted at the start, so its existence here means this run produced
            ' it.
            If File.Exists(pdfafile) Then
                PDF2PDFA = True
            Else
                Console.WriteLine(String.Format("Failed to create {0} from {1}", pdfafile, pdffile))
            End If

        Catch ex As Exception
            DisplayException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Splits CommandLine into program and arguments at the first ".exe", runs it, waits for it to
    ''' end, and returns its exit code, or -1 when no ".exe" is found or the start throws. Callers
    ''' treat any value of 0 or more as launched.
    ''' </summary>
    Public Shared Function MyShell(CommandLine As String, Optional bQuiet As Boolean = False) As String
        Dim exe As String = ""
        Dim args As String = ""
        Dim exitCode As Integer = -1
        Try
            ' String.Split is case-sensitive regardless of Option Compare, so lowercase ".exe" is
            ' tried first and uppercase ".EXE" next; other mixed cases are not matched.
            Dim s() = CommandLine.Split(New String() {".exe"}, StringSplitOptions.RemoveEmptyEntries)
            If s.Length <= 1 Then s = CommandLine.Split(New String() {".EXE"}, StringSplitOptions.RemoveEmptyEntries)
            If s.Length > 1 Then
                exe = s(0) & ".exe"
                If exe(0).Equals(""""c) Then
                    exe = exe & """"
                End If
                ' Removes the program text plus one separator character, so rundll32.exe
                ' shimgvw.dll ... leaves shimgvw.dll ... as the arguments.
                args = CommandLine.Remove(0, (exe.Length + 1))
                Dim si As New ProcessStartInfo(exe) With {.Arguments = args}
                If bQuiet Then si.WindowStyle = ProcessWindowStyle.Hidden
                Dim Proc As Process = Process.Start(si)

                ' Blocking here lets callers that switched the default printer restore it only
                ' after the program has ended.
                Proc.WaitForExit()
                If Proc.HasExited Then
                    exitCode = Proc.ExitCode
                    ' A nonzero exit code other than ERROR_LOCKED is logged as an error but still
                    ' returned, so callers still count it as launched.
                    If (Proc.ExitCode <> 0 AndAlso Proc.ExitCode <> ERROR_LOCKED) Then
                        WriteToEventLog(
                            String.Format("process complete for {0} {1}, return {2}", exe, args, exitCode),
                            EventLogEntryType.Error, WIN2PDF_DESKTOP_VERSION, "Application")
                    End If
                End If
            Else
                WriteToEventLog(String.Format("command process error for {0}", CommandLine), EventLogEntryType.Error,
                                WIN2PDF_DESKTOP_VERSION, "Application")
            End If
        Catch x As System.ComponentModel.Win32Exception
            WriteExceptionToEventLog("MyShell process start Win32 Exception", x)
        Catch x As Exception
            WriteExceptionToEventLog(String.Format("MyShell exception for {0} {1}", exe, args), x)
        End Try
        Return exitCode
    End Function
    ''' <summary>
    ''' Tries the ProgID's printto command, then its print command, under HKEY_CLASSES_ROOT. Verbs
    ''' that also have a ddeexec key are skipped, because only plain command lines can be run
    ''' through MyShell. Returns True once a handler is launched, not once a PDF exists.
    ''' </summary>
    Private Shared Function ProcessSubkey(SubKeyName As String, filename As String) As Boolean
        ProcessSubkey = False
        Dim KeyHandle As RegistryKey = Registry.ClassesRoot.OpenSubKey(SubKeyName & "\shell\Printto\command")
        Dim value As String
        If Not IsNothing(KeyHandle) Then
            Dim DdeHandle As RegistryKey = Registry.ClassesRoot.OpenSubKey(SubKeyName & "\shell\Printto\ddeexec")
            If IsNothing(DdeHandle) Then
                ' GetValue("", "") reads the key's default value and yields an empty string when
                ' it is absent.
                value = KeyHandle.GetValue("", "")
                If value.Length > 1 Then
                    ' %1 becomes the file, %2 the PDF printer name, and %3 and %4 are blanked. For
                    ' example "app.exe" /pt "%1" "%2" "%3" "%4" becomes "app.exe" /pt "C:\f.doc"
                    ' "<printer>" "" "".
                    Dim printto = value.Replace("%1", filename) _
                        .Replace("%2", GetPDFPrinterName) _
                        .Replace("%3", "") _
                        .Replace("%4", "")
                    WriteToEventLog(String.Format("found printto handler {0}", value), EventLogEntryType.Information,
                                    WIN2PDF_DESKTOP_VERSION,
                                    "Application")
                    If (MyShell(printto) >= 0) Then
                        ProcessSubkey = True
                    End If
                Else
                    WriteToEventLog(String.Format("empty printto handler for {0}", SubKeyName), EventLogEntryType.Information, WIN2PDF_DESKTOP_VERSION,
                                    "Application")
                End If
            Else
                DdeHandle.Close()
                WriteToEventLog(String.Format("skipping dde handler for {0}", SubKeyName), EventLogEntryType.Information,WIN2PDF_DESKTOP_VERSION,
                                "Application")
            End If
            KeyHandle.Close()
        Else
            WriteToEventLog(String.Format("no printto handler for {0}", SubKeyName), EventLogEntryType.Information, WIN2PDF_DESKTOP_VERSION, _
                            "Application")
        End If
        ' The print command is tried only when the printto command was missing, skipped or failed
        ' to launch.
        If Not ProcessSubkey Then
            KeyHandle = Registry.ClassesRoot.OpenSubKey(SubKeyName & "\shell\Print\command")
            If Not IsNothing(KeyHandle) Then
                Dim DdeHandle As RegistryKey = Registry.ClassesRoot.OpenSubKey(SubKeyName & "\shell\Print\ddeexec")
                If IsNothing(DdeHandle) Then
                    value = KeyHandle.GetValue("", "")
                    If value.Length > 1 Then
                        Dim defaultName = SetPDFPrinter()
                        ' Quotes are trimmed from both ends of the whole command before %1 is
                        ' replaced; no printer placeholder is filled in because the default
                        ' printer is used.
                        Dim print = value.TrimStart(""""c).TrimEnd(""""c).Replace("%1", filename)
                        WriteToEventLog(String.Format("found print handler {0}", value), EventLogEntryType.Information,
                                        WIN2PDF_DESKTOP_VERSION, _
                                        "Application")
                        If (MyShell(print) >= 0) Then
                            ProcessSubkey = True
                        End If
                        ' The previous default is restored after MyShell returns, that is, after
                        ' the handler program has exited.
                        SetDefaultPrinter(defaultName)
                    Else
                        WriteToEventLog(String.Format("empty print handler for {0}", SubKeyName), EventLogEntryType.Information,WIN2PDF_DESKTOP_VERSION,
                                        "Application")
                    End If
                Else
                    DdeHandle.Close()
                    WriteToEventLog(String.Format("skipping dde handler for {0}", SubKeyName), EventLogEntryType.Information,WIN2PDF_DESKTOP_VERSION,
                                    "Application")
                End If
                KeyHandle.Close()
            Else
                WriteToEventLog(String.Format("no print handler for {0}", SubKeyName), EventLogEntryType.Information, WIN2PDF_DESKTOP_VERSION,
                                "Application")
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads the ProgID from the extension key's default value and tries it first. If that fails or
    ''' is absent, each ProgID listed as a value name under OpenWithProgids is tried in turn until
    ''' one launches.
    ''' </summary>
    Private Shared Function PrintFileNameDirectEx(filename As String, extension As String) As Boolean
        PrintFileNameDirectEx = False
        Dim KeyHandle As RegistryKey = Registry.ClassesRoot.OpenSubKey(extension)
        If Not IsNothing(KeyHandle) Then
            ' GetValue returns Nothing when the extension key has no default value, which leads to
            ' the warning branch.
            Dim Name As String = KeyHandle.GetValue("")
            If Not IsNothing(Name) Then
                PrintFileNameDirectEx = ProcessSubkey(Name, filename)
            Else
                WriteToEventLog(String.Format("No default handler for extension {0}", extension),
                                EventLogEntryType.Warning, WIN2PDF_DESKTOP_VERSION, _
                                "Application")
            End If
            KeyHandle.Close()
        End If
        If PrintFileNameDirectEx Then
            WriteToEventLog(String.Format("default handler success for {0}", filename), EventLogEntryType.Information, _
                            WIN2PDF_DESKTOP_VERSION, _
                            "Application")
        Else
            ' This fallback also runs when the extension key itself does not exist.
            KeyHandle = Registry.ClassesRoot.OpenSubKey(extension & "\OpenWithProgids")
            If Not IsNothing(KeyHandle) Then
                For Each name As String In KeyHandle.GetValueNames()
                    If ProcessSubkey(name, filename) Then
                        PrintFileNameDirectEx = True
                        Exit For
                    End If
                Next
                KeyHandle.Close()
            Else
                WriteToEventLog(String.Format("No handlers for extension {0}", extension), EventLogEntryType.Warning,WIN2PDF_DESKTOP_VERSION,
                                "Application")
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns True when either the PDFFileName setting or the default-file-name setting is
    ''' non-empty, and False only when both are empty.
    ''' </summary>
    Private Shared Function AutoNameEnabled() As Boolean
        Dim state As String = Get_infosetting(WIN2PDF_PRODUCT, "PDFFileName", RegistryValueOptions.None)
        If state = "" AndAlso Get_infosetting(WIN2PDF_PRODUCT, REGSTR_DEFAULT_PDFFILENAME, RegistryValueOptions.None) = "" Then
        Else
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Chooses an in-process converter by extension: images, HTML-like files, XPS, or
    ''' word-processing and text files. When no pdffile is given, it asks for one with a save
    ''' dialog; images skip the dialog if auto naming is on. Cancelling throws, so the catch reports
    ''' it and the result stays False, as it does for any unlisted extension.
    ''' </summary>
    Public Shared Function ConvertFileNameDirect(filename As String, Optional pdffile As String = "") As Boolean
        ConvertFileNameDirect = False
        Dim ext As String = Path.GetExtension(filename)
        Try
            ' A file with no extension gives an empty ext, which matches no branch, so the
            ' function returns False.
            If directconvert_image_format_supported(ext.ToUpper) Then
                If (pdffile = "" AndAlso Not AutoNameEnabled()) Then
                    Dim Path1 As String = Path.GetDirectoryName(filename)
                    ' GetDirectoryName returns an empty string for a bare file name, so the last
                    ' saved folder is used as the starting directory.
                    If (Path1 = "") Then
                        Path1 = GetSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, "")
                    End If
                    Dim FD As New System.Windows.Forms.SaveFileDialog
                    FD.InitialDirectory = Path1
                    FD.Filter = PDF_FILTER
                    FD.FilterIndex = 1
                    FD.RestoreDirectory = True
                    FD.FileName = Path.ChangeExtension(filename, ".pdf")
                    FD.Title = WIN2PDF_DESKTOP_VERSION & " - Save To PDF"
                    If (FD.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                        ' The chosen folder is saved so the next dialog opens there.
                        SaveSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, Path.GetDirectoryName(FD.FileName))
                        pdffile = FD.FileName
                    Else
                        ' Throwing ends the function through the catch below, with
                        ' DisplayException showing "user canceled".
                        Throw New Exception("user canceled")
                    End If
                End If
                ' handle print to pdf
                If pdffile <> "" AndAlso TiffToPdf.convert(filename, pdffile, False, 0, 0) Then
                    ConvertFileNameDirect = True
                Else
                    ' {0} is a double-quote character, so the file path and printer name each
                    ' reach ImageView_PrintTo as single quoted arguments.
                    MyShell(String.Format("rundll32.exe shimgvw.dll ImageView_PrintTo /pt {0}{1}{0} {0}{2}{0}", """", filename, GetPDFPrinterName))
                    If File.Exists(pdffile) Then
                        ' The printed PDF is rotated into a side file named pdffile & "90", which
                        ' then replaces pdffile. Success is reported only if the rotation
                        ' succeeds.
                        Dim temp90 = pdffile & "90"
                        If DocoticRotatePage(pdffile, 90, 0, temp90) Then
                            File.Delete(pdffile)
                            File.Move(temp90, pdffile)
                            ConvertFileNameDirect = True
                        End If
                    End If
                End If
            ElseIf ext.ToUpper = ".HTML" _
                 OrElse ext.ToUpper = ".HTM" _
                 OrElse ext.ToUpper = ".MHTML" _
                 OrElse ext.ToUpper = ".JS" _
                 OrElse ext.ToUpper = ".SVG" Then
                ' handle print html to pdf
                If pdffile.Length = 0 Then
                    ' Unlike the image branch, this dialog appears whenever pdffile is empty,
                    ' whatever the auto-naming setting.
                    Dim Path1 As String = Path.GetDirectoryName(filename)
                    If (Path1 = "") Then
                        Path1 = GetSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, "")
                    End If
                    Dim FD As New System.Windows.Forms.SaveFileDialog
                    FD.InitialDirectory = Path1
                    FD.Filter = PDF_FILTER
                    FD.FilterIndex = 1
                    FD.RestoreDirectory = True
                    FD.FileName = Path.ChangeExtension(filename, ".pdf")
                    FD.Title = WIN2PDF_DESKTOP_VERSION & " - Save To PDF"
                    If (FD.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                        SaveSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, Path.GetDirectoryName(FD.FileName))
                        pdffile = FD.FileName
                    Else
                        Throw New Exception("user canceled")
                    End If
                End If
                ' The page is rendered with a fixed "letter" paper size and the zero and Nothing
                ' arguments as given.
                If PrintHTMLPage(filename, pdffile, True, "letter", 0, 0, 0, 0, 0, Nothing, Nothing) Then
                    ConvertFileNameDirect = True
                End If
            ElseIf ext.ToUpper = ".XPS" OrElse ext.ToUpper = ".OXPS" Then
                If pdffile.Length = 0 Then
                    Dim Path1 As String = Path.GetDirectoryName(filename)
                    If (Path1 = "") Then
                        Path1 = GetSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, "")
                    End If
                    Dim FD As New System.Windows.Forms.SaveFileDialog
                    FD.InitialDirectory = Path1
                    FD.Filter = PDF_FILTER
                    FD.FilterIndex = 1
                    FD.RestoreDirectory = True
                    FD.FileName = Path.ChangeExtension(filename, ".pdf")
                    FD.Title = WIN2PDF_DESKTOP_VERSION & " - Save To PDF"
                    If (FD.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                        SaveSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, Path.GetDirectoryName(FD.FileName))
                        pdffile = FD.FileName
                    Else
                        Throw New Exception("user canceled")
                    End If
                End If
                ' Plain conversion: bPDFA is False, so no PDF/A arguments are added.
                If (XPS2PDF(filename, pdffile, False)) Then
                    ConvertFileNameDirect = True
                End If
            ElseIf ext.ToUpper = ".DOCX" OrElse ext.ToUpper = ".DOC" OrElse ext.ToUpper = ".ODT" _
                OrElse ext.ToUpper = ".TXT" OrElse ext.ToUpper = ".RTF" Then
                If pdffile.Length = 0 Then
                    Dim Path1 As String = Path.GetDirectoryName(filename)
                    If (Path1 = "") Then
                        Path1 = GetSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, "")
                    End If
                    Dim FD As New System.Windows.Forms.SaveFileDialog
                    FD.InitialDirectory = Path1
                    FD.Filter = PDF_FILTER
                    FD.FilterIndex = 1
                    FD.RestoreDirectory = True
                    FD.FileName = Path.ChangeExtension(filename, ".pdf")
                    FD.Title = WIN2PDF_DESKTOP_VERSION & " - Save To PDF"
                    If (FD.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                        SaveSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, Path.GetDirectoryName(FD.FileName))
                        pdffile = FD.FileName
                    Else
                        Throw New Exception("user canceled")
                    End If
                End If
                ' .TXT and .RTF files also go through this word-processing converter, with "pdf"
                ' as the target format.
                If GemboxDOCX2PDF.GemboxDOCX2PDF.Convert(filename, pdffile, "pdf", False) Then
                    ConvertFileNameDirect = True
                End If
            End If
        Catch x As Exception
            DisplayException(x)
        End Try
    End Function

    ''' <summary>
    ''' Compares on the upper-cased extension, so ".jpg" and ".JPG" are treated alike. It is also
    ''' used by directconvert_format_supported.
    ''' </summary>
    Public Shared Function directconvert_image_format_supported(extension As String) As Boolean
        Select Case extension.ToUpper()
            Case ".BMP", ".DIB", ".TIF", ".TIFF", ".JPG", ".JPE", ".JPEG", ".JFIF", ".PNG", ".GIF"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Accepts every image extension above plus the document and web extensions listed below.
    ''' </summary>
    Public Shared Function directconvert_format_supported(extension As String) As Boolean
        If directconvert_image_format_supported(extension) Then Return True
        Select Case extension.ToUpper()
            Case ".PDF", ".HTML", ".HTM", ".JS", ".MHTML", ".XPS", ".OXPS", ".SVG", ".DOCX", ".DOC", ".ODT", ".TXT", ".RTF"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Tries ConvertFileNameDirect first, then the registry handlers for the file's own extension,
    ''' then those of related extensions from the table below. It stops at the first success. A
    ''' missing file shows an error and returns False.
    ''' </summary>
    Private Shared Function PrintFileNameDirect(filename As String, Optional ByVal pdffile As String = "") As Boolean
        PrintFileNameDirect = False
        If File.Exists(filename) Then
            ' Each row groups extensions treated as interchangeable for finding a handler; an
            ' empty string pads rows that have fewer than three entries.
            Dim alternates As String(,) = {{".doc", ".docx", ".rtf"},
                                           {".xls", ".xlsx", ".csv"},
                                           {".ppt", ".pptx", ""},
                                           {".jpg", ".jpeg", ".jpe"},
                                           {".tif", ".tiff", ""},
                                           {".xps", ".oxps", ""},
                                           {".htm", ".html", ".mhtml"},
                                           {".pdf", ".fdf", ".pdfxml"},
                                           {".bmp", ".dib", ""}}
            PrintFileNameDirect = False
            Dim ext As String = Path.GetExtension(filename)
            If ConvertFileNameDirect(filename, pdffile) Then
                PrintFileNameDirect = True
            ElseIf PrintFileNameDirectEx(filename, ext) Then
                PrintFileNameDirect = True
            Else
                ' Example: for photo.jpeg with no working .jpeg handler, row 3 matches at column
                ' 1, so ".jpg" and then ".jpe" are tried, skipping the file's own column.
                For i As Integer = 0 To alternates.GetUpperBound(0)
                    For j As Integer = 0 To alternates.GetUpperBound(1)
                        ' String.Equals ignores Option Compare Text, so both sides are upper-cased
                        ' for a case-insensitive match.
                        If (alternates(i, j).ToUpper.Equals(ext.ToUpper)) Then
                            For k As Integer = 0 To alternates.GetUpperBound(1)
                                If Not k.Equals(j) _
                                    AndAlso PrintFileNameDirectEx(filename, alternates(i, k)) Then
                                    WriteToEventLog(String.Format("alternate handler success for extension {0}, file {1}", ext, filename),
                                                    EventLogEntryType.Warning, WIN2PDF_DESKTOP_VERSION, _
                                                    "Application")
                                    PrintFileNameDirect = True
                                    ' Exit Function returns immediately with True, so no further
                                    ' rows or columns are tried after the first alternate that
                                    ' launches.
                                    Exit Function
                                End If
                            Next
                        End If
                    Next
                Next
            End If
        Else
            DisplayError(String.Format("Could not find file {0}", filename), False)
        End If

    End Function
    ''' <summary>
    ''' Prints filename through its shell print or printto verb. Only a print verb, which prints to
    ''' the default printer, is waited for, so that the previous default is put back afterwards.
    ''' </summary>
    Private Shared Function PrintFileNameWithShell(filename As String, Optional bQuiet As Boolean = False) As Boolean
        ' Starts as True, so a shell launch that raises no exception counts as success.
        Dim result As Boolean = True
        Dim startInfo As New ProcessStartInfo()
        Dim defaultName As String = Nothing
        If File.Exists(filename) Then
            Try
                startInfo = New ProcessStartInfo(filename)
                ' Verbs holds the file type's registered verb names and Contains matches
                ' case-sensitively, so both capitalizations are checked. Print is preferred over
                ' Printto.
                If startInfo.Verbs.Contains("Print") Then
                    startInfo.Verb = "Print"
                    defaultName = SetPDFPrinter()
                ElseIf startInfo.Verbs.Contains("print") Then
                    startInfo.Verb = "print"
                    defaultName = SetPDFPrinter()
                ElseIf startInfo.Verbs.Contains("Printto") Then
                    startInfo.Verb = "Printto"
                    ' Printto takes the printer name as its argument, so the default printer is
                    ' not switched and defaultName stays Nothing.
                    startInfo.Arguments = GetPDFPrinterName()
                ElseIf startInfo.Verbs.Contains("printto") Then
                    startInfo.Verb = "printto"
                    startInfo.Arguments = GetPDFPrinterName()
                Else
                    WriteToEventLog(String.Format("no shell association for file {0}", filename), EventLogEntryType.Warning,
                                    WIN2PDF_DESKTOP_VERSION, "Application")
                    ' Returns before any printer switch, so there is nothing to restore.
                    Return False
                End If
                Dim pi As New Process()
                startInfo.UseShellExecute = True
                ' With ErrorDialog set, Windows shows its own dialog if the file cannot be opened
                ' with the verb.
                startInfo.ErrorDialog = True
                pi.StartInfo = startInfo

                Try
                    If pi.Start() AndAlso defaultName IsNot Nothing Then pi.WaitForExit()
                Catch x As System.ComponentModel.Win32Exception
                    result = False
                    WriteExceptionToEventLog("process start Win32 Exception", x)
                Catch x As Exception
                    result = False
                    WriteExceptionToEventLog(String.Format("process start exception for {0} {1}", filename, startInfo.Verb), x)
                Finally
                    ' Restored in Finally, once the started program has ended, so a failed Start
                    ' still puts back the previous default printer.
                    If defaultName IsNot Nothing Then SetDefaultPrinter(defaultName)
                End Try
            Catch x As Exception
                DisplayException(x)
            End Try
        Else
            If Not bQuiet Then MsgBox(String.Format("File {0} does not exist", filename), MsgBoxStyle.Critical, WIN2PDF_DESKTOP_VERSION)
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Shows the SaveChanges form modally and returns its DialogResult. Any result other than Abort
    ''' deletes the working copy activefile, and Abort leaves it for another preview pass.
    ''' </summary>
    Public Shared Function SaveChanges(originalfile, activefile) As Integer
        Dim SavePDFForm As New SaveChanges
        SaveChanges = SavePDFForm.ShowDialog()
        If SaveChanges <> System.Windows.Forms.DialogResult.Abort Then
            DeleteWebTemp(activefile)
        End If
    End Function

    ''' <summary>
    ''' Lets the user pick a file, remembers its folder, and returns True for any picked file,
    ''' whatever the later printing result. False is returned only when the dialog is cancelled.
    ''' </summary>
    Friend Shared Function OpenPrintFile() As Boolean
        Dim filename As String = ""
        Dim OP As New System.Windows.Forms.OpenFileDialog
        OP.InitialDirectory = GetSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTOPENPATH, "")
        OP.Filter = "All files (*.*)|*.*"
        OP.FilterIndex = 1
        OP.RestoreDirectory = True
        OP.Title = WIN2PDF_DESKTOP_VERSION & " - Select Any File To Convert To PDF or XPS, or Any PDF file to View, Append, Prepend or Extract"
        If OP.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            OpenPrintFile = True
            SaveSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTOPENPATH, Path.GetDirectoryName(OP.FileName))
            filename = OP.FileName
            If filename IsNot Nothing Then
                If (Path.GetExtension(filename).ToUpper = ".PDF") Then
                    ' originalfile keeps the picked PDF, and activefile a temporary working copy
                    ' from GetWebTempFile that the preview works on.
                    originalfile = filename
                    activefile = GetWebTempFile(filename, True, False)
                    ' The preview is shown again each time SaveChanges returns Abort, and the loop
                    ' ends on any other choice.
                    Do
                        PdfPrintHelper.ShowPrintPreview()
                    Loop Until (SaveChanges(originalfile, activefile) <> System.Windows.Forms.DialogResult.Abort)
                ElseIf Not PrintFileNameDirect(filename) Then
                    PrintFileNameWithShell(filename)
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Copies an embedded manifest resource into filename. A missing resource throws
    ''' ArgumentException before any output file is opened.
    ''' </summary>
    Private Shared Sub CopyResource(ByVal resourceName As String, ByVal filename As String)
        Dim _assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Using resource As Stream = _assembly.GetManifestResourceStream(resourceName)
            If resource Is Nothing Then
                Throw New ArgumentException("No such resource", "resourceName")
            End If
            Using output As Stream = File.OpenWrite(filename)
                resource.CopyTo(output)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Appends the embedded win2pdf.pdf to the end of destFileName. The resource is extracted to a
    ''' fixed name in the temp folder, and the merged output goes to a temp file beside destFileName
    ''' that replaces it only if it is non-empty.
    ''' </summary>
    Public Shared Sub ExtractAndAppendTrailerPDF(ByVal cmd As String, ByVal destFileName As String)
        Dim pdffile As String = Path.GetTempPath() + "win2pdf.pdf"
        Dim tempFileName As String = destFileName + PDFTEMP_EXTENSION
        CopyResource("Win2PDF_Desktop.win2pdf.pdf", pdffile)
        ' cmd arrives as a folder and is rebuilt into a full win2pdfe.exe append command line. It
        ' is used only if the in-process merge fails.
        cmd = cmd + "\win2pdfe.exe append """ + destFileName + """ """ + pdffile + """ """ + tempFileName + """"
        If Not DocoticMergeDocuments(destFileName, pdffile, tempFileName) Then
            MyShell(cmd, True)
        End If
        ' A missing or zero-length temp file leaves destFileName untouched, so a failed merge does
        ' not destroy the original.
        If File.Exists(tempFileName) AndAlso My.Computer.FileSystem.GetFileInfo(tempFileName).Length > 0 Then
            If File.Exists(destFileName) Then File.Delete(destFileName)
            File.Move(tempFileName, destFileName)
        End If
        ' The extracted trailer PDF is deleted whether or not the merge succeeded.
        File.Delete(pdffile)
    End Sub
End Class
