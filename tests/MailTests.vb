Imports Microsoft.Win32

''' <summary>
''' MAIL sends the PDF through SMTP. Each test runs a loopback SMTP server of its own, stores the
''' mail settings for a printer name of its own, as the program stores them (the VB settings of
''' company BriviRex, section the printer name), and removes them afterwards.
''' </summary>
Public Class MailTests
    Inherits ProgramTest
    Implements IDisposable

    Private ReadOnly server As New SmtpTestServer()
    Private ReadOnly printer As String = "W2PMailTest" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        Interaction.SaveSetting("BriviRex", printer, "PDFMailServerName", "127.0.0.1")
        Interaction.SaveSetting("BriviRex", printer, "PDFMailPort", server.Port.ToString())
        Interaction.SaveSetting("BriviRex", printer, "PDFMailFrom", "sender@mailer.test")
        Interaction.SaveSetting("BriviRex", printer, "PDFMailUserName", "user")
        Interaction.SaveSetting("BriviRex", printer, "PDFMailPassword", "secret")
    End Sub

    ''' <summary>Stops the server and removes the printer's settings, then the base removes the folder.</summary>
    Private Sub Cleanup() Implements IDisposable.Dispose
        server.Dispose()
        Try
            Interaction.DeleteSetting("BriviRex", printer)
        Catch ex As Exception
        End Try
        For Each root In {Registry.CurrentUser, Registry.LocalMachine}
            Try
                root.DeleteSubKeyTree("Software\BriviRex\" & printer, False)
            Catch ex As Exception
            End Try
        Next
        MyBase.Dispose()
    End Sub

    Private Shared Function Load(mail As ReceivedMail) As MimeKit.MimeMessage
        Using ms As New MemoryStream(mail.Data)
            Return MimeKit.MimeMessage.Load(ms)
        End Using
    End Function

    <Fact>
    Public Sub MailQuiet_SendsThePdfWithRecipientsSubjectAndNote()
        Dim pdf = MakePdf("report.pdf", "mailed page")
        Dim pdfBytes = File.ReadAllBytes(pdf)
        Assert.Equal(0, Run("MAIL", "QUIET", printer, pdf, "to@example.com", "cc@example.com", "bcc@example.com", "Monthly report", "Please see the attached report."))

        Dim mails = server.WaitForMessages(1, 5000)
        Assert.Single(mails)
        Dim mail = mails(0)
        Assert.Equal("sender@mailer.test", mail.MailFrom)
        Assert.Equal({"to@example.com", "cc@example.com", "bcc@example.com"}.OrderBy(Function(a) a), mail.Recipients.OrderBy(Function(a) a))

        Dim message = Load(mail)
        Assert.Equal("Monthly report", message.Subject)
        Assert.Equal({"to@example.com"}, message.To.Mailboxes.Select(Function(m) m.Address))
        Assert.Equal({"cc@example.com"}, message.Cc.Mailboxes.Select(Function(m) m.Address))
        Assert.Empty(message.Bcc)
        Assert.Equal({"sender@mailer.test"}, message.From.Mailboxes.Select(Function(m) m.Address))
        Assert.Contains("Please see the attached report.", message.TextBody)

        Dim attachment = Assert.Single(message.Attachments.OfType(Of MimeKit.MimePart)())
        Assert.Equal("report.pdf", attachment.FileName)
        Assert.Equal("application/pdf", attachment.ContentType.MimeType)
        Using decoded As New MemoryStream()
            attachment.Content.DecodeTo(decoded)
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
        Assert.Equal({"to@example.com"}, mail.Recipients)
        Dim message = Load(mail)
        Assert.Equal("Deleted after", message.Subject)
        Assert.Contains("Note text", message.TextBody)
        Assert.Equal("gone.pdf", Assert.Single(message.Attachments.OfType(Of MimeKit.MimePart)()).FileName)
        Assert.False(File.Exists(pdf), "QUIETDELETE deletes the attachment")
    End Sub

    <Fact>
    Public Sub MailUtilitySave_WritesAnEmlFile_WithXUnsentWhenAsked()
        Dim pdf = MakePdf("attached.pdf", "saved")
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
End Class
