' A modal dialog for choosing the page range to extract or delete. The caller sets PagesFrom,
' PagesTo, NumPages and Caption before showing it. Shown copies these into the text boxes. OK
' validates the typed range and writes it back to PagesFrom and PagesTo, which the caller reads
' after a DialogResult of OK. Option Compare Text makes the Caption check in the help handler
' case-insensitive.
Option Compare Text

Public Class ExtractDeletePages
    Public PagesFrom As Integer = 1
    Public PagesTo As Integer = 1
    ''' <summary>
    ''' Upper bound for the end page when OK validates the range.
    ''' </summary>
    Public NumPages As Integer = 0
    Public Caption As String = "Extract Pages"

    Private Sub ExtractDeletePages_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterForm(Me, Me.ParentForm)
    End Sub

    ''' <summary>
    ''' This runs once, when the dialog is shown, so a range the user typed is kept when the dialog
    ''' regains focus, e.g. after the message about a bad range closes.
    ''' </summary>
    Private Sub ExtractDeletePages_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' A PagesTo of 0 hides the range inputs and disables OK, so the dialog can only be
        ' cancelled.
        If PagesTo = 0 Then
            txtExtractEnd.Visible = False
            txtExtractStart.Visible = False
            lblNumExtractPages.Visible = False
            lblTo.Visible = False
            Me.Text = Caption + " - Requires Win2PDF Pro"
            lblOperation.Text = Caption + " - Requires Win2PDF Pro"
            OK_Button.Enabled = False
        Else
            ' A one-page document shows 1 to 1 with the inputs and OK disabled, so only Cancel can
            ' close it.
            If NumPages = 1 Then
                txtExtractEnd.Text = 1
                lblNumExtractPages.Text = "of 1 pages"
                txtExtractStart.Text = 1
                txtExtractEnd.Enabled = False
                txtExtractStart.Enabled = False
                lblNumExtractPages.Enabled = False
                lblTo.Enabled = False
                OK_Button.Enabled = False
                lblOperation.Text = Caption
                Me.Text = Caption
            Else 'Allow user to change values
                txtExtractEnd.Text = PagesTo
                lblNumExtractPages.Text = "of " & NumPages & " pages"
                txtExtractStart.Text = PagesFrom
                lblOperation.Text = Caption
                Me.Text = Caption
            End If
        End If
    End Sub 'ExtractDeletePages_Shown

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim ValidPageRange As Boolean = True
        Dim StartPage As Integer
        Dim EndPage As Integer
        ' Both fields must parse as integers. With NumPages 10, "3" to "12" fails because 12
        ' exceeds 10, and "5" to "2" fails because the end comes before the start.
        If Integer.TryParse(txtExtractStart.Text, StartPage) AndAlso Integer.TryParse(txtExtractEnd.Text, EndPage) AndAlso StartPage > 0 And EndPage > 0 And EndPage >= StartPage And EndPage <= NumPages Then
            PagesFrom = StartPage
            PagesTo = EndPage
        Else
            MsgBox("Please enter a valid page range.", vbInformation, "Win2PDF Desktop")
            ValidPageRange = False
        End If

        ' On a bad range the dialog stays open and PagesFrom and PagesTo keep their earlier
        ' values.
        If ValidPageRange Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        ' Any caption other than "Extract Pages", in any letter case, opens the delete-pages help
        ' topic.
        If Caption = "Extract Pages" Then
            Help.ShowHelp(Me.btnHelp, HelpProvider1.HelpNamespace, HelpNavigator.Topic, "win2pdf-desktop-extract-pages-existing-pdf.html")
        Else
            Help.ShowHelp(Me.btnHelp, HelpProvider1.HelpNamespace, HelpNavigator.Topic, "win2pdf-desktop-delete-pages-existing-pdf.html")
        End If
    End Sub

End Class
