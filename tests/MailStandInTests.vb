''' <summary>
''' MAIL in the modes that hand the message to another mail program: Outlook (MailHelperEnabled 2,
''' through the NetOffice.OutlookApi stand-in in stubs/Outlook.vb) and Thunderbird (3, through the
''' stand-in program stubs/thunderbird, found by the "Thunderbird Path" setting). Both stand-ins
''' record what they are handed in a file named by an environment variable, which the program
''' inherits from the test. Only the form without QUIET reaches them: QUIET sends over SMTP in
''' every mode but 4.
''' </summary>
Public Class MailStandInTests
    Inherits ProgramTest

    Private ReadOnly printer As String = "MailStandIn" & Guid.NewGuid().ToString("N")

    ''' <summary>Settings MAIL needs to open the mail form rather than the settings form, in the given mode.</summary>
    Private Sub SetMode(mode As String)
        Interaction.SaveSetting("BriviRex", printer, "PDFMailServerName", "smtp.invalid")
        Interaction.SaveSetting("BriviRex", printer, "MailHelperEnabled", mode)
    End Sub

    <Fact>
    Public Sub OutlookMode_HandsToSubjectAndAttachmentToOutlook()
        Dim pdf = MakePdf("report.pdf", "Quarterly report")
        Dim record = Out("outlook.txt")
        ' Before it creates the item the program starts a process named Outlook when none runs
        ' (MailHelper.FocusApp); a do-nothing program of that name on PATH stands in for it.
        Dim bin = Out("bin")
        Directory.CreateDirectory(bin)
        File.WriteAllText(Path.Combine(bin, "Outlook"), "#!/bin/sh" & vbLf & "exit 0" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(bin, "Outlook") & """").WaitForExit()
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin & Path.PathSeparator & oldPath)
        Environment.SetEnvironmentVariable("WIN2PDF_OUTLOOK_RECORD", record)
        Try
            SetMode("2")
            Assert.Equal(0, Run("MAIL", printer, pdf, "someone@example.com", "", "", "Quarterly report", "See attached"))
        Finally
            Environment.SetEnvironmentVariable("WIN2PDF_OUTLOOK_RECORD", Nothing)
            Environment.SetEnvironmentVariable("PATH", oldPath)
            Interaction.DeleteSetting("BriviRex", printer)
        End Try
        Assert.True(File.Exists(record), "Outlook was not handed a message")
        Dim lines = File.ReadAllLines(record)
        Assert.Equal("CreateItem olMailItem", lines(0))
        Assert.Contains("To=someone@example.com", lines)
        Assert.Contains("Subject=Quarterly report", lines)
        Assert.Contains(lines, Function(l) l.StartsWith("Attachment=" & pdf & "|"))
        Assert.Equal("Display modal=True", lines.Last())
    End Sub

    <Fact>
    Public Sub ThunderbirdMode_StartsThunderbirdWithCompose()
        Dim pdf = MakePdf("invoice.pdf", "Invoice 4711")
        Dim record = Out("thunderbird.txt")
        Dim tb = Path.Combine(Path.GetDirectoryName(New Uri(GetType(MailStandInTests).Assembly.CodeBase).LocalPath), "thunderbird.exe")
        Assert.True(File.Exists(tb), "the Thunderbird stand-in is not built next to the tests")
        Dim oldPath = Interaction.GetSetting("BriviRex", "Win2PDF", "Thunderbird Path", "")
        Environment.SetEnvironmentVariable("WIN2PDF_THUNDERBIRD_RECORD", record)
        Try
            SetMode("3")
            Interaction.SaveSetting("BriviRex", "Win2PDF", "Thunderbird Path", tb)
            Assert.Equal(0, Run("MAIL", printer, pdf, "someone@example.com", "cc@example.com", "", "Invoice 4711", "Please pay"))
        Finally
            Environment.SetEnvironmentVariable("WIN2PDF_THUNDERBIRD_RECORD", Nothing)
            Interaction.DeleteSetting("BriviRex", printer)
            If oldPath = "" Then
                Interaction.DeleteSetting("BriviRex", "Win2PDF", "Thunderbird Path")
            Else
                Interaction.SaveSetting("BriviRex", "Win2PDF", "Thunderbird Path", oldPath)
            End If
        End Try
        Assert.True(File.Exists(record), "Thunderbird was not started")
        Assert.Equal({"-compose", "to='someone@example.com',cc='cc@example.com',bcc='',subject='Invoice 4711',attachment='" & pdf & "',body='Please pay'"}, File.ReadAllLines(record))
    End Sub

End Class
