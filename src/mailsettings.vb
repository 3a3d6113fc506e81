' Loads, shows and saves a printer's e-mail sending settings in a dialog. On Load, each SMTP field
' takes the first non-empty of three stored values: a plain per-printer value, an encrypted
' per-printer value, and an encrypted value under the Win2PDF defaults. The mail method radio
' buttons and the provider combo are set from stored numeric codes. UpdateSmtpControls then
' enables only the fields the chosen method and provider use, and the radio and combo handlers
' call it again on each change. OK encrypts and saves the fields and codes, then closes, while
' Cancel and the close box switch off validation so a bad From or port value cannot hold the
' dialog open. Option Compare Text makes every string comparison here, Select Case included,
' case-insensitive.
Option Compare Text

Imports System.ComponentModel

Public Class mailsettings

    ''' <summary>
    ''' The numbers are stored as a DWORD under MailHelperProvider and read back on Load, so
    ''' changing them would misread settings that are already saved.
    ''' </summary>
    Enum MailProvider
        Gmail = 0
        Outlook = 1
        Yahoo = 2
        Custom = 3
    End Enum

    ''' <summary>
    ''' Maps the combo's display text to a provider; because of Option Compare Text, "gmail" also
    ''' matches, while "Custom", empty text or any other text gives Custom.
    ''' </summary>
    Private Function GetEmailProvider(ByVal provider As String) As MailProvider
        Select Case provider
            Case "Gmail"
                Return MailProvider.Gmail
            Case "Outlook.com"
                Return MailProvider.Outlook
            Case "Yahoo! Mail"
                Return MailProvider.Yahoo
            Case Else
                Return MailProvider.Custom
        End Select
    End Function

    '=============================================
    'ESCAPE KEY
    '=============================================
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' WM_SYSCOMMAND and SC_CLOSE are the Windows system-command message and its close command, sent when
        ' the title-bar close box, Alt+F4 or Esc ends the dialog. Turning off validation on the
        ' From box lets the form close even while that box holds an invalid address. Only the From
        ' box is changed here.
        If m.Msg = WM_SYSCOMMAND Then
            'A dialog is closing. What is the identity of the closing button?
            If m.WParam.ToInt32 = SC_CLOSE Then
                txtSMTPFrom.CausesValidation = False
                ' bug in Net framework where errorprovider blocks escape key
                ' we validate everytime anyway so no worries about trashing form
            End If
        End If
        ' The message is always passed on, so the base handler still performs the close after
        ' validation is turned off.
        MyBase.WndProc(m)
    End Sub


    ''' <summary>
    ''' Validation is switched off on both validated boxes so Close is not stopped by a cancelled
    ''' Validating event; nothing is saved on this path.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        txtSMTPFrom.CausesValidation = False
        txtSMTPPort.CausesValidation = False
        Close()
    End Sub

    Private Sub mailsettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'center the form
        CenterForm(Me, Me.ParentForm)

        If IsRunAsAdmin() Then
            lblPrinterName.Text = "Settings for ALL USERS and printer """ + PrinterName + """"
        Else
            lblPrinterName.Text = "Settings for user """ + SystemInformation.UserName + """ and printer """ + PrinterName + """"
        End If

        ' see if admin has set the global email address and if so then use that unless Win2PDF settings are set
        txtSMTPFrom.Text = MyGetSetting("BriviRex", PrinterName, "PDFMailFrom", "")
        If (txtSMTPFrom.Text = "") Then
            txtSMTPFrom.Text = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPFromEncrypted", ""), EncryptKey)
            If (txtSMTPFrom.Text = "") Then
                txtSMTPFrom.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultFromEncrypted", ""), EncryptKey)
            End If
        End If

        ' Reply-to is read only from the Win2PDF default, although OK also passes a per-printer
        ' name for it.
        txtReplyTo.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultReplyToEncrypted", ""), EncryptKey)

        ' see if admin has set the global servername or it's been set at the printer level
        txtSMTPServerName.Text = MyGetSetting("BriviRex", PrinterName, "PDFMailServerName", "")
        If (txtSMTPServerName.Text = "") Then
            txtSMTPServerName.Text = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPServerNameEncrypted", ""), EncryptKey)
            If (txtSMTPServerName.Text = "") Then
                txtSMTPServerName.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultServerNameEncrypted", ""), EncryptKey)
            End If
        End If

        ' see if admin has set global username
        txtSMTPUserName.Text = MyGetSetting("BriviRex", PrinterName, "PDFMailUserName", "")
        If (txtSMTPUserName.Text = "") Then
            txtSMTPUserName.Text = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPUserNameEncrypted", ""), EncryptKey)
            If (txtSMTPUserName.Text = "") Then
                txtSMTPUserName.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultUserNameEncrypted", ""), EncryptKey)
            End If
        End If

        ' see if admin has set global password
        txtSMTPPassword.Text = MyGetSetting("BriviRex", PrinterName, "PDFMailPassword", "")
        If (txtSMTPPassword.Text = "") Then
            txtSMTPPassword.Text = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPPasswordEncrypted", ""), EncryptKey)
            If (txtSMTPPassword.Text = "") Then
                txtSMTPPassword.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultPasswordEncrypted", ""), EncryptKey)
            End If
        End If

        ' see if admin has set the global SMTP port
        txtSMTPPort.Text = MyGetSetting("BriviRex", PrinterName, "PDFMailPort", "")
        If (txtSMTPPort.Text = "") Then
            txtSMTPPort.Text = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPPortEncrypted", ""), EncryptKey)
            If (txtSMTPPort.Text = "") Then
                txtSMTPPort.Text = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultPortEncrypted", ""), EncryptKey)
                If txtSMTPPort.Text = "" Then
                    ' Example: with no port stored at any of the three levels, the box shows 25.
                    txtSMTPPort.Text = "25"  ' 25 is the default SMTP port.
                End If
            End If
        End If

        ' Non-admins cannot see this box, but OK still saves its state, which is the value loaded
        ' here.
        chkDisableAutoSend.Checked = bDisableAutoSend
        ' only the admin can modify this
        If Not IsRunAsAdmin() Then chkDisableAutoSend.Visible = False

        lblSMTPPassword.Enabled = True
        lblSMTPUserName.Enabled = True
        txtSMTPPassword.Enabled = True
        txtSMTPUserName.Enabled = True

        Dim Setting As String
        Setting = MyGetSetting("BriviRex", PrinterName, "MailHelperEnabled", "")
        If Setting = "" Then
            ' admin not set hidden setting for printer so check for default setting
            Setting = MyGetSetting("BriviRex", "Win2PDF", "MailHelperDefaultEnabled", "3")

        End If
        ' Codes: 1 is mail provider (SMTP), 2 is Outlook, 3 is Thunderbird, and anything else is
        ' MAPI. Example: with no printer value and no default stored, the default "3" selects
        ' Thunderbird. Load never checks rboMailHelper.
        If CInt(Setting) = 1 Then
            rboMailHelper.Checked = False
            rboOutlook.Checked = False
            rboThunderbird.Checked = False
            rboMAPI.Checked = False
            rdoMailProvider.Checked = True
        ElseIf CInt(Setting) = 2 Then
            rboMailHelper.Checked = False
            rboOutlook.Checked = True
            rboThunderbird.Checked = False
            rboMAPI.Checked = False
            rdoMailProvider.Checked = False
        ElseIf CInt(Setting) = 3 Then
            rboMailHelper.Checked = False
            rboOutlook.Checked = False
            rboThunderbird.Checked = True
            rboMAPI.Checked = False
            rdoMailProvider.Checked = False
        Else
            ' default is MAPI
            rboMailHelper.Checked = False
            rboOutlook.Checked = False
            rboThunderbird.Checked = False
            rboMAPI.Checked = True
            rdoMailProvider.Checked = False
        End If

        ' The stored value is the enum number written by OK through GetEmailProvider, so the
        ' string read here is compared against the enum values; the default when nothing is stored
        ' is Custom.
        Dim provider As String = MyGetSetting("BriviRex", "Win2PDF", "MailHelperProvider", MailProvider.Custom)
        Select Case provider
            Case MailProvider.Gmail
                cboMailProvider.SelectedText = "Gmail"
            Case MailProvider.Yahoo
                cboMailProvider.SelectedText = "Yahoo! Mail"
            Case MailProvider.Outlook
                cboMailProvider.SelectedText = "Outlook.com"
            Case Else
                cboMailProvider.SelectedText = "Custom"
        End Select

        ' if we are auto sending email then turn it off and tell the user.
        ' This is probably a mistake on their part
        Setting = MyGetSetting("BriviRex", PrinterName, "PDFMailAutoSend", "0")
        ' Only the exact text "1" triggers the prompt. Answering Yes writes "0" at once and clears
        ' NoInteraction and AutoSend; answering No leaves all three unchanged.
        If (Setting.Equals("1")) Then
            If MessageBox.Show("Auto-send email is enabled. Stop Auto-sending email?", "Win2PDF Mail", MessageBoxButtons.YesNo,
                               MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                MySaveSetting("BriviRex", PrinterName, "PDFMailAutoSend", "0")
                NoInteraction = False
                AutoSend = False
            End If
        End If
        ' Called last so the enabled state matches the radio buttons and combo set above,
        ' overriding the blanket enabling done earlier in Load.
        UpdateSmtpControls()

    End Sub


    Private Sub txtSMTPFrom_Validating(sender As Object, e As CancelEventArgs) Handles txtSMTPFrom.Validating

        Dim addressTextbox As System.Windows.Forms.TextBox
        addressTextbox = CType(sender, System.Windows.Forms.TextBox)
        ' Windows raises no Validating for a disabled box; Mono does.
        If Not addressTextbox.Enabled Then Exit Sub

        Try
            ' throws an exception if invalid email
            ValidateEmailAddress(addressTextbox.Text, True)

        Catch ex As Exception

            'Cancel the event and select the text to be corrected by the user.
            e.Cancel = True
            ' Cancelling keeps focus in the box, and selecting all its text lets the user retype
            ' the address at once.
            addressTextbox.Select(0, addressTextbox.Text.Length)

            'Set the ErrorProvider error with the text to display. 
            Me.erpEmailAddresses.SetError(addressTextbox, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Validated runs only when Validating was not cancelled, so this clears any earlier error icon
    ''' once the address passes.
    ''' </summary>
    Private Sub txtSMTPFrom_Validated(sender As Object, e As EventArgs) Handles txtSMTPFrom.Validated
        erpEmailAddresses.SetError(CType(sender, System.Windows.Forms.TextBox), "")
    End Sub

    Private Sub txtSMTPPort_Validating(sender As Object, e As CancelEventArgs) Handles txtSMTPPort.Validating
        If Not txtSMTPPort.Enabled Then Exit Sub
        Try
            ' IsNumeric accepts any text VB reads as a number, such as "587"; no port range is
            ' checked here. The throw goes to the Catch just below, which shows the message box.
            If Not IsNumeric(txtSMTPPort.Text) Then
                e.Cancel = True
                txtSMTPPort.Select(0, txtSMTPPort.Text.Length)
                Me.erpPort.SetError(txtSMTPPort, "Please Enter a Numeric Value.")
                Throw New System.Exception("Please enter a numeric value")
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Win2PDF Desktop")
        End Try

    End Sub
    Private Sub txtSMTPPort_Validated(sender As Object, e As EventArgs) Handles txtSMTPPort.Validated

        erpPort.SetError(CType(sender, TextBox), "")

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' All saves share one Try, so the first failure skips every later save and writes an
        ' Application event log entry. The form closes in both cases.
        Try

            Dim path As String
            path = System.IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
            path = path + "\"

            ' Each value is encrypted with EncryptKey and passed with both its per-printer name
            ' and its Win2PDF default name, matching the two encrypted names Load reads.
            MySaveDefaultSetting("BriviRex", PrinterName, "SMTPFromEncrypted", "SMTPDefaultFromEncrypted",
                                 Encrypt(txtSMTPFrom.Text, EncryptKey))
            MySaveDefaultSetting("BriviRex", PrinterName, "SMTPServerNameEncrypted", "SMTPDefaultServerNameEncrypted",
                                 Encrypt(txtSMTPServerName.Text, EncryptKey))
            MySaveDefaultSetting("BriviRex", PrinterName, "SMTPUserNameEncrypted", "SMTPDefaultUserNameEncrypted",
                                 Encrypt(txtSMTPUserName.Text, EncryptKey))
            MySaveDefaultSetting("BriviRex", PrinterName, "SMTPPasswordEncrypted", "SMTPDefaultPasswordEncrypted",
                                 Encrypt(txtSMTPPassword.Text, EncryptKey))
            MySaveDefaultSetting("BriviRex", PrinterName, "SMTPPortEncrypted", "SMTPDefaultPortEncrypted",
                                 Encrypt(txtSMTPPort.Text, EncryptKey))

            MySaveDefaultSetting("BriviRex", PrinterName, "SMTPReplyToEncrypted", "SMTPDefaultReplyToEncrypted",
                                 Encrypt(txtReplyTo.Text, EncryptKey))

            If chkDisableAutoSend.Checked = True Then
                MySaveDefaultSetting("BriviRex", PrinterName, "PDFMailDisableAutoSend", "PDFMailDefaultDisableAutoSend", "1") ' disable auto send
            Else
                MySaveDefaultSetting("BriviRex", PrinterName, "PDFMailDisableAutoSend", "PDFMailDefaultDisableAutoSend", "0") ' enable auto send - however if mail to file checked then no auto send
            End If

            ' The same code is written per printer and as the Win2PDF default, using the numbering
            ' Load reads. MAPI and the mail helper button both fall to 0.
            If rdoMailProvider.Checked = True Then
                MySaveSettingDword("BriviRex", PrinterName, "MailHelperEnabled", 1)
                MySaveSettingDword("BriviRex", "Win2PDF", "MailHelperDefaultEnabled", 1)
            ElseIf rboOutlook.Checked = True Then
                MySaveSettingDword("BriviRex", PrinterName, "MailHelperEnabled", 2)
                MySaveSettingDword("BriviRex", "Win2PDF", "MailHelperDefaultEnabled", 2)
            ElseIf rboThunderbird.Checked Then
                MySaveSettingDword("BriviRex", PrinterName, "MailHelperEnabled", 3)
                MySaveSettingDword("BriviRex", "Win2PDF", "MailHelperDefaultEnabled", 3)
            Else
                MySaveSettingDword("BriviRex", PrinterName, "MailHelperEnabled", 0)
                MySaveSettingDword("BriviRex", "Win2PDF", "MailHelperDefaultEnabled", 0)
            End If

            ' Example: "Yahoo! Mail" in the combo is saved as 2, and Load turns 2 back into that
            ' text.
            MySaveSettingDword("BriviRex", "Win2PDF", "MailHelperProvider", GetEmailProvider(cboMailProvider.Text))
        Catch ex As Exception
            Dim log As New EventLog("Application", System.Environment.MachineName(), "Win2PDF Desktop")
            log.WriteEntry(CStr(Err.Number) + " ," + ex.Message + " ," + ex.StackTrace, EventLogEntryType.Error, 0)
            log.Close()

        End Try
        Close()

    End Sub


    Private Sub chkAuthentication_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        lblSMTPPassword.Enabled = True
        lblSMTPUserName.Enabled = True
        txtSMTPPassword.Enabled = True
        txtSMTPUserName.Enabled = True

    End Sub

    ''' <summary>
    ''' A custom provider needs the user's own server and port, so those boxes are enabled only for
    ''' the SMTP option with "Custom" (in any case) chosen. Example: choosing Gmail disables them,
    ''' and the combo handler fills them in. User name, password, From, provider and auto-send
    ''' follow the SMTP radio button alone.
    ''' </summary>
    Private Sub UpdateSmtpControls()

        Dim customProvider As Boolean = rdoMailProvider.Checked AndAlso cboMailProvider.Text = "Custom"

        lblSMTPPassword.Enabled = rdoMailProvider.Checked
        lblSMTPUserName.Enabled = rdoMailProvider.Checked
        txtSMTPPassword.Enabled = rdoMailProvider.Checked
        txtSMTPUserName.Enabled = rdoMailProvider.Checked
        txtSMTPFrom.Enabled = rdoMailProvider.Checked
        txtSMTPPort.Enabled = customProvider
        txtSMTPServerName.Enabled = customProvider
        lblServerName.Enabled = customProvider
        lblFrom.Enabled = rdoMailProvider.Checked
        lblSMTPPort.Enabled = customProvider
        chkDisableAutoSend.Enabled = rdoMailProvider.Checked
        cboMailProvider.Enabled = rdoMailProvider.Checked
        ' Reply-to depends only on rboMailHelper, which Load always leaves unchecked.
        txtReplyTo.Enabled = rboMailHelper.Checked
        lblReplyTo.Enabled = rboMailHelper.Checked
    End Sub

    Private Sub rboMAPI_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rboMAPI.CheckedChanged

        UpdateSmtpControls()
    End Sub

    Private Sub txtSMTPServerName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSMTPServerName.TextChanged

        ' Typing either server name, in any case, sets the port to 587. A provider chosen in the
        ' combo also lands here when it sets the Gmail server.
        If ((txtSMTPServerName.Text.ToUpper = "SMTP.GMAIL.COM") Or (txtSMTPServerName.Text.ToUpper = "SMTP.LIVE.COM")) Then
            txtSMTPPort.Text = "587"
        End If

    End Sub


    Private Sub rboOutlook_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rboOutlook.CheckedChanged
        UpdateSmtpControls()
    End Sub


    Private Sub lblPrinterName_Click(sender As Object, e As EventArgs) Handles lblPrinterName.Click

    End Sub

    Private Sub rdoMailProvider_CheckedChanged(sender As Object, e As EventArgs) Handles rdoMailProvider.CheckedChanged
        UpdateSmtpControls()
    End Sub

    Private Sub cboMailProvider_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMailProvider.SelectedIndexChanged
        UpdateSmtpControls()

        ' UpdateSmtpControls runs first, so the boxes filled here are already disabled for a named
        ' provider. Custom matches no case, so any server and port the user typed are kept.
        Select Case GetEmailProvider(cboMailProvider.Text)
            Case MailProvider.Gmail
                txtSMTPPort.Text = "587"
                txtSMTPServerName.Text = "smtp.gmail.com"
            Case MailProvider.Outlook
                txtSMTPPort.Text = "587"
                txtSMTPServerName.Text = "smtp-mail.outlook.com"
            Case MailProvider.Yahoo
                txtSMTPPort.Text = "587"
                txtSMTPServerName.Text = "smtp.mail.yahoo.com"

        End Select

    End Sub

    Private Sub rboThunderbird_CheckedChanged(sender As Object, e As EventArgs) Handles rboThunderbird.CheckedChanged
        UpdateSmtpControls()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        ' Opens the mail topic in the help file named by HelpProvider1.
        Help.ShowHelp(btnHelp, HelpProvider1.HelpNamespace, HelpNavigator.Topic, "how-to-mail-pdf.html")
    End Sub
End Class
