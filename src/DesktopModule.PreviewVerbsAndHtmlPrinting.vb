' Option Compare Text makes the = and Select Case string tests in this file ignore case, so a verb
' such as "Extract" or a paper size such as "A4" still matches. HandlePDFVerb runs a page-editing
' verb through the Docotic-based helpers first. When those fail, it falls back to an external
' command line built from the printer driver directory, then points the shared activefile and
' originalfile paths at the result. Folder choices and page ranges are kept as registry values,
' and the printing helpers pass the output PDF name to the printer through a saved setting before
' they print. PrintHTMLPage blocks on an asynchronous converter, and the other helpers map paper
' sizes, find the parent process and probe driver files.
Option Compare Text

Imports BitMiracle.Docotic
Imports BitMiracle.Docotic.Pdf
Imports System.IO
Imports System.Management

Partial Public Class DesktopModule


    ''' <summary>
    ''' Registry value that holds the initial folder for the save dialogs of the extracttext,
    ''' extracttextunformatted and makesearchable verbs.
    ''' </summary>
    Private Const WIN2PDF_EXTRACTDIRECTORY As String = "PDFExtractFolder"
    ''' <summary>
    ''' This value and PDFPagesTo are written with the chosen page range just before extract or
    ''' delete runs, so the range survives between runs.
    ''' </summary>
    Private Const WIN2PDF_PAGESFROM As String = "PDFPagesFrom"
    Private Const WIN2PDF_PAGESTO As String = "PDFPagesTo"
    ''' <summary>
    ''' These append and prepend folder values are read as the dialog start folder, and are
    ''' rewritten with the picked file's folder once that file is found to exist.
    ''' </summary>
    Private Const WIN2PDF_APPENDDIRECTORY As String = "PDFAppendFolder"
    Private Const WIN2PDF_PREPENDDIRECTORY As String = "PDFPrependFolder"


    ''' <summary>
    ''' PagesFrom and PagesTo are 1-based page bounds that are checked against NumPages. A verb that
    ''' matches none of the branches and is not "splitpages" is treated like "prepend".
    ''' </summary>
    Public Shared Sub HandlePDFVerb(verb As String, PagesFrom As Long, PagesTo As Long, filename As String,
                             NumPages As Long)
        Dim commandline As String
        Dim bIsLicensed As Boolean

        ' The driver directory is the base of every fallback command line, and "\win2pdfe.exe ..."
        ' is appended to it below.
        commandline = GetPrinterDriverDirectory()
        ' The Boolean returned here is used as the licensing state, and only the extract and
        ' delete verbs check it.
        bIsLicensed = CenterWindow()

        If verb = "extract" Or verb = "delete" Then
            If Not bIsLicensed Then
                DisplayLicenseWindow()
                Try
                    Process.Start("http://www.vendor.example/purchase/purchase.htm")
                Catch ex As ComponentModel.Win32Exception
                End Try
                Exit Sub
            ElseIf PagesFrom > 1 Or PagesTo < NumPages Then
                ' The delete command line takes activefile as its source, but split takes
                ' filename. Both then name activefile as the output further on.
                If verb = "delete" Then
                    commandline = commandline & "\win2pdfe.exe delete """ & activefile & """ """
                Else
                    commandline = commandline & "\win2pdfe.exe split """ & filename & """ """
                End If

                ' If no document is active, the command line built so far is dropped and nothing
                ' is written or changed.
                If Not activefile Is Nothing Then
                    My.Computer.Registry.SetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_PAGESFROM, PagesFrom.ToString)
                    My.Computer.Registry.SetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_PAGESTO, PagesTo.ToString)
                    commandline = commandline & activefile & """ " & PagesFrom.ToString & " " & PagesTo.ToString

                    Dim newfile As String
                    ' The Docotic helpers write into a sibling path, for example "C:\t\a.pdf"
                    ' becomes "C:\t\a.pdf.pdf". The external command line writes into activefile
                    ' instead.
                    newfile = activefile & ".pdf"
                    If verb = "delete" Then
                        ' The external tool runs when the library call returns False, or when
                        ' activefile is missing or has zero length afterwards. OrElse stops the
                        ' checks as soon as one of them holds.
                        If Not DocoticDeletePages(activefile, PagesFrom, PagesTo, newfile) OrElse
                           Not IO.File.Exists(activefile) OrElse My.Computer.FileSystem.GetFileInfo(activefile).Length = 0 Then _
                              MyShell(commandline, True)
                    Else
                        If Not DocoticExtractPages(activefile, PagesFrom, PagesTo, newfile) OrElse
                           Not IO.File.Exists(activefile) OrElse My.Computer.FileSystem.GetFileInfo(activefile).Length = 0 Then _
                              MyShell(commandline, True)
                    End If
                    ' A fresh temp copy of the edited output becomes the active document. The
                    ' intermediate file is then deleted, and the modified flag marks the preview
                    ' as changed.
                    activefile = GetWebTempFile(newfile, True, False)
                    IO.File.Delete(newfile)
                    activefile_modified = True
                End If
            End If
        ElseIf verb = "extracttext" Then
            Dim objSave As New SaveFileDialog() With {
                    .Title = WIN2PDF_DESKTOP_VERSION & " - Save Extracted Text",
                    .InitialDirectory = My.Computer.Registry.GetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_EXTRACTDIRECTORY, ""),
                    .Filter = "Text Files (*.TXT)|*.TXT"
                }
            objSave.InitialDirectory = IO.Path.GetDirectoryName(filename)
            objSave.FileName = IO.Path.GetFileNameWithoutExtension(filename)
            objSave.FilterIndex = 1
            objSave.RestoreDirectory = True
            If objSave.ShowDialog() = DialogResult.OK Then
                ' The formatted export reads from originalfile, while the Docotic pass that
                ' follows reads from activefile and writes to the same chosen path.
                If Not frmConvertFolder.ConvertFile(originalfile, objSave.FileName, "textformatted", False) Then MsgBox("Could not export file.", MsgBoxStyle.Exclamation, WIN2PDF_DESKTOP_VERSION)
                DocoticExtractText(activefile, objSave.FileName, 1, -1)
            End If
        ElseIf verb = "extracttextunformatted" Then
            Dim objSave As New SaveFileDialog() With {
                    .Title = WIN2PDF_DESKTOP_VERSION & " - Save Extracted Text",
                    .InitialDirectory = My.Computer.Registry.GetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_EXTRACTDIRECTORY, ""),
                    .Filter = "Text Files (*.TXT)|*.TXT"
                }
            objSave.InitialDirectory = IO.Path.GetDirectoryName(filename)
            objSave.FileName = IO.Path.GetFileNameWithoutExtension(filename)
            objSave.FilterIndex = 1
            objSave.RestoreDirectory = True
            If objSave.ShowDialog() = DialogResult.OK Then
                ' The unformatted export has only the converter pass, and a failure is reported
                ' with a message box.
                If Not frmConvertFolder.ConvertFile(originalfile, objSave.FileName, "textunformatted", False) Then MsgBox("Could not export file.", MsgBoxStyle.Exclamation, WIN2PDF_DESKTOP_VERSION)
            End If
        ElseIf verb = "makesearchable" Then
            Dim objSave As New SaveFileDialog() With {
                    .Title = WIN2PDF_DESKTOP_VERSION & " - Make PDF Searchable",
                    .InitialDirectory = My.Computer.Registry.GetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_EXTRACTDIRECTORY, ""),
                    .Filter = PDF_FILTER
                }
            objSave.InitialDirectory = IO.Path.GetDirectoryName(filename)
            objSave.FileName = IO.Path.GetFileNameWithoutExtension(filename) & "-searchable"
            objSave.FilterIndex = 1
            objSave.RestoreDirectory = True
            If objSave.ShowDialog() = DialogResult.OK Then
                ' The wait cursor stays on while OCR runs. The OCR language comes from a stored
                ' setting, and "eng" is used when none is saved.
                Application.UseWaitCursor = True
                OcrAndMakeSearchable.OCRMain(activefile, objSave.FileName,
                                                MyGetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, REGSTR_OCR_LANGUAGE, "eng", Microsoft.Win32.RegistryValueOptions.None))
                Application.UseWaitCursor = False
            End If
        ElseIf verb = "rotate" Then
            ' This rotates page PagesFrom by 90 degrees and writes back over the source, because
            ' the input and output paths are both filename. PagesTo is not used here.
            DocoticRotatePage(filename, 90, PagesFrom, filename)
        ElseIf verb <> "splitpages" Then
            Dim objSave As New SaveFileDialog() With {
                    .Filter = PDF_FILTER,
                    .FilterIndex = 1,
                    .RestoreDirectory = True
                }
            If verb = "append" Then
                objSave.Title = WIN2PDF_DESKTOP_VERSION & " - Choose Final Appended PDF"
                objSave.InitialDirectory = My.Computer.Registry.GetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_APPENDDIRECTORY,
                                                                       "")
            Else
                objSave.Title = WIN2PDF_DESKTOP_VERSION & " - Choose Final Prepended PDF"
                objSave.InitialDirectory = My.Computer.Registry.GetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_PREPENDDIRECTORY,
                                                                       "")
            End If
            ' The picked PDF must already exist, because it is merged with the current document
            ' and then replaced by the result. For that reason no overwrite prompt is shown.
            objSave.OverwritePrompt = False
            objSave.CheckFileExists = True
            If objSave.ShowDialog() = DialogResult.OK Then
                Dim filename1 As String = objSave.FileName
                ' The merge is written to a temporary name beside the picked file, made from its
                ' path plus the temp extension, and is moved over the picked file only after it
                ' succeeds.
                Dim targetfilename As String = objSave.FileName & PDFTEMP_EXTENSION
                If Not filename1 Is Nothing AndAlso IO.File.Exists(filename1) Then
                    If verb = "append" Then
                        My.Computer.Registry.SetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_APPENDDIRECTORY,
                                                      IO.Path.GetDirectoryName(filename1))

                        ' For append, the picked file's pages come first and the current document
                        ' follows. Main gets the same four-part argument list as the command line
                        ' and runs in process, and a nonzero return triggers the external
                        ' fallback.
                        commandline = commandline & "\win2pdfe.exe append """ & filename1 & """ """ & filename &
                                      """ """ &
                                      targetfilename & """"
                        If Not Main(New String() {"append", filename1, filename, targetfilename}) = 0 Then _
                            MyShell(commandline, True)
                    Else
                        My.Computer.Registry.SetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_PREPENDDIRECTORY,
                                                      IO.Path.GetDirectoryName(filename1))

                        ' For prepend, the inputs are swapped, so the current document's pages
                        ' come first.
                        commandline = commandline & "\win2pdfe.exe append """ & filename & """ """ & filename1 &
                                      """ """ & targetfilename & """"
                        If Not Main(New String() {"append", filename, filename1, targetfilename}) = 0 Then _
                            MyShell(commandline, True)
                    End If
                    ' Success means the temp output exists and is not empty. The picked file is
                    ' then deleted, the temp file is renamed onto its path, and that path becomes
                    ' both the original and, through a temp copy, the active document.
                    If IO.File.Exists(targetfilename) AndAlso My.Computer.FileSystem.GetFileInfo(targetfilename).Length > 0 Then
                        Try
                            If IO.File.Exists(filename1) Then IO.File.Delete(filename1)
                            IO.File.Move(targetfilename, filename1)
                            activefile = GetWebTempFile(filename1, True, False)
                            originalfile = filename1
                        Catch ex As Exception
                            DisplayException(ex)
                        End Try
                    Else
                        ' The message names the verb and the picked file, for example "Could not
                        ' append to report.pdf".
                        MsgBox("Could not " & verb & " to " & IO.Path.GetFileName(filename1),
                               MsgBoxStyle.Exclamation, WIN2PDF_DESKTOP_VERSION)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the value twice. SaveSetting stores it under the VB program-settings area, and the
    ''' registry write stores it directly at HKCU\Software\CompanyName\ProductName, for example
    ''' "Software\A\B".
    ''' </summary>
    Private Sub SaveResult(CompanyName As String, ProductName As String, ValueName As String, Value As String)

        SaveSetting(CompanyName, ProductName, ValueName, Value)

        Dim regKey As Microsoft.Win32.RegistryKey
        Dim registryPath As String
        registryPath = "Software\" & CompanyName & "\" & ProductName
        ' CreateSubKey opens the key if it exists or creates it otherwise. The null check skips
        ' the write when no key comes back.
        regKey =
                Microsoft.Win32.Registry.CurrentUser.CreateSubKey(registryPath,
                                                                  Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        If Not regKey Is Nothing Then
            regKey.SetValue(ValueName, Value)
            regKey.Close()
        End If
    End Sub

    Private Shared Sub DisplayAutoNameConfig()
        Dim c As New AutoNameConfig
        c.ShowDialog()
    End Sub

    Private Shared Sub DisplayConvertFolder()
        Dim c As New frmConvertFolder(Nothing, False)
        c.ShowDialog()
    End Sub

    ''' <summary>
    ''' Prints the command-line syntax to the console, one operation form per line. Optional
    ''' trailing arguments are shown as separate lines.
    ''' </summary>
    Private Shared Sub DisplayUsage()
        Console.WriteLine("Usage: win2pdfd.exe [operation] [arguments...]")
        Console.WriteLine("where operation is one of:")

        Console.WriteLine("   version")

        Console.WriteLine("   exportsettings filename")
        Console.WriteLine("   importsettings filename")

        Console.WriteLine("   printpdf sourcefile printername")
        Console.WriteLine("   printpdf sourcefile printername startpage endpage")
        Console.WriteLine("   printpdf sourcefile printername outputfile")

        Console.WriteLine("   printpdfdirect sourcefile printername")
        Console.WriteLine("   printpdfdirect sourcefile printername startpage endpage")

        Console.WriteLine("   previewpdf sourcefile")

        Console.WriteLine("   append file1 file2 mergedfile")

        Console.WriteLine("   compress sourcefile compressratio destfile")
        Console.WriteLine("   compress sourcefile compressratio destfile forcejpeg2000")
        Console.WriteLine("   extractpages sourcefile startpage endpage destfile")
        Console.WriteLine("   deletepages sourcefile startpage endpage destfile")
        Console.WriteLine("   splitpages sourcefile destfolder splitincrement oddpages")
        Console.WriteLine("   splitpagesdelete sourcefile destfolder splitincrement oddpages")
        Console.WriteLine("   splitpagesaftersearch sourcefile destfolder searchtext")
        Console.WriteLine("   rotatepages sourcefile rotationdegrees pagenum destfile")

        Console.WriteLine("   encrypt sourcefile destfile permissions encryptiontype ownerpass userpass")
        Console.WriteLine("   watermark sourcefile watarmarkfile destfile mode excludepre excludepost")
        Console.WriteLine("   extracttext sourcefile destfile formatting")
        Console.WriteLine("   convert sourcefile")

        Console.WriteLine("   makesearchable sourcefile destfile")

        Console.WriteLine("   pdf2jpg sourcepdf destjpg pagenumber")
        Console.WriteLine("   pdf2jpg sourcepdf destjpg startpage endpage")
        Console.WriteLine("   pdf2jpggray sourcepdf destjpg pagenumber")
        Console.WriteLine("   pdf2jpggray sourcepdf destjpg startpage endpage")
        Console.WriteLine("   pdf2png sourcepdf destjpg pagenumber")
        Console.WriteLine("   pdf2png sourcepdf destjpg startpage endpage")
        Console.WriteLine("   pdf2pngtransparent sourcepdf destjpg pagenumber")
        Console.WriteLine("   pdf2pngtransparent sourcepdf destjpg startpage endpage")
        Console.WriteLine("   pdf2pnggray sourcepdf destjpg pagenumber")
        Console.WriteLine("   pdf2pnggray sourcepdf destjpg startpage endpage")
        Console.WriteLine("   pdf2pnggraytransparent sourcepdf destjpg pagenumber")
        Console.WriteLine("   pdf2pnggraytransparent sourcepdf destjpg startpage endpage")

        Console.WriteLine("   pdf2tiff sourcepdf desttiff pagenumber")
        Console.WriteLine("   pdf2tiff sourcepdf desttiff pagenumber xresolution yresolution")
        Console.WriteLine("   pdf2tiff sourcepdf desttiff startpage endpage")
        Console.WriteLine("   pdf2tiff sourcepdf desttiff startpage endpage xresolution yresolution")

        Console.WriteLine("   pdf2tifftransparent sourcepdf desttiff pagenumber")
        Console.WriteLine("   pdf2tifftransparent sourcepdf desttiff pagenumber xresolution yresolution")
        Console.WriteLine("   pdf2tifftransparent sourcepdf desttiff startpage endpage")
        Console.WriteLine("   pdf2tifftransparent sourcepdf desttiff startpage endpage xresolution yresolution")

        Console.WriteLine("   pdf2tiffgray sourcepdf desttiff pagenumber")
        Console.WriteLine("   pdf2tiffgray sourcepdf desttiff pagenumber xresolution yresolution")
        Console.WriteLine("   pdf2tiffgray sourcepdf desttiff startpage endpage")
        Console.WriteLine("   pdf2tiffgray sourcepdf desttiff startpage endpage xresolution yresolution")

        Console.WriteLine("   pdf2tiffmono sourcepdf desttiff pagenumber")
        Console.WriteLine("   pdf2tiffmono sourcepdf desttiff pagenumber xresolution yresolution")
        Console.WriteLine("   pdf2tiffmono sourcepdf desttiff startpage endpage")
        Console.WriteLine("   pdf2tiffmono sourcepdf desttiff startpage endpage xresolution yresolution")

        Console.WriteLine("   pdf2docx sourcepdf destdoc")
        Console.WriteLine("   pdf2doc sourcepdf destdoc")

        Console.WriteLine("   imagepdf sourcepdf destpdf colormode")
        Console.WriteLine("   tiff2pdf sourcepdf destpdf")
        Console.WriteLine("   tiff2pdfa sourcepdf destpdf")
        Console.WriteLine("   jpg2pdf sourcepdf destpdf")
        Console.WriteLine("   jpg2pdfa sourcepdf destpdf")
        Console.WriteLine("   png2pdf sourcepdf destpdf")
        Console.WriteLine("   png2pdfa sourcepdf destpdf")
        Console.WriteLine("   bmp2pdf sourcepdf destpdf")
        Console.WriteLine("   bmp2pdfa sourcepdf destpdf")
        Console.WriteLine("   gif2pdf sourcepdf destpdf")
        Console.WriteLine("   gif2pdfa sourcepdf destpdf")
        Console.WriteLine("   image2pdf sourceimage destpdf")
        Console.WriteLine("   image2pdfa sourceimage destpdf")
        Console.WriteLine("   html2pdf sourcehtml destpdf")
        Console.WriteLine("   html2pdf sourcehtml destpdf papersize timeout marginleft margintop marginright marginbottom")
        Console.WriteLine("   xps2pdf sourcexps destpdf")
        Console.WriteLine("   docx2pdf sourcedoc destpdf")
        Console.WriteLine("   doc2pdf sourcedoc destpdf")

        Console.WriteLine("   pagecount sourcepdf")

        Console.WriteLine("   sign sourcepdf destpdf certificatename certificatepass")
        Console.WriteLine("   sign sourcepdf destpdf certificatename certificatepass reason location contactinfo")

        Console.WriteLine("   setpdfversion sourcepdf version destpdf")

        Console.WriteLine("   batchconvert sourcefolder destfolder destformat")
        Console.WriteLine("   batchconvert sourcefolder destfolder destformat savetype includesubfolders")

        Console.WriteLine("   watchconvert watchfolder completedfolder convertedfolder destformat")

    End Sub

    ''' <summary>
    ''' The output name goes into a setting that the print path reads, and its name depends on
    ''' waitforcomplete. Direct printing is tried first and shell printing only if that fails. The
    ''' function returns False only when both attempts fail.
    ''' </summary>
    Private Shared Function ShellPrintFileNameToWin2PDF(filename As String, outfilename As String, waitforcomplete As Boolean) As Boolean
        Dim result As Boolean = True
        Dim settingname As String = "PDFFileName"
        If waitforcomplete Then settingname = REGSTR_PDFPOSTFILENAME
        SaveSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, settingname, outfilename)
        If Not PrintFileNameDirectEx(filename, IO.Path.GetExtension(filename)) AndAlso Not PrintFileNameWithShell(filename, True) Then
            result = False
            ' After a failed print, the pending setting is removed so a stale output name is not
            ' left for a later job. A failure to delete it is ignored.
            If GetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, settingname, "") IsNot "" Then
                Try
                    DeleteSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, settingname)
                Catch ex As Exception
                End Try
            End If
        End If
        If waitforcomplete Then
            ' When waiting, this polls until the setting reads empty again, yielding the thread on
            ' each pass. The function returns only after that.
            While GetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, settingname, "") IsNot ""
                System.Threading.Thread.Sleep(0)
            End While
        End If
        Return result
    End Function

    ''' <summary>
    ''' Output PDF path that PrintDocument writes into the "PDFFileName" setting before it prints.
    ''' </summary>
    Private Shared Property html_pdffilename As String

    ''' <summary>
    ''' Both paths are required and are checked first. The margins, timeout, paper size and header
    ''' and footer templates are passed unchanged to convertUrlToPdfAsync.
    ''' </summary>
    Public Shared Function PrintHTMLPage(address As String,
                                  pdffile As String,
                                  interactive As Boolean,
                                  Optional paperSize As String = "letter",
                                  Optional timeout As Integer = 0,
                                  Optional marginleft As Integer = 0,
                                  Optional margintop As Integer = 0,
                                  Optional marginright As Integer = 0,
                                  Optional marginbottom As Integer = 0,
                                  Optional headertemplate As String = Nothing,
                                  Optional footertemplate As String = Nothing) _
        As Boolean

        If String.IsNullOrEmpty(pdffile) Then Throw New ArgumentException($"'{NameOf(pdffile)}' cannot be null or empty", NameOf(pdffile))
        If String.IsNullOrEmpty(address) Then Throw New ArgumentException($"'{NameOf(address)}' cannot be null or empty", NameOf(address))

        LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
        ' The async conversion runs on a thread-pool task and the caller blocks on it, so the
        ' awaited work does not need the caller's synchronization context.
        ' GetAwaiter().GetResult() rethrows the original exception rather than an
        ' AggregateException.
        Task.Run(Async Function()
                     Await convertUrlToPdfAsync(address, pdffile, interactive, paperSize, timeout, marginleft, margintop, marginright,
                                           marginbottom, headertemplate, footertemplate)
                 End Function).GetAwaiter().GetResult()

        ' The result is judged by the output alone: True only if the PDF exists and is longer than
        ' zero bytes.
        Return File.Exists(pdffile) AndAlso My.Computer.FileSystem.GetFileInfo(pdffile).Length > 0
    End Function

    ''' <summary>
    ''' Maps a paper-size name to a PdfPaperSize. A "-landscape" suffix keeps the same size and sets
    ''' isLandscape, so "a4-landscape" gives A4 and True. psize must not be Nothing, because ToLower
    ''' is called on it.
    ''' </summary>
    Private Shared Sub GetPaperSize(psize As String, ByRef pdfpapersize As PdfPaperSize, ByRef isLandscape As Boolean)
        isLandscape = False
        Select Case psize.ToLower
            Case "letter"
                pdfpapersize = PdfPaperSize.Letter
            Case "letter-landscape"
                pdfpapersize = PdfPaperSize.Letter
                isLandscape = True
            Case "lettersmall"
                pdfpapersize = PdfPaperSize.LetterSmall
            Case "lettersmall-landscape"
                pdfpapersize = PdfPaperSize.LetterSmall
                isLandscape = True
            Case "tabloid"
                pdfpapersize = PdfPaperSize.Tabloid
            Case "tabloid-landscape"
                pdfpapersize = PdfPaperSize.Tabloid
                isLandscape = True
            Case "legal"
                pdfpapersize = PdfPaperSize.Legal
            Case "legal-landscape"
                pdfpapersize = PdfPaperSize.Legal
                isLandscape = True
            Case "a2"
                pdfpapersize = PdfPaperSize.A2
            Case "a2-landscape"
                pdfpapersize = PdfPaperSize.A2
                isLandscape = True
            Case "a3"
                pdfpapersize = PdfPaperSize.A3
            Case "a3-landscape"
                pdfpapersize = PdfPaperSize.A3
                isLandscape = True
            Case "a4"
                pdfpapersize = PdfPaperSize.A4
            Case "a4-landscape"
                pdfpapersize = PdfPaperSize.A4
                isLandscape = True
            Case "a4small"
                pdfpapersize = PdfPaperSize.A4Small
            Case "a4small-landscape"
                pdfpapersize = PdfPaperSize.A4Small
                isLandscape = True
            Case "a5"
                pdfpapersize = PdfPaperSize.A5
            Case "a5-landscape"
                pdfpapersize = PdfPaperSize.A5
                isLandscape = True
            Case "csheet"
                pdfpapersize = PdfPaperSize.Csheet
            Case "csheet-landscape"
                pdfpapersize = PdfPaperSize.Csheet
                isLandscape = True
            Case "dsheet"
                pdfpapersize = PdfPaperSize.Dsheet
            Case "dsheet-landscape"
                pdfpapersize = PdfPaperSize.Dsheet
                isLandscape = True
            Case "esheet"
                pdfpapersize = PdfPaperSize.Esheet
            Case "esheet-landscape"
                pdfpapersize = PdfPaperSize.Esheet
                isLandscape = True
            ' An unknown name shows an error and falls back to Letter portrait, because
            ' isLandscape was already reset to False.
            Case Else
                DisplayError("Invalid paper size", False)
                pdfpapersize = PdfPaperSize.Letter
        End Select
    End Sub


    ''' <summary>
    ''' Set to True by PrintDocument once the browser page has been sent to the printer.
    ''' </summary>
    Private Shared Property pageprinted As Boolean

    ''' <summary>
    ''' This has the signature of a WebBrowser DocumentCompleted handler, so the page prints only
    ''' after loading ends. The printer name returned by SetPDFPrinter is passed back to
    ''' SetDefaultPrinter afterwards.
    ''' </summary>
    Private Shared Sub PrintDocument(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        Dim wb = CType(sender, WebBrowser)
        Dim prevprinter As String = SetPDFPrinter()
        ' The output name has to be stored before Print is called, so that the print job can find
        ' it.
        SaveSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, "PDFFileName", html_pdffilename)
        wb.Print()
        MessageBox.Show("print " & wb.Url.ToString)
        Console.WriteLine("converting " & wb.Url.ToString)
        If Not prevprinter Is Nothing Then SetDefaultPrinter(prevprinter)
        pageprinted = True
    End Sub

    Public Shared Function GetParent(ByVal process As Process) As Process
        Try
            ' Looks up this process's row in WMI Win32_Process and turns its ParentProcessId into
            ' a Process. It returns Nothing when there is no row, and also when the lookup throws,
            ' for example because the parent has already exited.
            Using query = New ManagementObjectSearcher("SELECT * FROM Win32_Process WHERE ProcessId=" & process.Id)
                Return query.[Get]().OfType(Of ManagementObject)() _
                    .Select(Function(p) System.Diagnostics.Process.GetProcessById(CInt(CUInt(p("ParentProcessId"))))) _
                    .FirstOrDefault()
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Sub HideWindowIfNotCMD()
        Try
            Dim parent = GetParent(Process.GetCurrentProcess())
            ' If GetParent returned Nothing, this line throws, and the Catch logs the error, so
            ' the window stays as it is.
            Dim parentName As String = parent.ProcessName.ToUpper()
            Dim currentName As String = System.IO.Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location.ToUpper)
            ' The console is hidden unless the parent's upper-cased name contains "CMD" or this
            ' executable's own name. For example, a launch from "explorer" is hidden, but one from
            ' "cmd" keeps the console.
            If Not parentName.Contains("CMD") AndAlso Not parentName.Contains(currentName) Then ShowWindow(GetConsoleWindow(), SW_HIDE)
            SetForegroundWindow(CInt(Process.GetCurrentProcess().MainWindowHandle))
        Catch ex As Exception
            WriteExceptionToEventLog("HideWindowIfNotCmd", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when win2pdfc.dll is in the driver directory. Otherwise it returns True only
    ''' when win2pdf.exe is absent from that directory.
    ''' </summary>
    Public Shared Function IsWin2PDFProInstalled() As Boolean
        Dim retval As Boolean
        retval = File.Exists(GetPrinterDriverDirectory() & "\win2pdfc.dll")
        If retval = False Then retval = Not File.Exists(GetPrinterDriverDirectory() & "\win2pdf.exe")
        Return retval
    End Function

End Class
