Imports System.IO
''' <summary>
''' Dialog that rotates a chosen page range of the document named by activefile by 0, 90, 180 or 270
''' degrees. On load it restores the last angle and range from the BriviRex/Win2PDF settings. On OK
''' it checks the range and rotates the pages one at a time into a temp file through
''' DocoticRotatePage. When all rotations succeed, it points activefile at that file and sets
''' activefile_modified. The caller gets DialogResult OK only on success and Cancel on failure or
''' cancel, while an invalid range shows an error and leaves the dialog open.
''' </summary>
Public Class RotatePages
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Setting keys under which the last angle and page range are kept between runs.
    ''' </summary>
    Const ROTATIONAMOUNT As String = "PDFDefaultRotation"
    Const ROTATIONPAGESFROM As String = "PDFRotationFrom"
    Const ROTATIONPAGESTO As String = "PDFRotationTo"
    ''' <summary>
    ''' Counted once, when the form is built, from whatever activefile holds at that moment.
    ''' </summary>
    Public NumPages As Integer = GetNumPages(activefile)
    Private Sub RotatePages_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim lastrotation As Integer
        Dim lastrotationfrom As String
        Dim lastrotationto As String
        CenterForm(Me, Me.ParentForm)
        ' When a key has never been saved, the defaults are 90 degrees, page 1 and the last page.
        lastrotation = GetSetting("BriviRex", "Win2PDF", ROTATIONAMOUNT, "90")
        lastrotationfrom = GetSetting("BriviRex", "Win2PDF", ROTATIONPAGESFROM, 1)
        lastrotationto = GetSetting("BriviRex", "Win2PDF", ROTATIONPAGESTO, NumPages)
        lblPages.Text = "of " & NumPages.ToString() & " pages"
        ' A stored value other than 0, 180 or 270 falls back to 90 degrees.
        Select Case lastrotation

            Case 0
                rdo0.Checked = True
            Case 180
                rdo180.Checked = True
            Case 270
                rdo270.Checked = True
            Case Else
                rdo90.Checked = True
        End Select
        ' The saved range is reused only when 1 <= from <= to <= NumPages. Otherwise the whole
        ' document is offered.
        If Convert.ToInt32(lastrotationfrom) > 0 AndAlso Convert.ToInt32(lastrotationto) > 0 AndAlso Convert.ToInt32(lastrotationto) >= Convert.ToInt32(lastrotationfrom) AndAlso Convert.ToInt32(lastrotationto) <= NumPages Then
            txtRotateStart.Text = lastrotationfrom
            txtRotateEnd.Text = lastrotationto
        Else
            txtRotateStart.Text = 1
            txtRotateEnd.Text = NumPages
        End If
    End Sub
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        ' With no button checked the angle stays 0, the same as choosing rdo0.
        Dim deg As Integer = 0
        If rdo90.Checked Then
            deg = 90
        ElseIf rdo180.Checked Then
            deg = 180
        ElseIf rdo270.Checked Then
            deg = 270
        Else
            deg = 0
        End If
        ' A unique name in the temp folder, so activefile is only replaced after rotation
        ' succeeds.
        Dim ofilename As String = Path.GetTempPath() & Guid.NewGuid().ToString() & ".win2pdftemp"
        Dim startpage As Integer
        Dim endpage As Integer
        ' TryParse rejects non-numeric text, so "0", "abc" or an end page of 12 on a 10-page file
        ' all land in the error branch.
        If Integer.TryParse(txtRotateStart.Text, startpage) AndAlso Integer.TryParse(txtRotateEnd.Text, endpage) AndAlso startpage > 0 AndAlso endpage > 0 AndAlso endpage >= startpage AndAlso endpage <= NumPages Then
            Dim result As Boolean = True
            ' rotate 1st page from original
            For i As Integer = CInt(txtRotateStart.Text) To CInt(txtRotateEnd.Text)
                If i = CInt(txtRotateStart.Text) Then
                    result = DocoticRotatePage(activefile, deg, i, ofilename)
                Else
                    ' AndAlso skips the remaining pages once one rotation fails, leaving result
                    ' False.
                    result = result AndAlso DocoticRotatePage(ofilename, deg, i, ofilename)
                End If
            Next
            ' The choices are saved before result is checked, so they are remembered even when
            ' rotation fails.
            SaveSetting("BriviRex", "Win2PDF", ROTATIONAMOUNT, deg)
            SaveSetting("BriviRex", "Win2PDF", ROTATIONPAGESFROM, txtRotateStart.Text)
            SaveSetting("BriviRex", "Win2PDF", ROTATIONPAGESTO, txtRotateEnd.Text)
            If result = True Then
                ' Later code now works on the temp file, and activefile_modified records that it
                ' differs from the file first opened.
                activefile = ofilename
                activefile_modified = True
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                ' activefile keeps its old value here, so the partly written temp file is ignored.
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
            Me.Close()
        Else
            MessageBox.Show("Please enter valid page range", "Win2PDF Desktop", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnHelp_Click(sender As System.Object, e As System.EventArgs) Handles btnHelp.Click
        Help.ShowHelp(btnHelp, Me.HelpProvider1.HelpNamespace, HelpNavigator.Topic, "win2pdf-desktop-rotate-pages-pdf.html")
    End Sub

End Class
