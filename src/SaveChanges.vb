''' <summary>
''' Asks where to save the changed activefile: over the original (Yes), elsewhere (OK), not at all
''' (No), or Abort to show the preview again.
''' </summary>
Public Class SaveChanges

    ''' <summary>What Save writes over: the original, or for a converted file the PDF beside it.</summary>
    Private ReadOnly Property Target As String
        Get
            If IO.Path.GetExtension(originalfile).ToUpper = ".PDF" Then Return originalfile
            Return IO.Path.ChangeExtension(originalfile, ".pdf")
        End Get
    End Property

    ''' <summary>
    ''' Asks only when there is something to save: a working copy that was changed, or one that was
    ''' converted from another kind of file. Otherwise it returns No without showing. Any answer
    ''' but Abort settles the changes.
    ''' </summary>
    Public Shadows Function ShowDialog() As DialogResult
        If String.IsNullOrEmpty(activefile) OrElse Not IO.File.Exists(activefile) OrElse (Not activefile_modified AndAlso Target = originalfile) Then
            Return DialogResult.No
        End If
        ShowDialog = MyBase.ShowDialog()
        If ShowDialog <> DialogResult.Abort Then activefile_modified = False
    End Function

    Private Sub SaveChanges_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblMessage.Text = "Save the changes to " & IO.Path.GetFileName(Target) & "?"
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        If SaveTo(Target) Then Me.DialogResult = DialogResult.Yes
    End Sub

    Private Sub btnSaveAs_Click(sender As Object, e As EventArgs) Handles btnSaveAs.Click
        Using dlg As New SaveFileDialog With {
                .Title = WIN2PDF_DESKTOP_VERSION & " - Save PDF As",
                .Filter = PDF_FILTER,
                .FileName = IO.Path.GetFileName(Target),
                .InitialDirectory = GetSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, IO.Path.GetDirectoryName(Target))}
            If dlg.ShowDialog(Me) = DialogResult.OK AndAlso SaveTo(dlg.FileName) Then
                SaveSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, IO.Path.GetDirectoryName(dlg.FileName))
                Me.DialogResult = DialogResult.OK
            End If
        End Using
    End Sub

    ''' <summary>Copies the working copy to file; a failure is shown and the dialog stays open.</summary>
    Private Function SaveTo(file As String) As Boolean
        Try
            IO.File.Copy(activefile, file, True)
            Return True
        Catch ex As Exception
            DisplayException(ex)
            Return False
        End Try
    End Function
End Class
