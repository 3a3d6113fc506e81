<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RotatePages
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
        Me.rdo90 = New System.Windows.Forms.RadioButton()
        Me.rdo180 = New System.Windows.Forms.RadioButton()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.rdo270 = New System.Windows.Forms.RadioButton()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.rdo0 = New System.Windows.Forms.RadioButton()
        Me.lblPageRange = New System.Windows.Forms.Label()
        Me.txtRotateEnd = New System.Windows.Forms.TextBox()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.txtRotateStart = New System.Windows.Forms.TextBox()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.lblPages = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'rdo90
        '
        Me.rdo90.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.rdo90, "win2pdf-desktop-rotate-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rdo90, System.Windows.Forms.HelpNavigator.Topic)
        Me.rdo90.Location = New System.Drawing.Point(35, 62)
        Me.rdo90.Margin = New System.Windows.Forms.Padding(2)
        Me.rdo90.Name = "rdo90"
        Me.HelpProvider1.SetShowHelp(Me.rdo90, True)
        Me.rdo90.Size = New System.Drawing.Size(167, 24)
        Me.rdo90.TabIndex = 0
        Me.rdo90.TabStop = True
        Me.rdo90.Text = "Rotate 90 degrees"
        Me.rdo90.UseVisualStyleBackColor = True
        '
        'rdo180
        '
        Me.rdo180.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.rdo180, "win2pdf-desktop-rotate-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rdo180, System.Windows.Forms.HelpNavigator.Topic)
        Me.rdo180.Location = New System.Drawing.Point(35, 98)
        Me.rdo180.Margin = New System.Windows.Forms.Padding(2)
        Me.rdo180.Name = "rdo180"
        Me.HelpProvider1.SetShowHelp(Me.rdo180, True)
        Me.rdo180.Size = New System.Drawing.Size(176, 24)
        Me.rdo180.TabIndex = 1
        Me.rdo180.TabStop = True
        Me.rdo180.Text = "Rotate 180 degrees"
        Me.rdo180.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(230, 239)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(2)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(87, 38)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'rdo270
        '
        Me.rdo270.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.rdo270, "win2pdf-desktop-rotate-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rdo270, System.Windows.Forms.HelpNavigator.Topic)
        Me.rdo270.Location = New System.Drawing.Point(35, 133)
        Me.rdo270.Margin = New System.Windows.Forms.Padding(2)
        Me.rdo270.Name = "rdo270"
        Me.HelpProvider1.SetShowHelp(Me.rdo270, True)
        Me.rdo270.Size = New System.Drawing.Size(176, 24)
        Me.rdo270.TabIndex = 3
        Me.rdo270.TabStop = True
        Me.rdo270.Text = "Rotate 270 degrees"
        Me.rdo270.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(321, 239)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(87, 38)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'rdo0
        '
        Me.rdo0.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.rdo0, "win2pdf-desktop-rotate-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rdo0, System.Windows.Forms.HelpNavigator.Topic)
        Me.rdo0.Location = New System.Drawing.Point(35, 27)
        Me.rdo0.Margin = New System.Windows.Forms.Padding(2)
        Me.rdo0.Name = "rdo0"
        Me.HelpProvider1.SetShowHelp(Me.rdo0, True)
        Me.rdo0.Size = New System.Drawing.Size(158, 24)
        Me.rdo0.TabIndex = 5
        Me.rdo0.TabStop = True
        Me.rdo0.Text = "Rotate 0 degrees"
        Me.rdo0.UseVisualStyleBackColor = True
        '
        'lblPageRange
        '
        Me.lblPageRange.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.lblPageRange, "win2pdf-desktop-rotate-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblPageRange, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblPageRange.Location = New System.Drawing.Point(32, 177)
        Me.lblPageRange.Name = "lblPageRange"
        Me.HelpProvider1.SetShowHelp(Me.lblPageRange, True)
        Me.lblPageRange.Size = New System.Drawing.Size(106, 20)
        Me.lblPageRange.TabIndex = 25
        Me.lblPageRange.Text = "Page Range :"
        '
        'txtRotateEnd
        '
        Me.HelpProvider1.SetHelpKeyword(Me.txtRotateEnd, "win2pdf-desktop-rotate-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.txtRotateEnd, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtRotateEnd.Location = New System.Drawing.Point(232, 175)
        Me.txtRotateEnd.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtRotateEnd.Name = "txtRotateEnd"
        Me.HelpProvider1.SetShowHelp(Me.txtRotateEnd, True)
        Me.txtRotateEnd.Size = New System.Drawing.Size(52, 26)
        Me.txtRotateEnd.TabIndex = 23
        Me.txtRotateEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.lblTo, "win2pdf-desktop-rotate-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblTo, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblTo.Location = New System.Drawing.Point(201, 177)
        Me.lblTo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTo.Name = "lblTo"
        Me.HelpProvider1.SetShowHelp(Me.lblTo, True)
        Me.lblTo.Size = New System.Drawing.Size(23, 20)
        Me.lblTo.TabIndex = 21
        Me.lblTo.Text = "to"
        '
        'txtRotateStart
        '
        Me.HelpProvider1.SetHelpKeyword(Me.txtRotateStart, "win2pdf-desktop-rotate-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.txtRotateStart, System.Windows.Forms.HelpNavigator.Topic)
        Me.txtRotateStart.Location = New System.Drawing.Point(141, 175)
        Me.txtRotateStart.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtRotateStart.Name = "txtRotateStart"
        Me.HelpProvider1.SetShowHelp(Me.txtRotateStart, True)
        Me.txtRotateStart.Size = New System.Drawing.Size(52, 26)
        Me.txtRotateStart.TabIndex = 22
        Me.txtRotateStart.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(35, 239)
        Me.btnHelp.Margin = New System.Windows.Forms.Padding(2)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(87, 38)
        Me.btnHelp.TabIndex = 26
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "win2pdf.chm"
        '
        'lblPages
        '
        Me.HelpProvider1.SetHelpKeyword(Me.lblPages, "win2pdf-desktop-rotate-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblPages, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblPages.Location = New System.Drawing.Point(292, 177)
        Me.lblPages.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPages.Name = "lblPages"
        Me.HelpProvider1.SetShowHelp(Me.lblPages, True)
        Me.lblPages.Size = New System.Drawing.Size(128, 20)
        Me.lblPages.TabIndex = 27
        Me.lblPages.Text = "of 10 pages"
        '
        'RotatePages
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(433, 302)
        Me.Controls.Add(Me.lblPages)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.lblPageRange)
        Me.Controls.Add(Me.txtRotateEnd)
        Me.Controls.Add(Me.lblTo)
        Me.Controls.Add(Me.txtRotateStart)
        Me.Controls.Add(Me.rdo0)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.rdo270)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rdo180)
        Me.Controls.Add(Me.rdo90)
        Me.HelpButton = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RotatePages"
        Me.Text = "Rotate Pages"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents rdo90 As System.Windows.Forms.RadioButton
    Friend WithEvents rdo180 As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents rdo270 As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents rdo0 As System.Windows.Forms.RadioButton
    Friend WithEvents lblPageRange As System.Windows.Forms.Label
    Friend WithEvents txtRotateEnd As System.Windows.Forms.TextBox
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents txtRotateStart As System.Windows.Forms.TextBox
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents lblPages As System.Windows.Forms.Label
End Class
