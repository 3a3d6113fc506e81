<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AutoRename2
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.btnChangeSrcFolder = New System.Windows.Forms.Button
        Me.lblAutoNameFolder = New System.Windows.Forms.Label
        Me.lblFolderSrc = New System.Windows.Forms.Label
        Me.RenamePreview = New System.Windows.Forms.ListView
        Me.OriginalName = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.RenamedFile = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.txtUserDefined = New System.Windows.Forms.TextBox
        Me.chkUserDefined = New System.Windows.Forms.CheckBox
        Me.cboIncludeOption1 = New System.Windows.Forms.ComboBox
        Me.cboIncludeOption2 = New System.Windows.Forms.ComboBox
        Me.cboIncludeOption3 = New System.Windows.Forms.ComboBox
        Me.cboIncludeOption4 = New System.Windows.Forms.ComboBox
        Me.cboIncludeOption5 = New System.Windows.Forms.ComboBox
        Me.btnAddField1 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnAddField2 = New System.Windows.Forms.Button
        Me.btnAddField3 = New System.Windows.Forms.Button
        Me.btnAddField4 = New System.Windows.Forms.Button
        Me.btnRemove2 = New System.Windows.Forms.Button
        Me.btnRemove3 = New System.Windows.Forms.Button
        Me.btnRemove4 = New System.Windows.Forms.Button
        Me.btnRemove5 = New System.Windows.Forms.Button
        Me.lblSample2 = New System.Windows.Forms.Label
        Me.lblSample1 = New System.Windows.Forms.Label
        Me.lblSample3 = New System.Windows.Forms.Label
        Me.lblSample4 = New System.Windows.Forms.Label
        Me.lblSample5 = New System.Windows.Forms.Label
        Me.cboSeparator1 = New System.Windows.Forms.ComboBox
        Me.lblSeparator = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnClearUserDefined = New System.Windows.Forms.Button
        Me.cboSeparator2 = New System.Windows.Forms.ComboBox
        Me.cboSeparator3 = New System.Windows.Forms.ComboBox
        Me.cboSeparator4 = New System.Windows.Forms.ComboBox
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(431, 564)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Rename"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'btnChangeSrcFolder
        '
        Me.btnChangeSrcFolder.Enabled = False
        Me.btnChangeSrcFolder.Location = New System.Drawing.Point(484, 14)
        Me.btnChangeSrcFolder.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnChangeSrcFolder.Name = "btnChangeSrcFolder"
        Me.btnChangeSrcFolder.Size = New System.Drawing.Size(90, 19)
        Me.btnChangeSrcFolder.TabIndex = 77
        Me.btnChangeSrcFolder.Text = "Change Folder"
        Me.btnChangeSrcFolder.UseVisualStyleBackColor = True
        Me.btnChangeSrcFolder.Visible = False
        '
        'lblAutoNameFolder
        '
        Me.lblAutoNameFolder.Location = New System.Drawing.Point(113, 17)
        Me.lblAutoNameFolder.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblAutoNameFolder.Name = "lblAutoNameFolder"
        Me.lblAutoNameFolder.Size = New System.Drawing.Size(343, 13)
        Me.lblAutoNameFolder.TabIndex = 78
        '
        'lblFolderSrc
        '
        Me.lblFolderSrc.AutoSize = True
        Me.lblFolderSrc.Location = New System.Drawing.Point(21, 17)
        Me.lblFolderSrc.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFolderSrc.Name = "lblFolderSrc"
        Me.lblFolderSrc.Size = New System.Drawing.Size(63, 13)
        Me.lblFolderSrc.TabIndex = 76
        Me.lblFolderSrc.Text = "PDF Folder:"
        '
        'RenamePreview
        '
        Me.RenamePreview.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RenamePreview.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.OriginalName, Me.RenamedFile})
        Me.RenamePreview.HideSelection = False
        Me.RenamePreview.Location = New System.Drawing.Point(23, 283)
        Me.RenamePreview.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.RenamePreview.Name = "RenamePreview"
        Me.RenamePreview.Size = New System.Drawing.Size(552, 266)
        Me.RenamePreview.TabIndex = 83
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
        'txtUserDefined
        '
        Me.txtUserDefined.Enabled = False
        Me.txtUserDefined.Location = New System.Drawing.Point(113, 242)
        Me.txtUserDefined.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.txtUserDefined.Name = "txtUserDefined"
        Me.txtUserDefined.Size = New System.Drawing.Size(391, 20)
        Me.txtUserDefined.TabIndex = 82
        '
        'chkUserDefined
        '
        Me.chkUserDefined.AutoSize = True
        Me.chkUserDefined.Location = New System.Drawing.Point(23, 243)
        Me.chkUserDefined.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.chkUserDefined.Name = "chkUserDefined"
        Me.chkUserDefined.Size = New System.Drawing.Size(88, 17)
        Me.chkUserDefined.TabIndex = 81
        Me.chkUserDefined.Text = "User Defined"
        Me.chkUserDefined.UseVisualStyleBackColor = True
        '
        'cboIncludeOption1
        '
        Me.cboIncludeOption1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIncludeOption1.FormattingEnabled = True
        Me.cboIncludeOption1.ItemHeight = 13
        Me.cboIncludeOption1.Location = New System.Drawing.Point(23, 75)
        Me.cboIncludeOption1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cboIncludeOption1.MaxDropDownItems = 10
        Me.cboIncludeOption1.Name = "cboIncludeOption1"
        Me.cboIncludeOption1.Size = New System.Drawing.Size(235, 21)
        Me.cboIncludeOption1.TabIndex = 84
        Me.cboIncludeOption1.Visible = False
        '
        'cboIncludeOption2
        '
        Me.cboIncludeOption2.FormattingEnabled = True
        Me.cboIncludeOption2.Location = New System.Drawing.Point(23, 107)
        Me.cboIncludeOption2.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cboIncludeOption2.MaxDropDownItems = 10
        Me.cboIncludeOption2.Name = "cboIncludeOption2"
        Me.cboIncludeOption2.Size = New System.Drawing.Size(235, 21)
        Me.cboIncludeOption2.TabIndex = 87
        Me.cboIncludeOption2.Visible = False
        '
        'cboIncludeOption3
        '
        Me.cboIncludeOption3.FormattingEnabled = True
        Me.cboIncludeOption3.Location = New System.Drawing.Point(23, 142)
        Me.cboIncludeOption3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cboIncludeOption3.MaxDropDownItems = 10
        Me.cboIncludeOption3.Name = "cboIncludeOption3"
        Me.cboIncludeOption3.Size = New System.Drawing.Size(235, 21)
        Me.cboIncludeOption3.TabIndex = 90
        Me.cboIncludeOption3.Visible = False
        '
        'cboIncludeOption4
        '
        Me.cboIncludeOption4.FormattingEnabled = True
        Me.cboIncludeOption4.Location = New System.Drawing.Point(23, 175)
        Me.cboIncludeOption4.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cboIncludeOption4.MaxDropDownItems = 10
        Me.cboIncludeOption4.Name = "cboIncludeOption4"
        Me.cboIncludeOption4.Size = New System.Drawing.Size(235, 21)
        Me.cboIncludeOption4.TabIndex = 93
        Me.cboIncludeOption4.Visible = False
        '
        'cboIncludeOption5
        '
        Me.cboIncludeOption5.FormattingEnabled = True
        Me.cboIncludeOption5.Location = New System.Drawing.Point(23, 207)
        Me.cboIncludeOption5.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cboIncludeOption5.MaxDropDownItems = 10
        Me.cboIncludeOption5.Name = "cboIncludeOption5"
        Me.cboIncludeOption5.Size = New System.Drawing.Size(235, 21)
        Me.cboIncludeOption5.TabIndex = 96
        Me.cboIncludeOption5.Visible = False
        '
        'btnAddField1
        '
        Me.btnAddField1.Location = New System.Drawing.Point(439, 74)
        Me.btnAddField1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnAddField1.Name = "btnAddField1"
        Me.btnAddField1.Size = New System.Drawing.Size(65, 22)
        Me.btnAddField1.TabIndex = 99
        Me.btnAddField1.Text = "Add"
        Me.btnAddField1.UseVisualStyleBackColor = True
        Me.btnAddField1.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 54)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(121, 13)
        Me.Label1.TabIndex = 100
        Me.Label1.Text = "Include in Renamed File"
        '
        'btnAddField2
        '
        Me.btnAddField2.Location = New System.Drawing.Point(439, 107)
        Me.btnAddField2.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnAddField2.Name = "btnAddField2"
        Me.btnAddField2.Size = New System.Drawing.Size(65, 21)
        Me.btnAddField2.TabIndex = 101
        Me.btnAddField2.Text = "Add"
        Me.btnAddField2.UseVisualStyleBackColor = True
        Me.btnAddField2.Visible = False
        '
        'btnAddField3
        '
        Me.btnAddField3.Location = New System.Drawing.Point(439, 141)
        Me.btnAddField3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnAddField3.Name = "btnAddField3"
        Me.btnAddField3.Size = New System.Drawing.Size(65, 22)
        Me.btnAddField3.TabIndex = 102
        Me.btnAddField3.Text = "Add"
        Me.btnAddField3.UseVisualStyleBackColor = True
        Me.btnAddField3.Visible = False
        '
        'btnAddField4
        '
        Me.btnAddField4.Location = New System.Drawing.Point(439, 175)
        Me.btnAddField4.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnAddField4.Name = "btnAddField4"
        Me.btnAddField4.Size = New System.Drawing.Size(65, 21)
        Me.btnAddField4.TabIndex = 103
        Me.btnAddField4.Text = "Add"
        Me.btnAddField4.UseVisualStyleBackColor = True
        Me.btnAddField4.Visible = False
        '
        'btnRemove2
        '
        Me.btnRemove2.Location = New System.Drawing.Point(507, 107)
        Me.btnRemove2.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnRemove2.Name = "btnRemove2"
        Me.btnRemove2.Size = New System.Drawing.Size(65, 21)
        Me.btnRemove2.TabIndex = 104
        Me.btnRemove2.Text = "Remove"
        Me.btnRemove2.UseVisualStyleBackColor = True
        Me.btnRemove2.Visible = False
        '
        'btnRemove3
        '
        Me.btnRemove3.Location = New System.Drawing.Point(507, 141)
        Me.btnRemove3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnRemove3.Name = "btnRemove3"
        Me.btnRemove3.Size = New System.Drawing.Size(65, 22)
        Me.btnRemove3.TabIndex = 105
        Me.btnRemove3.Text = "Remove"
        Me.btnRemove3.UseVisualStyleBackColor = True
        Me.btnRemove3.Visible = False
        '
        'btnRemove4
        '
        Me.btnRemove4.Location = New System.Drawing.Point(507, 175)
        Me.btnRemove4.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnRemove4.Name = "btnRemove4"
        Me.btnRemove4.Size = New System.Drawing.Size(65, 21)
        Me.btnRemove4.TabIndex = 106
        Me.btnRemove4.Text = "Remove"
        Me.btnRemove4.UseVisualStyleBackColor = True
        Me.btnRemove4.Visible = False
        '
        'btnRemove5
        '
        Me.btnRemove5.Location = New System.Drawing.Point(439, 207)
        Me.btnRemove5.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnRemove5.Name = "btnRemove5"
        Me.btnRemove5.Size = New System.Drawing.Size(65, 21)
        Me.btnRemove5.TabIndex = 107
        Me.btnRemove5.Text = "Remove"
        Me.btnRemove5.UseVisualStyleBackColor = True
        Me.btnRemove5.Visible = False
        '
        'lblSample2
        '
        Me.lblSample2.AutoSize = True
        Me.lblSample2.Location = New System.Drawing.Point(261, 110)
        Me.lblSample2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSample2.Name = "lblSample2"
        Me.lblSample2.Size = New System.Drawing.Size(39, 13)
        Me.lblSample2.TabIndex = 108
        Me.lblSample2.Text = "Label2"
        Me.lblSample2.Visible = False
        '
        'lblSample1
        '
        Me.lblSample1.AutoSize = True
        Me.lblSample1.Location = New System.Drawing.Point(261, 77)
        Me.lblSample1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSample1.Name = "lblSample1"
        Me.lblSample1.Size = New System.Drawing.Size(39, 13)
        Me.lblSample1.TabIndex = 109
        Me.lblSample1.Text = "Label1"
        Me.lblSample1.Visible = False
        '
        'lblSample3
        '
        Me.lblSample3.AutoSize = True
        Me.lblSample3.Location = New System.Drawing.Point(261, 144)
        Me.lblSample3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSample3.Name = "lblSample3"
        Me.lblSample3.Size = New System.Drawing.Size(39, 13)
        Me.lblSample3.TabIndex = 110
        Me.lblSample3.Text = "Label3"
        Me.lblSample3.Visible = False
        '
        'lblSample4
        '
        Me.lblSample4.AutoSize = True
        Me.lblSample4.Location = New System.Drawing.Point(261, 178)
        Me.lblSample4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSample4.Name = "lblSample4"
        Me.lblSample4.Size = New System.Drawing.Size(39, 13)
        Me.lblSample4.TabIndex = 111
        Me.lblSample4.Text = "Label4"
        Me.lblSample4.Visible = False
        '
        'lblSample5
        '
        Me.lblSample5.AutoSize = True
        Me.lblSample5.Location = New System.Drawing.Point(261, 210)
        Me.lblSample5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSample5.Name = "lblSample5"
        Me.lblSample5.Size = New System.Drawing.Size(39, 13)
        Me.lblSample5.TabIndex = 112
        Me.lblSample5.Text = "Label5"
        Me.lblSample5.Visible = False
        '
        'cboSeparator1
        '
        Me.cboSeparator1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSeparator1.FormattingEnabled = True
        Me.cboSeparator1.Items.AddRange(New Object() {"none", "space", "-", "+", "_", "#", "*", "^", "!", "~"})
        Me.cboSeparator1.Location = New System.Drawing.Point(380, 74)
        Me.cboSeparator1.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cboSeparator1.MaxDropDownItems = 16
        Me.cboSeparator1.Name = "cboSeparator1"
        Me.cboSeparator1.Size = New System.Drawing.Size(55, 21)
        Me.cboSeparator1.TabIndex = 113
        Me.cboSeparator1.Visible = False
        '
        'lblSeparator
        '
        Me.lblSeparator.AutoSize = True
        Me.lblSeparator.Location = New System.Drawing.Point(381, 53)
        Me.lblSeparator.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.Size = New System.Drawing.Size(53, 13)
        Me.lblSeparator.TabIndex = 114
        Me.lblSeparator.Text = "Separator"
        Me.lblSeparator.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(261, 54)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 13)
        Me.Label2.TabIndex = 115
        Me.Label2.Text = "Sample Text"
        '
        'btnClearUserDefined
        '
        Me.btnClearUserDefined.Location = New System.Drawing.Point(507, 242)
        Me.btnClearUserDefined.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.btnClearUserDefined.Name = "btnClearUserDefined"
        Me.btnClearUserDefined.Size = New System.Drawing.Size(65, 20)
        Me.btnClearUserDefined.TabIndex = 116
        Me.btnClearUserDefined.Text = "Reset"
        Me.btnClearUserDefined.UseVisualStyleBackColor = True
        '
        'cboSeparator2
        '
        Me.cboSeparator2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSeparator2.FormattingEnabled = True
        Me.cboSeparator2.Items.AddRange(New Object() {"none", "space", "-", "+", "_", "#", "*", "^", "!", "~"})
        Me.cboSeparator2.Location = New System.Drawing.Point(380, 107)
        Me.cboSeparator2.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cboSeparator2.MaxDropDownItems = 16
        Me.cboSeparator2.Name = "cboSeparator2"
        Me.cboSeparator2.Size = New System.Drawing.Size(55, 21)
        Me.cboSeparator2.TabIndex = 117
        Me.cboSeparator2.Visible = False
        '
        'cboSeparator3
        '
        Me.cboSeparator3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSeparator3.FormattingEnabled = True
        Me.cboSeparator3.Items.AddRange(New Object() {"none", "space", "-", "+", "_", "#", "*", "^", "!", "~"})
        Me.cboSeparator3.Location = New System.Drawing.Point(380, 142)
        Me.cboSeparator3.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cboSeparator3.MaxDropDownItems = 16
        Me.cboSeparator3.Name = "cboSeparator3"
        Me.cboSeparator3.Size = New System.Drawing.Size(55, 21)
        Me.cboSeparator3.TabIndex = 118
        Me.cboSeparator3.Visible = False
        '
        'cboSeparator4
        '
        Me.cboSeparator4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSeparator4.FormattingEnabled = True
        Me.cboSeparator4.Items.AddRange(New Object() {"none", "space", "-", "+", "_", "#", "*", "^", "!", "~"})
        Me.cboSeparator4.Location = New System.Drawing.Point(380, 175)
        Me.cboSeparator4.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.cboSeparator4.MaxDropDownItems = 16
        Me.cboSeparator4.Name = "cboSeparator4"
        Me.cboSeparator4.Size = New System.Drawing.Size(55, 21)
        Me.cboSeparator4.TabIndex = 119
        Me.cboSeparator4.Visible = False
        '
        'AutoRename2
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(589, 605)
        Me.Controls.Add(Me.cboSeparator4)
        Me.Controls.Add(Me.cboSeparator3)
        Me.Controls.Add(Me.cboSeparator2)
        Me.Controls.Add(Me.btnClearUserDefined)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.cboSeparator1)
        Me.Controls.Add(Me.lblSample5)
        Me.Controls.Add(Me.lblSample4)
        Me.Controls.Add(Me.lblSample3)
        Me.Controls.Add(Me.lblSample1)
        Me.Controls.Add(Me.lblSample2)
        Me.Controls.Add(Me.btnRemove5)
        Me.Controls.Add(Me.btnRemove4)
        Me.Controls.Add(Me.btnRemove3)
        Me.Controls.Add(Me.btnRemove2)
        Me.Controls.Add(Me.btnAddField4)
        Me.Controls.Add(Me.btnAddField3)
        Me.Controls.Add(Me.btnAddField2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnAddField1)
        Me.Controls.Add(Me.cboIncludeOption5)
        Me.Controls.Add(Me.cboIncludeOption4)
        Me.Controls.Add(Me.cboIncludeOption3)
        Me.Controls.Add(Me.cboIncludeOption2)
        Me.Controls.Add(Me.cboIncludeOption1)
        Me.Controls.Add(Me.RenamePreview)
        Me.Controls.Add(Me.txtUserDefined)
        Me.Controls.Add(Me.chkUserDefined)
        Me.Controls.Add(Me.btnChangeSrcFolder)
        Me.Controls.Add(Me.lblAutoNameFolder)
        Me.Controls.Add(Me.lblFolderSrc)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AutoRename2"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Auto-Rename"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents btnChangeSrcFolder As System.Windows.Forms.Button
    Friend WithEvents lblAutoNameFolder As System.Windows.Forms.Label
    Friend WithEvents lblFolderSrc As System.Windows.Forms.Label
    Friend WithEvents RenamePreview As System.Windows.Forms.ListView
    Friend WithEvents OriginalName As System.Windows.Forms.ColumnHeader
    Friend WithEvents RenamedFile As System.Windows.Forms.ColumnHeader
    Friend WithEvents txtUserDefined As System.Windows.Forms.TextBox
    Friend WithEvents chkUserDefined As System.Windows.Forms.CheckBox
    Friend WithEvents cboIncludeOption1 As System.Windows.Forms.ComboBox
    Friend WithEvents cboIncludeOption2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboIncludeOption3 As System.Windows.Forms.ComboBox
    Friend WithEvents cboIncludeOption4 As System.Windows.Forms.ComboBox
    Friend WithEvents cboIncludeOption5 As System.Windows.Forms.ComboBox
    Friend WithEvents btnAddField1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnAddField2 As System.Windows.Forms.Button
    Friend WithEvents btnAddField3 As System.Windows.Forms.Button
    Friend WithEvents btnAddField4 As System.Windows.Forms.Button
    Friend WithEvents btnRemove2 As System.Windows.Forms.Button
    Friend WithEvents btnRemove3 As System.Windows.Forms.Button
    Friend WithEvents btnRemove4 As System.Windows.Forms.Button
    Friend WithEvents btnRemove5 As System.Windows.Forms.Button
    Friend WithEvents lblSample2 As System.Windows.Forms.Label
    Friend WithEvents lblSample1 As System.Windows.Forms.Label
    Friend WithEvents lblSample3 As System.Windows.Forms.Label
    Friend WithEvents lblSample4 As System.Windows.Forms.Label
    Friend WithEvents lblSample5 As System.Windows.Forms.Label
    Friend WithEvents cboSeparator1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSeparator As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnClearUserDefined As System.Windows.Forms.Button
    Friend WithEvents cboSeparator2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboSeparator3 As System.Windows.Forms.ComboBox
    Friend WithEvents cboSeparator4 As System.Windows.Forms.ComboBox

End Class
