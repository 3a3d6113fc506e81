' Lets the user choose how a PDF is split and into which folder, then runs the split and remembers
' the choices. Load reads per-user settings stored under the BriviRex/Win2PDF keys and turns the
' saved interval and odd flag into a radio choice. OK turns the radio choice back into those two
' numbers, passes them to Main with the source file and folder, and writes every setting back. An
' interval of 0 means split around search text, 1 every page, 2 odd or even pages (chosen by the
' odd flag), and anything larger every that many pages.
Option Compare Text

''' <summary>
''' This form allows you to specify how to split the PDF
''' </summary>
Public Class SplitPages

    ''' <summary>
    ''' Registry value names shared by Load and OK, so a choice saved on OK is read back the next
    ''' time the form opens.
    ''' </summary>
    Private Const SPLITPAGESPATH As String = "PDFDefaultSplitPagesPath"
    Private Const SPLITINTERVAL As String = "PDFDefaultSplitInterval"
    Private Const SPLITWITH As String = "PDFDefaultSplitWith"
    Private Const SPLITODD As String = "PDFDefaultSplitOdd"
    Private Const SPLITSEARCH As String = "PDFDefaultSplitAfterSearch"

    Private Sub SplitPages_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        CenterForm(Me, ParentForm)

        'Get the default folder for the split PDFs
        lblSplitFolderPath.Text = GetSetting("BriviRex", "Win2PDF", SPLITPAGESPATH, My.Computer.FileSystem.SpecialDirectories.MyDocuments)

        ' GetSetting returns a string, which is converted to Integer implicitly; the defaults give
        ' every-page splitting with the odd flag off.
        Dim intv As Integer = GetSetting("BriviRex", "Win2PDF", SPLITINTERVAL, "1")
        Dim odd As Integer = GetSetting("BriviRex", "Win2PDF", SPLITODD, "0")
        ' This is set before the radio buttons because assigning the text can raise TextChanged,
        ' which checks the search option; the branches below then replace it with the saved
        ' choice.
        txtSearch.Text = GetSetting("BriviRex", "Win2PDF", SPLITSEARCH, "")

        cboSearchWith.SelectedIndex = GetSetting("BriviRex", "Win2PDF", SPLITWITH, "0")

        If intv = 0 Then
            rdoAfterSearch.Checked = True
        ElseIf intv = 1 Then
            rdoEveryPage.Checked = True
        ElseIf intv = 2 Then
            ' Interval 2 alone is ambiguous, so the odd flag decides between odd and even pages.
            If odd <> 0 Then
                rdoEveryOddPages.Checked = True
            Else
                rdoEvenPages.Checked = True
            End If
        Else
            rdoEveryXPages.Checked = True
        End If
        ' The spinner mirrors the saved interval, so 5 shows 5 and odd/even shows 2; search mode
        ' (0) falls back to 1.
        If intv > 0 Then
            nudXPages.Value = intv
        Else
            nudXPages.Value = 1
        End If

    End Sub

    Private Sub BtnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click
        Dim intv As Integer = 1
        Dim odd As Integer = 0
        Dim searchw = "splitpagesaftersearch"

        ' Every-page needs no change because intv starts at 1 and odd at 0.
        If rdoEveryPage.Checked Then
        ElseIf rdoEvenPages.Checked Then
            intv = 2
        ElseIf rdoEveryOddPages.Checked Then
            odd = 1
            intv = 2
        ElseIf rdoEveryXPages.Checked Then
            ' Text that does not parse, or a spinner value below 1, splits every page.
            If Not Integer.TryParse(nudXPages.Text, intv) OrElse intv < 1 Then intv = 1
        ElseIf rdoAfterSearch.Checked Then
            intv = 0
            ' Option Compare Text makes this match case-insensitive; any other combo text means
            ' after search.
            If cboSearchWith.Text = "Before Search" Then
                searchw = "splitpagesbeforesearch"
            Else
                searchw = "splitpagesaftersearch"
            End If

        End If

        Dim result As Integer


        Me.Cursor = Cursors.WaitCursor
        ' Search mode passes the search text as the fourth argument, while other modes pass
        ' interval and odd flag as strings, e.g. {"splitpages", file, folder, "2", "1"} for odd
        ' pages.
        If intv = 0 Then
            ' split after or before search
            result = Main(New String() {searchw, originalfile, lblSplitFolderPath.Text, txtSearch.Text})
            If result = DesktopModuleExitCodeEnum.EXIT_SEARCH_TEXT_NOT_FOUND Then
                MessageBox.Show("Search text not found", "Win2PDF Desktop", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf result = DesktopModuleExitCodeEnum.EXIT_NOT_LICENSED Then
                MessageBox.Show("Win2PDF is not licensed", "Win2PDF Desktop", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf result = DesktopModuleExitCodeEnum.FINISHED_OK Then
                ' Only a successful run sets OK for the caller; other exit codes leave the dialog
                ' result unchanged.
                Me.DialogResult = DialogResult.OK
            End If
        Else
            result = Main(New String() {"splitpages", originalfile, lblSplitFolderPath.Text, CStr(intv), CStr(odd)})
            If result = DesktopModuleExitCodeEnum.EXIT_NOT_SPLIT Then
                MessageBox.Show("Could not split PDF", "Win2PDF Desktop", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf result = DesktopModuleExitCodeEnum.EXIT_NOT_LICENSED Then
                MessageBox.Show("Win2PDF is not licensed", "Win2PDF Desktop", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf result = DesktopModuleExitCodeEnum.FINISHED_OK Then
                Me.DialogResult = DialogResult.OK
            End If
        End If
        ' Settings are saved whatever the result, so a failed split still remembers the choices.
        Me.Cursor = Cursors.Default
        'Save the state of the form for next time
        SaveSetting("BriviRex", "Win2PDF", SPLITPAGESPATH, lblSplitFolderPath.Text)
        SaveSetting("BriviRex", "Win2PDF", SPLITINTERVAL, intv.ToString)
        SaveSetting("BriviRex", "Win2PDF", SPLITWITH, cboSearchWith.SelectedIndex.ToString)
        SaveSetting("BriviRex", "Win2PDF", SPLITODD, odd.ToString)
        SaveSetting("BriviRex", "Win2PDF", SPLITSEARCH, txtSearch.Text)
        Me.Close()

    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub


    Private Sub btnChangeFolder_Click(sender As Object, e As EventArgs) Handles btnChangeFolder.Click
        ' The Using block disposes the dialog; cancelling keeps the current folder.
        Using browser As New FolderBrowserDialog
            browser.RootFolder = Environment.SpecialFolder.MyComputer
            Dim result = browser.ShowDialog
            If result = Windows.Forms.DialogResult.OK Then
                lblSplitFolderPath.Text = browser.SelectedPath

            End If
        End Using

    End Sub
    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        System.Windows.Forms.Help.ShowHelp(btnHelp, HelpProvider1.HelpNamespace, HelpNavigator.Topic, "win2pdf-desktop-split-pages-pdf.html")
    End Sub

    ''' <summary>
    ''' Typing search text selects the search option so that the text is used on OK.
    ''' </summary>
    Private Sub txtSearch_TextChanged(sender As Object, e As EventArgs) Handles txtSearch.TextChanged
        rdoAfterSearch.Checked = True
    End Sub
End Class
