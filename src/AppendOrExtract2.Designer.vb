<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AppendOrExtract2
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.rdoPrepend = New System.Windows.Forms.RadioButton()
        Me.rdoAppend = New System.Windows.Forms.RadioButton()
        Me.rdoExtract = New System.Windows.Forms.RadioButton()
        Me.txtExtractEnd = New System.Windows.Forms.TextBox()
        Me.txtExtractStart = New System.Windows.Forms.TextBox()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.gbPDF = New System.Windows.Forms.GroupBox()
        Me.rdoMakeSearchable = New System.Windows.Forms.RadioButton()
        Me.rdoExtractText = New System.Windows.Forms.RadioButton()
        Me.lblNumDeletePages = New System.Windows.Forms.Label()
        Me.lblNumExtractPages = New System.Windows.Forms.Label()
        Me.rdoDelete = New System.Windows.Forms.RadioButton()
        Me.txtDeleteEnd = New System.Windows.Forms.TextBox()
        Me.txtDeleteStart = New System.Windows.Forms.TextBox()
        Me.lblTo2 = New System.Windows.Forms.Label()
        Me.cboExtractText = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.gbPDF.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(223, 289)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(219, 45)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(4, 5)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 35)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Continue"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(114, 5)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(100, 35)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'rdoPrepend
        '
        Me.rdoPrepend.AutoSize = True
        Me.rdoPrepend.Location = New System.Drawing.Point(27, 23)
        Me.rdoPrepend.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rdoPrepend.Name = "rdoPrepend"
        Me.rdoPrepend.Size = New System.Drawing.Size(207, 24)
        Me.rdoPrepend.TabIndex = 1
        Me.rdoPrepend.TabStop = True
        Me.rdoPrepend.Text = "Prepend to Existing PDF"
        Me.rdoPrepend.UseVisualStyleBackColor = True
        '
        'rdoAppend
        '
        Me.rdoAppend.AutoSize = True
        Me.rdoAppend.Checked = True
        Me.rdoAppend.Location = New System.Drawing.Point(27, 58)
        Me.rdoAppend.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rdoAppend.Name = "rdoAppend"
        Me.rdoAppend.Size = New System.Drawing.Size(203, 24)
        Me.rdoAppend.TabIndex = 2
        Me.rdoAppend.TabStop = True
        Me.rdoAppend.Text = "Append to Existing PDF"
        Me.rdoAppend.UseVisualStyleBackColor = True
        '
        'rdoExtract
        '
        Me.rdoExtract.AutoSize = True
        Me.rdoExtract.Location = New System.Drawing.Point(27, 94)
        Me.rdoExtract.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rdoExtract.Name = "rdoExtract"
        Me.rdoExtract.Size = New System.Drawing.Size(133, 24)
        Me.rdoExtract.TabIndex = 3
        Me.rdoExtract.TabStop = True
        Me.rdoExtract.Text = "Extract Pages"
        Me.rdoExtract.UseVisualStyleBackColor = True
        '
        'txtExtractEnd
        '
        Me.txtExtractEnd.Location = New System.Drawing.Point(255, 93)
        Me.txtExtractEnd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtExtractEnd.Name = "txtExtractEnd"
        Me.txtExtractEnd.Size = New System.Drawing.Size(44, 26)
        Me.txtExtractEnd.TabIndex = 8
        Me.txtExtractEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtExtractStart
        '
        Me.txtExtractStart.Location = New System.Drawing.Point(165, 93)
        Me.txtExtractStart.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtExtractStart.Name = "txtExtractStart"
        Me.txtExtractStart.Size = New System.Drawing.Size(44, 26)
        Me.txtExtractStart.TabIndex = 7
        Me.txtExtractStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.Location = New System.Drawing.Point(217, 96)
        Me.lblTo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(23, 20)
        Me.lblTo.TabIndex = 6
        Me.lblTo.Text = "to"
        '
        'gbPDF
        '
        Me.gbPDF.Controls.Add(Me.cboExtractText)
        Me.gbPDF.Controls.Add(Me.rdoMakeSearchable)
        Me.gbPDF.Controls.Add(Me.rdoExtractText)
        Me.gbPDF.Controls.Add(Me.lblNumDeletePages)
        Me.gbPDF.Controls.Add(Me.lblNumExtractPages)
        Me.gbPDF.Controls.Add(Me.txtExtractEnd)
        Me.gbPDF.Controls.Add(Me.rdoExtract)
        Me.gbPDF.Controls.Add(Me.lblTo)
        Me.gbPDF.Controls.Add(Me.txtExtractStart)
        Me.gbPDF.Controls.Add(Me.rdoDelete)
        Me.gbPDF.Controls.Add(Me.rdoAppend)
        Me.gbPDF.Controls.Add(Me.rdoPrepend)
        Me.gbPDF.Controls.Add(Me.txtDeleteEnd)
        Me.gbPDF.Controls.Add(Me.txtDeleteStart)
        Me.gbPDF.Controls.Add(Me.lblTo2)
        Me.gbPDF.Location = New System.Drawing.Point(18, 17)
        Me.gbPDF.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbPDF.Name = "gbPDF"
        Me.gbPDF.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.gbPDF.Size = New System.Drawing.Size(417, 262)
        Me.gbPDF.TabIndex = 9
        Me.gbPDF.TabStop = False
        '
        'rdoMakeSearchable
        '
        Me.rdoMakeSearchable.AutoSize = True
        Me.rdoMakeSearchable.Location = New System.Drawing.Point(27, 197)
        Me.rdoMakeSearchable.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rdoMakeSearchable.Name = "rdoMakeSearchable"
        Me.rdoMakeSearchable.Size = New System.Drawing.Size(158, 24)
        Me.rdoMakeSearchable.TabIndex = 16
        Me.rdoMakeSearchable.TabStop = True
        Me.rdoMakeSearchable.Text = "Make Searchable"
        Me.rdoMakeSearchable.UseVisualStyleBackColor = True
        '
        'rdoExtractText
        '
        Me.rdoExtractText.AutoSize = True
        Me.rdoExtractText.Location = New System.Drawing.Point(27, 163)
        Me.rdoExtractText.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rdoExtractText.Name = "rdoExtractText"
        Me.rdoExtractText.Size = New System.Drawing.Size(118, 24)
        Me.rdoExtractText.TabIndex = 15
        Me.rdoExtractText.TabStop = True
        Me.rdoExtractText.Text = "Extract Text"
        Me.rdoExtractText.UseVisualStyleBackColor = True
        '
        'lblNumDeletePages
        '
        Me.lblNumDeletePages.AutoSize = True
        Me.lblNumDeletePages.Location = New System.Drawing.Point(307, 131)
        Me.lblNumDeletePages.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNumDeletePages.Name = "lblNumDeletePages"
        Me.lblNumDeletePages.Size = New System.Drawing.Size(102, 20)
        Me.lblNumDeletePages.TabIndex = 14
        Me.lblNumDeletePages.Text = "of 999 pages"
        '
        'lblNumExtractPages
        '
        Me.lblNumExtractPages.AutoSize = True
        Me.lblNumExtractPages.Location = New System.Drawing.Point(307, 96)
        Me.lblNumExtractPages.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNumExtractPages.Name = "lblNumExtractPages"
        Me.lblNumExtractPages.Size = New System.Drawing.Size(102, 20)
        Me.lblNumExtractPages.TabIndex = 13
        Me.lblNumExtractPages.Text = "of 999 pages"
        '
        'rdoDelete
        '
        Me.rdoDelete.AutoSize = True
        Me.rdoDelete.Location = New System.Drawing.Point(27, 129)
        Me.rdoDelete.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rdoDelete.Name = "rdoDelete"
        Me.rdoDelete.Size = New System.Drawing.Size(130, 24)
        Me.rdoDelete.TabIndex = 10
        Me.rdoDelete.TabStop = True
        Me.rdoDelete.Text = "Delete Pages"
        Me.rdoDelete.UseVisualStyleBackColor = True
        '
        'txtDeleteEnd
        '
        Me.txtDeleteEnd.Location = New System.Drawing.Point(255, 128)
        Me.txtDeleteEnd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtDeleteEnd.Name = "txtDeleteEnd"
        Me.txtDeleteEnd.Size = New System.Drawing.Size(44, 26)
        Me.txtDeleteEnd.TabIndex = 12
        Me.txtDeleteEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtDeleteStart
        '
        Me.txtDeleteStart.Location = New System.Drawing.Point(165, 128)
        Me.txtDeleteStart.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtDeleteStart.Name = "txtDeleteStart"
        Me.txtDeleteStart.Size = New System.Drawing.Size(44, 26)
        Me.txtDeleteStart.TabIndex = 11
        Me.txtDeleteStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblTo2
        '
        Me.lblTo2.AutoSize = True
        Me.lblTo2.Location = New System.Drawing.Point(217, 131)
        Me.lblTo2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTo2.Name = "lblTo2"
        Me.lblTo2.Size = New System.Drawing.Size(23, 20)
        Me.lblTo2.TabIndex = 10
        Me.lblTo2.Text = "to"
        '
        'cboExtractText
        '
        Me.cboExtractText.FormattingEnabled = True
        Me.cboExtractText.Items.AddRange(New Object() {"Unformatted", "Formatted", "Fields (CSV)"})
        Me.cboExtractText.Location = New System.Drawing.Point(165, 163)
        Me.cboExtractText.Name = "cboExtractText"
        Me.cboExtractText.Size = New System.Drawing.Size(144, 28)
        Me.cboExtractText.TabIndex = 18
        Me.cboExtractText.Text = "Formatted"
        '
        'AppendOrExtract2
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(460, 352)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.gbPDF)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AppendOrExtract2"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Modify PDF"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.gbPDF.ResumeLayout(False)
        Me.gbPDF.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents rdoPrepend As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAppend As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExtract As System.Windows.Forms.RadioButton
    Friend WithEvents txtExtractEnd As System.Windows.Forms.TextBox
    Friend WithEvents txtExtractStart As System.Windows.Forms.TextBox
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents gbPDF As System.Windows.Forms.GroupBox
    Friend WithEvents txtDeleteEnd As System.Windows.Forms.TextBox
    Friend WithEvents txtDeleteStart As System.Windows.Forms.TextBox
    Friend WithEvents lblTo2 As System.Windows.Forms.Label
    Friend WithEvents rdoDelete As System.Windows.Forms.RadioButton
    Friend WithEvents lblNumDeletePages As System.Windows.Forms.Label
    Friend WithEvents lblNumExtractPages As System.Windows.Forms.Label
    Friend WithEvents rdoExtractText As System.Windows.Forms.RadioButton
    Friend WithEvents rdoMakeSearchable As System.Windows.Forms.RadioButton
    Friend WithEvents cboExtractText As ComboBox
End Class
