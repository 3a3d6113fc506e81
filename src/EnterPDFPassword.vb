''' <summary>
''' Asks for the password of an encrypted PDF.
''' </summary>
Public Class EnterPDFPassword

    Public Property Password As String = ""

    ''' <summary>An empty prompt keeps the standard text.</summary>
    Public Sub New(prompt As String)
        InitializeComponent()
        If prompt.Length > 0 Then lblPrompt.Text = prompt
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Password = txtPassword.Text
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
