Imports System.Drawing.Printing
Imports BitMiracle.Docotic.Pdf

''' <summary>
''' The program's main window: shows the pages of a PDF, prints them, and opens the editing dialogs.
''' The dialogs work on activefile; after a change the window closes with IsCancelled False, so
''' ShowPrintPreview opens it again on the new activefile.
''' </summary>
Public Class CoolPrintPreviewDialog
    Private ReadOnly _pdf As PdfDocument

    Public Property Document As PrintDocument
        Get
            Return PrintPreviewControl1.Document
        End Get
        Set(value As PrintDocument)
            PrintPreviewControl1.Document = value
        End Set
    End Property
    Public Property DisablePrint As Boolean
    Public Property DisableModify As Boolean
    Public Property EncryptionEnabled As Boolean
    ''' <summary>The password the document was opened with; userpass hands it back when the window closes.</summary>
    Public Property Password As String = ""
    Public Property userpass As String = ""
    ''' <summary>False when the window closed to be shown again on a changed activefile.</summary>
    Public Property IsCancelled As Boolean = True

    ''' <summary>pdf is Nothing for an empty preview.</summary>
    Public Sub New(owner As Form, pdf As PdfDocument)
        InitializeComponent()
        Me.Owner = owner
        _pdf = pdf
    End Sub

    Private ReadOnly Property NumPages As Integer
        Get
            Return If(_pdf Is Nothing, 0, _pdf.PageCount)
        End Get
    End Property

    Private Sub CoolPrintPreviewDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        userpass = Password
        ' Name holds the original file (empty for an empty preview).
        If Name.Length > 0 Then
            Text = IO.Path.GetFileName(Name) & If(EncryptionEnabled, " (encrypted)", "") & " - " & WIN2PDF_DESKTOP_VERSION
            If Document IsNot Nothing Then Document.DocumentName = IO.Path.GetFileNameWithoutExtension(Name)
        End If
        btnPrint.Enabled = Document IsNot Nothing AndAlso Not DisablePrint
        For Each b In {btnFirst, btnPrev, btnNext, btnLast}
            b.Enabled = NumPages > 1
        Next
        For Each b In {btnRotatePage, btnRotate, btnSplit, btnExtract, btnDelete, btnAppendExtract}
            b.Enabled = NumPages > 0 AndAlso Not DisableModify
        Next
        cboZoom.SelectedIndex = 0
        ShowPage(1)
    End Sub

    ''' <summary>The page shown first, counted from 1.</summary>
    Private ReadOnly Property CurrentPage As Integer
        Get
            Return PrintPreviewControl1.StartPage + 1
        End Get
    End Property

    Private Sub ShowPage(page As Integer)
        page = Math.Max(1, Math.Min(page, NumPages))
        PrintPreviewControl1.StartPage = page - 1
        ShowPageNumber()
    End Sub

    Private Sub ShowPageNumber() Handles PrintPreviewControl1.StartPageChanged
        lblPageCount.Text = "Page " & Math.Min(CurrentPage, NumPages) & " of " & NumPages
    End Sub

    Private Sub btnFirst_Click(sender As Object, e As EventArgs) Handles btnFirst.Click
        ShowPage(1)
    End Sub

    Private Sub btnPrev_Click(sender As Object, e As EventArgs) Handles btnPrev.Click
        ShowPage(CurrentPage - 1)
    End Sub

    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        ShowPage(CurrentPage + 1)
    End Sub

    Private Sub btnLast_Click(sender As Object, e As EventArgs) Handles btnLast.Click
        ShowPage(NumPages)
    End Sub

    ''' <summary>Fit Page and Two Pages fit the window; the percentages are of the page's own size.</summary>
    Private Sub cboZoom_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboZoom.SelectedIndexChanged
        Dim percent As Integer
        PrintPreviewControl1.Columns = If(cboZoom.Text = "Two Pages", 2, 1)
        If Integer.TryParse(cboZoom.Text.TrimEnd("%"c), percent) Then
            PrintPreviewControl1.Zoom = percent / 100
        Else
            PrintPreviewControl1.AutoZoom = True
        End If
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        Try
            Using pd As New PrintDialog
                pd.AllowSomePages = True
                pd.Document = Document
                Document.PrinterSettings.MinimumPage = 1
                Document.PrinterSettings.MaximumPage = NumPages
                Document.PrinterSettings.FromPage = 1
                Document.PrinterSettings.ToPage = NumPages
                If pd.ShowDialog(Me) = DialogResult.OK Then
                    ' The preview leaves its own controller on the document (Mono), which prints
                    ' nothing; the standard one prints without a progress window.
                    Dim preview = Document.PrintController
                    Document.PrintController = New StandardPrintController
                    Try
                        Document.Print()
                    Finally
                        Document.PrintController = preview
                    End Try
                End If
                ' The preview draws the whole document again when it needs to.
                Document.PrinterSettings.PrintRange = PrintRange.AllPages
            End Using
        Catch ex As Exception
            MsgBox("Print Error: " & ex.Message, MsgBoxStyle.Exclamation, WIN2PDF_DESKTOP_VERSION)
            WriteToEventLog(String.Format("win2pdf Print exception, {0}, {1}", ex.Message, ex.ToString), EventLogEntryType.Error, WIN2PDF_DESKTOP_VERSION, "Application")
        End Try
    End Sub

    ''' <summary>A chosen PDF is previewed in a loop of its own; the window then closes.</summary>
    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        If OpenPrintFile() Then Close()
    End Sub

    Private Sub btnRotatePage_Click(sender As Object, e As EventArgs) Handles btnRotatePage.Click
        RunVerb("rotate", CurrentPage, CurrentPage)
    End Sub

    Private Sub btnRotate_Click(sender As Object, e As EventArgs) Handles btnRotate.Click
        Using dlg As New RotatePages
            If dlg.ShowDialog(Me) = DialogResult.OK Then Reload()
        End Using
    End Sub

    Private Sub btnSplit_Click(sender As Object, e As EventArgs) Handles btnSplit.Click
        Using dlg As New SplitPages
            dlg.ShowDialog(Me)
        End Using
        ' Main, which does the split, clears the password.
        DesktopModule._password = userpass
    End Sub

    Private Sub btnExtract_Click(sender As Object, e As EventArgs) Handles btnExtract.Click
        ExtractOrDelete("Extract Pages", "extract")
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ExtractOrDelete("Delete Pages", "delete")
    End Sub

    Private Sub ExtractOrDelete(caption As String, verb As String)
        Using dlg As New ExtractDeletePages
            dlg.Caption = caption
            dlg.NumPages = NumPages
            ' PagesTo 0 tells the dialog that the Pro edition is missing.
            dlg.PagesTo = If(IsWin2PDFProInstalled(), NumPages, 0)
            If dlg.ShowDialog(Me) = DialogResult.OK Then RunVerb(verb, dlg.PagesFrom, dlg.PagesTo)
        End Using
    End Sub

    Private Sub btnAppendExtract_Click(sender As Object, e As EventArgs) Handles btnAppendExtract.Click
        Using dlg As New AppendOrExtract2
            dlg.NumPages = NumPages
            dlg.PagesTo = If(IsWin2PDFProInstalled(), NumPages, 0)
            If dlg.ShowDialog(Me) = DialogResult.OK AndAlso dlg.Verb <> "none" Then RunVerb(dlg.Verb, dlg.PagesFrom, dlg.PagesTo)
        End Using
    End Sub

    ''' <summary>
    ''' Runs a verb on activefile. Extract, delete, append and prepend point activefile at a new
    ''' file, rotate turns the page in place; either way the preview is shown again.
    ''' </summary>
    Private Sub RunVerb(verb As String, pagesFrom As Integer, pagesTo As Integer)
        Dim before As String = activefile
        HandlePDFVerb(verb, pagesFrom, pagesTo, activefile, NumPages)
        If verb = "rotate" Then activefile_modified = True
        If verb = "rotate" OrElse activefile <> before Then Reload()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub Reload()
        IsCancelled = False
        Close()
    End Sub
End Class
