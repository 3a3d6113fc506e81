Imports System.IO

''' <summary>
''' Converts files between formats, one at a time, a folder at a time, or as they arrive in a
''' watched folder.
''' </summary>
Public Class frmConvertFolder
    Inherits Form

    ' The window this one centres on, and whether it shows the watch folder controls or the
    ' batch ones.
    Private ReadOnly ownerForm As Form
    Private ReadOnly watchMode As Boolean
    ' Set by the Stop button and on closing; a running WatchFolder ends at its next look.
    Private stopWatching As Boolean
    ' How often WatchFolder looks into the watch folder, in milliseconds.
    Private Const WATCH_INTERVAL As Integer = 1000
    ' The target formats ConvertFile handles.
    Private Shared ReadOnly Formats As String() = {"pdf", "docx", "doc", "rtf", "odt", "txt", "textformatted", "textunformatted", "xps"}

    Public Sub New(owner As Form, watchMode As Boolean)
        InitializeComponent()
        ownerForm = owner
        Me.watchMode = watchMode
        cboFormat.Items.AddRange(Formats)
        cboFormat.SelectedIndex = 0
        cboSaveType.Items.AddRange({"individual"})
        cboSaveType.SelectedIndex = 0
        ' Watch mode: watch, completed and converted folders; batch mode: source and output
        ' folders, save type and subfolders.
        lblDone.Visible = watchMode
        txtDone.Visible = watchMode
        btnBrowseDone.Visible = watchMode
        btnStop.Visible = watchMode
        btnSaveService.Visible = watchMode
        lblSaveType.Visible = Not watchMode
        cboSaveType.Visible = Not watchMode
        chkSubfolders.Visible = Not watchMode
        If watchMode Then
            Text = "Watch Folder and Convert"
            lblSource.Text = "Watch folder:"
            lblOutput.Text = "Converted folder:"
            btnStart.Text = "Start Watch"
        End If
    End Sub

    ''' <summary>
    ''' True for the target formats ConvertFile handles: pdf, textformatted, textunformatted,
    ''' docx, doc, rtf, odt, txt and xps (any case).
    ''' </summary>
    Public Shared Function ValidConvertFormat(fmt As String) As Boolean
        Return Not String.IsNullOrEmpty(fmt) AndAlso Formats.Contains(fmt.ToLowerInvariant())
    End Function

    ''' <summary>
    ''' Converts one file to fmt. "pdf" takes every kind directconvert_format_supported names;
    ''' the text and word-processing targets take a PDF, other inputs being made into a
    ''' temporary PDF first. Returns True only on success; failures are reported and give False.
    ''' </summary>
    Public Shared Function ConvertFile(src As String, dest As String, fmt As String, landscape As Boolean) As Boolean
        Try
            If String.IsNullOrEmpty(src) OrElse String.IsNullOrEmpty(dest) OrElse String.IsNullOrEmpty(fmt) Then Return False
            If Not File.Exists(src) Then
                DisplayError("input file not found: " & src, False)
                Return False
            End If
            Dim ext As String = Path.GetExtension(src).ToUpperInvariant()
            Dim target As String = fmt.ToLowerInvariant()

            If target = "pdf" Then
                If directconvert_image_format_supported(ext) Then
                    Return Win2PDFDesktop.TiffToPdf.convert(src, dest, False, 0, 0)
                End If
                Select Case ext
                    Case ".PDF"
                        If Not String.Equals(Path.GetFullPath(src), Path.GetFullPath(dest), StringComparison.OrdinalIgnoreCase) Then
                            File.Copy(src, dest, True)
                        End If
                        Return File.Exists(dest)
                    Case ".DOCX", ".DOC", ".ODT", ".TXT", ".RTF"
                        Return GemboxDOCX2PDF.GemboxDOCX2PDF.Convert(src, dest, "pdf", landscape)
                    Case ".XPS", ".OXPS"
                        Return XPS2PDF(src, dest)
                    Case ".HTML", ".HTM", ".MHTML", ".JS", ".SVG"
                        Return PrintHTMLPage(Path.GetFullPath(src), dest, False, If(landscape, "letter-landscape", "letter"))
                    Case Else
                        Return False
                End Select
            End If

            If Not ValidConvertFormat(target) Then Return False

            ' The remaining targets read a PDF; any other input is made into one first.
            Dim pdf As String = src
            Dim tempPdf As String = Nothing
            Try
                If ext <> ".PDF" Then
                    If Not directconvert_format_supported(ext) Then Return False
                    tempPdf = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".pdf")
                    If Not ConvertFile(src, tempPdf, "pdf", landscape) Then Return False
                    pdf = tempPdf
                End If

                Select Case target
                    Case "textformatted"
                        Return CBool(DocoticExtractText(pdf, dest, 1))
                    Case "textunformatted"
                        Return CBool(DocoticExtractText(pdf, dest, 0))
                    Case "xps"
                        Return PdfToXps(pdf, dest)
                    Case Else
                        ' GemboxPDF2DOCX takes the format from dest's extension, so a dest named
                        ' otherwise is written under a temporary name and moved.
                        If Path.GetExtension(dest).TrimStart("."c).ToLowerInvariant() = target Then
                            Return GemboxPDF2DOCX.GemboxPDF2DOCX.Convert(pdf, dest, "")
                        End If
                        Dim tmp As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & "." & target)
                        If Not GemboxPDF2DOCX.GemboxPDF2DOCX.Convert(pdf, tmp, "") Then Return False
                        If File.Exists(dest) Then File.Delete(dest)
                        File.Move(tmp, dest)
                        Return True
                End Select
            Finally
                If tempPdf IsNot Nothing AndAlso File.Exists(tempPdf) Then File.Delete(tempPdf)
            End Try
        Catch ex As Exception
            DisplayException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes pdf as an XPS document whose pages each hold the PDF page drawn as a 150 dpi image.
    ''' </summary>
    Private Shared Function PdfToXps(pdf As String, dest As String) As Boolean
        Const ns As String = "xmlns=""http://schemas.microsoft.com/xps/2005/06"""
        Dim options = BitMiracle.Docotic.Pdf.PdfDrawOptions.Create()
        options.HorizontalResolution = 150
        options.VerticalResolution = 150
        options.Compression = BitMiracle.Docotic.Pdf.ImageCompressionOptions.CreatePng()
        Using doc As New BitMiracle.Docotic.Pdf.PdfDocument(pdf, New BitMiracle.Docotic.Pdf.PdfStandardDecryptionHandler(_password)),
              zip As New IO.Compression.ZipArchive(File.Create(dest), IO.Compression.ZipArchiveMode.Create)
            Dim add = Sub(name As String, text As String)
                          Using w As New StreamWriter(zip.CreateEntry(name).Open())
                              w.Write(text)
                          End Using
                      End Sub
            add("[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types"">" &
                "<Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/>" &
                "<Default Extension=""fdseq"" ContentType=""application/vnd.ms-package.xps-fixeddocumentsequence+xml""/>" &
                "<Default Extension=""fdoc"" ContentType=""application/vnd.ms-package.xps-fixeddocument+xml""/>" &
                "<Default Extension=""fpage"" ContentType=""application/vnd.ms-package.xps-fixedpage+xml""/>" &
                "<Default Extension=""png"" ContentType=""image/png""/></Types>")
            add("_rels/.rels", "<Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships"">" &
                "<Relationship Type=""http://schemas.microsoft.com/xps/2005/06/fixedrepresentation"" Target=""/FixedDocumentSequence.fdseq"" Id=""R0""/></Relationships>")
            add("FixedDocumentSequence.fdseq", "<FixedDocumentSequence " & ns & "><DocumentReference Source=""/Documents/1/FixedDocument.fdoc""/></FixedDocumentSequence>")
            Dim pages As New Text.StringBuilder
            For i As Integer = 1 To doc.PageCount
                Using image = zip.CreateEntry("Resources/" & i & ".png").Open()
                    doc.Pages(i - 1).Save(image, options)
                End Using
                ' XPS measures in 1/96 inch, the PDF in points.
                Dim box As String = String.Format(Globalization.CultureInfo.InvariantCulture, "0,0,{0:0.##},{1:0.##}", doc.Pages(i - 1).Width * 96 / 72, doc.Pages(i - 1).Height * 96 / 72)
                Dim size = box.Split(","c)
                add("Documents/1/Pages/" & i & ".fpage", String.Format("<FixedPage Width=""{0}"" Height=""{1}"" {2} xml:lang=""en-US""><Path Data=""M 0,0 L {0},0 {0},{1} 0,{1} Z""><Path.Fill>" &
                    "<ImageBrush ImageSource=""/Resources/{3}.png"" Viewbox=""{4}"" ViewboxUnits=""Absolute"" Viewport=""{4}"" ViewportUnits=""Absolute""/></Path.Fill></Path></FixedPage>", size(2), size(3), ns, i, box))
                pages.Append("<PageContent Source=""/Documents/1/Pages/" & i & ".fpage""/>")
            Next
            add("Documents/1/FixedDocument.fdoc", "<FixedDocument " & ns & ">" & pages.ToString() & "</FixedDocument>")
        End Using
        Return File.Exists(dest) AndAlso New FileInfo(dest).Length > 0
    End Function

    ''' <summary>
    ''' Converts every file of srcDir to fmt and returns how many were converted; 0 when none
    ''' was, or the format or save type is not known. saveType "individual" writes one file per
    ''' input into outDir, named after the input.
    ''' </summary>
    Public Shared Function ConvertFolder(owner As Form, srcDir As String, dstDir As String, fmt As String, saveType As String, outDir As String) As Integer
        Return ConvertFolder(owner, srcDir, dstDir, fmt, saveType, outDir, SearchOption.TopDirectoryOnly)
    End Function

    ''' <summary>
    ''' As ConvertFolder, with the files of every subfolder too; individual outputs of a subfolder
    ''' go to the folder of the same name under outDir.
    ''' </summary>
    Public Shared Function ConvertFolderRecursive(owner As Form, srcDir As String, dstDir As String, fmt As String, saveType As String, outDir As String) As Integer
        Return ConvertFolder(owner, srcDir, dstDir, fmt, saveType, outDir, SearchOption.AllDirectories)
    End Function

    Private Shared Function ConvertFolder(owner As Form, srcDir As String, dstDir As String, fmt As String, saveType As String, outDir As String, depth As SearchOption) As Integer
        Dim count As Integer = 0
        Try
            If Not ValidConvertFormat(fmt) Then
                DisplayError("unknown format: " & fmt, False)
                Return 0
            End If
            Dim src As String = Path.GetFullPath(srcDir).TrimEnd(Path.DirectorySeparatorChar)
            Dim files = Directory.GetFiles(src, "*", depth).OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).ToList()
            Select Case saveType.ToLowerInvariant()
                Case "individual"
                    For Each f In files
                        Dim folder As String = Path.Combine(outDir, Path.GetDirectoryName(f).Substring(src.Length).TrimStart(Path.DirectorySeparatorChar))
                        Directory.CreateDirectory(folder)
                        ShowStatus(owner, "Converting " & f)
                        If ConvertFile(f, Path.Combine(folder, Path.GetFileNameWithoutExtension(f) & FormatExtension(fmt)), fmt, False) Then
                            count += 1
                        Else
                            DisplayError("could not convert " & f, False)
                        End If
                    Next
                Case Else
                    DisplayError("unknown save type: " & saveType, False)
            End Select
        Catch ex As Exception
            DisplayException(ex)
        End Try
        ShowStatus(owner, count & " files converted")
        Return count
    End Function

    ''' <summary>
    ''' The extension of a file converted to fmt: .txt for the text formats, else fmt's own.
    ''' </summary>
    Private Shared Function FormatExtension(fmt As String) As String
        Select Case fmt.ToLowerInvariant()
            Case "textformatted", "textunformatted"
                Return ".txt"
            Case Else
                Return "." & fmt.ToLowerInvariant()
        End Select
    End Function

    ''' <summary>
    ''' Writes progress to the console and, when owner is this window on screen, to its status line.
    ''' </summary>
    Private Shared Sub ShowStatus(owner As Form, text As String)
        Console.WriteLine(text)
        Dim window = TryCast(owner, frmConvertFolder)
        If window IsNot Nothing AndAlso window.IsHandleCreated AndAlso Not window.IsDisposed Then
            window.BeginInvoke(Sub() window.lblStatus.Text = text)
        End If
    End Sub

    ''' <summary>
    ''' Converts each file that arrives in watch to fmt, into output, and then moves it to done.
    ''' With run True it keeps watching until the Stop button is pressed or this window is closed
    ''' or disposed; with run False it makes one pass. tod other than 0 is a time of day (hhmm,
    ''' 24-hour clock): the watch folder is then taken once a day at that time. False when watch
    ''' is not a folder or fmt is not a known format.
    ''' </summary>
    Public Function WatchFolder(watch As String, done As String, output As String, fmt As String, run As Boolean, tod As Integer) As Boolean
        If Not ValidConvertFormat(fmt) OrElse Not Directory.Exists(watch) Then
            DisplayError(String.Format("cannot watch folder {0} for format {1}", watch, fmt), False)
            Return False
        End If
        Directory.CreateDirectory(done)
        Directory.CreateDirectory(output)
        stopWatching = False
        Dim lastDay As Date = Date.MinValue
        ShowStatus(Me, "Watching " & watch)
        Do
            If tod = 0 OrElse (Now.Hour * 100 + Now.Minute = tod AndAlso lastDay <> Today) Then
                lastDay = Today
                For Each f In Directory.GetFiles(watch)
                    If stopWatching OrElse IsDisposed Then Exit For
                    Try
                        ' A file still being written cannot be opened alone; it is taken next time.
                        Using File.Open(f, FileMode.Open, FileAccess.Read, FileShare.None)
                        End Using
                    Catch ex As IOException
                        Continue For
                    End Try
                    Try
                        ShowStatus(Me, "Converting " & f)
                        If Not ConvertFile(f, Path.Combine(output, Path.GetFileNameWithoutExtension(f) & FormatExtension(fmt)), fmt, False) Then
                            DisplayError("could not convert " & f, False)
                        End If
                        Dim moved As String = Path.Combine(done, Path.GetFileName(f))
                        If File.Exists(moved) Then File.Delete(moved)
                        File.Move(f, moved)
                    Catch ex As Exception
                        DisplayException(ex)
                    End Try
                Next
            End If
            If Not run Then Exit Do
            Threading.Thread.Sleep(WATCH_INTERVAL)
        Loop Until stopWatching OrElse IsDisposed
        ShowStatus(Me, "Stopped watching " & watch)
        Return True
    End Function

    Private Sub frmConvertFolder_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CenterForm(Me, ownerForm)
    End Sub

    Private Sub frmConvertFolder_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        stopWatching = True
    End Sub

    Private Sub BrowseFolder(box As TextBox)
        Using fd As New FolderBrowserDialog
            fd.SelectedPath = box.Text
            If fd.ShowDialog(Me) = DialogResult.OK Then box.Text = fd.SelectedPath
        End Using
    End Sub

    Private Sub btnBrowseSource_Click(sender As Object, e As EventArgs) Handles btnBrowseSource.Click
        BrowseFolder(txtSource)
    End Sub

    Private Sub btnBrowseDone_Click(sender As Object, e As EventArgs) Handles btnBrowseDone.Click
        BrowseFolder(txtDone)
    End Sub

    Private Sub btnBrowseOutput_Click(sender As Object, e As EventArgs) Handles btnBrowseOutput.Click
        BrowseFolder(txtOutput)
    End Sub

    ''' <summary>
    ''' Batch mode: converts the source folder (with its subfolders when asked) into the output
    ''' folder. Watch mode: starts watching, until Stop or Close.
    ''' </summary>
    Private Async Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        Dim src As String = txtSource.Text, done As String = txtDone.Text, out As String = txtOutput.Text, fmt As String = cboFormat.Text
        ' The same checks and messages as the WATCHCONVERT and BATCHCONVERT verbs.
        Dim refusal As String = Nothing
        If watchMode Then
            If Not IsWin2PDFProInstalled() OrElse Not CenterWindows() Then refusal = LICENSE_ERROR_PRO_SERVER
        ElseIf Not IsWin2PDFProInstalled() Then
            refusal = PRO_REQUIRED_ERROR
        ElseIf Not CenterWindow() Then
            refusal = LICENSE_ERROR_PRO
        End If
        If refusal IsNot Nothing Then
            DisplayError(refusal, True)
            Return
        End If
        btnStart.Enabled = False
        If watchMode Then
            If Not Await Task.Run(Function() WatchFolder(src, done, out, fmt, True, 0)) Then MsgBox("Could not watch the folder.", MsgBoxStyle.Exclamation, WIN2PDF_DESKTOP_VERSION)
        Else
            Dim saveType As String = cboSaveType.Text
            Dim recursive As Boolean = chkSubfolders.Checked
            Dim count As Integer = Await Task.Run(Function() If(recursive, ConvertFolderRecursive(Me, src, out, fmt, saveType, out), ConvertFolder(Me, src, out, fmt, saveType, out)))
            MsgBox(count & " files converted.", If(count = 0, MsgBoxStyle.Exclamation, MsgBoxStyle.Information), WIN2PDF_DESKTOP_VERSION)
        End If
        If Not IsDisposed Then btnStart.Enabled = True
    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        stopWatching = True
    End Sub

    ''' <summary>
    ''' Saves the folders and format shown as a service configuration file that runs the watch.
    ''' </summary>
    Private Sub btnSaveService_Click(sender As Object, e As EventArgs) Handles btnSaveService.Click
        Using fd As New SaveFileDialog
            fd.Filter = "Service configuration (*.xml)|*.xml"
            fd.FileName = "win2pdfd.xml"
            If fd.ShowDialog(Me) = DialogResult.OK Then
                SaveServiceConfig.SaveConfigFile(fd.FileName, txtSource.Text, txtDone.Text, txtOutput.Text, cboFormat.Text)
            End If
        End Using
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
