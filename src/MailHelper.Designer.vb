<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MailHelper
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MailHelper))
        Me.txtMailNote = New System.Windows.Forms.TextBox()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblAttachment = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.erpEmailAddresses = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.txtCCAddress = New System.Windows.Forms.TextBox()
        Me.erpCCAddresses = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.txtSignature = New System.Windows.Forms.TextBox()
        Me.lblSignature = New System.Windows.Forms.Label()
        Me.txtBCCAddress = New System.Windows.Forms.TextBox()
        Me.erpBCCAddresses = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnAddressBook = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnBCC = New System.Windows.Forms.Button()
        Me.chkAutoSend = New System.Windows.Forms.CheckBox()
        Me.txtAddress = New System.Windows.Forms.ComboBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpEmailAddresses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpCCAddresses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.erpBCCAddresses, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtMailNote
        '
        Me.txtMailNote.Location = New System.Drawing.Point(13, 118)
        Me.txtMailNote.Multiline = True
        Me.txtMailNote.Name = "txtMailNote"
        Me.txtMailNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMailNote.Size = New System.Drawing.Size(627, 139)
        Me.txtMailNote.TabIndex = 9
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(60, 69)
        Me.txtSubject.Multiline = True
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(580, 21)
        Me.txtSubject.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(13, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 21)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "S&ubject:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAttachment
        '
        Me.lblAttachment.Location = New System.Drawing.Point(60, 97)
        Me.lblAttachment.Name = "lblAttachment"
        Me.lblAttachment.Size = New System.Drawing.Size(573, 14)
        Me.lblAttachment.TabIndex = 8
        Me.lblAttachment.Text = "attached"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(447, 326)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(86, 28)
        Me.btnOK.TabIndex = 12
        Me.btnOK.Text = "&Send"
        '
        'btnCancel
        '
        Me.btnCancel.CausesValidation = False
        Me.btnCancel.Location = New System.Drawing.Point(553, 326)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(87, 28)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "&Cancel"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(33, 97)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(20, 14)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        '
        'erpEmailAddresses
        '
        Me.erpEmailAddresses.ContainerControl = Me
        '
        'txtCCAddress
        '
        Me.txtCCAddress.Location = New System.Drawing.Point(60, 42)
        Me.txtCCAddress.Multiline = True
        Me.txtCCAddress.Name = "txtCCAddress"
        Me.txtCCAddress.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtCCAddress.Size = New System.Drawing.Size(280, 20)
        Me.txtCCAddress.TabIndex = 3
        '
        'erpCCAddresses
        '
        Me.erpCCAddresses.ContainerControl = Me
        '
        'txtSignature
        '
        Me.txtSignature.Location = New System.Drawing.Point(13, 270)
        Me.txtSignature.Multiline = True
        Me.txtSignature.Name = "txtSignature"
        Me.txtSignature.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSignature.Size = New System.Drawing.Size(627, 49)
        Me.txtSignature.TabIndex = 11
        '
        'lblSignature
        '
        Me.lblSignature.Location = New System.Drawing.Point(13, 257)
        Me.lblSignature.Name = "lblSignature"
        Me.lblSignature.Size = New System.Drawing.Size(87, 13)
        Me.lblSignature.TabIndex = 10
        Me.lblSignature.Text = "Signature"
        '
        'txtBCCAddress
        '
        Me.txtBCCAddress.Location = New System.Drawing.Point(397, 42)
        Me.txtBCCAddress.Multiline = True
        Me.txtBCCAddress.Name = "txtBCCAddress"
        Me.txtBCCAddress.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtBCCAddress.Size = New System.Drawing.Size(243, 20)
        Me.txtBCCAddress.TabIndex = 5
        '
        'erpBCCAddresses
        '
        Me.erpBCCAddresses.ContainerControl = Me
        '
        'btnAddressBook
        '
        Me.btnAddressBook.Location = New System.Drawing.Point(18, 14)
        Me.btnAddressBook.Name = "btnAddressBook"
        Me.btnAddressBook.Size = New System.Drawing.Size(36, 21)
        Me.btnAddressBook.TabIndex = 14
        Me.btnAddressBook.Text = "To:"
        Me.btnAddressBook.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddressBook.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(18, 41)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(36, 21)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = "Cc:"
        Me.Button1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnBCC
        '
        Me.btnBCC.Location = New System.Drawing.Point(345, 42)
        Me.btnBCC.Name = "btnBCC"
        Me.btnBCC.Size = New System.Drawing.Size(46, 21)
        Me.btnBCC.TabIndex = 16
        Me.btnBCC.Text = "Bcc:"
        Me.btnBCC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnBCC.UseVisualStyleBackColor = True
        '
        'chkAutoSend
        '
        Me.chkAutoSend.AutoSize = True
        Me.chkAutoSend.Location = New System.Drawing.Point(13, 326)
        Me.chkAutoSend.Name = "chkAutoSend"
        Me.chkAutoSend.Size = New System.Drawing.Size(101, 17)
        Me.chkAutoSend.TabIndex = 17
        Me.chkAutoSend.Text = "Auto-send email"
        Me.chkAutoSend.UseVisualStyleBackColor = True
        '
        'txtAddress
        '
        Me.txtAddress.FormattingEnabled = True
        Me.txtAddress.Location = New System.Drawing.Point(60, 14)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(580, 21)
        Me.txtAddress.TabIndex = 18
        '
        'MailHelper
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(656, 365)
        Me.Controls.Add(Me.txtAddress)
        Me.Controls.Add(Me.chkAutoSend)
        Me.Controls.Add(Me.btnBCC)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btnAddressBook)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtBCCAddress)
        Me.Controls.Add(Me.lblSignature)
        Me.Controls.Add(Me.txtSignature)
        Me.Controls.Add(Me.txtCCAddress)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.txtMailNote)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblAttachment)
        Me.Controls.Add(Me.Label2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MailHelper"
        Me.Text = "Win2PDF Mail"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpEmailAddresses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpCCAddresses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.erpBCCAddresses, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnAddressBook As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents btnBCC As System.Windows.Forms.Button
    Friend WithEvents chkAutoSend As System.Windows.Forms.CheckBox
    Friend WithEvents txtAddress As System.Windows.Forms.ComboBox
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtMailNote As System.Windows.Forms.TextBox
    Friend WithEvents lblAttachment As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents erpEmailAddresses As System.Windows.Forms.ErrorProvider
    Friend WithEvents txtCCAddress As System.Windows.Forms.TextBox
    Friend WithEvents erpCCAddresses As System.Windows.Forms.ErrorProvider
    Friend WithEvents txtSignature As System.Windows.Forms.TextBox
    Friend WithEvents lblSignature As System.Windows.Forms.Label
    Friend WithEvents txtBCCAddress As System.Windows.Forms.TextBox
    Friend WithEvents erpBCCAddresses As System.Windows.Forms.ErrorProvider

End Class
