<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExtractDeletePages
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
        Me.lblNumExtractPages = New System.Windows.Forms.Label()
        Me.txtExtractEnd = New System.Windows.Forms.TextBox()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.txtExtractStart = New System.Windows.Forms.TextBox()
        Me.lblOperation = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblNumExtractPages
        '
        Me.lblNumExtractPages.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.lblNumExtractPages, "win2pdf-desktop-extract-pages-existing-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblNumExtractPages, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblNumExtractPages.Location = New System.Drawing.Point(303, 60)
        Me.lblNumExtractPages.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblNumExtractPages.Name = "lblNumExtractPages"
        Me.HelpProvider1.SetShowHelp(Me.lblNumExtractPages, True)
        Me.lblNumExtractPages.Size = New System.Drawing.Size(102, 20)
        Me.lblNumExtractPages.TabIndex = 18
        Me.lblNumExtractPages.Text = "of 999 pages"
        '
        'txtExtractEnd
        '
        Me.HelpProvider1.SetHelpKeyword(Me.txtExtractEnd, "win2pdf-desktop-extract-pages-existing-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.txtExtractEnd, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtExtractEnd.Location = New System.Drawing.Point(251, 57)
        Me.txtExtractEnd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtExtractEnd.Name = "txtExtractEnd"
        Me.HelpProvider1.SetShowHelp(Me.txtExtractEnd, True)
        Me.txtExtractEnd.Size = New System.Drawing.Size(44, 26)
        Me.txtExtractEnd.TabIndex = 17
        Me.txtExtractEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.lblTo, "win2pdf-desktop-extract-pages-existing-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblTo, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblTo.Location = New System.Drawing.Point(213, 60)
        Me.lblTo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTo.Name = "lblTo"
        Me.HelpProvider1.SetShowHelp(Me.lblTo, True)
        Me.lblTo.Size = New System.Drawing.Size(23, 20)
        Me.lblTo.TabIndex = 15
        Me.lblTo.Text = "to"
        '
        'txtExtractStart
        '
        Me.HelpProvider1.SetHelpKeyword(Me.txtExtractStart, "win2pdf-desktop-extract-pages-existing-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.txtExtractStart, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtExtractStart.Location = New System.Drawing.Point(161, 57)
        Me.txtExtractStart.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtExtractStart.Name = "txtExtractStart"
        Me.HelpProvider1.SetShowHelp(Me.txtExtractStart, True)
        Me.txtExtractStart.Size = New System.Drawing.Size(44, 26)
        Me.txtExtractStart.TabIndex = 16
        Me.txtExtractStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblOperation
        '
        Me.lblOperation.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.lblOperation, "win2pdf-desktop-extract-pages-existing-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblOperation, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblOperation.Location = New System.Drawing.Point(32, 60)
        Me.lblOperation.Name = "lblOperation"
        Me.HelpProvider1.SetShowHelp(Me.lblOperation, True)
        Me.lblOperation.Size = New System.Drawing.Size(108, 20)
        Me.lblOperation.TabIndex = 20
        Me.lblOperation.Text = "Extract Pages"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(210, 129)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(100, 35)
        Me.OK_Button.TabIndex = 21
        Me.OK_Button.Text = "Continue"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(320, 129)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(100, 35)
        Me.Cancel_Button.TabIndex = 22
        Me.Cancel_Button.Text = "Cancel"
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "win2pdf.chm"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnHelp.Location = New System.Drawing.Point(36, 129)
        Me.btnHelp.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(100, 35)
        Me.btnHelp.TabIndex = 23
        Me.btnHelp.Text = "Help"
        '
        'ExtractDeletePages
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(456, 196)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.lblOperation)
        Me.Controls.Add(Me.lblNumExtractPages)
        Me.Controls.Add(Me.txtExtractEnd)
        Me.Controls.Add(Me.lblTo)
        Me.Controls.Add(Me.txtExtractStart)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExtractDeletePages"
        Me.Text = "Extract Pages"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblNumExtractPages As System.Windows.Forms.Label
    Friend WithEvents txtExtractEnd As System.Windows.Forms.TextBox
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents txtExtractStart As System.Windows.Forms.TextBox
    Friend WithEvents lblOperation As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents btnHelp As System.Windows.Forms.Button
End Class
