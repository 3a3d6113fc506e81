<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mailsettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtSMTPServerName As System.Windows.Forms.TextBox
    Friend WithEvents txtSMTPUserName As System.Windows.Forms.TextBox
    Friend WithEvents txtSMTPPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtSMTPFrom As System.Windows.Forms.TextBox
    Friend WithEvents erpEmailAddresses As System.Windows.Forms.ErrorProvider
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblSMTPUserName As System.Windows.Forms.Label
    Friend WithEvents lblSMTPPassword As System.Windows.Forms.Label
    Friend WithEvents rboMailHelper As RadioButton
    Friend WithEvents rboMAPI As RadioButton
    Friend WithEvents lblServerName As Label
    Friend WithEvents lblFrom As Label
    Friend WithEvents txtSMTPPort As TextBox
    Friend WithEvents erpPort As ErrorProvider
    Friend WithEvents rboOutlook As RadioButton
    Friend WithEvents lblPrinterName As Label
    Friend WithEvents rdoMailProvider As RadioButton
    Friend WithEvents chkDisableAutoSend As CheckBox
    Friend WithEvents cboMailProvider As ComboBox
    Friend WithEvents txtReplyTo As TextBox
    Friend WithEvents lblReplyTo As Label
    Friend WithEvents rboThunderbird As RadioButton
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents lblSMTPPort As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mailsettings))
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.lblSMTPUserName = New System.Windows.Forms.Label()
        Me.lblSMTPPassword = New System.Windows.Forms.Label()
        Me.txtSMTPServerName = New System.Windows.Forms.TextBox()
        Me.txtSMTPUserName = New System.Windows.Forms.TextBox()
        Me.txtSMTPPassword = New System.Windows.Forms.TextBox()
        Me.txtSMTPFrom = New System.Windows.Forms.TextBox()
        Me.erpEmailAddresses = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.rboMailHelper = New System.Windows.Forms.RadioButton()
        Me.rboMAPI = New System.Windows.Forms.RadioButton()
        Me.txtSMTPPort = New System.Windows.Forms.TextBox()
        Me.lblSMTPPort = New System.Windows.Forms.Label()
        Me.erpPort = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.rboOutlook = New System.Windows.Forms.RadioButton()
        Me.lblPrinterName = New System.Windows.Forms.Label()
        Me.chkDisableAutoSend = New System.Windows.Forms.CheckBox()
        Me.rdoMailProvider = New System.Windows.Forms.RadioButton()
        Me.cboMailProvider = New System.Windows.Forms.ComboBox()
        Me.txtReplyTo = New System.Windows.Forms.TextBox()
        Me.lblReplyTo = New System.Windows.Forms.Label()
        Me.rboThunderbird = New System.Windows.Forms.RadioButton()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnHelp = New System.Windows.Forms.Button()
        CType(Me.erpEmailAddresses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblServerName
        '
        Me.HelpProvider1.SetHelpKeyword(Me.lblServerName, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblServerName, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblServerName.Location = New System.Drawing.Point(32, 233)
        Me.lblServerName.Name = "lblServerName"
        Me.HelpProvider1.SetShowHelp(Me.lblServerName, True)
        Me.lblServerName.Size = New System.Drawing.Size(160, 13)
        Me.lblServerName.TabIndex = 0
        Me.lblServerName.Text = "SMTP Mail Server Name"
        '
        'lblFrom
        '
        Me.HelpProvider1.SetHelpKeyword(Me.lblFrom, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblFrom, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblFrom.Location = New System.Drawing.Point(32, 145)
        Me.lblFrom.Name = "lblFrom"
        Me.HelpProvider1.SetShowHelp(Me.lblFrom, True)
        Me.lblFrom.Size = New System.Drawing.Size(154, 14)
        Me.lblFrom.TabIndex = 2
        Me.lblFrom.Text = "Email Address (From:)"
        '
        'lblSMTPUserName
        '
        Me.lblSMTPUserName.Enabled = False
        Me.HelpProvider1.SetHelpKeyword(Me.lblSMTPUserName, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblSMTPUserName, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblSMTPUserName.Location = New System.Drawing.Point(32, 172)
        Me.lblSMTPUserName.Name = "lblSMTPUserName"
        Me.HelpProvider1.SetShowHelp(Me.lblSMTPUserName, True)
        Me.lblSMTPUserName.Size = New System.Drawing.Size(121, 13)
        Me.lblSMTPUserName.TabIndex = 5
        Me.lblSMTPUserName.Text = "User Name"
        '
        'lblSMTPPassword
        '
        Me.lblSMTPPassword.Enabled = False
        Me.HelpProvider1.SetHelpKeyword(Me.lblSMTPPassword, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblSMTPPassword, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblSMTPPassword.Location = New System.Drawing.Point(32, 199)
        Me.lblSMTPPassword.Name = "lblSMTPPassword"
        Me.HelpProvider1.SetShowHelp(Me.lblSMTPPassword, True)
        Me.lblSMTPPassword.Size = New System.Drawing.Size(132, 20)
        Me.lblSMTPPassword.TabIndex = 7
        Me.lblSMTPPassword.Text = "Password"
        '
        'txtSMTPServerName
        '
        Me.HelpProvider1.SetHelpKeyword(Me.txtSMTPServerName, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.txtSMTPServerName, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtSMTPServerName.Location = New System.Drawing.Point(172, 231)
        Me.txtSMTPServerName.Name = "txtSMTPServerName"
        Me.HelpProvider1.SetShowHelp(Me.txtSMTPServerName, True)
        Me.txtSMTPServerName.Size = New System.Drawing.Size(214, 20)
        Me.txtSMTPServerName.TabIndex = 1
        '
        'txtSMTPUserName
        '
        Me.txtSMTPUserName.Enabled = False
        Me.HelpProvider1.SetHelpKeyword(Me.txtSMTPUserName, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.txtSMTPUserName, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtSMTPUserName.Location = New System.Drawing.Point(172, 170)
        Me.txtSMTPUserName.Name = "txtSMTPUserName"
        Me.HelpProvider1.SetShowHelp(Me.txtSMTPUserName, True)
        Me.txtSMTPUserName.Size = New System.Drawing.Size(214, 20)
        Me.txtSMTPUserName.TabIndex = 6
        '
        'txtSMTPPassword
        '
        Me.txtSMTPPassword.Enabled = False
        Me.HelpProvider1.SetHelpKeyword(Me.txtSMTPPassword, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.txtSMTPPassword, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtSMTPPassword.Location = New System.Drawing.Point(172, 200)
        Me.txtSMTPPassword.Name = "txtSMTPPassword"
        Me.txtSMTPPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.HelpProvider1.SetShowHelp(Me.txtSMTPPassword, True)
        Me.txtSMTPPassword.Size = New System.Drawing.Size(214, 20)
        Me.txtSMTPPassword.TabIndex = 8
        '
        'txtSMTPFrom
        '
        Me.HelpProvider1.SetHelpKeyword(Me.txtSMTPFrom, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.txtSMTPFrom, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtSMTPFrom.Location = New System.Drawing.Point(172, 143)
        Me.txtSMTPFrom.Name = "txtSMTPFrom"
        Me.HelpProvider1.SetShowHelp(Me.txtSMTPFrom, True)
        Me.txtSMTPFrom.Size = New System.Drawing.Size(214, 20)
        Me.txtSMTPFrom.TabIndex = 3
        '
        'erpEmailAddresses
        '
        Me.erpEmailAddresses.ContainerControl = Me
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(226, 311)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(73, 27)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.CausesValidation = False
        Me.btnCancel.Location = New System.Drawing.Point(312, 311)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(74, 27)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "Cancel"
        '
        'rboMailHelper
        '
        Me.rboMailHelper.Location = New System.Drawing.Point(12, 344)
        Me.rboMailHelper.Name = "rboMailHelper"
        Me.rboMailHelper.Size = New System.Drawing.Size(195, 20)
        Me.rboMailHelper.TabIndex = 11
        Me.rboMailHelper.Text = "Use Win2PDF.email"
        Me.rboMailHelper.Visible = False
        '
        'rboMAPI
        '
        Me.HelpProvider1.SetHelpKeyword(Me.rboMAPI, "how-to-mail-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rboMAPI, System.Windows.Forms.HelpNavigator.Topic)
        Me.HelpProvider1.SetHelpString(Me.rboMAPI, "")
        Me.rboMAPI.Location = New System.Drawing.Point(12, 31)
        Me.rboMAPI.Name = "rboMAPI"
        Me.HelpProvider1.SetShowHelp(Me.rboMAPI, True)
        Me.rboMAPI.Size = New System.Drawing.Size(194, 21)
        Me.rboMAPI.TabIndex = 12
        Me.rboMAPI.Text = "Use the default mail client"
        Me.ToolTip1.SetToolTip(Me.rboMAPI, "Use the Windows default MAPI client.  This can be configured in the Control Panel" &
        " -> Default Apps setting")
        '
        'txtSMTPPort
        '
        Me.HelpProvider1.SetHelpKeyword(Me.txtSMTPPort, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.txtSMTPPort, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtSMTPPort.Location = New System.Drawing.Point(172, 257)
        Me.txtSMTPPort.MaxLength = 4
        Me.txtSMTPPort.Name = "txtSMTPPort"
        Me.HelpProvider1.SetShowHelp(Me.txtSMTPPort, True)
        Me.txtSMTPPort.Size = New System.Drawing.Size(34, 20)
        Me.txtSMTPPort.TabIndex = 14
        '
        'lblSMTPPort
        '
        Me.HelpProvider1.SetHelpKeyword(Me.lblSMTPPort, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblSMTPPort, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblSMTPPort.Location = New System.Drawing.Point(32, 260)
        Me.lblSMTPPort.Name = "lblSMTPPort"
        Me.HelpProvider1.SetShowHelp(Me.lblSMTPPort, True)
        Me.lblSMTPPort.Size = New System.Drawing.Size(134, 13)
        Me.lblSMTPPort.TabIndex = 15
        Me.lblSMTPPort.Text = "SMTP Port"
        '
        'erpPort
        '
        Me.erpPort.ContainerControl = Me
        '
        'rboOutlook
        '
        Me.HelpProvider1.SetHelpKeyword(Me.rboOutlook, "configure-win2pdf-mail-outlook.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rboOutlook, System.Windows.Forms.HelpNavigator.Topic)
        Me.HelpProvider1.SetHelpString(Me.rboOutlook, "")
        Me.rboOutlook.Location = New System.Drawing.Point(12, 57)
        Me.rboOutlook.Name = "rboOutlook"
        Me.HelpProvider1.SetShowHelp(Me.rboOutlook, True)
        Me.rboOutlook.Size = New System.Drawing.Size(194, 22)
        Me.rboOutlook.TabIndex = 17
        Me.rboOutlook.Text = "Use Microsoft Outlook"
        '
        'lblPrinterName
        '
        Me.lblPrinterName.AutoSize = True
        Me.lblPrinterName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrinterName.Location = New System.Drawing.Point(12, 7)
        Me.lblPrinterName.Name = "lblPrinterName"
        Me.lblPrinterName.Size = New System.Drawing.Size(105, 13)
        Me.lblPrinterName.TabIndex = 18
        Me.lblPrinterName.Text = "Printer: Win2PDF"
        '
        'chkDisableAutoSend
        '
        Me.chkDisableAutoSend.Location = New System.Drawing.Point(34, 283)
        Me.chkDisableAutoSend.Name = "chkDisableAutoSend"
        Me.chkDisableAutoSend.Size = New System.Drawing.Size(160, 21)
        Me.chkDisableAutoSend.TabIndex = 19
        Me.chkDisableAutoSend.Text = "Hide Auto-send"
        '
        'rdoMailProvider
        '
        Me.HelpProvider1.SetHelpKeyword(Me.rdoMailProvider, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rdoMailProvider, System.Windows.Forms.HelpNavigator.Topic)
        Me.rdoMailProvider.Location = New System.Drawing.Point(12, 111)
        Me.rdoMailProvider.Name = "rdoMailProvider"
        Me.HelpProvider1.SetShowHelp(Me.rdoMailProvider, True)
        Me.rdoMailProvider.Size = New System.Drawing.Size(154, 20)
        Me.rdoMailProvider.TabIndex = 20
        Me.rdoMailProvider.Text = "Use Mail Provider"
        '
        'cboMailProvider
        '
        Me.cboMailProvider.FormattingEnabled = True
        Me.HelpProvider1.SetHelpKeyword(Me.cboMailProvider, "configure-win2pdf-mail-custom-smtp.html")
        Me.HelpProvider1.SetHelpNavigator(Me.cboMailProvider, System.Windows.Forms.HelpNavigator.Topic)
        Me.cboMailProvider.Items.AddRange(New Object() {"Gmail", "Outlook.com", "Yahoo! Mail", "Custom"})
        Me.cboMailProvider.Location = New System.Drawing.Point(172, 112)
        Me.cboMailProvider.Name = "cboMailProvider"
        Me.HelpProvider1.SetShowHelp(Me.cboMailProvider, True)
        Me.cboMailProvider.Size = New System.Drawing.Size(142, 21)
        Me.cboMailProvider.TabIndex = 21
        '
        'txtReplyTo
        '
        Me.txtReplyTo.Location = New System.Drawing.Point(192, 345)
        Me.txtReplyTo.Name = "txtReplyTo"
        Me.txtReplyTo.Size = New System.Drawing.Size(215, 20)
        Me.txtReplyTo.TabIndex = 23
        Me.txtReplyTo.Visible = False
        '
        'lblReplyTo
        '
        Me.lblReplyTo.Location = New System.Drawing.Point(144, 348)
        Me.lblReplyTo.Name = "lblReplyTo"
        Me.lblReplyTo.Size = New System.Drawing.Size(155, 14)
        Me.lblReplyTo.TabIndex = 22
        Me.lblReplyTo.Text = "Reply To:"
        Me.lblReplyTo.Visible = False
        '
        'rboThunderbird
        '
        Me.HelpProvider1.SetHelpKeyword(Me.rboThunderbird, "configure-win2pdf-mail-thunderbird.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rboThunderbird, System.Windows.Forms.HelpNavigator.Topic)
        Me.rboThunderbird.Location = New System.Drawing.Point(12, 84)
        Me.rboThunderbird.Name = "rboThunderbird"
        Me.HelpProvider1.SetShowHelp(Me.rboThunderbird, True)
        Me.rboThunderbird.Size = New System.Drawing.Size(194, 21)
        Me.rboThunderbird.TabIndex = 24
        Me.rboThunderbird.Text = "Use Mozilla Thunderbird"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "win2pdf.chm"
        '
        'btnHelp
        '
        Me.btnHelp.CausesValidation = False
        Me.btnHelp.Location = New System.Drawing.Point(12, 311)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(72, 27)
        Me.btnHelp.TabIndex = 25
        Me.btnHelp.Text = "Help"
        '
        'mailsettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(404, 350)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.rboThunderbird)
        Me.Controls.Add(Me.txtReplyTo)
        Me.Controls.Add(Me.lblReplyTo)
        Me.Controls.Add(Me.cboMailProvider)
        Me.Controls.Add(Me.rdoMailProvider)
        Me.Controls.Add(Me.chkDisableAutoSend)
        Me.Controls.Add(Me.lblPrinterName)
        Me.Controls.Add(Me.rboOutlook)
        Me.Controls.Add(Me.lblSMTPPort)
        Me.Controls.Add(Me.txtSMTPPort)
        Me.Controls.Add(Me.rboMAPI)
        Me.Controls.Add(Me.rboMailHelper)
        Me.Controls.Add(Me.txtSMTPFrom)
        Me.Controls.Add(Me.txtSMTPPassword)
        Me.Controls.Add(Me.txtSMTPUserName)
        Me.Controls.Add(Me.txtSMTPServerName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblSMTPUserName)
        Me.Controls.Add(Me.lblFrom)
        Me.Controls.Add(Me.lblServerName)
        Me.Controls.Add(Me.lblSMTPPassword)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TableOfContents)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "mailsettings"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Mail Settings"
        CType(Me.erpEmailAddresses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
