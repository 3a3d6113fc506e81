''' <summary>
''' Tells how many files were renamed; Cancel undoes the renaming.
''' </summary>
''' <remarks>
''' The caller sets _message before ShowDialog. OK (or Enter) returns DialogResult.OK and keeps
''' the new names; Cancel (or Escape, or closing the window) returns DialogResult.Cancel, which
''' the callers take as "undo". The controls are built here, with no designer file or resources.
''' </remarks>
Public Class AutoRenameConfirmation
    Inherits Form

    Public _message As String

    Friend WithEvents lblMessage As Label
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblMessage = New Label()
        Me.OK_Button = New Button()
        Me.Cancel_Button = New Button()
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New Point(12, 12)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New Size(360, 50)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.TextAlign = ContentAlignment.MiddleLeft
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = DialogResult.OK
        Me.OK_Button.Location = New Point(216, 72)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New Size(75, 26)
        Me.OK_Button.TabIndex = 1
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = DialogResult.Cancel
        Me.Cancel_Button.Location = New Point(297, 72)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New Size(75, 26)
        Me.Cancel_Button.TabIndex = 2
        Me.Cancel_Button.Text = "Cancel"
        '
        'AutoRenameConfirmation
        '
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New Size(384, 110)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "AutoRenameConfirmation"
        Me.Text = "Win2PDF Desktop - Auto Rename"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>The message is read here, so it may be set any time before ShowDialog.</summary>
    Private Sub AutoRenameConfirmation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblMessage.Text = _message & vbCrLf & vbCrLf & "Click Cancel to undo the renaming."
    End Sub
End Class
