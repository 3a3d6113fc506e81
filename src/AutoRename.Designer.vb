<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoRename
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
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnChangeSrcFolder = New System.Windows.Forms.Button()
        Me.lblSearchSample = New System.Windows.Forms.Label()
        Me.chkIncludeSearchField1 = New System.Windows.Forms.CheckBox()
        Me.lblContentSample = New System.Windows.Forms.Label()
        Me.lblAutoNameFolder = New System.Windows.Forms.Label()
        Me.lblFolderSrc = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.txtUserDefined = New System.Windows.Forms.TextBox()
        Me.chkIncludeContent = New System.Windows.Forms.CheckBox()
        Me.chkUserDefined = New System.Windows.Forms.CheckBox()
        Me.chkIncludeTitle = New System.Windows.Forms.CheckBox()
        Me.RenamePreview = New System.Windows.Forms.ListView()
        Me.OriginalName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.RenamedFile = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.txtPrefix = New System.Windows.Forms.TextBox()
        Me.lblPrefix = New System.Windows.Forms.Label()
        Me.lblSearchSample2 = New System.Windows.Forms.Label()
        Me.chkIncludeSearchField2 = New System.Windows.Forms.CheckBox()
        Me.lblSearchSample3 = New System.Windows.Forms.Label()
        Me.chkIncludeSearchField3 = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.Location = New System.Drawing.Point(42, 802)
        Me.btnHelp.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(100, 35)
        Me.btnHelp.TabIndex = 71
        Me.btnHelp.Text = "Help"
        Me.btnHelp.Visible = False
        '
        'btnChangeSrcFolder
        '
        Me.btnChangeSrcFolder.Enabled = False
        Me.btnChangeSrcFolder.Location = New System.Drawing.Point(655, 12)
        Me.btnChangeSrcFolder.Name = "btnChangeSrcFolder"
        Me.btnChangeSrcFolder.Size = New System.Drawing.Size(135, 31)
        Me.btnChangeSrcFolder.TabIndex = 59
        Me.btnChangeSrcFolder.Text = "Change Folder"
        Me.btnChangeSrcFolder.UseVisualStyleBackColor = True
        Me.btnChangeSrcFolder.Visible = False
        '
        'lblSearchSample
        '
        Me.lblSearchSample.Location = New System.Drawing.Point(247, 166)
        Me.lblSearchSample.Name = "lblSearchSample"
        Me.lblSearchSample.Size = New System.Drawing.Size(367, 24)
        Me.lblSearchSample.TabIndex = 67
        Me.lblSearchSample.Text = "Not defined"
        '
        'chkIncludeSearchField1
        '
        Me.chkIncludeSearchField1.AutoSize = True
        Me.chkIncludeSearchField1.Location = New System.Drawing.Point(42, 165)
        Me.chkIncludeSearchField1.Name = "chkIncludeSearchField1"
        Me.chkIncludeSearchField1.Size = New System.Drawing.Size(193, 24)
        Me.chkIncludeSearchField1.TabIndex = 66
        Me.chkIncludeSearchField1.Text = "Include Search Field 1"
        Me.chkIncludeSearchField1.UseVisualStyleBackColor = True
        '
        'lblContentSample
        '
        Me.lblContentSample.Location = New System.Drawing.Point(247, 127)
        Me.lblContentSample.Name = "lblContentSample"
        Me.lblContentSample.Size = New System.Drawing.Size(517, 24)
        Me.lblContentSample.TabIndex = 62
        Me.lblContentSample.Text = "Not defined"
        '
        'lblAutoNameFolder
        '
        Me.lblAutoNameFolder.Location = New System.Drawing.Point(247, 17)
        Me.lblAutoNameFolder.Name = "lblAutoNameFolder"
        Me.lblAutoNameFolder.Size = New System.Drawing.Size(403, 20)
        Me.lblAutoNameFolder.TabIndex = 60
        '
        'lblFolderSrc
        '
        Me.lblFolderSrc.AutoSize = True
        Me.lblFolderSrc.Location = New System.Drawing.Point(38, 17)
        Me.lblFolderSrc.Name = "lblFolderSrc"
        Me.lblFolderSrc.Size = New System.Drawing.Size(94, 20)
        Me.lblFolderSrc.TabIndex = 58
        Me.lblFolderSrc.Text = "PDF Folder:"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OK_Button.Location = New System.Drawing.Point(567, 802)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 35)
        Me.OK_Button.TabIndex = 56
        Me.OK_Button.Text = "Rename"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(690, 802)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(100, 35)
        Me.Cancel_Button.TabIndex = 57
        Me.Cancel_Button.Text = "Cancel"
        '
        'txtUserDefined
        '
        Me.txtUserDefined.Location = New System.Drawing.Point(251, 281)
        Me.txtUserDefined.Name = "txtUserDefined"
        Me.txtUserDefined.Size = New System.Drawing.Size(544, 26)
        Me.txtUserDefined.TabIndex = 55
        '
        'chkIncludeContent
        '
        Me.chkIncludeContent.AutoSize = True
        Me.chkIncludeContent.Location = New System.Drawing.Point(42, 126)
        Me.chkIncludeContent.Name = "chkIncludeContent"
        Me.chkIncludeContent.Size = New System.Drawing.Size(186, 24)
        Me.chkIncludeContent.TabIndex = 52
        Me.chkIncludeContent.Text = "Include Content Field"
        Me.chkIncludeContent.UseVisualStyleBackColor = True
        '
        'chkUserDefined
        '
        Me.chkUserDefined.AutoSize = True
        Me.chkUserDefined.Location = New System.Drawing.Point(42, 282)
        Me.chkUserDefined.Name = "chkUserDefined"
        Me.chkUserDefined.Size = New System.Drawing.Size(129, 24)
        Me.chkUserDefined.TabIndex = 49
        Me.chkUserDefined.Text = "User Defined"
        Me.chkUserDefined.UseVisualStyleBackColor = True
        '
        'chkIncludeTitle
        '
        Me.chkIncludeTitle.AutoSize = True
        Me.chkIncludeTitle.Location = New System.Drawing.Point(42, 87)
        Me.chkIncludeTitle.Name = "chkIncludeTitle"
        Me.chkIncludeTitle.Size = New System.Drawing.Size(219, 24)
        Me.chkIncludeTitle.TabIndex = 46
        Me.chkIncludeTitle.Text = "Include Original File Name"
        Me.chkIncludeTitle.UseVisualStyleBackColor = True
        '
        'RenamePreview
        '
        Me.RenamePreview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RenamePreview.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.OriginalName, Me.RenamedFile})
        Me.RenamePreview.HideSelection = False
        Me.RenamePreview.Location = New System.Drawing.Point(42, 331)
        Me.RenamePreview.Name = "RenamePreview"
        Me.RenamePreview.Size = New System.Drawing.Size(749, 449)
        Me.RenamePreview.TabIndex = 73
        Me.RenamePreview.UseCompatibleStateImageBehavior = False
        Me.RenamePreview.View = System.Windows.Forms.View.Details
        '
        'OriginalName
        '
        Me.OriginalName.Text = "Original File Name"
        Me.OriginalName.Width = 351
        '
        'RenamedFile
        '
        Me.RenamedFile.Text = "Renamed File Name"
        Me.RenamedFile.Width = 654
        '
        'txtPrefix
        '
        Me.txtPrefix.Location = New System.Drawing.Point(251, 49)
        Me.txtPrefix.Name = "txtPrefix"
        Me.txtPrefix.Size = New System.Drawing.Size(544, 26)
        Me.txtPrefix.TabIndex = 75
        '
        'lblPrefix
        '
        Me.lblPrefix.AutoSize = True
        Me.lblPrefix.Location = New System.Drawing.Point(38, 52)
        Me.lblPrefix.Name = "lblPrefix"
        Me.lblPrefix.Size = New System.Drawing.Size(196, 20)
        Me.lblPrefix.TabIndex = 74
        Me.lblPrefix.Text = "File Name Start (Optional):"
        '
        'lblSearchSample2
        '
        Me.lblSearchSample2.Location = New System.Drawing.Point(247, 205)
        Me.lblSearchSample2.Name = "lblSearchSample2"
        Me.lblSearchSample2.Size = New System.Drawing.Size(367, 24)
        Me.lblSearchSample2.TabIndex = 77
        Me.lblSearchSample2.Text = "Not defined"
        '
        'chkIncludeSearchField2
        '
        Me.chkIncludeSearchField2.AutoSize = True
        Me.chkIncludeSearchField2.Location = New System.Drawing.Point(42, 204)
        Me.chkIncludeSearchField2.Name = "chkIncludeSearchField2"
        Me.chkIncludeSearchField2.Size = New System.Drawing.Size(193, 24)
        Me.chkIncludeSearchField2.TabIndex = 76
        Me.chkIncludeSearchField2.Text = "Include Search Field 2"
        Me.chkIncludeSearchField2.UseVisualStyleBackColor = True
        '
        'lblSearchSample3
        '
        Me.lblSearchSample3.Location = New System.Drawing.Point(247, 244)
        Me.lblSearchSample3.Name = "lblSearchSample3"
        Me.lblSearchSample3.Size = New System.Drawing.Size(367, 24)
        Me.lblSearchSample3.TabIndex = 79
        Me.lblSearchSample3.Text = "Not defined"
        '
        'chkIncludeSearchField3
        '
        Me.chkIncludeSearchField3.AutoSize = True
        Me.chkIncludeSearchField3.Location = New System.Drawing.Point(42, 243)
        Me.chkIncludeSearchField3.Name = "chkIncludeSearchField3"
        Me.chkIncludeSearchField3.Size = New System.Drawing.Size(193, 24)
        Me.chkIncludeSearchField3.TabIndex = 78
        Me.chkIncludeSearchField3.Text = "Include Search Field 3"
        Me.chkIncludeSearchField3.UseVisualStyleBackColor = True
        '
        'AutoRename
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(803, 878)
        Me.Controls.Add(Me.lblSearchSample3)
        Me.Controls.Add(Me.chkIncludeSearchField3)
        Me.Controls.Add(Me.lblSearchSample2)
        Me.Controls.Add(Me.chkIncludeSearchField2)
        Me.Controls.Add(Me.txtPrefix)
        Me.Controls.Add(Me.lblPrefix)
        Me.Controls.Add(Me.RenamePreview)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnChangeSrcFolder)
        Me.Controls.Add(Me.lblSearchSample)
        Me.Controls.Add(Me.chkIncludeSearchField1)
        Me.Controls.Add(Me.lblContentSample)
        Me.Controls.Add(Me.lblAutoNameFolder)
        Me.Controls.Add(Me.lblFolderSrc)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.txtUserDefined)
        Me.Controls.Add(Me.chkIncludeContent)
        Me.Controls.Add(Me.chkUserDefined)
        Me.Controls.Add(Me.chkIncludeTitle)
        Me.Name = "AutoRename"
        Me.Text = "AutoRename"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnChangeSrcFolder As System.Windows.Forms.Button
    Friend WithEvents lblSearchSample As System.Windows.Forms.Label
    Friend WithEvents chkIncludeSearchField1 As System.Windows.Forms.CheckBox
    Friend WithEvents lblContentSample As System.Windows.Forms.Label
    Friend WithEvents lblAutoNameFolder As System.Windows.Forms.Label
    Friend WithEvents lblFolderSrc As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents txtUserDefined As System.Windows.Forms.TextBox
    Friend WithEvents chkIncludeContent As System.Windows.Forms.CheckBox
    Friend WithEvents chkUserDefined As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncludeTitle As System.Windows.Forms.CheckBox
    Friend WithEvents RenamePreview As System.Windows.Forms.ListView
    Friend WithEvents OriginalName As System.Windows.Forms.ColumnHeader
    Friend WithEvents RenamedFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtPrefix As System.Windows.Forms.TextBox
    Friend WithEvents lblPrefix As System.Windows.Forms.Label
    Friend WithEvents lblSearchSample2 As System.Windows.Forms.Label
    Friend WithEvents chkIncludeSearchField2 As System.Windows.Forms.CheckBox
    Friend WithEvents lblSearchSample3 As System.Windows.Forms.Label
    Friend WithEvents chkIncludeSearchField3 As System.Windows.Forms.CheckBox
End Class
