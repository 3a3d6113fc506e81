' Previews and applies new names for the PDFs in one folder, from a template joined from up to
' five chosen parts and separators, or typed by the user. Load restores the saved choices. Shown,
' Activated and every control change go through Refresh_Preview_Active to Refresh_Preview, which
' asks renamed for each file's new name. renamed reads each file once into _content_cache and
' builds the template with renamed_template. OK saves the settings, copies each checked file to
' its new name, deletes the original and offers an undo. Option Compare Text makes every string =
' and <> here ignore case.
Option Compare Text

Imports System.IO

Public Class AutoRename2
    ''' <summary>
    ''' Value names for the saved settings, passed to MyGetValue, MyGetSetting and MySetValue. TEXTn
    ''' holds the typed text for slot n, and OPTIONn holds that slot's combo index.
    ''' </summary>
    Public Const REGSTR_RENAME_TEXT1 = "PDFRenameText1"
    Public Const REGSTR_RENAME_TEXT2 = "PDFRenameText2"
    Public Const REGSTR_RENAME_TEXT3 = "PDFRenameText3"
    Public Const REGSTR_RENAME_TEXT4 = "PDFRenameText4"
    Public Const REGSTR_RENAME_TEXT5 = "PDFRenameText5"

    Public Const REGSTR_RENAME_OPTION1 = "PDFRenameOption1"
    Public Const REGSTR_RENAME_OPTION2 = "PDFRenameOption2"
    Public Const REGSTR_RENAME_OPTION3 = "PDFRenameOption3"
    Public Const REGSTR_RENAME_OPTION4 = "PDFRenameOption4"
    Public Const REGSTR_RENAME_OPTION5 = "PDFRenameOption5"

    ''' <summary>
    ''' Holds the slot bitmask built from the OPTIONn_ENABLED flags below.
    ''' </summary>
    Public Const REGSTR_RENAME_OPTIONS = "PDFRenameOptions"

    ''' <summary>
    ''' SEPARATORn stores the index into separator_formats of the separator placed before slot n+1.
    ''' </summary>
    Public Const REGSTR_RENAME_SEPARATOR1 = "PDFRenameSeparator1"
    Public Const REGSTR_RENAME_SEPARATOR2 = "PDFRenameSeparator2"
    Public Const REGSTR_RENAME_SEPARATOR3 = "PDFRenameSeparator3"
    Public Const REGSTR_RENAME_SEPARATOR4 = "PDFRenameSeparator4"

    ''' <summary>
    ''' One bit per slot. Load honours a bit only when every lower bit is set. For example, &amp;H5
    ''' shows just slot 1: bit &amp;H2 is missing, so bit &amp;H4 is never tested.
    ''' </summary>
    Public Const REGSTR_RENAME_OPTION1_ENABLED = &H1
    Public Const REGSTR_RENAME_OPTION2_ENABLED = &H2
    Public Const REGSTR_RENAME_OPTION3_ENABLED = &H4
    Public Const REGSTR_RENAME_OPTION4_ENABLED = &H8
    Public Const REGSTR_RENAME_OPTION5_ENABLED = &H10

    ''' <summary>
    ''' Sentinel texts that renamed puts in the new-name column instead of a file name. The preview
    ''' leaves such rows unchecked and OK skips them. A generated name equal to one of them, in any
    ''' case, is treated the same way.
    ''' </summary>
    Const INVALID_PDF_NAME = "Invalid File"
    Const INCORRECT_PASSWORD = "Incorrect Password"

    ''' <summary>
    ''' Content field and search field definitions, read in Load. The Len and Dir integers go
    ''' unchanged to GetSearchFields for every file. In Load, a Dir of 1 becomes the True argument
    ''' of GetSearchField.
    ''' </summary>
    Dim _contentfield As String = ""
    Dim _contentfieldsample As String = ""
    Dim _searchfield As String = ""
    Dim _searchfield2 As String = ""
    Dim _searchfield3 As String = ""
    Dim _searchfieldlen As Integer = 0
    Dim _searchfield2len As Integer = 0
    Dim _searchfield3len As Integer = 0
    Dim _searchfielddir As Integer = 0
    Dim _searchfield2dir As Integer = 0
    Dim _searchfield3dir As Integer = 0
    ''' <summary>
    ''' Samples computed once in Load from _pdf, and shown under the slot combos by SetSampleText.
    ''' </summary>
    Dim _searchfieldsample As String = ""
    Dim _searchfieldsample2 As String = ""
    Dim _searchfieldsample3 As String = ""
    Dim _options As Integer = 0
    Dim _password As String = ""
    ''' <summary>
    ''' _preview_active is True while Refresh_Preview runs. During that time, Refresh_Preview_Active
    ''' sets _preview_restart instead of starting another pass, and the running pass starts over
    ''' after its current row. _closing blocks new passes and ends a running one.
    ''' </summary>
    Dim _preview_active As Boolean = False
    Dim _preview_restart As Boolean = False
    Dim _closing As Boolean = False

    ''' <summary>
    ''' Typed text for the five "Text" slots, published as PDFText1 to PDFText5 by renamed and saved
    ''' on OK.
    ''' </summary>
    Dim _static_text1 As String = ""
    Dim _static_text2 As String = ""
    Dim _static_text3 As String = ""
    Dim _static_text4 As String = ""
    Dim _static_text5 As String = ""

    ''' <summary>
    ''' Values read from one PDF, keyed by its name without extension, so a file is opened only once
    ''' however often the preview is rebuilt.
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
    ''' <summary>
    ''' Stays Nothing until the first file is read. renamed grows it by one entry per new file, and
    ''' nothing here removes entries.
    ''' </summary>
    Private _content_cache() As cached_fields

    ''' <summary>
    ''' Set from outside before the dialog loads. Used in Load only, to compute the sample texts.
    ''' </summary>
    Public _pdf As BitMiracle.Docotic.Pdf.PdfDocument

    ''' <summary>
    ''' One completed move, kept so Cancel in the confirmation dialog can move the file back.
    ''' </summary>
    Private Structure renamed_files
        Dim oldfilename As String
        Dim newfilename As String
    End Structure

    ''' <summary>
    ''' Shared by every instance of the form. The lock is taken on the UI thread, and a monitor lets
    ''' the same thread enter again. So the _preview_active flag, not the lock, keeps handlers run
    ''' by DoEvents from nesting a second preview pass.
    ''' </summary>
    Private Shared _previewlock As Object = New Object

    ''' <summary>
    ''' Appends the chosen separator only to a template that is not empty, so a name never starts
    ''' with a separator when earlier slots gave nothing. The words "none" and "space" map to
    ''' nothing and to a blank. Any other entry is appended as written, e.g. "ab" with "_" gives
    ''' "ab_".
    ''' </summary>
    Private Function Add_separator(ByVal filename As String, ByVal cboSeparator As ComboBox) As String
        Dim s As String = filename

        If filename.Length > 0 Then
            If cboSeparator.Text = "none" Then
            Else
                Dim separator As String = cboSeparator.Text
                If separator = "space" Then
                    separator = " "
                End If

                s += separator
            End If
        End If

        Return s
    End Function

    ''' <summary>
    ''' Column 0 is the text shown in each slot combo, and column 1 is its template piece. Load adds
    ''' the rows in order, so a combo's SelectedIndex is the row number, and that index is what gets
    ''' saved. Reordering or inserting rows therefore changes the meaning of stored settings. Row 0
    ''' is blank and adds nothing. %USERNAME% and %COMPUTERNAME% are standard Windows environment
    ''' variables. The document-property tokens and %PDFSourceFile% match variables set in renamed.
    ''' </summary>
    Private ReadOnly rename_formats As String(,) = {{"", ""}, {"Original File Name", "%PDFSourceFile%"}, {"Content Field", "%PDFAutoNameContentField%"}, _
    {"Search Field 1", "%PDFAutoNameContentSearch%"}, {"Search Field 2", "%PDFAutoNameContentSearch2%"}, {"Search Field 3", "%PDFAutoNameContentSearch3%"}, {"Text", "%PDFText1%"}, {"Document Creation Date", "%PDFCreationDate%"}, _
    {"Document Modified Date", "%PDFModifiedDate%"}, {"Document Title", "%PDFTitle%"}, {"Document Author", "%PDFAuthor%"}, {"Document Subject", "%PDFSubject%"}, {"Document Keywords", "%PDFKeywords%"}, _
    {"Current User Name", "%USERNAME%"}, {"Current Computer Name", "%COMPUTERNAME%"}, {"Current Date (mm-dd-yyyy)", "%PDFMonth%-%PDFDay%-%PDFYear%"}, _
    {"Current Date (yyyy-mm-dd)", "%PDFYear%-%PDFMonth%-%PDFDay%"}, {"Current Time (12 hour)", "%PDFHour%-%PDFMinute% %PDFTimeMarker%"}, {"Current Time (24 hour)", "%PDFHour24%-%PDFMinute%"}, _
     {"Current Year", "%PDFYear%"}, {"Current Month", "%PDFMonth%"}, {"Current Month - abbr. name", "%PDFMonthName%"}, {"Current Day", "%PDFDay%"}, {"Current Day in Week - abbr. name", "%PDFDayName%"}, _
      {"Current Hour (12 hour format)", "%PDFHour%"}, {"Current Hour (24 hour format)", "%PDFHour24%"}, {"Current Minute", "%PDFMinute%"}, {"Current Second", "%PDFSecond%"}, {"Current Millisecond", "%PDFMillisecond%"}}

    ''' <summary>
    ''' Listed in every separator combo. Index 2, "-", is the default Load uses when no separator is
    ''' saved.
    ''' </summary>
    Private ReadOnly separator_formats As String() = {"none", "space", "-", "+", "_", "#", "*", "^", "!", "~"}

    ''' <summary>
    ''' Looks up the template piece for a combo index. The shared "Text" row always yields
    ''' %PDFText1%, so slots 2 to 5 pass their own token instead. For example, slot 3 with "Text"
    ''' gives %PDFText3%, filled from _static_text3. Callers check SelectedItem first, so the index
    ''' is not -1 here.
    ''' </summary>
    Private Function GetRenameFormat(ByVal SelectedIndex As Integer, ByVal static_text_var As String) As String
        Dim rename_format As String = rename_formats(SelectedIndex, 1)

        If rename_format = "%PDFText1%" Then
            rename_format = static_text_var
        End If

        Return rename_format
    End Function

    ''' <summary>
    ''' Builds the name template, not the final name. With the user-defined box checked and
    ''' bGetDefaultTemplate False, the typed text only passes through validFilename and gets no
    ''' ".pdf" check. Otherwise the slots are joined. Passing bGetDefaultTemplate True forces this
    ''' path, so the checkbox handlers can fill the text box from the slots.
    ''' </summary>
    Private Function renamed_template(ByVal filepath As String, ByVal filename As String, Optional ByVal bGetDefaultTemplate As Boolean = False) As String
        Dim s As String = ""

        If chkUserDefined.Checked AndAlso Not bGetDefaultTemplate Then
            s = AutoNameConfig.validFilename(txtUserDefined.Text)
        Else
            ' Slot 1 is read without a Visible test. Each later slot counts only while every slot
            ' before it is visible, matching the nested bit layout saved on OK.
            If cboIncludeOption1.SelectedItem IsNot Nothing Then
                s = rename_formats(Me.cboIncludeOption1.SelectedIndex, 1)
            End If

            If cboIncludeOption2.Visible Then
                If cboIncludeOption2.SelectedItem IsNot Nothing Then
                    s = Add_separator(s, Me.cboSeparator1)

                    s += GetRenameFormat(cboIncludeOption2.SelectedIndex, "%PDFText2%")
                End If

                If cboIncludeOption3.Visible Then
                    If cboIncludeOption3.SelectedItem IsNot Nothing Then
                        s = Add_separator(s, Me.cboSeparator2)

                        s += GetRenameFormat(cboIncludeOption3.SelectedIndex, "%PDFText3%")
                    End If

                    If cboIncludeOption4.Visible Then
                        If cboIncludeOption4.SelectedItem IsNot Nothing Then
                            s = Add_separator(s, Me.cboSeparator3)

                            s += GetRenameFormat(cboIncludeOption4.SelectedIndex, "%PDFText4%")
                        End If

                        If cboIncludeOption5.Visible AndAlso cboIncludeOption5.SelectedItem IsNot Nothing Then
                            s = Add_separator(s, Me.cboSeparator4)

                            s += GetRenameFormat(cboIncludeOption5.SelectedIndex, "%PDFText5%")
                        End If
                    End If
                End If
            End If

            ' With no slot chosen, s stays empty and the name falls back to filename. renamed
            ' passes the name without extension, so the check below turns "Invoice" into
            ' "Invoice.pdf". The checkbox handlers pass "", so in that case the default template
            ' becomes ".pdf".
            If s = "" Then
                s = filename
            Else
                s = AutoNameConfig.validFilename(s)
            End If

            ' The joined string "%PDFSourceFile%-%PDFTitle%" has no extension, so ".pdf" is
            ' appended. The test ignores case, so a name ending in ".PDF" is kept as it is.
            If Path.GetExtension(s).ToUpper <> ".PDF" Then
                s += ".pdf"
            End If
        End If

        Return s
    End Function

    ''' <summary>
    ''' Publishes a document value as a process environment variable. Nothing becomes an empty
    ''' string, and passing an empty value to SetEnvironmentVariable removes the variable.
    ''' </summary>
    Private Sub SetMetaEnvironment(ByVal envvar As String, ByVal source As BitMiracle.Docotic.Pdf.XmpString)
        Dim s As String = ""

        If Not source Is Nothing Then
            s = source.ToString
        End If

        Environment.SetEnvironmentVariable(envvar, s)
    End Sub

    ''' <summary>
    ''' Maps Nothing to an empty string and returns any other string unchanged.
    ''' </summary>
    Private Function checknothing(ByVal s As String) As String
        Dim check As String

        If IsNothing(s) Then
            check = ""
        Else
            check = s
        End If

        Return check
    End Function

    ''' <summary>
    ''' Builds the new name for one file. Document values are published as process environment
    ''' variables named like the template's %...% tokens, then the template is expanded. Errors come
    ''' back as the name itself: INCORRECT_PASSWORD, else INVALID_PDF_NAME (the message is logged).
    ''' </summary>
    Private Function renamed(ByVal filepath As String, ByVal filename As String) As String
        Dim renamed_filename As String

        Try
            ' Process environment variables are shared by the whole process, so each call
            ' overwrites the previous file's values. They must be set before BuildSampleFileName
            ' below. An empty _static_textN removes its variable rather than setting it to empty.
            Environment.SetEnvironmentVariable("PDFSourceFile", filename)

            Environment.SetEnvironmentVariable("PDFText1", _static_text1)
            Environment.SetEnvironmentVariable("PDFText2", _static_text2)
            Environment.SetEnvironmentVariable("PDFText3", _static_text3)
            Environment.SetEnvironmentVariable("PDFText4", _static_text4)
            Environment.SetEnvironmentVariable("PDFText5", _static_text5)
            ' A fresh value for each call: the hash of the current tick count, as upper-case
            ' hexadecimal.
            Environment.SetEnvironmentVariable("PDFRandom", Date.Now.Ticks.GetHashCode.ToString("x").ToUpper)

            Dim cache_index As Integer = -1

            ' The cache is searched by the name without extension, ignoring case. A result of -1
            ' means the file has not been read yet.
            If Not IsNothing(_content_cache) Then
                cache_index = Array.FindIndex(Of _
                    cached_fields)(_content_cache, _
                        Function(f As cached_fields) f.filename = filename)
            End If

            ' This is the only place the PDF is opened, with _password for encrypted files. A
            ' wrong password raises IncorrectPasswordException, which is caught below. If opening
            ' fails, nothing is cached, so the next pass tries again.
            If cache_index = -1 Then
                Using pdf As New BitMiracle.Docotic.Pdf.PdfDocument(filepath + "\" + filename + ".pdf", New BitMiracle.Docotic.Pdf.PdfStandardDecryptionHandler(_password))
                    ' The configured search definitions are copied into locals and handed to
                    ' GetSearchFields. Whatever the locals hold afterwards is stored as the file's
                    ' search values.
                    Dim search_field As String = _searchfield

                    Dim search_field2 As String = _searchfield2
                    Dim search_field3 As String = _searchfield3
                    AutoNameConfig.GetSearchFields(pdf, search_field, search_field2, search_field3, _searchfielddir, _searchfield2dir, _searchfield3dir, _searchfieldlen, _searchfield2len, _searchfield3len)

                    ' The new entry goes at the end. The first read gives index 0 and a one-entry
                    ' array; later reads use index Length. ReDim Preserve keeps the earlier
                    ' entries.
                    If IsNothing(_content_cache) Then
                        cache_index = 0
                    Else
                        cache_index = _content_cache.Length
                    End If

                    ReDim Preserve _content_cache(cache_index)

                    _content_cache(cache_index).filename = filename
                    _content_cache(cache_index).content_field = CopyPageObjects.GetTextFromField(pdf, _contentfield)

                    ' "Not found" stands in for an empty content field, so that part of the name
                    ' is never blank.
                    If _content_cache(cache_index).content_field.Length = 0 Then
                        _content_cache(cache_index).content_field = "Not found"
                    End If

                    _content_cache(cache_index).search1_field = search_field
                    _content_cache(cache_index).search2_field = search_field2
                    _content_cache(cache_index).search3_field = search_field3

                    ' Missing document properties are stored as empty strings, so the Length tests
                    ' below never meet Nothing.
                    If Not IsNothing(pdf.Info.Author) Then
                        _content_cache(cache_index).author = pdf.Info.Author
                    Else
                        _content_cache(cache_index).author = ""
                    End If

                    If Not IsNothing(pdf.Info.Title) Then
                        _content_cache(cache_index).title = pdf.Info.Title
                    Else
                        _content_cache(cache_index).title = ""
                    End If

                    If Not IsNothing(pdf.Info.Keywords) Then
                        _content_cache(cache_index).keywords = pdf.Info.Keywords
                    Else
                        _content_cache(cache_index).keywords = ""
                    End If

                    If Not IsNothing(pdf.Info.Subject) Then
                        _content_cache(cache_index).subject = pdf.Info.Subject
                    Else
                        _content_cache(cache_index).subject = ""
                    End If

                    If Not IsNothing(pdf.Info.CreationDate) Then
                        _content_cache(cache_index).creationdate = pdf.Info.CreationDate.Value
                    Else
                        _content_cache(cache_index).creationdate = ""
                    End If

                    If Not IsNothing(pdf.Info.ModifiedDate) Then
                        _content_cache(cache_index).modifieddate = pdf.Info.ModifiedDate.Value
                    Else
                        _content_cache(cache_index).modifieddate = ""
                    End If
                End Using
            End If

            ' An empty property is published as "-", because an empty value would remove the
            ' variable instead of defining it.
            If _content_cache(cache_index).author.Length > 0 Then
                Environment.SetEnvironmentVariable("PDFAuthor", _content_cache(cache_index).author)
            Else
                Environment.SetEnvironmentVariable("PDFAuthor", "-")
            End If

            If _content_cache(cache_index).title.Length > 0 Then
                Environment.SetEnvironmentVariable("PDFTitle", _content_cache(cache_index).title)
            Else
                Environment.SetEnvironmentVariable("PDFTitle", "-")
            End If

            If _content_cache(cache_index).keywords.Length > 0 Then
                Environment.SetEnvironmentVariable("PDFKeywords", _content_cache(cache_index).keywords)
            Else
                Environment.SetEnvironmentVariable("PDFKeywords", "-")
            End If

            If _content_cache(cache_index).subject.Length > 0 Then
                Environment.SetEnvironmentVariable("PDFSubject", _content_cache(cache_index).subject)
            Else
                Environment.SetEnvironmentVariable("PDFSubject", "-")
            End If

            If _content_cache(cache_index).creationdate.Length > 0 Then
                Environment.SetEnvironmentVariable("PDFCreationDate", _content_cache(cache_index).creationdate)
            Else
                Environment.SetEnvironmentVariable("PDFCreationDate", "-")
            End If

            If _content_cache(cache_index).modifieddate.Length > 0 Then
                Environment.SetEnvironmentVariable("PDFModifiedDate", _content_cache(cache_index).modifieddate)
            Else
                Environment.SetEnvironmentVariable("PDFModifiedDate", "-")
            End If

            ' The cached content and search values are passed along with a template rebuilt from
            ' the current controls, so a change of slots needs no new read of the file.
            renamed_filename = AutoNameConfig.BuildSampleFileName(renamed_template(filepath, filename, False), _content_cache(cache_index).content_field, _content_cache(cache_index).search1_field, _content_cache(cache_index).search2_field, _content_cache(cache_index).search3_field)
        Catch ex As BitMiracle.Docotic.Pdf.UnexpectedStructureException
            renamed_filename = INVALID_PDF_NAME
        Catch ex As BitMiracle.Docotic.Pdf.IncorrectPasswordException
            renamed_filename = INCORRECT_PASSWORD
        Catch ex As Exception
            renamed_filename = INVALID_PDF_NAME

            WriteToEventLog("win2pdf desktop file exception, " + ex.Message + ", " + ex.ToString, EventLogEntryType.Error, "Win2PDF Desktop", "Application")
        End Try

        Return renamed_filename
    End Function

    ''' <summary>
    ''' Forms a numbered name in the dialog's folder, whatever folder filename had. For example,
    ''' "Invoice.pdf" with i = 2 gives the folder plus "\Invoice(2).pdf". The extension is always a
    ''' lower-case ".pdf".
    ''' </summary>
    Private Function NextFileName(ByVal filename As String, ByVal i As Integer) As String
        Return lblAutoNameFolder.Text + "\" + Path.GetFileNameWithoutExtension(filename) + "(" + i.ToString() + ").pdf"
    End Function

    ''' <summary>
    ''' Linear scan of the new-name column of rows already in the list. The row being built is not
    ''' added yet, so it never matches itself.
    ''' </summary>
    Private Function PreviewContainsSubItem(search As String) As Boolean
        Dim found As Boolean = False

        For Each item As System.Windows.Forms.ListViewItem In RenamePreview.Items
            If item.SubItems(1).Text = search Then
                found = True
                Exit For
            End If
        Next

        Return found
    End Function

    ''' <summary>
    ''' Shows the sample for a visible slot whose choice has one: the typed text for "Text", or the
    ''' Load-time sample of the content or search field. Any other choice, or an empty sample, hides
    ''' the label.
    ''' </summary>
    Private Sub SetSampleText(ByVal cboIncludeOption As ComboBox, ByRef lblSample As Label, sample_text As String)
        If cboIncludeOption.Visible Then
            lblSample.Visible = True
            If cboIncludeOption.SelectedItem = "Text" AndAlso sample_text.Length > 0 Then
                lblSample.Text = sample_text
            ElseIf cboIncludeOption.SelectedItem = "Content Field" AndAlso _contentfieldsample.Length > 0 Then
                lblSample.Text = _contentfieldsample
            ElseIf cboIncludeOption.SelectedItem = "Search Field 1" AndAlso _searchfieldsample.Length > 0 Then
                lblSample.Text = _searchfieldsample
            ElseIf cboIncludeOption.SelectedItem = "Search Field 2" AndAlso _searchfieldsample2.Length > 0 Then
                lblSample.Text = _searchfieldsample2
            ElseIf cboIncludeOption.SelectedItem = "Search Field 3" AndAlso _searchfieldsample3.Length > 0 Then
                lblSample.Text = _searchfieldsample3
            Else
                lblSample.Text = ""
                lblSample.Visible = False
            End If
        Else
            lblSample.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole list: remembers the check marks, clears the rows, then adds one row per
    ''' PDF with its proposed name. OK stays disabled while a pass runs, so a rename never works
    ''' from a half-built list.
    ''' </summary>
    Private Sub Refresh_Preview()
        SyncLock _previewlock
            _preview_active = True
            Me.OK_Button.Enabled = False

            Dim done As Boolean

            Do
                done = True

                ' VB gives the array upper bound Count, one element more than the rows. Check
                ' marks are restored by position, not by file name: if row 2 was unchecked, row 2
                ' of the new list starts unchecked.
                Dim checked_list(RenamePreview.Items.Count) As Object

                Dim i As Integer = 0

                For Each item As System.Windows.Forms.ListViewItem In RenamePreview.Items
                    checked_list(i) = item.Checked

                    i += 1
                Next

                Me.RenamePreview.Items.Clear()

                ' An empty folder label, as during Load, leaves the list empty.
                If Me.lblAutoNameFolder.Text.Length > 0 Then
                    ' Only .pdf files directly in the folder are listed; subfolders are not
                    ' searched.
                    Dim files As Collections.Generic.IEnumerable(Of String) = Directory.EnumerateFiles(Me.lblAutoNameFolder.Text, "*.pdf", SearchOption.TopDirectoryOnly)

                    Dim row_counter As Integer = 0

                    For Each File As String In files
                        Dim item As String = Path.GetFileName(File)

                        Dim lvi As New System.Windows.Forms.ListViewItem(item)

                        ' Each file is named from its folder and its name without extension.
                        ' renamed opens the file only when it is not already cached.
                        Dim renamed_filename As String = renamed(Path.GetDirectoryName(File), Path.GetFileNameWithoutExtension(item))
                        Dim renamed_filename_withdot = renamed_filename

                        ' DoEvents lets clicks and control changes run mid-pass. They reach
                        ' Refresh_Preview_Active, which only flags a restart while _preview_active
                        ' is True.
                        System.Windows.Forms.Application.DoEvents()

                        lvi.SubItems.Add(renamed_filename)

                        ' Sentinel rows start unchecked. Rows that existed before keep their old
                        ' check mark, and new rows start checked.
                        If renamed_filename = INVALID_PDF_NAME OrElse renamed_filename = INCORRECT_PASSWORD Then
                            lvi.Checked = False
                        ElseIf row_counter < i Then
                            lvi.Checked = checked_list(row_counter)
                        Else
                            lvi.Checked = True
                        End If


                        Dim file_counter As Integer = 1

                        If renamed_filename <> INVALID_PDF_NAME AndAlso renamed_filename <> INCORRECT_PASSWORD Then
                            ' Duplicate names in the list are numbered from the first generated
                            ' name. Two files that both yield "Report.pdf" become "Report.pdf" and
                            ' "Report(1).pdf". A third tries "Report(1).pdf", finds it taken, and
                            ' becomes "Report(2).pdf". Only the list is checked here; files
                            ' already on disk are handled in OK_Button_Click.
                            Do While PreviewContainsSubItem(renamed_filename)
                                lvi.SubItems.Remove(lvi.SubItems.Item(1))

                                renamed_filename = Path.GetFileName(NextFileName(renamed_filename_withdot, file_counter))

                                lvi.SubItems.Add(renamed_filename)

                                file_counter += 1
                            Loop
                        End If

                        Me.RenamePreview.Items.Add(lvi)

                        ' Columns are refitted after each row, so names stay readable while the
                        ' list grows.
                        Me.RenamePreview.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

                        System.Windows.Forms.Application.DoEvents()

                        ' A restart request drops the rest of this pass, and the outer loop runs
                        ' again from the top, capturing the check marks of the rows built so far.
                        If _preview_restart Then
                            _preview_restart = False
                            done = False
                            Exit For
                        End If

                        ' Closing ends the pass early and leaves the list partly built. done stays
                        ' True, so the outer loop stops.
                        If Me._closing Then
                            Exit For
                        End If

                        row_counter += 1
                    Next
                End If
            Loop Until done

            RenamePreview.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

            RenamePreview.CheckBoxes = True

            ' Once the list is complete, each slot's sample label is updated from its current
            ' choice.
            SetSampleText(cboIncludeOption1, lblSample1, _static_text1)
            SetSampleText(cboIncludeOption2, lblSample2, _static_text2)
            SetSampleText(cboIncludeOption3, lblSample3, _static_text3)
            SetSampleText(cboIncludeOption4, lblSample4, _static_text4)
            SetSampleText(cboIncludeOption5, lblSample5, _static_text5)

            Me.OK_Button.Enabled = True
            _preview_active = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' The folder label is set last. Index changes fired earlier in Load see an empty folder and
    ''' build an empty preview. The real preview is built on Shown and Activated.
    ''' </summary>
    Private Sub AutoRename_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.txtUserDefined.Text = AutoNameConfig.MyGetValue("Win2PDF", "PDFAutoRenameUserDefined", "")

        _contentfield = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedContentField", "", Microsoft.Win32.RegistryValueOptions.None)
        _searchfield = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedSearchField", "", Microsoft.Win32.RegistryValueOptions.None)
        _searchfield2 = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedSearchField2", "", Microsoft.Win32.RegistryValueOptions.None)
        _searchfield3 = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedSearchField3", "", Microsoft.Win32.RegistryValueOptions.None)

        _searchfieldlen = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedSearchFieldLen", "0", Microsoft.Win32.RegistryValueOptions.None)
        _searchfield2len = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedSearchField2Len", "0", Microsoft.Win32.RegistryValueOptions.None)
        _searchfield3len = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedSearchField3Len", "0", Microsoft.Win32.RegistryValueOptions.None)

        _searchfielddir = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedSearchFieldDir", "0", Microsoft.Win32.RegistryValueOptions.None)
        _searchfield2dir = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedSearchField2Dir", "0", Microsoft.Win32.RegistryValueOptions.None)
        _searchfield3dir = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", "PDFAutoRenameDefinedSearchField3Dir", "0", Microsoft.Win32.RegistryValueOptions.None)

        ' The label samples come from _pdf, not from the folder's files, and are set only here, so
        ' they do not change while the dialog is open.
        _searchfieldsample = AutoNameConfig.GetSearchField(_pdf, _searchfield, _searchfieldlen, False, _searchfielddir = 1)
        _searchfieldsample2 = AutoNameConfig.GetSearchField(_pdf, _searchfield2, _searchfield2len, False, _searchfield2dir = 1)
        _searchfieldsample3 = AutoNameConfig.GetSearchField(_pdf, _searchfield3, _searchfield3len, False, _searchfield3dir = 1)

        ' The content sample needs both a field name and a document. Otherwise it stays empty, and
        ' the label stays hidden for "Content Field".
        If _contentfield.Length > 0 And Not IsNothing(_pdf) Then
            _contentfieldsample = CopyPageObjects.GetTextFromField(_pdf, _contentfield)
        End If

        _static_text1 = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", REGSTR_RENAME_TEXT1, "", Microsoft.Win32.RegistryValueOptions.None)
        _static_text2 = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", REGSTR_RENAME_TEXT2, "", Microsoft.Win32.RegistryValueOptions.None)
        _static_text3 = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", REGSTR_RENAME_TEXT3, "", Microsoft.Win32.RegistryValueOptions.None)
        _static_text4 = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", REGSTR_RENAME_TEXT4, "", Microsoft.Win32.RegistryValueOptions.None)
        _static_text5 = DesktopModule.MyGetSetting("BriviRex", "Win2PDF", REGSTR_RENAME_TEXT5, "", Microsoft.Win32.RegistryValueOptions.None)

        ' Every slot combo gets the same rows in table order, which keeps SelectedIndex equal to
        ' the rename_formats row.
        For i As Integer = 0 To rename_formats.GetUpperBound(0)
            cboIncludeOption1.Items.Add(rename_formats(i, 0))
            cboIncludeOption2.Items.Add(rename_formats(i, 0))
            cboIncludeOption3.Items.Add(rename_formats(i, 0))
            cboIncludeOption4.Items.Add(rename_formats(i, 0))
            cboIncludeOption5.Items.Add(rename_formats(i, 0))
        Next

        ' The separator combos are cleared first, so their indexes line up exactly with
        ' separator_formats and with the saved SEPARATORn values.
        cboSeparator1.Items.Clear()
        cboSeparator2.Items.Clear()
        cboSeparator3.Items.Clear()
        cboSeparator4.Items.Clear()

        For i As Integer = 0 To separator_formats.GetUpperBound(0)
            Me.cboSeparator1.Items.Add(separator_formats(i))
            Me.cboSeparator2.Items.Add(separator_formats(i))
            Me.cboSeparator3.Items.Add(separator_formats(i))
            Me.cboSeparator4.Items.Add(separator_formats(i))
        Next

        cboSeparator1.SelectedIndex = AutoNameConfig.MyGetValue("Win2PDF", REGSTR_RENAME_SEPARATOR1, 2)
        cboSeparator2.SelectedIndex = AutoNameConfig.MyGetValue("Win2PDF", REGSTR_RENAME_SEPARATOR2, 2)
        cboSeparator3.SelectedIndex = AutoNameConfig.MyGetValue("Win2PDF", REGSTR_RENAME_SEPARATOR3, 2)
        cboSeparator4.SelectedIndex = AutoNameConfig.MyGetValue("Win2PDF", REGSTR_RENAME_SEPARATOR4, 2)

        ' Saved indexes are restored for all five slots, hidden ones too, so a slot shown later
        ' with its Add button comes back with its earlier choice. Each assignment fires
        ' SelectedIndexChanged.
        cboIncludeOption1.SelectedIndex = AutoNameConfig.MyGetValue("Win2PDF", REGSTR_RENAME_OPTION1, Nothing)
        cboIncludeOption2.SelectedIndex = AutoNameConfig.MyGetValue("Win2PDF", REGSTR_RENAME_OPTION2, Nothing)
        cboIncludeOption3.SelectedIndex = AutoNameConfig.MyGetValue("Win2PDF", REGSTR_RENAME_OPTION3, Nothing)
        cboIncludeOption4.SelectedIndex = AutoNameConfig.MyGetValue("Win2PDF", REGSTR_RENAME_OPTION4, Nothing)
        cboIncludeOption5.SelectedIndex = AutoNameConfig.MyGetValue("Win2PDF", REGSTR_RENAME_OPTION5, Nothing)

        ' With no saved mask, the default &H1 shows only slot 1 and btnAddField1.
        Dim rename_options As Integer = AutoNameConfig.MyGetValue("Win2PDF", REGSTR_RENAME_OPTIONS, REGSTR_RENAME_OPTION1_ENABLED)

        ' Walks the bits in order. Only the last visible slot gets Add and Remove buttons, and
        ' slot 1 never gets Remove. For example, &H7 shows slots 1 to 3 with btnAddField3 and
        ' btnRemove3.
        If (rename_options And REGSTR_RENAME_OPTION1_ENABLED) Then
            cboIncludeOption1.Visible = True
            cboSeparator1.Visible = True

            If (rename_options And REGSTR_RENAME_OPTION2_ENABLED) Then
                lblSeparator.Visible = True
                cboSeparator1.Visible = True

                cboIncludeOption2.Visible = True

                If (rename_options And REGSTR_RENAME_OPTION3_ENABLED) Then
                    cboSeparator2.Visible = True
                    cboIncludeOption3.Visible = True

                    If (rename_options And REGSTR_RENAME_OPTION4_ENABLED) Then
                        cboSeparator3.Visible = True
                        cboIncludeOption4.Visible = True

                        If (rename_options And REGSTR_RENAME_OPTION5_ENABLED) Then
                            cboSeparator4.Visible = True
                            cboIncludeOption5.Visible = True

                            btnRemove5.Visible = True
                        Else
                            btnAddField4.Visible = True
                            btnRemove4.Visible = True
                        End If
                    Else
                        btnAddField3.Visible = True
                        btnRemove3.Visible = True
                    End If
                Else
                    btnAddField2.Visible = True
                    btnRemove2.Visible = True
                End If
            Else
                btnAddField1.Visible = True
            End If
        End If

        ' Bit &H8 of the stored options selects the user-defined template. The other bits are kept
        ' in _options and written back unchanged on OK.
        Dim options = AutoNameConfig.MyGetValue("Win2PDF", "PDFAutoRenameOptions", 0)
        If IsNothing(options) Then
            _options = 0
        Else
            _options = options
        End If

        If (_options And &H8) Then
            chkUserDefined.Checked = True
            btnClearUserDefined.Enabled = True
        Else
            chkUserDefined.Checked = False
            btnClearUserDefined.Enabled = False
        End If

        CenterForm(Me, Me.ParentForm)

        ' Every later path is built from this label's text: the listed files, NextFileName and the
        ' rename targets.
        Me.lblAutoNameFolder.Text = Path.GetDirectoryName(originalfile)
    End Sub

    ''' <summary>
    ''' Grows the form so the Cancel button is fully inside it. The preview is rebuilt each time the
    ''' form is shown or activated, e.g. after the text prompt closes; a pass already running is
    ''' restarted instead of entered again.
    ''' </summary>
    Private Sub AutoRename_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated, MyBase.Shown
        If Not _closing Then
            ' The 20-pixel margin is added only when the button sticks out. For example, Cancel at
            ' X 400 with width 90 in a 480-wide form gives width 510.
            If Me.Cancel_Button.Location.X + Me.Cancel_Button.Width > Me.Width Then
                Me.Width = Me.Cancel_Button.Location.X + Me.Cancel_Button.Width + 20
            End If

            If Me.Cancel_Button.Location.Y + Me.Cancel_Button.Height > Me.Height Then
                Me.Height = Me.Cancel_Button.Location.Y + Me.Cancel_Button.Height + 20
            End If

            Refresh_Preview_Active()
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try

            ' &HFFFFFFF7 clears only bit &H8, e.g. &H9 becomes &H1.
            If chkUserDefined.Checked Then
                _options = _options Or &H8
            Else
                _options = _options And &HFFFFFFF7
            End If

            ' Settings are written before the checks below, so they are kept even when no file is
            ' renamed.
            AutoNameConfig.MySetValue("Win2PDF", "PDFAutoRenameOptions", _options, Microsoft.Win32.RegistryValueKind.DWord)

            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_TEXT1, _static_text1, Microsoft.Win32.RegistryValueKind.String)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_TEXT2, _static_text2, Microsoft.Win32.RegistryValueKind.String)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_TEXT3, _static_text3, Microsoft.Win32.RegistryValueKind.String)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_TEXT4, _static_text4, Microsoft.Win32.RegistryValueKind.String)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_TEXT5, _static_text5, Microsoft.Win32.RegistryValueKind.String)

            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_OPTION1, Me.cboIncludeOption1.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_OPTION2, Me.cboIncludeOption2.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_OPTION3, Me.cboIncludeOption3.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_OPTION4, Me.cboIncludeOption4.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_OPTION5, Me.cboIncludeOption5.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)

            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_SEPARATOR1, Me.cboSeparator1.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_SEPARATOR2, Me.cboSeparator2.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_SEPARATOR3, Me.cboSeparator3.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)
            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_SEPARATOR4, Me.cboSeparator4.SelectedIndex, Microsoft.Win32.RegistryValueKind.DWord)

            ' Rebuilds the slot mask from visibility, always including slot 1. For example, slots
            ' 1 to 3 shown give 1 + 2 + 4 = 7.
            Dim rename_options As Integer = REGSTR_RENAME_OPTION1_ENABLED

            If cboIncludeOption2.Visible Then
                rename_options += REGSTR_RENAME_OPTION2_ENABLED

                If cboIncludeOption3.Visible Then
                    rename_options += REGSTR_RENAME_OPTION3_ENABLED

                    If cboIncludeOption4.Visible Then
                        rename_options += REGSTR_RENAME_OPTION4_ENABLED
                        If cboIncludeOption5.Visible Then
                            rename_options += REGSTR_RENAME_OPTION5_ENABLED
                        End If
                    End If
                End If
            End If

            AutoNameConfig.MySetValue("Win2PDF", REGSTR_RENAME_OPTIONS, rename_options, Microsoft.Win32.RegistryValueKind.DWord)

            AutoNameConfig.MySetValue("Win2PDF", "PDFAutoRenameUserDefined", txtUserDefined.Text, Microsoft.Win32.RegistryValueKind.String)

            ' If either check fails, a message is shown, no file is touched, and the dialog still
            ' closes with OK.
            If Not IsWin2PDFProInstalled() Then
                MsgBox("This feature requires Win2PDF Pro. Contact support@vendor.example for a download link and 30 day trial license.", MsgBoxStyle.OkOnly, "Win2PDF Desktop")
            ElseIf Not CenterWindow() Then
                MsgBox("This feature requires an activated license of Win2PDF Pro. Contact support@vendor.example for a 30 day trial license.", MsgBoxStyle.OkOnly, "Win2PDF Desktop")
            Else
                ' Setting _closing before any message box appears stops the Activated event, fired
                ' when a box closes, from rebuilding the list during the renames.
                _closing = True

                ' Given upper bound Count, so there is an element for every row.
                Dim renamed_file(Me.RenamePreview.Items.Count) As renamed_files
                Dim file_counter = 0

                For Each item As System.Windows.Forms.ListViewItem In Me.RenamePreview.Items
                    ' A row that keeps its name is left alone, so the file itself does not count as
                    ' a clash.
                    If item.Checked AndAlso item.SubItems(1).Text.Length > 0 AndAlso item.SubItems(1).Text <> item.SubItems(0).Text Then
                        If item.SubItems(1).Text <> INVALID_PDF_NAME AndAlso item.SubItems(1).Text <> INCORRECT_PASSWORD Then
                            Dim new_filename = Me.lblAutoNameFolder.Text + "\" + item.SubItems(1).Text
                            Dim new_filename_nocount = new_filename

                            ' Clashes with files on disk get a number. If "Report.pdf" and
                            ' "Report(1).pdf" exist, the file goes to "Report(2).pdf". The counter
                            ' restarts at 1 for each row.
                            Dim i = 1
                            Do While File.Exists(new_filename)
                                new_filename = NextFileName(new_filename_nocount, i)

                                i += 1
                            Loop

                            renamed_file(file_counter).oldfilename = Me.lblAutoNameFolder.Text + "\" + item.SubItems(0).Text
                            renamed_file(file_counter).newfilename = new_filename

                            Try
                                ForceWriteToEventLog("moving " + renamed_file(file_counter).oldfilename + " to " + renamed_file(file_counter).newfilename, EventLogEntryType.Information, "Win2PDF Desktop", "Application")

                                ' The file is copied, then the original deleted, rather than
                                ' moved. The original is deleted only after the copy is seen on
                                ' disk, and file_counter grows only after that delete. So a failed
                                ' row's element is reused by the next row and never reaches the
                                ' undo list.
                                File.Copy(renamed_file(file_counter).oldfilename, renamed_file(file_counter).newfilename)

                                If File.Exists(renamed_file(file_counter).newfilename) Then
                                    File.Delete(renamed_file(file_counter).oldfilename)

                                    file_counter += 1
                                Else
                                    ForceWriteToEventLog("failed to move to " + renamed_file(file_counter).newfilename, EventLogEntryType.Error, "Win2PDF Desktop", "Application")

                                    MsgBox(String.Format("Could not rename {0} to {1}", renamed_file(file_counter).oldfilename, renamed_file(file_counter).newfilename), MsgBoxStyle.Exclamation, "Win2PDF Desktop")
                                End If
                            Catch ex As Exception
                                ' An exception ends only this row; the loop goes on with the next
                                ' checked row.
                                WriteToEventLog("win2pdf desktop file exception, " + ex.Message + ", " + ex.ToString, EventLogEntryType.Error, "Win2PDF Desktop", "Application")

                                MsgBox(String.Format("Could not rename {0} to {1}, {2}", renamed_file(file_counter).oldfilename, renamed_file(file_counter).newfilename, ex.Message), MsgBoxStyle.Exclamation, "Win2PDF Desktop")
                            End Try
                        End If
                    End If
                Next

                _closing = True

                Dim arc As New AutoRenameConfirmation()

                ' file_counter counts only the rows whose copy and delete both completed.
                arc._message = String.Format("Successfully renamed {0} files.", file_counter)

                ' Cancel in the confirmation dialog moves every recorded file back to its original
                ' name, last first, so a name that a later move took is free again.
                If arc.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                    For k = file_counter - 1 To 0 Step -1
                        Dim undo_file As renamed_files = renamed_file(k)
                        If Not IsNothing(undo_file.newfilename) AndAlso Not IsNothing(undo_file.oldfilename) Then
                            Try
                                ForceWriteToEventLog("undo - moving " + undo_file.newfilename + " to " + undo_file.oldfilename, EventLogEntryType.Information, "Win2PDF Desktop", "Application")

                                ' File.Move fails if the original name was taken in the meantime.
                                ' Each failure is logged and shown, and the loop continues with
                                ' the next file.
                                File.Move(undo_file.newfilename, undo_file.oldfilename)
                            Catch ex As Exception
                                WriteToEventLog("win2pdf desktop undo file exception, " + ex.Message + ", " + ex.ToString, EventLogEntryType.Error, "Win2PDF Desktop", "Application")

                                MsgBox(String.Format("Could not rename {0} to {1}, {2}", undo_file.newfilename, undo_file.oldfilename, ex.Message), MsgBoxStyle.Exclamation, "Win2PDF Desktop")

                            End Try
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            DisplayException(ex)
        End Try

        ' Reached after success, after a failed check, and after an exception shown by
        ' DisplayException, so this button always returns OK to the caller.
        Me.DialogResult = DialogResult.OK

        Me.Close()
    End Sub

    ''' <summary>
    ''' Entry point for every refresh request. Nothing happens once the dialog is closing, and a
    ''' running pass is asked to restart. Otherwise a pass runs right away, and this call returns
    ''' only when it ends.
    ''' </summary>
    Private Sub Refresh_Preview_Active()
        If Not _closing Then
            If _preview_active Then
                _preview_restart = True
            Else
                Refresh_Preview()
            End If
        End If
    End Sub

    ''' <summary>
    ''' _closing is set before Close, so a running pass stops after its current row and later
    ''' Activated events start no new one.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        _closing = True
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The Add and Remove handlers keep one pattern: only the last visible slot carries Add and
    ''' Remove, slot 5 has no Add, and removing slot 2 brings back btnAddField1 alone. The separator
    ''' before a slot is shown and hidden with it.
    ''' </summary>
    Private Sub btnAddField1_Click(sender As Object, e As EventArgs) Handles btnAddField1.Click
        cboIncludeOption2.Visible = True
        btnAddField2.Visible = True
        btnRemove2.Visible = True
        cboSeparator1.Visible = True
        lblSeparator.Visible = True

        btnAddField1.Visible = False

        Refresh_Preview_Active()
    End Sub

    Private Sub btnAddField2_Click(sender As Object, e As EventArgs) Handles btnAddField2.Click
        cboIncludeOption3.Visible = True
        btnAddField3.Visible = True
        btnRemove3.Visible = True
        cboSeparator2.Visible = True

        btnAddField2.Visible = False
        btnRemove2.Visible = False

        Refresh_Preview_Active()
    End Sub

    Private Sub btnAddField3_Click(sender As Object, e As EventArgs) Handles btnAddField3.Click
        cboIncludeOption4.Visible = True
        btnAddField4.Visible = True
        btnRemove4.Visible = True
        cboSeparator3.Visible = True

        btnAddField3.Visible = False
        btnRemove3.Visible = False

        Refresh_Preview_Active()
    End Sub

    Private Sub btnAddField4_Click(sender As Object, e As EventArgs) Handles btnAddField4.Click
        cboIncludeOption5.Visible = True
        cboSeparator4.Visible = True
        btnRemove5.Visible = True

        btnAddField4.Visible = False
        btnRemove4.Visible = False

        Refresh_Preview_Active()
    End Sub

    ''' <summary>
    ''' InputBox returns an empty string on Cancel, so cancelling replaces the earlier text with
    ''' whatever validFilename makes of an empty string.
    ''' </summary>
    Private Function GetStaticText() As String
        Dim new_static_text = InputBox("Enter the text to include", "Define Text")
        Return AutoNameConfig.validFilename(new_static_text)
    End Function

    Private Sub cboIncludeOption1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboIncludeOption1.SelectedIndexChanged
        ' The prompt opens only for a visible slot. Choosing "Text" again while it is already
        ' selected fires no event, so changing the text needs a different choice first.
        If cboIncludeOption1.Visible AndAlso cboIncludeOption1.SelectedItem.ToString = "Text" Then
            _static_text1 = GetStaticText()
        End If

        Refresh_Preview_Active()
    End Sub

    Private Sub cboIncludeOption2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboIncludeOption2.SelectedIndexChanged
        If cboIncludeOption2.Visible AndAlso cboIncludeOption2.SelectedItem.ToString = "Text" Then
            _static_text2 = GetStaticText()
        End If

        Refresh_Preview_Active()
    End Sub

    Private Sub cboIncludeOption3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboIncludeOption3.SelectedIndexChanged
        If cboIncludeOption3.Visible AndAlso cboIncludeOption3.SelectedItem.ToString = "Text" Then
            _static_text3 = GetStaticText()
        End If

        Refresh_Preview_Active()
    End Sub

    Private Sub cboIncludeOption4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboIncludeOption4.SelectedIndexChanged
        If cboIncludeOption4.Visible AndAlso cboIncludeOption4.SelectedItem.ToString = "Text" Then
            _static_text4 = GetStaticText()
        End If

        Refresh_Preview_Active()
    End Sub

    Private Sub cboIncludeOption5_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboIncludeOption5.SelectedIndexChanged
        If cboIncludeOption5.Visible AndAlso cboIncludeOption5.SelectedItem.ToString = "Text" Then
            _static_text5 = GetStaticText()
        End If

        Refresh_Preview_Active()
    End Sub

    ''' <summary>
    ''' Removing a slot hides it but keeps its SelectedIndex, which OK still saves. renamed_template
    ''' ignores the slot while it is hidden.
    ''' </summary>
    Private Sub btnRemove2_Click(sender As Object, e As EventArgs) Handles btnRemove2.Click
        cboIncludeOption2.Visible = False
        btnAddField2.Visible = False
        btnRemove2.Visible = False
        cboSeparator1.Visible = False
        lblSeparator.Visible = False

        btnAddField1.Visible = True

        Refresh_Preview_Active()
    End Sub

    Private Sub btnRemove3_Click(sender As Object, e As EventArgs) Handles btnRemove3.Click
        cboIncludeOption3.Visible = False
        btnAddField3.Visible = False
        btnRemove3.Visible = False
        cboSeparator2.Visible = False

        btnAddField2.Visible = True
        btnRemove2.Visible = True

        Refresh_Preview_Active()
    End Sub

    Private Sub btnRemove4_Click(sender As Object, e As EventArgs) Handles btnRemove4.Click
        cboIncludeOption4.Visible = False
        btnAddField4.Visible = False
        btnRemove4.Visible = False
        cboSeparator3.Visible = False

        btnAddField3.Visible = True
        btnRemove3.Visible = True

        Refresh_Preview_Active()
    End Sub

    Private Sub btnRemove5_Click(sender As Object, e As EventArgs) Handles btnRemove5.Click
        cboIncludeOption5.Visible = False
        btnRemove5.Visible = False
        cboSeparator4.Visible = False

        btnAddField4.Visible = True
        btnRemove4.Visible = True

        Refresh_Preview_Active()
    End Sub

    ''' <summary>
    ''' The checkbox switches between the typed template and the slots. Every slot control is
    ''' disabled while it is checked, and the text box and its Clear button work only while it is
    ''' checked.
    ''' </summary>
    Private Sub chkUserDefined_CheckedChanged(sender As Object, e As EventArgs) Handles chkUserDefined.CheckedChanged
        cboIncludeOption1.Enabled = Not chkUserDefined.Checked
        cboIncludeOption2.Enabled = Not chkUserDefined.Checked
        cboIncludeOption3.Enabled = Not chkUserDefined.Checked
        cboIncludeOption4.Enabled = Not chkUserDefined.Checked
        cboIncludeOption5.Enabled = Not chkUserDefined.Checked

        btnAddField1.Enabled = Not chkUserDefined.Checked
        btnAddField2.Enabled = Not chkUserDefined.Checked
        btnAddField3.Enabled = Not chkUserDefined.Checked
        btnAddField4.Enabled = Not chkUserDefined.Checked

        btnRemove2.Enabled = Not chkUserDefined.Checked
        btnRemove3.Enabled = Not chkUserDefined.Checked
        btnRemove4.Enabled = Not chkUserDefined.Checked
        btnRemove5.Enabled = Not chkUserDefined.Checked

        lblSample1.Enabled = Not chkUserDefined.Checked
        lblSample2.Enabled = Not chkUserDefined.Checked
        lblSample3.Enabled = Not chkUserDefined.Checked
        lblSample4.Enabled = Not chkUserDefined.Checked
        lblSample5.Enabled = Not chkUserDefined.Checked

        cboSeparator1.Enabled = Not chkUserDefined.Checked
        cboSeparator2.Enabled = Not chkUserDefined.Checked
        cboSeparator3.Enabled = Not chkUserDefined.Checked
        cboSeparator4.Enabled = Not chkUserDefined.Checked

        ' An empty box is seeded with the template the slots give, so it can be edited rather than
        ' typed from scratch. Before validFilename, slots "Original File Name" and "Document
        ' Title" with "-" give "%PDFSourceFile%-%PDFTitle%" plus ".pdf". Setting Text here also
        ' fires TextChanged.
        If chkUserDefined.Checked AndAlso txtUserDefined.Text.Length = 0 Then
            txtUserDefined.Text = renamed_template(Me.lblAutoNameFolder.Text, "", True)
        End If

        txtUserDefined.Enabled = chkUserDefined.Checked
        btnClearUserDefined.Enabled = chkUserDefined.Checked

        Refresh_Preview_Active()
    End Sub

    ''' <summary>
    ''' Each keystroke rebuilds the list. Cached file values make later passes cheaper than the
    ''' first.
    ''' </summary>
    Private Sub txtUserDefined_TextChanged(sender As Object, e As EventArgs) Handles txtUserDefined.TextChanged
        Refresh_Preview_Active()
    End Sub

    ''' <summary>
    ''' Resets the box to the template the current slots give; the TextChanged handler then
    ''' refreshes the list.
    ''' </summary>
    Private Sub btnClearUserDefined_Click(sender As Object, e As EventArgs) Handles btnClearUserDefined.Click
        txtUserDefined.Text = renamed_template(Me.lblAutoNameFolder.Text, "", True)
    End Sub

    ''' <summary>
    ''' A new separator changes every generated name, so the list is rebuilt.
    ''' </summary>
    Private Sub cboSeparator1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSeparator1.SelectedIndexChanged
        Refresh_Preview_Active()
    End Sub

    Private Sub cboSeparator2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSeparator2.SelectedIndexChanged
        Refresh_Preview_Active()
    End Sub

    Private Sub cboSeparator3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSeparator3.SelectedIndexChanged
        Refresh_Preview_Active()
    End Sub

    Private Sub cboSeparator4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSeparator4.SelectedIndexChanged
        Refresh_Preview_Active()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub
End Class
