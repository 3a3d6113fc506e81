Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' The SMTP settings window (mailsettings), driven in-process as MAIL CONFIG opens it: the printer
''' name goes into StartupModule.PrinterName, the form is shown and filled as a user fills it. Each
''' test has a printer name of its own, which is put back afterwards.
''' </summary>
Public Class MailSettingsTests
    Inherits ProgramTest
    Implements IDisposable

    Private Shared ReadOnly PrinterNameField As FieldInfo = GetType(mailsettings).Assembly.GetType("Win2PDF_Desktop.StartupModule", True).
        GetField("PrinterName", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
    Private ReadOnly oldPrinterName As Object = PrinterNameField.GetValue(Nothing)

    Public Sub New()
        PrinterNameField.SetValue(Nothing, "W2PMailSettingsTest" & Guid.NewGuid().ToString("N").Substring(0, 8))
    End Sub

    ''' <summary>Puts the printer name back, then the base removes the folder.</summary>
    Private Sub Cleanup() Implements IDisposable.Dispose
        PrinterNameField.SetValue(Nothing, oldPrinterName)
        MyBase.Dispose()
    End Sub

    <Fact>
    Public Sub ChoosingAProvider_FillsItsServerAndPort()
        Using form As New mailsettings()
            form.Show()
            Application.DoEvents()
            Find(Of RadioButton)(form, "rdoMailProvider").Checked = True
            For Each preset In {Tuple.Create("Gmail", "smtp.gmail.com"), Tuple.Create("Outlook.com", "smtp-mail.outlook.com"), Tuple.Create("Yahoo! Mail", "smtp.mail.yahoo.com")}
                Find(Of TextBox)(form, "txtSMTPPort").Text = "25"
                Find(Of ComboBox)(form, "cboMailProvider").SelectedItem = preset.Item1
                Application.DoEvents()
                Assert.Equal({preset.Item2, "587"}, {Find(Of TextBox)(form, "txtSMTPServerName").Text, Find(Of TextBox)(form, "txtSMTPPort").Text})
                Assert.False(Find(Of TextBox)(form, "txtSMTPServerName").Enabled, "a named provider's server is not typed")
            Next
            ' Custom leaves server and port as they are, and lets the user type them.
            Find(Of ComboBox)(form, "cboMailProvider").SelectedItem = "Custom"
            Application.DoEvents()
            Assert.Equal({"smtp.mail.yahoo.com", "587"}, {Find(Of TextBox)(form, "txtSMTPServerName").Text, Find(Of TextBox)(form, "txtSMTPPort").Text})
            Assert.True(Find(Of TextBox)(form, "txtSMTPServerName").Enabled)
            Find(Of Button)(form, "btnCancel").PerformClick()
            Application.DoEvents()
        End Using
    End Sub

    <Fact>
    Public Sub AnotherMailProgram_WithFromEmpty_OkClosesTheWindow()
        Dim ticks = 0, closedByOk = False
        Using form As New mailsettings(), timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub()
                                       ticks += 1
                                       If ticks = 2 Then
                                           Find(Of RadioButton)(form, "rboThunderbird").Checked = True
                                           Find(Of TextBox)(form, "txtSMTPFrom").Text = ""
                                           form.BeginInvoke(New Action(AddressOf Find(Of Button)(form, "btnOK").PerformClick))
                                       ElseIf ticks = 40 Then
                                           ' Still open: the boxes stop validating, so that the window can close.
                                           Find(Of TextBox)(form, "txtSMTPFrom").CausesValidation = False
                                           Find(Of TextBox)(form, "txtSMTPPort").CausesValidation = False
                                           form.Close()
                                       End If
                                   End Sub
            AddHandler form.FormClosed, Sub() closedByOk = ticks < 40
            timer.Start()
            form.ShowDialog()
        End Using
        Assert.True(closedByOk, "OK left the window open")
    End Sub
End Class
