Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' MAIL sends the PDF through SMTP. Each test runs a loopback SMTP server of its own, stores the
''' mail settings for a printer name of its own, as the program stores them (the VB settings of
''' company BriviRex, section the printer name), and removes them afterwards.
''' </summary>
Public Class MailTests
    Inherits ProgramTest
    Implements IDisposable

    ''' <summary>
    ''' Each test instance has its own loopback server, and its port goes into the settings below.
    ''' </summary>
    Private ReadOnly server As New SmtpTestServer()
    ''' <summary>
    ''' The random suffix keeps each test's settings section separate from every other test and run.
    ''' </summary>
    Private ReadOnly printer As String = "W2PMailTest" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        ' The settings go into the section named after the printer, where MAIL looks them up.
        Interaction.SaveSetting("BriviRex", printer, "PDFMailServerName", "127.0.0.1")
        Interaction.SaveSetting("BriviRex", printer, "PDFMailPort", server.Port.ToString())
        Interaction.SaveSetting("BriviRex", printer, "PDFMailFrom", "sender@mailer.test")
        Interaction.SaveSetting("BriviRex", printer, "PDFMailUserName", "user")
        Interaction.SaveSetting("BriviRex", printer, "PDFMailPassword", "secret")
    End Sub

    ''' <summary>Stops the server and removes the printer's settings, then the base removes the folder.</summary>
    Private Sub Cleanup() Implements IDisposable.Dispose
        ' The server stops first. DeleteSetting raises an error when the section is already gone,
        ' so it is wrapped and the rest of the cleanup still runs.
        server.Dispose()
        Try
            Interaction.DeleteSetting("BriviRex", printer)
        Catch ex As Exception
        End Try
        ' Any copy under either hive is removed. Errors are ignored, and False lets a missing key
        ' pass, so MyBase.Dispose is always reached.
        For Each root In {Registry.CurrentUser, Registry.LocalMachine}
            Try
                root.DeleteSubKeyTree("Software\BriviRex\" & printer, False)
            Catch ex As Exception
            End Try
        Next
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' The module is Friend, so the type is looked up by name; True makes a missing type fail at
    ''' once.
    ''' </summary>
    Private Shared ReadOnly Startup As Type = GetType(MailHelper).Assembly.GetType("Win2PDF_Desktop.StartupModule", True)

    ''' <summary>Sets a field of StartupModule (a Friend module), where MAIL keeps its arguments and modes.</summary>
    Private Shared Sub SetStartup(name As String, value As Object)
        ' Only public static fields are found. Any other name gives Nothing, and SetValue then
        ' fails.
        Startup.GetField(name, BindingFlags.Public Or BindingFlags.Static).SetValue(Nothing, value)
    End Sub

    ''' <summary>text as the program stores an encrypted mail setting (StartupModule.Encrypt with EncryptKey).</summary>
    Private Shared Function Encrypted(text As String) As String
        ' Encrypt is called with the program's own key, so the stored value reads back as the
        ' program expects.
        Return CStr(Startup.GetMethod("Encrypt").Invoke(Nothing, {text, Startup.GetField("EncryptKey").GetValue(Nothing)}))
    End Function

    ''' <summary>Sets MAIL's arguments in-process as MailMain does for "MAIL printer pdf to cc bcc subject note", interactive.</summary>
    Private Sub SetMailArguments(pdf As String, recipients As String, subject As String, note As String)
        ' These are the nine fields MailMain fills. NoInteraction and AutoSend set to False make
        ' the dialog wait for the user.
        For Each f In {Tuple.Create("PrinterName", CObj(printer)), Tuple.Create("MailAttachment", CObj(pdf)), Tuple.Create("MailRecipients", CObj(recipients)),
                       Tuple.Create("MailCCAddress", CObj("")), Tuple.Create("MailBCCAddress", CObj("")), Tuple.Create("MailSubject", CObj(subject)),
                       Tuple.Create("MailNote", CObj(note)), Tuple.Create("NoInteraction", CObj(False)), Tuple.Create("AutoSend", CObj(False))}
            SetStartup(f.Item1, f.Item2)
        Next
    End Sub

    ''' <summary>
    ''' Parses the raw message data the server received into a MIME message.
    ''' </summary>
    Private Shared Function Load(mail As ReceivedMail) As MimeKit.MimeMessage
        Using ms As New MemoryStream(mail.Data)
            Return MimeKit.MimeMessage.Load(ms)
        End Using
    End Function

    <Fact>
    Public Sub MailQuiet_SendsThePdfWithRecipientsSubjectAndNote()
        Dim pdf = MakePdf("report.pdf", "mailed page")
        Dim pdfBytes = File.ReadAllBytes(pdf)
        ' QUIET sends without a dialog. Exit code 0 is checked before the server is asked for the
        ' message.
        Assert.Equal(0, Run("MAIL", "QUIET", printer, pdf, "to@example.com", "cc@example.com", "bcc@example.com", "Monthly report", "Please see the attached report."))

        ' Waits up to five seconds for one message.
        Dim mails = server.WaitForMessages(1, 5000)
        Assert.Single(mails)
        Dim mail = mails(0)
        Assert.Equal("sender@mailer.test", mail.MailFrom)
        ' The envelope carries all three recipients in no fixed order, so both sides are sorted.
        Assert.Equal({"to@example.com", "cc@example.com", "bcc@example.com"}.OrderBy(Function(a) a), mail.Recipients.OrderBy(Function(a) a))

        Dim message = Load(mail)
        Assert.Equal("Monthly report", message.Subject)
        Assert.Equal({"to@example.com"}, message.To.Mailboxes.Select(Function(m) m.Address))
        Assert.Equal({"cc@example.com"}, message.Cc.Mailboxes.Select(Function(m) m.Address))
        ' The BCC address travels only in the envelope, and no Bcc header is written.
        Assert.Empty(message.Bcc)
        Assert.Equal({"sender@mailer.test"}, message.From.Mailboxes.Select(Function(m) m.Address))
        Assert.Contains("Please see the attached report.", message.TextBody)

        Dim attachment = Assert.Single(message.Attachments.OfType(Of MimeKit.MimePart)())
        Assert.Equal("report.pdf", attachment.FileName)
        Assert.Equal("application/pdf", attachment.ContentType.MimeType)
        Using decoded As New MemoryStream()
            attachment.Content.DecodeTo(decoded)
            ' The decoded bytes must equal the file's bytes, so the transfer encoding kept the
            ' content whole.
            Assert.Equal(pdfBytes, decoded.ToArray())
        End Using
        Assert.True(File.Exists(pdf), "QUIET keeps the attachment")
    End Sub

    <Fact>
    Public Sub MailQuietDelete_SendsAndThenDeletesTheAttachment()
        Dim pdf = MakePdf("gone.pdf", "deleted after sending")
        Assert.Equal(0, Run("MAIL", "QUIETDELETE", printer, pdf, "to@example.com", "", "", "Deleted after", "Note text"))

        Dim mails = server.WaitForMessages(1, 5000)
        Dim mail = Assert.Single(mails)
        ' With empty CC and BCC, the envelope holds only the To address.
        Assert.Equal({"to@example.com"}, mail.Recipients)
        Dim message = Load(mail)
        Assert.Equal("Deleted after", message.Subject)
        Assert.Contains("Note text", message.TextBody)
        Assert.Equal("gone.pdf", Assert.Single(message.Attachments.OfType(Of MimeKit.MimePart)()).FileName)
        ' QUIETDELETE removes the attachment after sending.
        Assert.False(File.Exists(pdf), "QUIETDELETE deletes the attachment")
    End Sub

    <Fact>
    Public Sub MailUtilitySave_WritesAnEmlFile_WithXUnsentWhenAsked()
        Dim pdf = MakePdf("attached.pdf", "saved")
        ' The same message is saved once as unsent and once as sent.
        For Each unsent In {True, False}
            Using message As New Net.Mail.MailMessage()
                message.From = New Net.Mail.MailAddress("sender@mailer.test")
                message.To.Add("to@example.com")
                message.Subject = "Saved message"
                message.Body = "The body"
                message.Attachments.Add(New Net.Mail.Attachment(pdf))
                Dim eml = Out(If(unsent, "unsent.eml", "sent.eml"))
                Win2PDF_Desktop.xMailHelper.Common.Mail.MailUtility.Save(message, eml, unsent)

                Dim text = File.ReadAllText(eml)
                ' When unsent, the file starts with the X-Unsent header line and its CRLF;
                ' otherwise it must not start with it.
                Assert.Equal(unsent, text.StartsWith("X-Unsent: 1" & vbCrLf))
                Dim loaded = MimeKit.MimeMessage.Load(eml)
                Assert.Equal("Saved message", loaded.Subject)
                Assert.Equal({"to@example.com"}, loaded.To.Mailboxes.Select(Function(m) m.Address))
                Assert.Contains("The body", loaded.TextBody)
                Assert.Equal("attached.pdf", Assert.Single(loaded.Attachments.OfType(Of MimeKit.MimePart)()).FileName)
                If unsent Then Assert.Equal("1", loaded.Headers("X-Unsent"))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub Dialog_ListsLastAddresses_RefusesABadCc_ThenSends()
        Dim pdf = MakePdf("dialog.pdf", "sent from the dialog")
        ' Mode 1 is set, and two last addresses are stored encrypted in the form the dialog reads
        ' back.
        Interaction.SaveSetting("BriviRex", printer, "MailHelperEnabled", "1")
        Interaction.SaveSetting("BriviRex", printer, "LastEmail", Encrypted("first@example.com"))
        Interaction.SaveSetting("BriviRex", printer, "LastEmail1", Encrypted("second@example.com"))
        ' No recipients are given, so the address list comes from the stored entries; the first
        ' entry ends up as the To recipient below.
        SetMailArguments(pdf, "", "From the dialog", "Typed note")
        Dim listed As String() = Nothing, ccError As String = Nothing, sentEarly As Integer = -1
        Using form As New MailHelper With {.Text = "Win2PDF Mail - " & printer}
            Dim cc = Find(Of TextBox)(form, "txtCCAddress")
            Drive(Sub() form.ShowDialog(),
                  Function()
                      ' The list is captured before anything is typed.
                      listed = Find(Of ComboBox)(form, "txtAddress").Items.Cast(Of String)().ToArray()
                      cc.Text = "not an address"
                      Find(Of TextBox)(form, "txtBCCAddress").Text = "bcc@example.com"
                      ' The first OK is pressed while the CC text is not an address.
                      Return Click(Find(Of Button)(form, "btnOK"))
                  End Function,
                  Function()
                      ' The ErrorProvider is non-public, so it is read through reflection, and its
                      ' message for the CC box is kept.
                      Dim erp = DirectCast(form.GetType().GetProperty("erpCCAddresses", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), ErrorProvider)
                      ccError = erp.GetError(cc)
                      ' The count is taken while the CC is still invalid, so it shows that nothing
                      ' went out.
                      sentEarly = server.Messages.Count
                      cc.Text = "cc@example.com"
                      ' OK is pressed again only if the first press left the form open.
                      Return form.Visible AndAlso Click(Find(Of Button)(form, "btnOK"))
                  End Function,
                  Function() Answer("Win2PDF Mail", "OK"))
            ' After the second OK, sentResult is 0.
            Assert.Equal(0, form.sentResult)
        End Using
        Assert.Equal({"first@example.com", "second@example.com"}, listed)
        Assert.Contains("valid e-mail address", ccError)
        Assert.Equal(0, sentEarly)
        Dim mail = Assert.Single(server.WaitForMessages(1, 5000))
        ' Sorted, the envelope holds the BCC, the corrected CC and the first stored address.
        Assert.Equal({"bcc@example.com", "cc@example.com", "first@example.com"}, mail.Recipients.OrderBy(Function(a) a))
        Dim message = Load(mail)
        Assert.Equal("From the dialog", message.Subject)
        Assert.Contains("Typed note", message.TextBody)
        Assert.Equal("dialog.pdf", Assert.Single(message.Attachments.OfType(Of MimeKit.MimePart)()).FileName)
    End Sub

    <Fact>
    Public Sub Dialog_AutoSendConfirmed_ThenCancel_SendsNothingAndKeepsAutoSend()
        SetMailArguments(MakePdf("kept.pdf", "not sent"), "to@example.com", "Not sent", "")
        Using form As New MailHelper With {.Text = "Win2PDF Mail - " & printer}
            Drive(Sub() form.ShowDialog(),
                  Function()
                      ' Ticking the box opens its confirmation, so it is ticked after the step returns.
                      form.BeginInvoke(New Action(Sub() Find(Of CheckBox)(form, "chkAutoSend").Checked = True))
                      ' Returning at once lets the next step answer the confirmation that ticking
                      ' the box opens.
                      Return True
                  End Function,
                  Function() Answer("Win2PDF Mail", "OK"),
                  Function() Find(Of CheckBox)(form, "chkAutoSend").Checked AndAlso Click(Find(Of Button)(form, "btnCancel")))
        End Using
        ' Cancel sends nothing.
        Assert.Empty(server.Messages)
        ' The confirmed auto-send choice is saved as "1" even though the message itself was
        ' cancelled.
        Assert.Equal("1", Interaction.GetSetting("BriviRex", printer, "PDFMailAutoSend", ""))
    End Sub

    <Fact>
    Public Sub AutoSend_RecipientRefused_NothingArrivesAndTheResultIsStored()
        ' The server refuses this recipient.
        server.Refused.Add("nobody@example.com")
        Interaction.SaveSetting("BriviRex", printer, "PDFMailAutoSend", "1")
        ' MAIL still exits with 0, and the refusal is recorded in the settings instead.
        Assert.Equal(0, Run("MAIL", printer, MakePdf("r.pdf", "refused"), "nobody@example.com", "", "", "Refused", "n"))
        ' Nothing should arrive, so a one-second wait is enough.
        Assert.Empty(server.WaitForMessages(1, 1000))
        ' The stored text is compared exactly, leading space included.
        Assert.Equal(" 12007", Interaction.GetSetting("BriviRex", printer, "MailHelperResult", ""))
    End Sub

    <Fact>
    Public Sub MailConfig_OpensTheSettingsOfThatPrinter_AndMailSendsWithWhatOkSaved()
        ' The plain server and port are removed, so the window can only show the encrypted values.
        Interaction.DeleteSetting("BriviRex", printer, "PDFMailServerName")
        Interaction.DeleteSetting("BriviRex", printer, "PDFMailPort")
        Interaction.SaveSetting("BriviRex", printer, "SMTPServerNameEncrypted", Encrypted("mail.example.com"))
        Interaction.SaveSetting("BriviRex", printer, "SMTPPortEncrypted", Encrypted("2525"))
        Dim label As String = Nothing, shown As String() = Nothing
        ' MailMain runs in-process with CONFIG and the printer, while the step below fills in the
        ' window it opens.
        Drive(Sub() Startup.GetMethod("MailMain").Invoke(Nothing, {New String() {"CONFIG", printer}}),
              Function()
                  Dim settings = OpenForm("Mail Settings")
                  ' The step returns False while the settings window is not open yet.
                  If settings Is Nothing Then Return False
                  label = Find(Of Label)(settings, "lblPrinterName").Text
                  shown = {Find(Of TextBox)(settings, "txtSMTPServerName").Text, Find(Of TextBox)(settings, "txtSMTPPort").Text}
                  Find(Of TextBox)(settings, "txtSMTPServerName").Text = "127.0.0.1"
                  Find(Of TextBox)(settings, "txtSMTPPort").Text = server.Port.ToString()
                  Return Click(Find(Of Button)(settings, "btnOK"))
              End Function)
        ' The label names the printer in double quotes.
        Assert.Contains("""" & printer & """", label)
        ' The window shows the decrypted server and port.
        Assert.Equal({"mail.example.com", "2525"}, shown)
        ' MAIL reads what OK saved, and sends there.
        Assert.Equal(0, Run("MAIL", "QUIET", printer, MakePdf("c.pdf", "configured"), "to@mailer.test", "", "", "Configured", "n"))
        ' The send is given up to 30 seconds.
        Assert.Single(server.WaitForMessages(1, 30000))
    End Sub

    <Fact>
    Public Sub Mail_WithTooFewArguments_IsRefused()
        Dim output As String = Nothing
        ' MAIL with no further arguments exits with ERROR_INVALID_PARAMETER.
        Assert.Equal(DesktopModule.ERROR_INVALID_PARAMETER, RunOutput(output, "MAIL"))
        Assert.Contains("Invalid command line", output)
    End Sub
End Class
