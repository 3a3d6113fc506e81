Option Compare Text
Imports System.IO
Imports System.Environment
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports BitMiracle.Docotic.Pdf

''' <summary>
''' Dialog that renames the PDFs in one folder. _options holds the chosen elements as bit flags,
''' Refresh_Preview builds the old/new name list, and OK_Button_Click moves the files and offers an
''' undo.
''' </summary>
Public Class AutoRename
    ''' <summary>
    ''' No bits set, so on first use no element is checked and every file keeps its original name.
    ''' </summary>
    Const DEFAULT_RENAME_OPTIONS As Integer = 0

    Dim _contentfield As String = ""
    Dim _contentfieldsample As String = ""
    Dim _searchfield As String = ""
    Dim _searchfield2 As String = ""
    Dim _searchfield3 As String = ""
    Dim _searchfieldlen As Integer = 0
    Dim _searchfield2len As Integer = 0
    Dim _searchfield3len As Integer = 0
    Dim _searchfieldsample As String = ""
    Dim _searchfieldsample2 As String = ""
    Dim _searchfieldsample3 As String = ""
    Dim _password As String = ""
    ''' <summary>
    ''' Bits: 1 original name, 8 user defined template, 64 content field, 128/256/512 search fields
    ''' 1 to 3. Saved as a DWord when Rename is pressed.
    ''' </summary>
    Dim _options As Integer = 0
    ''' <summary>
    ''' _preview_active is true while Refresh_Preview runs. Handlers then set _preview_restart
    ''' instead of starting a second pass, because Refresh_Preview calls DoEvents and events can
    ''' fire in the middle of a pass.
    ''' </summary>
    Dim _preview_active As Boolean = False
    Dim _preview_restart As Boolean = False
    Shared _previewlock = New Object
    ''' <summary>
    ''' Once set, the preview loop stops and Activated no longer rebuilds the list, so the list
    ''' stays fixed while files are moved.
    ''' </summary>
    Dim _closing As Boolean = False
    Public _pdf As PdfDocument

    ''' <summary>
    ''' One entry per PDF, so a preview rerun only rebuilds names and does not reopen and search
    ''' every file. Missing metadata is stored as "".
    ''' </summary>
    Private Structure cached_fields
        Dim filename As String
        Dim content_field As String
        Dim search1_field As String
        Dim search2_field As String
        Dim search3_field As String
        Dim author As String
        Dim title As String
        Dim keywords As String
        Dim subject As String
        Dim creationdate As String
        Dim modifieddate As String
    End Structure

    Private Structure renamed_files
        Dim oldfilename As String
        Dim newfilename As String
    End Structure

    ''' <summary>
    ''' Entries are matched by file name without extension only, with a linear FindIndex.
    ''' </summary>
    Dim _content_cache() As cached_fields

    ''' <summary>
    ''' "" stays "", "Inv" becomes "Inv-", so the first element never gets a leading dash.
    ''' </summary>
    Private Function Add_separator(ByVal filename As String) As String
        Dim s As String

        s = filename
        If filename.Length > 0 Then
            s = s + "-"
        End If
        Return s
    End Function
    'end add_separator
    'add separator character to file name prefix and suffix fields
    'description:
    'takes an existing file name prefix or suffix, if the string is non-empty
    'will append a '-" to separate that prefix/suffix from the existing file name.

    Private Function renamed_template(ByVal filepath As String, ByVal filename As String, Optional ByVal bGetDefaultTemplate As Boolean = False) As String
        ' Example: prefix "Inv" with original name and content checked gives
        ' "Inv-%PDFSourceFile%-%PDFAutoNameContentField%.pdf". The user defined branch returns the
        ' template without the .pdf check below.
        Dim s As String

        'if user has chosen custom filenames, supply template as last entry in
        'rename options dialog
        If chkUserDefined.Checked AndAlso (bGetDefaultTemplate = False) Then
            s = AutoNameConfig.validFilename(txtUserDefined.Text)
        Else
            'else auto-rename options chosen in app rename tab.
            s = txtPrefix.Text
            If chkIncludeTitle.Checked Then
                s = Add_separator(s)
                s = s + "%PDFSourceFile%"
            End If
            If chkIncludeContent.Checked Then
                s = Add_separator(s)
                s = s + "%PDFAutoNameContentField%"
            End If
            If chkIncludeSearchField1.Checked Then
                s = Add_separator(s)
                s = s + "%PDFAutoNameContentSearch%"
            End If
            If chkIncludeSearchField2.Checked Then
                s = Add_separator(s)
                s = s + "%PDFAutoNameContentSearch2%"
            End If
            If chkIncludeSearchField3.Checked Then
                s = Add_separator(s)
                s = s + "%PDFAutoNameContentSearch3%"
            End If
            'we need to return something.  defaults to original filename if
            'no renaming elements checked
            If s = "" Then
                s = filename
            Else
                s = AutoNameConfig.validFilename(s)
            End If
            'Had a user who for some strange reason kept wanting to rename his files
            'to file.lst.pdf.  Check to make sure the rename does not already have
            'a .pdf extension and add one if it does not.  Not always foolproof but
            'should work most of the time.
            If Path.GetExtension(s).ToUpper <> ".PDF" Then
                s = s + ".pdf"
            End If
        End If
        Return s
    End Function
    'end renamed_template
    'generate auto filename schema template
    'arguments:
    'filepath:  file path for PDF file
    'filename:  file name for the PDF
    'bGetDefaultTemplate: boolean value to determine whether to pull the user chosen rename rule,
    '                     or the Defaults on the rename tab. (default is false).
    'description:  function looks at the current state of the auto filename options
    'in the autorename dialog, and generates the filename for the PDF each time new PDF is selected.

    Private Sub SetMetaEnvironment(ByVal envvar As String, ByVal source As BitMiracle.Docotic.Pdf.XmpString)
        Dim s As String

        s = ""
        If source IsNot Nothing Then
            s = source.ToString
        End If
        Environment.SetEnvironmentVariable(envvar, s)

    End Sub
    'end SetMetaEnvironment
    'Sets meta data environment variables
    'arguments
    'envvar: enviromen variable string (copied from PDF metadata)
    'source:  meta data string
    'description:  function takes the meta data string argument from the PDF, and replaces it for the
    'appropriate environment variable.

    Private Function checknothing(ByVal s As String) As String
        If IsNothing(s) Then
            checknothing = ""
        Else
            checknothing = s
        End If
    End Function
    Private Function renamed(ByVal filepath As String, ByVal filename As String) As String
        Dim i As Integer

        ' Set on every call, before the name is built, so %PDFSourceFile% refers to the file being
        ' processed.
        Environment.SetEnvironmentVariable("PDFSourceFile", filename)
        i = -1
        If Not IsNothing(_content_cache) Then
            i = Array.FindIndex(_content_cache, Function(f) f.filename = filename)
        End If
        ' The PDF is opened only on a cache miss. Its path is rebuilt from the folder and base
        ' name plus ".pdf".
        If i = -1 Then
            Using pdf As New PdfDocument(filepath + "\" + filename + ".pdf", New PdfStandardDecryptionHandler(_password))
                ' The configured search fields are copied into locals first. The values read back
                ' from those locals after the call are what is cached for this file.
                Dim search1 As String = _searchfield
                Dim search2 As String = _searchfield2
                Dim search3 As String = _searchfield3
                AutoNameConfig.GetSearchFields(pdf, search1, search2, search3, 0, 0, 0, 0, 0, 0)
                If IsNothing(_content_cache) Then
                    i = 0
                Else
                    i = _content_cache.Length
                End If
                ReDim Preserve _content_cache(i)
                _content_cache(i).filename = filename
                _content_cache(i).content_field = CopyPageObjects.GetTextFromField(pdf, _contentfield)
                _content_cache(i).search1_field = search1
                _content_cache(i).search2_field = search2
                _content_cache(i).search3_field = search3

                ' Nothing becomes "" so the Length tests below cannot fail on missing metadata.
                If Not IsNothing(pdf.Info.Author) Then
                    _content_cache(i).author = pdf.Info.Author
                Else
                    _content_cache(i).author = ""
                End If
                If Not IsNothing(pdf.Info.Title) Then
                    _content_cache(i).title = pdf.Info.Title
                Else
                    _content_cache(i).title = ""
                End If
                If Not IsNothing(pdf.Info.Keywords) Then
                    _content_cache(i).keywords = pdf.Info.Keywords
                Else
                    _content_cache(i).keywords = ""
                End If
                If Not IsNothing(pdf.Info.Subject) Then
                    _content_cache(i).subject = pdf.Info.Subject
                Else
                    _content_cache(i).subject = ""
                End If
                If Not IsNothing(pdf.Info.CreationDate) Then
                    _content_cache(i).creationdate = pdf.Info.CreationDate.Value
                Else
                    _content_cache(i).creationdate = ""
                End If
                If Not IsNothing(pdf.Info.ModifiedDate) Then
                    _content_cache(i).modifieddate = pdf.Info.ModifiedDate.Value
                Else
                    _content_cache(i).modifieddate = ""
                End If
            End Using
        End If
        ' An empty value becomes "-". Setting an environment variable to "" removes it, so "-"
        ' keeps each metadata variable defined.
        If _content_cache(i).author.Length > 0 Then
            Environment.SetEnvironmentVariable("PDFAuthor", _content_cache(i).author)
        Else
            Environment.SetEnvironmentVariable("PDFAuthor", "-")
        End If
        If _content_cache(i).title.Length > 0 Then
            Environment.SetEnvironmentVariable("PDFTitle", _content_cache(i).title)
        Else
            Environment.SetEnvironmentVariable("PDFTitle", "-")
        End If
        If _content_cache(i).keywords.Length > 0 Then
            Environment.SetEnvironmentVariable("PDFKeywords", _content_cache(i).keywords)
        Else
            Environment.SetEnvironmentVariable("PDFKeywords", "-")
        End If
        If _content_cache(i).subject.Length > 0 Then
            Environment.SetEnvironmentVariable("PDFSubject", _content_cache(i).subject)
        Else
            Environment.SetEnvironmentVariable("PDFSubject", "-")
        End If
        If _content_cache(i).creationdate.Length > 0 Then
            Environment.SetEnvironmentVariable("PDFCreationDate", _content_cache(i).creationdate)
        Else
            Environment.SetEnvironmentVariable("PDFCreationDate", "-")
        End If
        If _content_cache(i).modifieddate.Length > 0 Then
            Environment.SetEnvironmentVariable("PDFModifiedDate", _content_cache(i).modifieddate)
        Else
            Environment.SetEnvironmentVariable("PDFModifiedDate", "-")
        End If
        ' The template comes from the current checkboxes on every call, while field values come
        ' from the cache. Toggling an option therefore costs no PDF reads.
        Return AutoNameConfig.BuildSampleFileName(renamed_template(filepath, filename, False), _content_cache(i).content_field, _content_cache(i).search1_field, _content_cache(i).search2_field, _content_cache(i).search3_field)
    End Function
    'end renamed
    'function sets all AutoName elements
    'description:  function first sets environment variables to latest values in PdfDocument
    'meta data, then sets values for other AutoName elements.  Sets most from other existing functions,
    'including resolving (or not) user-defined AutoName rules.

    Private Function NextFileName(ByVal filename As String, ByVal i As Integer) As String
        ' Example: ("Inv.pdf", 2) gives "<folder>\Inv(2).pdf". Only the base name is used, so a
        ' full path also works as input.
        Return lblAutoNameFolder.Text + "\" + Path.GetFileNameWithoutExtension(filename) + "(" + i.ToString + ").pdf"
    End Function
    ' arguments: filename, number to append.
    ' filename is "unprocessed" filename
    'description: creates a new numbered filename to avoid file overwrite errors when renaming files

    Private Function PreviewContainsSubItem(ByVal search As String) As Boolean
        ' A linear scan of column 1, so a full preview pass is quadratic in the file count. Option
        ' Compare Text makes the match case-insensitive, like Windows file names.
        Dim s As Boolean
        Dim item As ListViewItem

        s = False
        For Each item In RenamePreview.Items
            If item.SubItems(1).Text = search Then
                s = True
                Exit For
            End If
        Next
        Return s
    End Function
    'end PreviewContainsSubItem
    ' arguments: search: A string.
    ' description:  function compares the passed argument "search" to the current listview entries.  Depending on the result,
    ' return true or false.  
    '
    'Refresh_Preview is the procedure that goes through all of the files in the selected directory, and calls renamed
    'to generate the proper filename for each PDF in the active directory.
    'PreviewContainsSubItem is a pivotal function to this entire process as it checks to see if the filename generated
    'by renamed has already been selected.  If yes, Refresh_Preview calls the nextFileName procedure to generate a suffix for
    'this pdf so as to avoid filename collisions in the output directory.

    Private Sub Refresh_Preview()
        ' Handlers run on the UI thread, and SyncLock lets the same thread enter again. The
        ' _preview_active flag, not the lock, keeps DoEvents from starting a nested pass.
        SyncLock _previewlock
            Dim checks() As Object
            Dim inx As Integer
            Dim fileinx As Integer
            Dim file As String
            Dim done As Boolean

            _preview_active = True
            OK_Button.Enabled = False
            Do
                done = True
                ' Check states are saved by position and restored to the file at the same index in
                ' the next pass. inx ends as the number of saved states.
                ReDim checks(RenamePreview.Items.Count)
                inx = 0
                For Each item As ListViewItem In RenamePreview.Items
                    checks(inx) = item.Checked
                    inx += 1
                Next
                ' Cleared first so the clash check only sees names produced in this pass.
                RenamePreview.Items.Clear()

                If lblAutoNameFolder.Text.Length > 0 Then
                    Dim files As IEnumerable(Of String) = Directory.EnumerateFiles(lblAutoNameFolder.Text, "*.pdf", SearchOption.TopDirectoryOnly)
                    fileinx = 0
                    For Each file In files
                        Dim item As ListViewItem
                        Dim newname, reqname, orname As String
                        Dim z As Integer

                        orname = Path.GetFileName(file)
                        item = New ListViewItem(orname)
                        ' A PDF that cannot be opened (damaged, or needing a password) cannot be
                        ' named from its contents, so it is left out of the list.
                        Try
                            newname = renamed(Path.GetDirectoryName(file), Path.GetFileNameWithoutExtension(orname))
                        Catch ex As Exception
                            WriteToEventLog(String.Format("win2pdf desktop file exception, {0}, {1}", ex.Message, ex.ToString), EventLogEntryType.Error, "Win2PDF Desktop", "Application")
                            Continue For
                        End Try
                        reqname = newname
                        item.SubItems.Add(newname)
                        ' Files beyond the saved states start checked.
                        If fileinx < inx Then
                            item.Checked = checks(fileinx)
                        Else
                            item.Checked = True
                        End If
                        ' z restarts at 1 for each file. Example: three files mapping to "Inv.pdf"
                        ' give "Inv.pdf", "Inv(1).pdf" and "Inv(2).pdf".
                        z = 1
                        Do While PreviewContainsSubItem(newname)
                            item.SubItems.Remove(item.SubItems(1))
                            newname = Path.GetFileName(NextFileName(reqname, z))
                            item.SubItems.Add(newname)
                            z += 1
                        Loop
                        RenamePreview.Items.Add(item)
                        RenamePreview.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
                        ' Lets typing and clicks run mid-pass. If one set _preview_restart, the
                        ' partial list is dropped and the pass starts over from the first file.
                        Application.DoEvents()
                        If _preview_restart = True Then
                            _preview_restart = False
                            done = False
                            Exit For
                        End If
                        ' done stays true here, so the outer loop ends too.
                        If _closing = True Then Exit For
                        fileinx += 1
                    Next
                End If
            Loop Until done
            RenamePreview.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            RenamePreview.CheckBoxes = True
            OK_Button.Enabled = True
            _preview_active = False
        End SyncLock
    End Sub
    'end Refresh_Preview
    'This function re-parses the filename and requery when called in order
    'to update the preview pane.  

    Private Sub AutoRename_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim options As Object

        ' Returns Nothing when unset, which is mapped to the default below.
        options = AutoNameConfig.MyGetValue("Win2PDF", "PDFAutoRenameOptions", DEFAULT_RENAME_OPTIONS)
        txtPrefix.Text = AutoNameConfig.MyGetValue("Win2PDF", "PDFAutoRenamePrefix", "")
        txtUserDefined.Text = AutoNameConfig.MyGetValue("Win2PDF", "PDFAutoRenameUserDefined", "")
        If IsNothing(options) Then
            _options = DEFAULT_RENAME_OPTIONS
        Else
            _options = options
        End If
        ' The lengths are read as strings and converted implicitly into the Integer fields, so a
        ' stored non-numeric value throws during Load.
        _contentfield = DesktopModule.MyGetSetting("BralaTor Systems", "Win2PDF", "PDFAutoRenameDefinedContentField", "", RegistryValueOptions.None)
        _searchfield = DesktopModule.MyGetSetting("BralaTor Systems", "Win2PDF", "PDFAutoRenameDefinedSearchField", "", RegistryValueOptions.None)
        _searchfield2 = DesktopModule.MyGetSetting("BralaTor Systems", "Win2PDF", "PDFAutoRenameDefinedSearchField2", "", RegistryValueOptions.None)
        _searchfield3 = DesktopModule.MyGetSetting("BralaTor Systems", "Win2PDF", "PDFAutoRenameDefinedSearchField3", "", RegistryValueOptions.None)
        _searchfieldlen = DesktopModule.MyGetSetting("BralaTor Systems", "Win2PDF", "PDFAutoRenameDefinedSearchFieldLen", "0", RegistryValueOptions.None)
        _searchfield2len = DesktopModule.MyGetSetting("BralaTor Systems", "Win2PDF", "PDFAutoRenameDefinedSearchField2Len", "0", RegistryValueOptions.None)
        _searchfield3len = DesktopModule.MyGetSetting("BralaTor Systems", "Win2PDF", "PDFAutoRenameDefinedSearchField3Len", "0", RegistryValueOptions.None)
        ' The label keeps "Not defined" unless the field yields text.
        If _contentfield.Length > 0 And (Not IsNothing(_pdf)) Then
            _contentfieldsample = CopyPageObjects.GetTextFromField(_pdf, _contentfield)
            If _contentfieldsample.Length > 0 Then
                lblContentSample.Text = _contentfieldsample
            End If
        End If
        ' Setting Checked raises CheckedChanged, which rebuilds _options and calls
        ' Refresh_Preview. The folder is still empty at this point, so those passes scan nothing.
        If _options And 1 Then
            chkIncludeTitle.Checked = True
        Else
            chkIncludeTitle.Checked = False
        End If
        If _options And 64 Then
            chkIncludeContent.Checked = True
        Else
            chkIncludeContent.Checked = False
        End If
        If _options And 128 Then
            chkIncludeSearchField1.Checked = True
        Else
            chkIncludeSearchField1.Checked = False
        End If
        If _options And 256 Then
            chkIncludeSearchField2.Checked = True
        Else
            chkIncludeSearchField2.Checked = False
        End If
        If _options And 512 Then
            chkIncludeSearchField3.Checked = True
        Else
            chkIncludeSearchField3.Checked = False
        End If
        If _options And 8 Then
            chkUserDefined.Checked = True
        Else
            chkUserDefined.Checked = False
        End If
        'preload search field samples
        _searchfieldsample = AutoNameConfig.GetSearchField(_pdf, _searchfield, _searchfieldlen, False, False)
        _searchfieldsample2 = AutoNameConfig.GetSearchField(_pdf, _searchfield2, _searchfield2len, False, False)
        _searchfieldsample3 = AutoNameConfig.GetSearchField(_pdf, _searchfield3, _searchfield3len, False, False)
        If _searchfield.Length > 0 Then
            lblSearchSample.Text = _searchfieldsample
        Else
            lblSearchSample.Text = "Not defined"
        End If
        If _searchfield2.Length > 0 Then
            lblSearchSample2.Text = _searchfieldsample2
        Else
            lblSearchSample2.Text = "Not defined"
        End If
        If _searchfield3.Length > 0 Then
            lblSearchSample3.Text = _searchfieldsample3
        Else
            lblSearchSample3.Text = "Not defined"
        End If
        ' The folder is set last, so the previews triggered by the settings above find no folder.
        ' The first real pass runs when the form is shown (Shown, then Activated).
        CenterForm(Me, Me.ParentForm)
        lblAutoNameFolder.Text = Path.GetDirectoryName(originalfile)
    End Sub

    ''' <summary>
    ''' Runs when the dialog is shown and every time it gets focus, and rebuilds the preview each
    ''' time unless it is closing.
    ''' </summary>
    Private Sub AutoRename_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated, MyBase.Shown
        If _closing Then
            Exit Sub
        End If
        ' Grows the form to keep the Cancel button inside it, with a 20 pixel margin.
        If Cancel_Button.Location.X + Cancel_Button.Width > Me.Width Then
            Me.Width = Cancel_Button.Location.X + Cancel_Button.Width + 20
        End If
        If Cancel_Button.Location.Y + Cancel_Button.Height > Me.Height Then
            Me.Height = Cancel_Button.Location.Y + Cancel_Button.Height + 20
        End If
        RefreshSearchPreview()
        ' A pass already running (its DoEvents lets this event in) is restarted, not entered again.
        If _preview_active Then
            _preview_restart = True
        Else
            Refresh_Preview()
        End If
    End Sub
    'end Autorename_Activated
    'Handles dialog resize after command buttons have been moved.

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            Dim fileinfo() As renamed_files
            Dim newfile As String
            Dim inx As Integer = 0

            ' Settings are saved before the checks below, so they persist even when the rename is
            ' refused.
            AutoNameConfig.MySetValue("Win2PDF", "PDFAutoRenameOptions", _options, RegistryValueKind.DWord)
            AutoNameConfig.MySetValue("Win2PDF", "PDFAutoRenamePrefix", txtPrefix.Text, RegistryValueKind.String)
            AutoNameConfig.MySetValue("Win2PDF", "PDFAutoRenameUserDefined", txtUserDefined.Text, RegistryValueKind.String)
            If IsWin2PDFProInstalled() = False Then
                MsgBox("This feature requires Win2PDF Pro. Contact support@vendor.example for a download link and 30 day trial license.", , "Win2PDF Desktop")
                Exit Try
            End If
            If CenterWindow() = False Then
                MsgBox("This feature requires an activated license of Win2PDF Pro. Contact support@vendor.example for a 30 day trial license.", , "Win2PDF Desktop")
                Exit Try
            End If
            _closing = True
            ' Count+1 slots. Only the first inx are filled, and the rest keep Nothing names that
            ' the undo loop skips.
            ReDim fileinfo(RenamePreview.Items.Count)
            inx = 0
            For Each item As ListViewItem In RenamePreview.Items
                ' Only checked rows with a non-empty new name are moved. A row that keeps its name is
                ' left alone, so the file itself does not count as a clash.
                If item.Checked AndAlso (item.SubItems(1).Text.Length > 0) AndAlso item.SubItems(1).Text <> item.SubItems(0).Text Then
                    newfile = lblAutoNameFolder.Text + "\" + item.SubItems(1).Text
                    Dim filename As String = newfile
                    Dim i As Integer = 1
                    'If a new filename exists, set file name to potential new file name
                    'using NextFilename function.
                    Do While File.Exists(newfile)
                        newfile = NextFileName(filename, i)
                        i = i + 1
                    Loop
                    fileinfo(inx).oldfilename = lblAutoNameFolder.Text + "\" + item.SubItems(0).Text
                    fileinfo(inx).newfilename = newfile
                    Try
                        ' Logged before the move, so the log records attempts as well as
                        ' successes.
                        ForceWriteToEventLog(String.Format("moving {0} to {1}", fileinfo(inx).oldfilename, fileinfo(inx).newfilename), EventLogEntryType.Information, "Win2PDF Desktop", "Application")
                        File.Move(fileinfo(inx).oldfilename, fileinfo(inx).newfilename)
                        ' inx advances only on success. A failed slot is overwritten by the next
                        ' file and is not undone.
                        inx += 1
                    Catch ex As System.Exception
                        WriteToEventLog(String.Format("win2pdf desktop file exception, {0}, {1}", ex.Message, ex.ToString), EventLogEntryType.Error, "Win2PDF Desktop", "Application")
                        MsgBox(String.Format("Could not rename {0} to {1}, {2}", fileinfo(inx).oldfilename, fileinfo(inx).newfilename, ex.Message), vbExclamation, "Win2PDF Desktop")
                    End Try
                End If
            Next
            _closing = True
            Dim newdlg As New AutoRenameConfirmation()
            ' inx is the number of files actually moved.
            newdlg._message = String.Format("Successfully renamed {0} files.", inx)
            ' Cancel on the confirmation undoes the moves last first, so a name that a later move
            ' took is free again. A failed undo is reported and the loop goes on.
            If newdlg.ShowDialog = DialogResult.Cancel Then
                For k As Integer = inx - 1 To 0 Step -1
                    Dim item As renamed_files = fileinfo(k)
                    If IsNothing(item.newfilename) = False AndAlso IsNothing(item.oldfilename) = False Then
                        Try
                            ForceWriteToEventLog(String.Format("undo - moving {0} to {1}", item.newfilename, item.oldfilename), EventLogEntryType.Information, "Win2PDF Desktop", "Application")
                            File.Move(item.newfilename, item.oldfilename)
                        Catch ex As System.Exception
                            WriteToEventLog(String.Format("win2pdf desktop undo file exception, {0}, {1}", ex.Message, ex.ToString), EventLogEntryType.Error, "Win2PDF Desktop", "Application")
                            MsgBox(String.Format("Could not rename {0} to {1}, {2}", item.newfilename, item.oldfilename, ex.Message), vbExclamation, "Win2PDF Desktop")
                        End Try
                    End If
                Next

            End If

        Catch ex As System.Exception

            ' The dialog closes below whether or not an exception occurred.
            DisplayException(ex)
            MsgBox(ex.Message, vbExclamation, "Win2PDF Desktop")
        End Try
        Me.Close()
    End Sub
    'end OK_Button_click

    Private Sub btnChangeSrcFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeSrcFolder.Click
        Dim dlgFolder As New FolderBrowserDialog
        dlgFolder.RootFolder = Environment.SpecialFolder.MyComputer
        If dlgFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
            lblAutoNameFolder.Text = dlgFolder.SelectedPath
            ' The cache is keyed by base name only, so another folder's files must be read afresh.
            _content_cache = Nothing
            Refresh_Preview()
        End If
    End Sub

    Private Sub chkIncludeTitle_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncludeTitle.CheckedChanged
        If chkIncludeTitle.Checked Then
            ' Each option handler follows the same pattern: update the bit, then restart a running
            ' preview or start a new one.
            _options = _options Or 1
        Else
            _options = _options And Not 1
        End If
        If _preview_active Then
            _preview_restart = True
        Else
            Refresh_Preview()
        End If
    End Sub

    Private Sub chkIncludeContent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncludeContent.CheckedChanged
        If chkIncludeContent.Checked Then
            _options = _options Or 64
        Else
            _options = _options And Not 64
        End If
        If _preview_active Then
            _preview_restart = True
        Else
            Refresh_Preview()
        End If
    End Sub
    Private Sub RefreshSearchPreview()
        Return
    End Sub

    Private Sub chkUserDefined_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUserDefined.CheckedChanged

        If chkUserDefined.Checked Then
            _options = _options Or 8
        Else
            _options = _options And Not 8
        End If
        ' The fixed elements are disabled because renamed_template ignores them while the template
        ' is in use.
        chkIncludeContent.Enabled = Not chkUserDefined.Checked
        chkIncludeSearchField1.Enabled = Not chkUserDefined.Checked
        chkIncludeTitle.Enabled = Not chkUserDefined.Checked
        lblContentSample.Enabled = Not chkUserDefined.Checked
        lblSearchSample.Enabled = Not chkUserDefined.Checked
        txtPrefix.Enabled = Not chkUserDefined.Checked
        lblPrefix.Enabled = Not chkUserDefined.Checked
        ' Seeds an empty template from the current checkboxes. Example: prefix "Inv" with original
        ' name checked gives "Inv-%PDFSourceFile%.pdf".
        If chkUserDefined.Checked = True AndAlso txtUserDefined.Text.Length = 0 Then
            txtUserDefined.Text = renamed_template(lblAutoNameFolder.Text, "", True)
        End If
        If _preview_active Then
            _preview_restart = True
        Else
            Refresh_Preview()
        End If
    End Sub

    Private Sub cboSearchField_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _preview_active Then
            _preview_restart = True
            RefreshSearchPreview()
        Else
            RefreshSearchPreview()
            Refresh_Preview()
        End If
    End Sub

    Private Sub txtUserDefined_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUserDefined.TextChanged
        If _preview_active Then
            _preview_restart = True
        Else
            Refresh_Preview()
        End If
    End Sub

    Private Sub txtPrefix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPrefix.TextChanged
        If _preview_active Then
            _preview_restart = True
        Else
            Refresh_Preview()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        _closing = True
        Me.Close()
    End Sub

    Private Sub AutoRename_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' Keeps the template box 30 pixels from the right edge after a resize.
        txtUserDefined.Width = Me.Width - txtUserDefined.Location.X - 30
    End Sub

    Private Sub chkIncludeSearchField1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncludeSearchField1.CheckedChanged
        If chkIncludeSearchField1.Checked Then
            _options = _options Or 128
        Else
            _options = _options And Not 128
        End If
        If _preview_active Then
            _preview_restart = True
            RefreshSearchPreview()
        Else
            RefreshSearchPreview()
            Refresh_Preview()
        End If
    End Sub

    Private Sub chkIncludeSearchField2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncludeSearchField2.CheckedChanged
        If chkIncludeSearchField2.Checked Then
            _options = _options Or 256
        Else
            _options = _options And Not 256
        End If
        If _preview_active Then
            _preview_restart = True
            RefreshSearchPreview()
        Else
            RefreshSearchPreview()
            Refresh_Preview()
        End If
    End Sub

    Private Sub chkIncludeSearchField3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncludeSearchField3.CheckedChanged
        If chkIncludeSearchField3.Checked Then
            _options = _options Or 512
        Else
            _options = _options And Not 512
        End If
        If _preview_active Then
            _preview_restart = True
            RefreshSearchPreview()
        Else
            RefreshSearchPreview()
            Refresh_Preview()
        End If
    End Sub


End Class
