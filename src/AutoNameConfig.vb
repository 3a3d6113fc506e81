Imports BitMiracle.Docotic.Pdf
Imports Microsoft.Win32

''' <summary>
''' Sets how PDFs are named automatically (the REGSTR_AUTO_NAME_* settings), and finds the text
''' that the names are built from.
''' </summary>
Public Class AutoNameConfig
    Inherits Form

    ''' <summary>The value names of the three search fields, by row: the word, its length and its direction.</summary>
    Private Shared ReadOnly SearchWordNames() As String = {REGSTR_AUTO_NAME_CONTENT_SEARCHWORD, REGSTR_AUTO_NAME_CONTENT_SEARCHWORD2, REGSTR_AUTO_NAME_CONTENT_SEARCHWORD3}
    Private Shared ReadOnly LengthNames() As String = {REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD_LEN, REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD2_LEN, REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD3_LEN}
    Private Shared ReadOnly DirectionNames() As String = {REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD_DIRECTION, REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD2_DIRECTION, REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD3_DIRECTION}

    ''' <summary>The PDF the sample name is built from, and whose folder the rename dialogs work on.</summary>
    Private _sample As PdfDocument

    Private Function SearchWords() As TextBox()
        Return {txtSearchWord1, txtSearchWord2, txtSearchWord3}
    End Function
    Private Function Lengths() As NumericUpDown()
        Return {nudLength1, nudLength2, nudLength3}
    End Function
    Private Function Directions() As ComboBox()
        Return {cboDirection1, cboDirection2, cboDirection3}
    End Function

    ''' <summary>
    ''' Lists the printers, the program's own first, and shows its settings.
    ''' </summary>
    Private Sub AutoNameConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CenterForm(Me, Me.ParentForm)
        cboPrinter.Items.Add(WIN2PDF_PRODUCT)
        For Each printer As String In Drawing.Printing.PrinterSettings.InstalledPrinters
            If Not cboPrinter.Items.Contains(printer) Then cboPrinter.Items.Add(printer)
        Next
        cboPrinter.Text = WIN2PDF_PRODUCT
    End Sub

    ''' <summary>
    ''' The fields always show the settings of the printer named in the box; a name with none shows
    ''' empty fields.
    ''' </summary>
    Private Sub cboPrinter_TextChanged(sender As Object, e As EventArgs) Handles cboPrinter.TextChanged
        Dim printer = cboPrinter.Text
        txtDefaultFileName.Text = CStr(MyGetValue(printer, REGSTR_DEFAULT_PDFFILENAME, ""))
        txtContentField.Text = CStr(MyGetValue(printer, REGSTR_AUTO_NAME_CONTENT_FIELD, ""))
        For i = 0 To 2
            SearchWords()(i).Text = CStr(MyGetValue(printer, SearchWordNames(i), ""))
            Lengths()(i).Value = Math.Max(0, Math.Min(Lengths()(i).Maximum, CInt(MyGetValue(printer, LengthNames(i), 0))))
            ' 1 is below the word, anything else to its right.
            Directions()(i).SelectedIndex = If(CInt(MyGetValue(printer, DirectionNames(i), 0)) = 1, 1, 0)
        Next
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim printer = cboPrinter.Text
        MySetValue(printer, REGSTR_DEFAULT_PDFFILENAME, txtDefaultFileName.Text, RegistryValueKind.String)
        MySetValue(printer, REGSTR_AUTO_NAME_CONTENT_FIELD, txtContentField.Text, RegistryValueKind.String)
        For i = 0 To 2
            MySetValue(printer, SearchWordNames(i), SearchWords()(i).Text, RegistryValueKind.String)
            MySetValue(printer, LengthNames(i), CInt(Lengths()(i).Value), RegistryValueKind.DWord)
            MySetValue(printer, DirectionNames(i), Directions()(i).SelectedIndex, RegistryValueKind.DWord)
        Next
        Close()
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Using dlg As New System.Windows.Forms.OpenFileDialog With {.Filter = PDF_FILTER}
            If dlg.ShowDialog(Me) = DialogResult.OK Then txtSampleFile.Text = dlg.FileName
        End Using
    End Sub

    Private Sub txtSampleFile_TextChanged(sender As Object, e As EventArgs) Handles txtSampleFile.TextChanged
        If _sample IsNot Nothing Then _sample.Dispose()
        _sample = Nothing
        If IO.File.Exists(txtSampleFile.Text) Then
            Try
                _sample = New PdfDocument(txtSampleFile.Text)
            Catch ex As Exception
                WriteExceptionToEventLog("win2pdf desktop sample file exception", ex)
            End Try
        End If
        ' %PDFSourceFile% is the name of the file being named, as the rename dialogs set it.
        Environment.SetEnvironmentVariable("PDFSourceFile", IO.Path.GetFileNameWithoutExtension(txtSampleFile.Text))
        UpdateSample()
    End Sub

    ''' <summary>The name the template gives the sample PDF with the fields as they stand.</summary>
    Private Sub UpdateSample() Handles txtDefaultFileName.TextChanged, txtContentField.TextChanged, txtSearchWord1.TextChanged, txtSearchWord2.TextChanged, txtSearchWord3.TextChanged,
            nudLength1.ValueChanged, nudLength2.ValueChanged, nudLength3.ValueChanged, cboDirection1.SelectedIndexChanged, cboDirection2.SelectedIndexChanged, cboDirection3.SelectedIndexChanged
        Dim content = ""
        Dim s() = {"", "", ""}
        If _sample IsNot Nothing Then
            Try
                content = CopyPageObjects.GetTextFromField(_sample, txtContentField.Text)
            Catch ex As Exception
                ' Not yet a whole "page,x,y,width,height".
            End Try
            s = SearchWords().Select(Function(t) t.Text).ToArray()
            GetSearchFields(_sample, s(0), s(1), s(2), cboDirection1.SelectedIndex, cboDirection2.SelectedIndex, cboDirection3.SelectedIndex,
                            CInt(nudLength1.Value), CInt(nudLength2.Value), CInt(nudLength3.Value))
        End If
        lblSampleName.Text = BuildSampleFileName(txtDefaultFileName.Text, content, s(0), s(1), s(2))
    End Sub

    ''' <summary>
    ''' Opens a rename dialog on the folder of the sample PDF (asked for first when there is none),
    ''' with the content and search fields of this form as its defined fields.
    ''' </summary>
    Private Sub btnAutoRename_Click(sender As Object, e As EventArgs) Handles btnAutoRename.Click, btnAutoRename2.Click
        If _sample Is Nothing Then btnBrowse.PerformClick()
        If _sample Is Nothing Then Return
        MySetValue(WIN2PDF_PRODUCT, "PDFAutoRenameDefinedContentField", txtContentField.Text, RegistryValueKind.String)
        For i = 0 To 2
            Dim n = If(i = 0, "", CStr(i + 1))
            MySetValue(WIN2PDF_PRODUCT, "PDFAutoRenameDefinedSearchField" & n, SearchWords()(i).Text, RegistryValueKind.String)
            MySetValue(WIN2PDF_PRODUCT, "PDFAutoRenameDefinedSearchField" & n & "Len", CInt(Lengths()(i).Value), RegistryValueKind.DWord)
            MySetValue(WIN2PDF_PRODUCT, "PDFAutoRenameDefinedSearchField" & n & "Dir", Directions()(i).SelectedIndex, RegistryValueKind.DWord)
        Next
        ' The dialogs work on the folder of originalfile.
        originalfile = txtSampleFile.Text
        Using dlg As Form = If(sender Is btnAutoRename, CType(New AutoRename With {._pdf = _sample}, Form), New AutoRename2 With {._pdf = _sample})
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub AutoNameConfig_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        If _sample IsNot Nothing Then _sample.Dispose()
        _sample = Nothing
    End Sub

    ''' <summary>
    ''' s with every character that a file name cannot hold replaced by "-", the convention of
    ''' CopyPageObjects.ReplaceInvalidChars: "a/b:c*d?.pdf" gives "a-b-c-d-.pdf". Nothing gives "".
    ''' The %...% tokens of a template survive, because % is a valid file name character.
    ''' </summary>
    Public Shared Function validFilename(s As String) As String
        If s Is Nothing Then Return ""
        Dim invalid = New HashSet(Of Char)(IO.Path.GetInvalidFileNameChars())
        ' Windows' own list, so a name made here is valid there too even when run elsewhere.
        For Each c In "<>:""/\|?*"
            invalid.Add(c)
        Next
        Dim sb As New System.Text.StringBuilder(s.Length)
        For Each c In s
            sb.Append(If(invalid.Contains(c) OrElse Char.IsControl(c), "-"c, c))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Replaces each non-empty search word with the text GetSearchField finds for it; a direction
    ''' of 1 takes the line below the word.
    ''' </summary>
    Public Shared Sub GetSearchFields(pdf As PdfDocument, ByRef search1 As String, ByRef search2 As String, ByRef search3 As String,
                                      dir1 As Integer, dir2 As Integer, dir3 As Integer, len1 As Integer, len2 As Integer, len3 As Integer)
        If search1 = "" AndAlso search2 = "" AndAlso search3 = "" Then Return
        ' The pages' text is read once for the three words.
        Dim lines = PageLines(pdf).ToList()
        If search1 <> "" Then search1 = FindField(lines, search1, len1, False, dir1 = 1)
        If search2 <> "" Then search2 = FindField(lines, search2, len2, False, dir2 = 1)
        If search3 <> "" Then search3 = FindField(lines, search3, len3, False, dir3 = 1)
    End Sub

    ''' <summary>
    ''' The text that follows word on the line where it is found, or with below the line under it,
    ''' cut to len characters when len > 0. The first match counts; with multiple, every match,
    ''' joined by spaces. "" when the word is not found.
    ''' </summary>
    Public Shared Function GetSearchField(pdf As PdfDocument, word As String, len As Integer, multiple As Boolean, below As Boolean) As String
        If word = "" Then Return ""
        Return FindField(PageLines(pdf), word, len, multiple, below)
    End Function

    ''' <summary>The lines of each page's text, read as they are enumerated.</summary>
    Private Shared Function PageLines(pdf As PdfDocument) As IEnumerable(Of String())
        Return pdf.Pages.Cast(Of PdfPage)().Select(Function(page) page.GetTextWithFormatting().Split({vbCrLf, vbLf}, StringSplitOptions.None))
    End Function

    ''' <summary>GetSearchField over the pages' lines.</summary>
    Private Shared Function FindField(pages As IEnumerable(Of String()), word As String, len As Integer, multiple As Boolean, below As Boolean) As String
        Dim found As New List(Of String)
        For Each lines In pages
            For i = 0 To lines.Length - 1
                Dim at = lines(i).IndexOf(word, StringComparison.Ordinal)
                If at < 0 Then Continue For
                Dim value = If(below, If(i + 1 < lines.Length, lines(i + 1), ""), lines(i).Substring(at + word.Length)).Trim()
                If len > 0 AndAlso value.Length > len Then value = value.Substring(0, len)
                If value.Length > 0 Then
                    If Not multiple Then Return value
                    found.Add(value)
                End If
            Next
        Next
        Return String.Join(" ", found)
    End Function

    ''' <summary>
    ''' Expands a naming template into a file name. %PDFAutoNameContentField% takes content,
    ''' %PDFAutoNameContentSearch%, %PDFAutoNameContentSearch2% and %PDFAutoNameContentSearch3%
    ''' take the three search fields, and the current date and time tokens (%PDFYear%, %PDFMonth%,
    ''' %PDFMonthName%, %PDFDay%, %PDFDayName%, %PDFHour%, %PDFHour24%, %PDFMinute%, %PDFSecond%,
    ''' %PDFMillisecond%, %PDFTimeMarker%) take the time of the call. Every other %NAME% is an
    ''' environment variable, such as the PDFSourceFile, PDFTitle or PDFText1 that the callers set,
    ''' or USERNAME; one that is not set is left as written, as ExpandEnvironmentVariables does.
    ''' Each inserted value is made valid with validFilename, so "Inv-%PDFAutoNameContentField%.pdf"
    ''' with "12/34" gives "Inv-12-34.pdf".
    ''' </summary>
    Public Shared Function BuildSampleFileName(template As String, content As String, search1 As String, search2 As String, search3 As String) As String
        If template Is Nothing Then Return ""
        Dim now = Date.Now
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Dim tokens As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"PDFAutoNameContentField", If(content, "")},
            {"PDFAutoNameContentSearch", If(search1, "")},
            {"PDFAutoNameContentSearch2", If(search2, "")},
            {"PDFAutoNameContentSearch3", If(search3, "")},
            {"PDFYear", now.ToString("yyyy", inv)},
            {"PDFMonth", now.ToString("MM", inv)},
            {"PDFMonthName", now.ToString("MMM", inv)},
            {"PDFDay", now.ToString("dd", inv)},
            {"PDFDayName", now.ToString("ddd", inv)},
            {"PDFHour", now.ToString("hh", inv)},
            {"PDFHour24", now.ToString("HH", inv)},
            {"PDFMinute", now.ToString("mm", inv)},
            {"PDFSecond", now.ToString("ss", inv)},
            {"PDFMillisecond", now.ToString("fff", inv)},
            {"PDFTimeMarker", now.ToString("tt", inv)}}
        ' USERNAME and COMPUTERNAME are Windows variables; elsewhere they are supplied here.
        If Environment.GetEnvironmentVariable("USERNAME") Is Nothing Then tokens("USERNAME") = Environment.UserName
        If Environment.GetEnvironmentVariable("COMPUTERNAME") Is Nothing Then tokens("COMPUTERNAME") = Environment.MachineName

        Return System.Text.RegularExpressions.Regex.Replace(template, "%([^%]+)%",
            Function(m)
                Dim name = m.Groups(1).Value
                Dim value As String = Nothing
                If Not tokens.TryGetValue(name, value) Then value = Environment.GetEnvironmentVariable(name)
                If value Is Nothing Then Return m.Value
                Return validFilename(value)
            End Function)
    End Function

    ''' <summary>
    ''' The value name under HKEY_CURRENT_USER\Software\BriviRex\section, or defaultValue when the
    ''' key or the value is missing or cannot be read.
    ''' </summary>
    Public Shared Function MyGetValue(section As String, name As String, defaultValue As Object) As Object
        Try
            Using key = Registry.CurrentUser.OpenSubKey("Software\" & WIN2PDF_COMPANY & "\" & section)
                If key Is Nothing Then Return defaultValue
                Return key.GetValue(name, defaultValue)
            End Using
        Catch ex As Exception
            WriteExceptionToEventLog("win2pdf desktop registry read exception", ex)
            Return defaultValue
        End Try
    End Function

    ''' <summary>
    ''' Writes value as name under HKEY_CURRENT_USER\Software\BriviRex\section with the given kind,
    ''' creating the key when needed. A failure is logged, not raised.
    ''' </summary>
    Public Shared Sub MySetValue(section As String, name As String, value As Object, kind As RegistryValueKind)
        Try
            Using key = Registry.CurrentUser.CreateSubKey("Software\" & WIN2PDF_COMPANY & "\" & section)
                key.SetValue(name, If(value, ""), kind)
            End Using
        Catch ex As Exception
            WriteExceptionToEventLog("win2pdf desktop registry write exception", ex)
        End Try
    End Sub
End Class
