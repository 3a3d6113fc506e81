<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplitPages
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
        Me.rdoEveryPage = New System.Windows.Forms.RadioButton()
        Me.rdoEvenPages = New System.Windows.Forms.RadioButton()
        Me.rdoEveryOddPages = New System.Windows.Forms.RadioButton()
        Me.rdoEveryXPages = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.nudXPages = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnChangeFolder = New System.Windows.Forms.Button()
        Me.lblSplitFolderPath = New System.Windows.Forms.Label()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.rdoAfterSearch = New System.Windows.Forms.RadioButton()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.cboSearchWith = New System.Windows.Forms.ComboBox()
        CType(Me.nudXPages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rdoEveryPage
        '
        Me.rdoEveryPage.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.rdoEveryPage, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rdoEveryPage, System.Windows.Forms.HelpNavigator.Topic)
        Me.rdoEveryPage.Location = New System.Drawing.Point(20, 49)
        Me.rdoEveryPage.Margin = New System.Windows.Forms.Padding(2)
        Me.rdoEveryPage.Name = "rdoEveryPage"
        Me.HelpProvider1.SetShowHelp(Me.rdoEveryPage, True)
        Me.rdoEveryPage.Size = New System.Drawing.Size(80, 17)
        Me.rdoEveryPage.TabIndex = 0
        Me.rdoEveryPage.TabStop = True
        Me.rdoEveryPage.Text = "Every Page"
        Me.rdoEveryPage.UseVisualStyleBackColor = True
        '
        'rdoEvenPages
        '
        Me.rdoEvenPages.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.rdoEvenPages, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rdoEvenPages, System.Windows.Forms.HelpNavigator.Topic)
        Me.rdoEvenPages.Location = New System.Drawing.Point(20, 75)
        Me.rdoEvenPages.Margin = New System.Windows.Forms.Padding(2)
        Me.rdoEvenPages.Name = "rdoEvenPages"
        Me.HelpProvider1.SetShowHelp(Me.rdoEvenPages, True)
        Me.rdoEvenPages.Size = New System.Drawing.Size(113, 17)
        Me.rdoEvenPages.TabIndex = 1
        Me.rdoEvenPages.TabStop = True
        Me.rdoEvenPages.Text = "Every Even Pages"
        Me.rdoEvenPages.UseVisualStyleBackColor = True
        '
        'rdoEveryOddPages
        '
        Me.rdoEveryOddPages.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.rdoEveryOddPages, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rdoEveryOddPages, System.Windows.Forms.HelpNavigator.Topic)
        Me.rdoEveryOddPages.Location = New System.Drawing.Point(20, 101)
        Me.rdoEveryOddPages.Margin = New System.Windows.Forms.Padding(2)
        Me.rdoEveryOddPages.Name = "rdoEveryOddPages"
        Me.HelpProvider1.SetShowHelp(Me.rdoEveryOddPages, True)
        Me.rdoEveryOddPages.Size = New System.Drawing.Size(108, 17)
        Me.rdoEveryOddPages.TabIndex = 2
        Me.rdoEveryOddPages.TabStop = True
        Me.rdoEveryOddPages.Text = "Every Odd Pages"
        Me.rdoEveryOddPages.UseVisualStyleBackColor = True
        '
        'rdoEveryXPages
        '
        Me.rdoEveryXPages.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.rdoEveryXPages, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rdoEveryXPages, System.Windows.Forms.HelpNavigator.Topic)
        Me.rdoEveryXPages.Location = New System.Drawing.Point(20, 127)
        Me.rdoEveryXPages.Margin = New System.Windows.Forms.Padding(2)
        Me.rdoEveryXPages.Name = "rdoEveryXPages"
        Me.HelpProvider1.SetShowHelp(Me.rdoEveryXPages, True)
        Me.rdoEveryXPages.Size = New System.Drawing.Size(52, 17)
        Me.rdoEveryXPages.TabIndex = 3
        Me.rdoEveryXPages.TabStop = True
        Me.rdoEveryXPages.Text = "Every"
        Me.rdoEveryXPages.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.Label1, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.Label1, System.Windows.Forms.HelpNavigator.Topic)
        Me.Label1.Location = New System.Drawing.Point(20, 21)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.HelpProvider1.SetShowHelp(Me.Label1, True)
        Me.Label1.Size = New System.Drawing.Size(43, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Split At:"
        '
        'nudXPages
        '
        Me.HelpProvider1.SetHelpKeyword(Me.nudXPages, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.nudXPages, System.Windows.Forms.HelpNavigator.Topic)
        Me.nudXPages.Location = New System.Drawing.Point(73, 126)
        Me.nudXPages.Margin = New System.Windows.Forms.Padding(2)
        Me.nudXPages.Name = "nudXPages"
        Me.HelpProvider1.SetShowHelp(Me.nudXPages, True)
        Me.nudXPages.Size = New System.Drawing.Size(35, 20)
        Me.nudXPages.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.Label2, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.Label2, System.Windows.Forms.HelpNavigator.Topic)
        Me.Label2.Location = New System.Drawing.Point(112, 128)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.HelpProvider1.SetShowHelp(Me.Label2, True)
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Pages"
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(281, 258)
        Me.BtnOK.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(68, 22)
        Me.BtnOK.TabIndex = 7
        Me.BtnOK.Text = "OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(360, 258)
        Me.BtnCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(68, 22)
        Me.BtnCancel.TabIndex = 8
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.Label3, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.Label3, System.Windows.Forms.HelpNavigator.Topic)
        Me.Label3.Location = New System.Drawing.Point(20, 185)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.HelpProvider1.SetShowHelp(Me.Label3, True)
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Output Folder"
        '
        'btnChangeFolder
        '
        Me.HelpProvider1.SetHelpKeyword(Me.btnChangeFolder, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.btnChangeFolder, System.Windows.Forms.HelpNavigator.Topic)
        Me.btnChangeFolder.Location = New System.Drawing.Point(360, 203)
        Me.btnChangeFolder.Margin = New System.Windows.Forms.Padding(2)
        Me.btnChangeFolder.Name = "btnChangeFolder"
        Me.HelpProvider1.SetShowHelp(Me.btnChangeFolder, True)
        Me.btnChangeFolder.Size = New System.Drawing.Size(68, 22)
        Me.btnChangeFolder.TabIndex = 11
        Me.btnChangeFolder.Text = "Change"
        Me.btnChangeFolder.UseVisualStyleBackColor = True
        '
        'lblSplitFolderPath
        '
        Me.HelpProvider1.SetHelpKeyword(Me.lblSplitFolderPath, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.lblSplitFolderPath, System.Windows.Forms.HelpNavigator.Topic)
        Me.lblSplitFolderPath.Location = New System.Drawing.Point(23, 208)
        Me.lblSplitFolderPath.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSplitFolderPath.Name = "lblSplitFolderPath"
        Me.HelpProvider1.SetShowHelp(Me.lblSplitFolderPath, True)
        Me.lblSplitFolderPath.Size = New System.Drawing.Size(327, 14)
        Me.lblSplitFolderPath.TabIndex = 12
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(20, 258)
        Me.btnHelp.Margin = New System.Windows.Forms.Padding(2)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(68, 22)
        Me.btnHelp.TabIndex = 13
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "win2pdf.chm"
        '
        'rdoAfterSearch
        '
        Me.rdoAfterSearch.AutoSize = True
        Me.HelpProvider1.SetHelpKeyword(Me.rdoAfterSearch, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me.rdoAfterSearch, System.Windows.Forms.HelpNavigator.Topic)
        Me.rdoAfterSearch.Location = New System.Drawing.Point(20, 154)
        Me.rdoAfterSearch.Margin = New System.Windows.Forms.Padding(2)
        Me.rdoAfterSearch.Name = "rdoAfterSearch"
        Me.HelpProvider1.SetShowHelp(Me.rdoAfterSearch, True)
        Me.rdoAfterSearch.Size = New System.Drawing.Size(14, 13)
        Me.rdoAfterSearch.TabIndex = 14
        Me.rdoAfterSearch.TabStop = True
        Me.rdoAfterSearch.UseVisualStyleBackColor = True
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(143, 150)
        Me.txtSearch.Margin = New System.Windows.Forms.Padding(2)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(183, 20)
        Me.txtSearch.TabIndex = 15
        '
        'cboSearchWith
        '
        Me.cboSearchWith.FormattingEnabled = True
        Me.cboSearchWith.Items.AddRange(New Object() {"After Search", "Before Search"})
        Me.cboSearchWith.Location = New System.Drawing.Point(39, 150)
        Me.cboSearchWith.Name = "cboSearchWith"
        Me.cboSearchWith.Size = New System.Drawing.Size(99, 21)
        Me.cboSearchWith.TabIndex = 16
        Me.cboSearchWith.Text = "After Search"
        '
        'SplitPages
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(443, 296)
        Me.Controls.Add(Me.cboSearchWith)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.rdoAfterSearch)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.lblSplitFolderPath)
        Me.Controls.Add(Me.btnChangeFolder)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.nudXPages)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.rdoEveryXPages)
        Me.Controls.Add(Me.rdoEveryOddPages)
        Me.Controls.Add(Me.rdoEvenPages)
        Me.Controls.Add(Me.rdoEveryPage)
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpKeyword(Me, "win2pdf-desktop-split-pages-pdf.html")
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplitPages"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.Text = "Split Pages"
        CType(Me.nudXPages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents rdoEveryPage As RadioButton
    Friend WithEvents rdoEvenPages As RadioButton
    Friend WithEvents rdoEveryOddPages As RadioButton
    Friend WithEvents rdoEveryXPages As RadioButton
    Friend WithEvents Label1 As Label
    Friend WithEvents nudXPages As NumericUpDown
    Friend WithEvents Label2 As Label
    Friend WithEvents BtnOK As Button
    Friend WithEvents BtnCancel As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents btnChangeFolder As Button
    Friend WithEvents lblSplitFolderPath As Label
    Friend WithEvents btnHelp As Button
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents rdoAfterSearch As RadioButton
    Friend WithEvents txtSearch As TextBox
    Friend WithEvents cboSearchWith As ComboBox
End Class
