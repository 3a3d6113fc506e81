<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConvertFolder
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
        Me.lblSource = New System.Windows.Forms.Label()
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.btnBrowseSource = New System.Windows.Forms.Button()
        Me.lblOutput = New System.Windows.Forms.Label()
        Me.txtOutput = New System.Windows.Forms.TextBox()
        Me.btnBrowseOutput = New System.Windows.Forms.Button()
        Me.lblFormat = New System.Windows.Forms.Label()
        Me.cboFormat = New System.Windows.Forms.ComboBox()
        Me.lblSaveType = New System.Windows.Forms.Label()
        Me.cboSaveType = New System.Windows.Forms.ComboBox()
        Me.chkSubfolders = New System.Windows.Forms.CheckBox()
        Me.lblDone = New System.Windows.Forms.Label()
        Me.txtDone = New System.Windows.Forms.TextBox()
        Me.btnBrowseDone = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.btnSaveService = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblSource
        '
        Me.lblSource.AutoSize = True
        Me.lblSource.Location = New System.Drawing.Point(12, 18)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(140, 20)
        Me.lblSource.TabIndex = 0
        Me.lblSource.Text = "Source folder:"
        '
        'txtSource
        '
        Me.txtSource.Location = New System.Drawing.Point(160, 15)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.Size = New System.Drawing.Size(360, 26)
        Me.txtSource.TabIndex = 1
        '
        'btnBrowseSource
        '
        Me.btnBrowseSource.Location = New System.Drawing.Point(530, 12)
        Me.btnBrowseSource.Name = "btnBrowseSource"
        Me.btnBrowseSource.Size = New System.Drawing.Size(90, 32)
        Me.btnBrowseSource.TabIndex = 2
        Me.btnBrowseSource.Text = "Browse..."
        Me.btnBrowseSource.UseVisualStyleBackColor = True
        '
        'lblOutput
        '
        Me.lblOutput.AutoSize = True
        Me.lblOutput.Location = New System.Drawing.Point(12, 58)
        Me.lblOutput.Name = "lblOutput"
        Me.lblOutput.Size = New System.Drawing.Size(140, 20)
        Me.lblOutput.TabIndex = 3
        Me.lblOutput.Text = "Output folder:"
        '
        'txtOutput
        '
        Me.txtOutput.Location = New System.Drawing.Point(160, 55)
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.Size = New System.Drawing.Size(360, 26)
        Me.txtOutput.TabIndex = 4
        '
        'btnBrowseOutput
        '
        Me.btnBrowseOutput.Location = New System.Drawing.Point(530, 52)
        Me.btnBrowseOutput.Name = "btnBrowseOutput"
        Me.btnBrowseOutput.Size = New System.Drawing.Size(90, 32)
        Me.btnBrowseOutput.TabIndex = 5
        Me.btnBrowseOutput.Text = "Browse..."
        Me.btnBrowseOutput.UseVisualStyleBackColor = True
        '
        'lblFormat
        '
        Me.lblFormat.AutoSize = True
        Me.lblFormat.Location = New System.Drawing.Point(12, 98)
        Me.lblFormat.Name = "lblFormat"
        Me.lblFormat.Size = New System.Drawing.Size(140, 20)
        Me.lblFormat.TabIndex = 6
        Me.lblFormat.Text = "Convert to:"
        '
        'cboFormat
        '
        Me.cboFormat.Location = New System.Drawing.Point(160, 95)
        Me.cboFormat.Name = "cboFormat"
        Me.cboFormat.Size = New System.Drawing.Size(180, 28)
        Me.cboFormat.TabIndex = 7
        Me.cboFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFormat.FormattingEnabled = True
        '
        'lblSaveType
        '
        Me.lblSaveType.AutoSize = True
        Me.lblSaveType.Location = New System.Drawing.Point(12, 138)
        Me.lblSaveType.Name = "lblSaveType"
        Me.lblSaveType.Size = New System.Drawing.Size(140, 20)
        Me.lblSaveType.TabIndex = 8
        Me.lblSaveType.Text = "Save as:"
        '
        'cboSaveType
        '
        Me.cboSaveType.Location = New System.Drawing.Point(160, 135)
        Me.cboSaveType.Name = "cboSaveType"
        Me.cboSaveType.Size = New System.Drawing.Size(180, 28)
        Me.cboSaveType.TabIndex = 9
        Me.cboSaveType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSaveType.FormattingEnabled = True
        '
        'chkSubfolders
        '
        Me.chkSubfolders.AutoSize = True
        Me.chkSubfolders.Location = New System.Drawing.Point(360, 137)
        Me.chkSubfolders.Name = "chkSubfolders"
        Me.chkSubfolders.Size = New System.Drawing.Size(200, 24)
        Me.chkSubfolders.TabIndex = 10
        Me.chkSubfolders.Text = "Include subfolders"
        Me.chkSubfolders.UseVisualStyleBackColor = True
        '
        'lblDone
        '
        Me.lblDone.AutoSize = True
        Me.lblDone.Location = New System.Drawing.Point(12, 138)
        Me.lblDone.Name = "lblDone"
        Me.lblDone.Size = New System.Drawing.Size(140, 20)
        Me.lblDone.TabIndex = 11
        Me.lblDone.Text = "Completed folder:"
        '
        'txtDone
        '
        Me.txtDone.Location = New System.Drawing.Point(160, 135)
        Me.txtDone.Name = "txtDone"
        Me.txtDone.Size = New System.Drawing.Size(360, 26)
        Me.txtDone.TabIndex = 12
        '
        'btnBrowseDone
        '
        Me.btnBrowseDone.Location = New System.Drawing.Point(530, 132)
        Me.btnBrowseDone.Name = "btnBrowseDone"
        Me.btnBrowseDone.Size = New System.Drawing.Size(90, 32)
        Me.btnBrowseDone.TabIndex = 13
        Me.btnBrowseDone.Text = "Browse..."
        Me.btnBrowseDone.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 180)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(608, 20)
        Me.lblStatus.TabIndex = 14
        Me.lblStatus.Text = ""
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(160, 215)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(110, 38)
        Me.btnStart.TabIndex = 15
        Me.btnStart.Text = "Convert"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnStop
        '
        Me.btnStop.Location = New System.Drawing.Point(280, 215)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(87, 38)
        Me.btnStop.TabIndex = 16
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnSaveService
        '
        Me.btnSaveService.Location = New System.Drawing.Point(377, 215)
        Me.btnSaveService.Name = "btnSaveService"
        Me.btnSaveService.Size = New System.Drawing.Size(143, 38)
        Me.btnSaveService.TabIndex = 17
        Me.btnSaveService.Text = "Save as Service..."
        Me.btnSaveService.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(530, 215)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(90, 38)
        Me.btnClose.TabIndex = 18
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmConvertFolder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(634, 268)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSaveService)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnBrowseDone)
        Me.Controls.Add(Me.txtDone)
        Me.Controls.Add(Me.lblDone)
        Me.Controls.Add(Me.chkSubfolders)
        Me.Controls.Add(Me.cboSaveType)
        Me.Controls.Add(Me.lblSaveType)
        Me.Controls.Add(Me.cboFormat)
        Me.Controls.Add(Me.lblFormat)
        Me.Controls.Add(Me.btnBrowseOutput)
        Me.Controls.Add(Me.txtOutput)
        Me.Controls.Add(Me.lblOutput)
        Me.Controls.Add(Me.btnBrowseSource)
        Me.Controls.Add(Me.txtSource)
        Me.Controls.Add(Me.lblSource)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConvertFolder"
        Me.Text = "Convert Folder"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseSource As System.Windows.Forms.Button
    Friend WithEvents lblOutput As System.Windows.Forms.Label
    Friend WithEvents txtOutput As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseOutput As System.Windows.Forms.Button
    Friend WithEvents lblFormat As System.Windows.Forms.Label
    Friend WithEvents cboFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblSaveType As System.Windows.Forms.Label
    Friend WithEvents cboSaveType As System.Windows.Forms.ComboBox
    Friend WithEvents chkSubfolders As System.Windows.Forms.CheckBox
    Friend WithEvents lblDone As System.Windows.Forms.Label
    Friend WithEvents txtDone As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseDone As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnSaveService As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
