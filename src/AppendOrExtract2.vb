''' <summary>
''' Dialog that lets the user pick one PDF operation (prepend, append, extract pages, delete pages,
''' extract text or make searchable) and, for extract and delete, a page range. PagesFrom, PagesTo,
''' NumPages and the two Disable flags only take effect if set before the form is shown, because the
''' Shown handler reads them to disable options and prefill the range boxes. That handler then
''' restores the last chosen operation from a per-user registry value. OK validates any range, fills
''' Verb, PagesFrom and PagesTo, writes the operation back to the same registry value and closes
''' with OK. Cancel closes without saving.
''' </summary>
Public Class AppendOrExtract2
    Public Verb As String
    ''' <summary>
    ''' Prefill for the range boxes on entry; on OK it holds the validated start of the chosen
    ''' range. A PagesTo of 0 makes Shown lock out the page-range and make-searchable options.
    ''' </summary>
    Public PagesFrom As Integer = 1
    Public PagesTo As Integer = 1
    Public NumPages As Integer = 0
    Public DisableExtractText As Boolean = False
    Public DisableMakeSearchable As Boolean = False
    ''' <summary>
    ''' Registry key and value name shared by Shown (read) and OK (write), so the last choice
    ''' survives between uses of the dialog.
    ''' </summary>
    Const WIN2PDF_REGISTRY_KEY As String = "HKEY_CURRENT_USER\Software\BriviRex\Win2PDF"
    Const WIN2PDF_PDFOPERATION As String = "DesktopOperation"
    ''' <summary>
    ''' The numbers are stored in the registry, so changing them would misread values saved earlier.
    ''' </summary>
    Public Enum PDFOperationTypes
        PDFprepend = 1
        PDFappend = 2
        PDFextract = 3
        PDFdelete = 4
        PDFextracttext = 5
        PDFmakesearchable = 6
    End Enum
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Dim GoOn As Boolean = True
        If rdoPrepend.Checked Then
            Verb = "prepend"
        ElseIf rdoAppend.Checked Then
            Verb = "append"
        ElseIf rdoExtractText.Checked Then
            Verb = "extracttext"
        ElseIf rdoDelete.Checked Then
            Dim deleteStart As Integer
            Dim deleteEnd As Integer
            ' Both boxes must parse, both must be at least 1, and the end must not precede the
            ' start. For example, 3 to 5 is accepted, while 5 to 3, 0 to 2 or blank text shows the
            ' message and leaves the dialog open.
            If Integer.TryParse(txtDeleteStart.Text, deleteStart) AndAlso Integer.TryParse(txtDeleteEnd.Text, deleteEnd) AndAlso (deleteStart > 0 And deleteEnd > 0 And deleteEnd >= deleteStart) Then
                Verb = "delete"
                PagesFrom = deleteStart
                PagesTo = deleteEnd

            Else
                MsgBox("Please enter a valid page range.", MsgBoxStyle.Information, "Win2PDF Desktop")
                GoOn = False
            End If
        ElseIf rdoExtract.Checked Then
            Dim extractStart As Integer
            Dim extractEnd As Integer
            If Integer.TryParse(txtExtractStart.Text, extractStart) AndAlso Integer.TryParse(txtExtractEnd.Text, extractEnd) AndAlso (extractStart > 0 And extractEnd > 0 And extractEnd >= extractStart) Then
                Verb = "extract"
                PagesFrom = extractStart
                PagesTo = extractEnd

            Else
                MsgBox("Please enter a valid page range.", MsgBoxStyle.Information, "Win2PDF Desktop")
                GoOn = False
            End If
        ElseIf rdoMakeSearchable.Checked Then
            Verb = "makesearchable"
        Else
            ' With no button checked, Verb becomes "none", but the second chain below still saves
            ' PDFextract as the operation.
            Verb = "none"
        End If
        ' On a rejected range nothing is saved and the form stays open for correction.
        If GoOn Then
            Dim type As PDFOperationTypes
            If rdoAppend.Checked Then
                type = PDFOperationTypes.[PDFappend]
            ElseIf rdoPrepend.Checked Then
                type = PDFOperationTypes.[PDFprepend]
            ElseIf rdoDelete.Checked Then
                type = PDFOperationTypes.[PDFdelete]
            ElseIf rdoExtractText.Checked Then
                type = PDFOperationTypes.[PDFextracttext]
            ElseIf rdoMakeSearchable.Checked Then
                type = PDFOperationTypes.[PDFmakesearchable]
            Else
                type = PDFOperationTypes.[PDFextract]
            End If
            ' CInt stores the enum's number rather than its name; Shown converts it back.
            My.Computer.Registry.SetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_PDFOPERATION, CInt(type))

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs once, when the form is shown, so a range the user typed is kept when the form
    ''' regains focus, e.g. after the message about a bad range closes.
    ''' </summary>
    Private Sub AppendOrExtract2_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' A PagesTo of 0 marks the case where extract, delete and make searchable are not offered,
        ' so their controls are hidden or disabled and their captions say why.
        If PagesTo = 0 Then

            'desktop only handles prepend and append when working with existing pdfs
            txtExtractEnd.Visible = False
            txtExtractStart.Visible = False
            rdoExtract.Enabled = False
            lblTo.Visible = False
            rdoExtract.Text = "Extract Pages (requires Win2PDF Pro)"

            txtDeleteEnd.Visible = False
            txtDeleteStart.Visible = False
            rdoDelete.Enabled = False
            lblTo2.Visible = False
            rdoDelete.Text = "Delete Pages (requires Win2PDF Pro)"

            lblNumExtractPages.Visible = False
            lblNumDeletePages.Visible = False
            rdoMakeSearchable.Text = "Make Searchable (requires Win2PDF Pro)"
            rdoMakeSearchable.Enabled = False

        Else

            ' With a single page the only possible range is 1 to 1, so the boxes are filled and
            ' locked.
            If NumPages = 1 Then
                'set extract and delete args
                txtExtractEnd.Enabled = False
                txtExtractStart.Enabled = False
                rdoExtract.Enabled = False
                txtDeleteEnd.Enabled = False
                txtDeleteStart.Enabled = False
                rdoDelete.Enabled = False
                ' Setting these texts raises the TextChanged handlers and checks the extract and
                ' delete buttons. The stored choice applied further down overrides that, so this
                ' must run first.
                txtExtractEnd.Text = "1"
                txtDeleteEnd.Text = "1"
                txtExtractStart.Text = "1"
                txtDeleteStart.Text = "1"
                lblTo.Enabled = False
                lblTo2.Enabled = False
                lblNumExtractPages.Visible = False
                lblNumDeletePages.Visible = False
            Else
                '1..n
                txtExtractEnd.Text = PagesTo
                txtDeleteEnd.Text = PagesTo
                lblNumExtractPages.Text = "of " & NumPages & " pages"
                lblNumDeletePages.Text = "of " & NumPages & " pages"
                txtExtractStart.Text = PagesFrom
                txtDeleteStart.Text = PagesFrom
            End If

        End If
        Dim pdfOperation As PDFOperationTypes
        ' If the value is missing, PDFextract is used. If the whole key is missing, Nothing
        ' converts to 0, which also ends up selecting Extract here or Append below.
        pdfOperation = My.Computer.Registry.GetValue(WIN2PDF_REGISTRY_KEY, WIN2PDF_PDFOPERATION, PDFOperationTypes.[PDFextract])
        ' A disabled option cannot stay selected, so a stored extract-text choice is downgraded to
        ' extract.
        If DisableExtractText Then
            rdoExtractText.Enabled = False
            If pdfOperation = PDFOperationTypes.[PDFextracttext] Then
                pdfOperation = PDFOperationTypes.[PDFextract]
            End If
        End If
        If DisableMakeSearchable Then
            rdoMakeSearchable.Enabled = False
            If pdfOperation = PDFOperationTypes.[PDFmakesearchable] Then
                pdfOperation = PDFOperationTypes.[PDFextract]
            End If
        End If
        ' For multi-page files the stored choice is restored and any other value selects Extract.
        ' Otherwise only Prepend and Extract Text are restored and everything else falls back to Append.
        If NumPages > 1 Then
            Select Case pdfOperation
                Case PDFOperationTypes.[PDFprepend]
                    rdoPrepend.Checked = True
                    Exit Select
                Case PDFOperationTypes.[PDFappend]
                    rdoAppend.Checked = True
                    Exit Select
                Case PDFOperationTypes.[PDFdelete]
                    rdoDelete.Checked = True
                    Exit Select
                Case PDFOperationTypes.[PDFextracttext]
                    rdoExtractText.Checked = True
                    Exit Select
                Case PDFOperationTypes.[PDFmakesearchable]
                    rdoMakeSearchable.Checked = True
                    Exit Select
                Case Else
                    rdoExtract.Checked = True
                    Exit Select
            End Select

        Else
            If pdfOperation = PDFOperationTypes.[PDFprepend] Then
                rdoPrepend.Checked = True
            ElseIf pdfOperation = PDFOperationTypes.[PDFextracttext] Then
                rdoExtractText.Checked = True
            Else
                rdoAppend.Checked = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Typing in either range box selects the matching operation, so the user need not click its
    ''' radio button too.
    ''' </summary>
    Private Sub TxtExtractStart_TextChanged(sender As Object, e As EventArgs) Handles txtExtractStart.TextChanged
        rdoExtract.Checked = True
    End Sub

    Private Sub TxtExtractEnd_TextChanged(sender As Object, e As EventArgs) Handles txtExtractEnd.TextChanged
        rdoExtract.Checked = True
    End Sub

    Private Sub TxtDeleteStart_TextChanged(sender As Object, e As EventArgs) Handles txtDeleteStart.TextChanged
        rdoDelete.Checked = True
    End Sub

    Private Sub TxtDeleteEnd_TextChanged(sender As Object, e As EventArgs) Handles txtDeleteEnd.TextChanged
        rdoDelete.Checked = True
    End Sub

    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles rdoExtractText.CheckedChanged

    End Sub
End Class
