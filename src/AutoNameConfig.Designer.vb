<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoNameConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblPrinter = New System.Windows.Forms.Label()
        Me.cboPrinter = New System.Windows.Forms.ComboBox()
        Me.lblDefaultFileName = New System.Windows.Forms.Label()
        Me.txtDefaultFileName = New System.Windows.Forms.TextBox()
        Me.lblContentField = New System.Windows.Forms.Label()
        Me.txtContentField = New System.Windows.Forms.TextBox()
        Me.lblSearchWord = New System.Windows.Forms.Label()
        Me.lblLength = New System.Windows.Forms.Label()
        Me.lblDirection = New System.Windows.Forms.Label()
        Me.lblSearch1 = New System.Windows.Forms.Label()
        Me.txtSearchWord1 = New System.Windows.Forms.TextBox()
        Me.nudLength1 = New System.Windows.Forms.NumericUpDown()
        Me.cboDirection1 = New System.Windows.Forms.ComboBox()
        Me.lblSearch2 = New System.Windows.Forms.Label()
        Me.txtSearchWord2 = New System.Windows.Forms.TextBox()
        Me.nudLength2 = New System.Windows.Forms.NumericUpDown()
        Me.cboDirection2 = New System.Windows.Forms.ComboBox()
        Me.lblSearch3 = New System.Windows.Forms.Label()
        Me.txtSearchWord3 = New System.Windows.Forms.TextBox()
        Me.nudLength3 = New System.Windows.Forms.NumericUpDown()
        Me.cboDirection3 = New System.Windows.Forms.ComboBox()
        Me.lblSampleFile = New System.Windows.Forms.Label()
        Me.txtSampleFile = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.lblSample = New System.Windows.Forms.Label()
        Me.lblSampleName = New System.Windows.Forms.Label()
        Me.btnAutoRename = New System.Windows.Forms.Button()
        Me.btnAutoRename2 = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.nudLength1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLength2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudLength3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPrinter
        '
        Me.lblPrinter.AutoSize = True
        Me.lblPrinter.Location = New System.Drawing.Point(15, 18)
        Me.lblPrinter.Name = "lblPrinter"
        Me.lblPrinter.Size = New System.Drawing.Size(60, 20)
        Me.lblPrinter.TabIndex = 0
        Me.lblPrinter.Text = "Printer:"
        '
        'cboPrinter
        '
        Me.cboPrinter.FormattingEnabled = True
        Me.cboPrinter.Location = New System.Drawing.Point(190, 15)
        Me.cboPrinter.Name = "cboPrinter"
        Me.cboPrinter.Size = New System.Drawing.Size(360, 28)
        Me.cboPrinter.TabIndex = 1
        '
        'lblDefaultFileName
        '
        Me.lblDefaultFileName.AutoSize = True
        Me.lblDefaultFileName.Location = New System.Drawing.Point(15, 53)
        Me.lblDefaultFileName.Name = "lblDefaultFileName"
        Me.lblDefaultFileName.Size = New System.Drawing.Size(150, 20)
        Me.lblDefaultFileName.TabIndex = 2
        Me.lblDefaultFileName.Text = "File name template:"
        '
        'txtDefaultFileName
        '
        Me.txtDefaultFileName.Location = New System.Drawing.Point(190, 50)
        Me.txtDefaultFileName.Name = "txtDefaultFileName"
        Me.txtDefaultFileName.Size = New System.Drawing.Size(360, 26)
        Me.txtDefaultFileName.TabIndex = 3
        '
        'lblContentField
        '
        Me.lblContentField.AutoSize = True
        Me.lblContentField.Location = New System.Drawing.Point(15, 88)
        Me.lblContentField.Name = "lblContentField"
        Me.lblContentField.Size = New System.Drawing.Size(110, 20)
        Me.lblContentField.TabIndex = 4
        Me.lblContentField.Text = "Content field:"
        '
        'txtContentField
        '
        Me.txtContentField.Location = New System.Drawing.Point(190, 85)
        Me.txtContentField.Name = "txtContentField"
        Me.txtContentField.Size = New System.Drawing.Size(360, 26)
        Me.txtContentField.TabIndex = 5
        '
        'lblSearchWord
        '
        Me.lblSearchWord.AutoSize = True
        Me.lblSearchWord.Location = New System.Drawing.Point(190, 122)
        Me.lblSearchWord.Name = "lblSearchWord"
        Me.lblSearchWord.Size = New System.Drawing.Size(95, 20)
        Me.lblSearchWord.TabIndex = 6
        Me.lblSearchWord.Text = "Search word"
        '
        'lblLength
        '
        Me.lblLength.AutoSize = True
        Me.lblLength.Location = New System.Drawing.Point(390, 122)
        Me.lblLength.Name = "lblLength"
        Me.lblLength.Size = New System.Drawing.Size(58, 20)
        Me.lblLength.TabIndex = 7
        Me.lblLength.Text = "Length"
        '
        'lblDirection
        '
        Me.lblDirection.AutoSize = True
        Me.lblDirection.Location = New System.Drawing.Point(460, 122)
        Me.lblDirection.Name = "lblDirection"
        Me.lblDirection.Size = New System.Drawing.Size(76, 20)
        Me.lblDirection.TabIndex = 8
        Me.lblDirection.Text = "Direction"
        '
        'lblSearch1
        '
        Me.lblSearch1.AutoSize = True
        Me.lblSearch1.Location = New System.Drawing.Point(15, 150)
        Me.lblSearch1.Name = "lblSearch1"
        Me.lblSearch1.Size = New System.Drawing.Size(120, 20)
        Me.lblSearch1.TabIndex = 9
        Me.lblSearch1.Text = "Search field 1:"
        '
        'txtSearchWord1
        '
        Me.txtSearchWord1.Location = New System.Drawing.Point(190, 147)
        Me.txtSearchWord1.Name = "txtSearchWord1"
        Me.txtSearchWord1.Size = New System.Drawing.Size(190, 26)
        Me.txtSearchWord1.TabIndex = 10
        '
        'nudLength1
        '
        Me.nudLength1.Location = New System.Drawing.Point(390, 147)
        Me.nudLength1.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudLength1.Name = "nudLength1"
        Me.nudLength1.Size = New System.Drawing.Size(60, 26)
        Me.nudLength1.TabIndex = 11
        '
        'cboDirection1
        '
        Me.cboDirection1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirection1.FormattingEnabled = True
        Me.cboDirection1.Items.AddRange(New Object() {"Right", "Below"})
        Me.cboDirection1.Location = New System.Drawing.Point(460, 147)
        Me.cboDirection1.Name = "cboDirection1"
        Me.cboDirection1.Size = New System.Drawing.Size(90, 28)
        Me.cboDirection1.TabIndex = 12
        '
        'lblSearch2
        '
        Me.lblSearch2.AutoSize = True
        Me.lblSearch2.Location = New System.Drawing.Point(15, 185)
        Me.lblSearch2.Name = "lblSearch2"
        Me.lblSearch2.Size = New System.Drawing.Size(120, 20)
        Me.lblSearch2.TabIndex = 13
        Me.lblSearch2.Text = "Search field 2:"
        '
        'txtSearchWord2
        '
        Me.txtSearchWord2.Location = New System.Drawing.Point(190, 182)
        Me.txtSearchWord2.Name = "txtSearchWord2"
        Me.txtSearchWord2.Size = New System.Drawing.Size(190, 26)
        Me.txtSearchWord2.TabIndex = 14
        '
        'nudLength2
        '
        Me.nudLength2.Location = New System.Drawing.Point(390, 182)
        Me.nudLength2.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudLength2.Name = "nudLength2"
        Me.nudLength2.Size = New System.Drawing.Size(60, 26)
        Me.nudLength2.TabIndex = 15
        '
        'cboDirection2
        '
        Me.cboDirection2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirection2.FormattingEnabled = True
        Me.cboDirection2.Items.AddRange(New Object() {"Right", "Below"})
        Me.cboDirection2.Location = New System.Drawing.Point(460, 182)
        Me.cboDirection2.Name = "cboDirection2"
        Me.cboDirection2.Size = New System.Drawing.Size(90, 28)
        Me.cboDirection2.TabIndex = 16
        '
        'lblSearch3
        '
        Me.lblSearch3.AutoSize = True
        Me.lblSearch3.Location = New System.Drawing.Point(15, 220)
        Me.lblSearch3.Name = "lblSearch3"
        Me.lblSearch3.Size = New System.Drawing.Size(120, 20)
        Me.lblSearch3.TabIndex = 17
        Me.lblSearch3.Text = "Search field 3:"
        '
        'txtSearchWord3
        '
        Me.txtSearchWord3.Location = New System.Drawing.Point(190, 217)
        Me.txtSearchWord3.Name = "txtSearchWord3"
        Me.txtSearchWord3.Size = New System.Drawing.Size(190, 26)
        Me.txtSearchWord3.TabIndex = 18
        '
        'nudLength3
        '
        Me.nudLength3.Location = New System.Drawing.Point(390, 217)
        Me.nudLength3.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.nudLength3.Name = "nudLength3"
        Me.nudLength3.Size = New System.Drawing.Size(60, 26)
        Me.nudLength3.TabIndex = 19
        '
        'cboDirection3
        '
        Me.cboDirection3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDirection3.FormattingEnabled = True
        Me.cboDirection3.Items.AddRange(New Object() {"Right", "Below"})
        Me.cboDirection3.Location = New System.Drawing.Point(460, 217)
        Me.cboDirection3.Name = "cboDirection3"
        Me.cboDirection3.Size = New System.Drawing.Size(90, 28)
        Me.cboDirection3.TabIndex = 20
        '
        'lblSampleFile
        '
        Me.lblSampleFile.AutoSize = True
        Me.lblSampleFile.Location = New System.Drawing.Point(15, 258)
        Me.lblSampleFile.Name = "lblSampleFile"
        Me.lblSampleFile.Size = New System.Drawing.Size(95, 20)
        Me.lblSampleFile.TabIndex = 21
        Me.lblSampleFile.Text = "Sample PDF:"
        '
        'txtSampleFile
        '
        Me.txtSampleFile.Location = New System.Drawing.Point(190, 255)
        Me.txtSampleFile.Name = "txtSampleFile"
        Me.txtSampleFile.Size = New System.Drawing.Size(270, 26)
        Me.txtSampleFile.TabIndex = 22
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(470, 251)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(80, 34)
        Me.btnBrowse.TabIndex = 23
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'lblSample
        '
        Me.lblSample.AutoSize = True
        Me.lblSample.Location = New System.Drawing.Point(15, 298)
        Me.lblSample.Name = "lblSample"
        Me.lblSample.Size = New System.Drawing.Size(140, 20)
        Me.lblSample.TabIndex = 24
        Me.lblSample.Text = "Sample file name:"
        '
        'lblSampleName
        '
        Me.lblSampleName.AutoEllipsis = True
        Me.lblSampleName.Location = New System.Drawing.Point(190, 298)
        Me.lblSampleName.Name = "lblSampleName"
        Me.lblSampleName.Size = New System.Drawing.Size(360, 20)
        Me.lblSampleName.TabIndex = 25
        '
        'btnAutoRename
        '
        Me.btnAutoRename.Location = New System.Drawing.Point(15, 340)
        Me.btnAutoRename.Name = "btnAutoRename"
        Me.btnAutoRename.Size = New System.Drawing.Size(170, 34)
        Me.btnAutoRename.TabIndex = 26
        Me.btnAutoRename.Text = "Rename Files..."
        Me.btnAutoRename.UseVisualStyleBackColor = True
        '
        'btnAutoRename2
        '
        Me.btnAutoRename2.Location = New System.Drawing.Point(195, 340)
        Me.btnAutoRename2.Name = "btnAutoRename2"
        Me.btnAutoRename2.Size = New System.Drawing.Size(185, 34)
        Me.btnAutoRename2.TabIndex = 27
        Me.btnAutoRename2.Text = "Rename with Fields..."
        Me.btnAutoRename2.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(370, 395)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(87, 34)
        Me.btnOK.TabIndex = 28
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(463, 395)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(87, 34)
        Me.btnCancel.TabIndex = 29
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'AutoNameConfig
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(570, 445)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnAutoRename2)
        Me.Controls.Add(Me.btnAutoRename)
        Me.Controls.Add(Me.lblSampleName)
        Me.Controls.Add(Me.lblSample)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtSampleFile)
        Me.Controls.Add(Me.lblSampleFile)
        Me.Controls.Add(Me.cboDirection3)
        Me.Controls.Add(Me.nudLength3)
        Me.Controls.Add(Me.txtSearchWord3)
        Me.Controls.Add(Me.lblSearch3)
        Me.Controls.Add(Me.cboDirection2)
        Me.Controls.Add(Me.nudLength2)
        Me.Controls.Add(Me.txtSearchWord2)
        Me.Controls.Add(Me.lblSearch2)
        Me.Controls.Add(Me.cboDirection1)
        Me.Controls.Add(Me.nudLength1)
        Me.Controls.Add(Me.txtSearchWord1)
        Me.Controls.Add(Me.lblSearch1)
        Me.Controls.Add(Me.lblDirection)
        Me.Controls.Add(Me.lblLength)
        Me.Controls.Add(Me.lblSearchWord)
        Me.Controls.Add(Me.txtContentField)
        Me.Controls.Add(Me.lblContentField)
        Me.Controls.Add(Me.txtDefaultFileName)
        Me.Controls.Add(Me.lblDefaultFileName)
        Me.Controls.Add(Me.cboPrinter)
        Me.Controls.Add(Me.lblPrinter)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AutoNameConfig"
        Me.Text = "Auto Name Settings"
        CType(Me.nudLength1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLength2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudLength3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblPrinter As System.Windows.Forms.Label
    Friend WithEvents cboPrinter As System.Windows.Forms.ComboBox
    Friend WithEvents lblDefaultFileName As System.Windows.Forms.Label
    Friend WithEvents txtDefaultFileName As System.Windows.Forms.TextBox
    Friend WithEvents lblContentField As System.Windows.Forms.Label
    Friend WithEvents txtContentField As System.Windows.Forms.TextBox
    Friend WithEvents lblSearchWord As System.Windows.Forms.Label
    Friend WithEvents lblLength As System.Windows.Forms.Label
    Friend WithEvents lblDirection As System.Windows.Forms.Label
    Friend WithEvents lblSearch1 As System.Windows.Forms.Label
    Friend WithEvents txtSearchWord1 As System.Windows.Forms.TextBox
    Friend WithEvents nudLength1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboDirection1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSearch2 As System.Windows.Forms.Label
    Friend WithEvents txtSearchWord2 As System.Windows.Forms.TextBox
    Friend WithEvents nudLength2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboDirection2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSearch3 As System.Windows.Forms.Label
    Friend WithEvents txtSearchWord3 As System.Windows.Forms.TextBox
    Friend WithEvents nudLength3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboDirection3 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSampleFile As System.Windows.Forms.Label
    Friend WithEvents txtSampleFile As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents lblSample As System.Windows.Forms.Label
    Friend WithEvents lblSampleName As System.Windows.Forms.Label
    Friend WithEvents btnAutoRename As System.Windows.Forms.Button
    Friend WithEvents btnAutoRename2 As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
