' Prints PDF files and shows them in a preview window, using the Docotic PDF library together with
' Windows Forms printing. Each entry point registers the library license and opens the file as a
' PdfDocument. It wraps that in a PdfPrintDocument and hands it to a printer or preview dialog,
' and nested Using blocks dispose of all three. Errors are not rethrown: they are written to the
' console and the event log and become a False result. ShowPrintPreview reopens the document in a
' loop, so a wrong password or a dialog that is not cancelled leads to another pass, with the
' password shared through DesktopModule._password.
Option Compare Text
Option Strict On
Option Explicit On
Imports BitMiracle.Docotic
Imports BitMiracle.Docotic.Pdf
Module PdfPrintHelper
    ''' <summary>
    ''' Lets the user pick a printer and page range for originalFile, then prints it scaled to fit
    ''' the page. Cancelling the dialog also returns True; only an exception gives False.
    ''' </summary>
    Public Function ShowPrintDialog(originalFile As String) As Boolean
        Dim success As Boolean = True
        Try
            LicenseManager.AddLicenseData("YOUR-LICENSE-KEY", "YOUR-LICENSE-NAME")
            Using doc As New PdfDocument(originalFile)
                Using pd As New System.Windows.Forms.PrintDialog
                    pd.AllowSomePages = True
                    pd.AllowCurrentPage = True
                    pd.AllowSelection = True
                    ' The dialog's page range is bounded to the document, 1 to PageCount, and
                    ' preset to cover every page, so a 7-page file opens with From 1 and To 7.
                    pd.PrinterSettings.MinimumPage = 1
                    pd.PrinterSettings.MaximumPage = doc.PageCount
                    pd.PrinterSettings.FromPage = pd.PrinterSettings.MinimumPage
                    pd.PrinterSettings.ToPage = pd.PrinterSettings.MaximumPage

                    If pd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ' The printer settings chosen in the dialog, including any page range, are
                        ' passed straight to Print.
                        Using ppd As New PdfPrintDocument(doc, PrintSize.FitPage)
                            ' StandardPrintController prints without the progress window that the
                            ' default PrintDocument controller shows.
                            ppd.PrintDocument.PrintController = New System.Drawing.Printing.StandardPrintController
                            ppd.Print(pd.PrinterSettings, ppd.PrintDocument.DefaultPageSettings)
                        End Using
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, from opening the file to spooling, ends up here instead of propagating,
            ' and the caller only sees False.
            Console.WriteLine(ex.Message)
            WriteToEventLog(String.Format("win2pdf ShowPrintDialog exception, {0}, {1}", ex.Message, ex.ToString), EventLogEntryType.Error, "Win2PDF Desktop", "Application")
            success = False
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Prints originalFile to the named printer without any dialog. pageStart and pageEnd are
    ''' 1-based page numbers, and -1 means the value was not given. PrintFileName serves as either
    ''' an output file path or a paper tray name, and printsize picks the scaling mode.
    ''' </summary>
    Public Function PrintDirect(originalFile As String, printerName As String, Optional pageStart As Integer = -1, Optional pageEnd As Integer = -1, Optional PrintFileName As String = Nothing, Optional printsize As PrintSize = PrintSize.FitPage) As Boolean
        Dim success As Boolean = True
        Dim paperTray As String = Nothing
        ' A value with no directory separator is taken as a tray name, not a file: "Tray 2"
        ' selects a tray, while "C:\out\job.prn" prints to that file.
        If PrintFileName IsNot Nothing AndAlso Not PrintFileName.Contains(IO.Path.DirectorySeparatorChar) Then
            paperTray = PrintFileName
            PrintFileName = Nothing
        End If
        Try
            LicenseManager.AddLicenseData("YOUR-LICENSE-KEY", "YOUR-LICENSE-NAME")
            Using doc As New PdfDocument(originalFile)
                ' When the document's permissions forbid printing, nothing is sent and the
                ' function returns False without writing to the event log.
                If Not doc.GrantedPermissions.PrintDocument Then
                    Console.WriteLine("Document permissions don't allow printing")
                    success = False
                Else
                    Using ppd As New PdfPrintDocument(doc, printsize)
                        ppd.PrintDocument.PrintController = New System.Drawing.Printing.StandardPrintController()
                        ppd.PrintDocument.PrinterSettings.PrinterName = printerName
                        ' DocumentName is the file name without folder or extension, e.g. "report"
                        ' for C:\docs\report.pdf, and it names the job in the print queue.
                        ppd.PrintDocument.DocumentName = IO.Path.GetFileNameWithoutExtension(originalFile)
                        ' PrintToFile makes the job go to PrintFileName instead of to the printer
                        ' itself.
                        If Not IsNothing(PrintFileName) Then
                            ppd.PrintDocument.PrinterSettings.PrintFileName = PrintFileName
                            ppd.PrintDocument.PrinterSettings.PrintToFile = True
                        End If

                        If paperTray IsNot Nothing Then
                            ' A printer that reports no paper sources keeps its default tray, and
                            ' only a notice is printed.
                            If ppd.PrintDocument.PrinterSettings.PaperSources.Count > 0 Then
                                Dim paperSource As System.Drawing.Printing.PaperSource = Nothing
                                For i As Integer = 0 To ppd.PrintDocument.PrinterSettings.PaperSources.Count - 1
                                    ' Option Compare Text makes this match case-insensitive, so
                                    ' "tray 2" finds a source named "Tray 2"; the first match
                                    ' wins.
                                    If paperTray = ppd.PrintDocument.PrinterSettings.PaperSources(i).SourceName Then
                                        paperSource = ppd.PrintDocument.PrinterSettings.PaperSources(i)
                                        Exit For
                                    End If
                                Next
                                If paperSource IsNot Nothing Then
                                    ppd.PrintDocument.DefaultPageSettings.PaperSource = paperSource
                                    Console.WriteLine("Setting paper tray to {0}", ppd.PrintDocument.DefaultPageSettings.PaperSource.SourceName)
                                Else
                                    ' An unknown tray name is not an error: the job still prints
                                    ' on the default tray after the available names are listed.
                                    Console.WriteLine("Paper tray {0} not found. Available paper trays:", paperTray)
                                    For i As Integer = 0 To ppd.PrintDocument.PrinterSettings.PaperSources.Count - 1
                                        Console.WriteLine(ppd.PrintDocument.PrinterSettings.PaperSources(i).SourceName)
                                    Next
                                End If
                            Else
                                Console.WriteLine("Printer does not support paper tray selection.")
                            End If
                        End If

                        ' Page range rules, traced for a 10-page file: (-1,-1) prints all pages;
                        ' (-1,4) prints 1 to 4; (3,-1) prints 3 to 10; (3,6) prints 3 to 6. A
                        ' start past the last page or an end before the start throws, and the
                        ' Catch below turns that into False.
                        If pageStart < 0 Then
                            ppd.PrintDocument.PrinterSettings.MinimumPage = 1
                            If pageEnd < 0 Then
                                ppd.PrintDocument.PrinterSettings.FromPage = 1
                                ppd.PrintDocument.PrinterSettings.ToPage = doc.PageCount
                                ppd.PrintDocument.PrinterSettings.PrintRange = Drawing.Printing.PrintRange.AllPages
                            Else
                                ppd.PrintDocument.PrinterSettings.FromPage = 1
                                ppd.PrintDocument.PrinterSettings.ToPage = pageEnd
                                ppd.PrintDocument.PrinterSettings.PrintRange = Drawing.Printing.PrintRange.SomePages
                            End If
                        Else
                            If pageEnd < 0 Then
                                If pageStart > doc.PageCount Then
                                    Throw New Exception("Invalid page start")
                                End If
                                ppd.PrintDocument.PrinterSettings.FromPage = pageStart
                                ppd.PrintDocument.PrinterSettings.ToPage = doc.PageCount
                                ppd.PrintDocument.PrinterSettings.PrintRange = Drawing.Printing.PrintRange.SomePages
                            Else
                                If pageEnd < pageStart Then
                                    Throw New Exception("Invalid page range parameters")
                                End If
                                If pageStart > doc.PageCount Then
                                    Throw New Exception("Invalid page start")
                                End If
                                ppd.PrintDocument.PrinterSettings.FromPage = pageStart
                                ppd.PrintDocument.PrinterSettings.ToPage = pageEnd
                                ppd.PrintDocument.PrinterSettings.PrintRange = Drawing.Printing.PrintRange.SomePages
                            End If
                        End If

                        ' The PrinterSettings object configured above is passed back to Print, so
                        ' the printer name, file output, tray and page range all apply to this
                        ' job.
                        ppd.Print(ppd.PrintDocument.PrinterSettings, ppd.PrintDocument.DefaultPageSettings)
                    End Using
                End If
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.Message)
            WriteToEventLog(String.Format("win2pdf PrintDirect exception, {0}, {1}", ex.Message, ex.ToString), EventLogEntryType.Error, "Win2PDF Desktop", "Application")
            success = False
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Print preview window whose toolbar print button first opens a printer dialog, whereas the
    ''' stock button prints straight to the current printer.
    ''' </summary>
    Public Class PrintPreviewDialogSelectPrinter
        Inherits PrintPreviewDialog
        ''' <summary>
        ''' Runs each time the form is shown. It relies on Controls(1) being the preview toolbar and
        ''' on the stock button being keyed "printToolStripButton". The new button copies that
        ''' button's text and image, shows only the image and is moved to the front, and then the
        ''' stock button is removed.
        ''' </summary>
        Private Sub MyPrintPreview_Shown(sender As Object, e As EventArgs) Handles Me.Shown
            Dim ts As ToolStrip = CType(Me.Controls(1), ToolStrip)
            Dim tsbtnPrint As ToolStripItem = ts.Items("printToolStripButton")
            With tsbtnPrint
                Dim tnsCustomPrint As ToolStripItem = ts.Items.Add(.Text, .Image, AddressOf MyPrintItemClicked)
                tnsCustomPrint.DisplayStyle = ToolStripItemDisplayStyle.Image
                ts.Items.Insert(0, tnsCustomPrint)
            End With
            ts.Items.Remove(tsbtnPrint)
        End Sub
        Private Sub MyPrintItemClicked(sender As Object, e As EventArgs)
            ' Assigning Document makes the dialog edit that document's printer settings directly,
            ' so the choice made here is what Print uses.
            Dim pd As New PrintDialog
            Try
                pd.AllowSelection = True
                pd.ShowNetwork = True
                pd.Document = Me.Document
                If pd.ShowDialog() = DialogResult.OK Then
                    Me.Document.Print()
                End If
            Catch ex As Exception
                ' Printing errors are shown to the user and logged but not rethrown, so the
                ' preview stays open.
                MsgBox("Print Error: " & ex.Message, MsgBoxStyle.Exclamation, "Win2PDF Desktop")
                WriteToEventLog(String.Format("win2pdf Print exception, {0}, {1}", ex.Message, ex.ToString), EventLogEntryType.Error, "Win2PDF Desktop", "Application")
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Shows activefile in the preview dialog, or an empty preview when activefile is empty or
    ''' missing. Returns False only after an unexpected exception.
    ''' </summary>
    Public Function ShowPrintPreview() As Boolean
        Dim success As Boolean = True
        Dim dismissed As Boolean = True
        Dim password As String = ""
        ' Each pass reopens the file with the current password. The loop ends when the dialog
        ' reports IsCancelled, when the password prompt is cancelled, or after any other error; an
        ' accepted password starts another pass.
        Do
            Try
                LicenseManager.AddLicenseData("YOUR-LICENSE-KEY", "YOUR-LICENSE-NAME")
                ' activefile is captured before the dialog runs so that, if the dialog changes it,
                ' the file that was shown can still be found afterwards.
                Dim sourcefile = activefile
                If activefile.Length > 0 And IO.File.Exists(activefile) Then
                    ' The first pass tries an empty password; a wrong password raises
                    ' IncorrectPasswordException, which is handled below.
                    Using document = New PdfDocument(activefile, New PdfStandardDecryptionHandler(password))
                        Using dlg As New CoolPrintPreviewDialog(Nothing, document)
                            Using ppd As New PdfPrintDocument(document, PrintSize.FitPage)
                                Dim rect As Rectangle = Screen.FromPoint(dlg.Location).WorkingArea
                                Dim enc = PdfDocument.GetEncryptionInfo(activefile)

                                ' Window size is the last saved size but at least a quarter of the
                                ' screen's working area. With a 1920-pixel-wide area and a saved
                                ' width of 300, w is Max(300, 480) = 480; with no saved value, the
                                ' full width is used.
                                Dim w As Integer = CInt(Math.Max(CInt(GetSetting("BralaTor Systems", "Win2PDF Desktop", "LastWidth", rect.Width.ToString)), rect.Width / 4))
                                Dim h As Integer = CInt(Math.Max(CInt(GetSetting("BralaTor Systems", "Win2PDF Desktop", "LastHeight", rect.Height.ToString)), rect.Height / 4))
                                dlg.Document = ppd.PrintDocument
                                Dim ps As System.Drawing.Printing.PageSettings = dlg.Document.DefaultPageSettings
                                PdfPrintDocument.ScaleResolution(ps.PrinterResolution)
                                dlg.SetDesktopBounds(0, 0, w, h)
                                dlg.StartPosition = FormStartPosition.CenterScreen
                                dlg.Name = originalfile
                                ' The dialog's print and edit functions follow the document's own
                                ' permission flags, and EncryptionEnabled is True whenever the
                                ' file returns any encryption info.
                                dlg.DisablePrint = Not document.GrantedPermissions.PrintDocument
                                dlg.DisableModify = Not document.GrantedPermissions.ModifyContents
                                dlg.EncryptionEnabled = enc IsNot Nothing
                                dlg.Password = password
                                dlg.ShowDialog()
                                ' The final size is saved after the dialog closes, so the next
                                ' preview opens at the same size.
                                SaveSetting("BralaTor Systems", "Win2PDF Desktop", "LastWidth", dlg.DesktopBounds.Width.ToString)
                                SaveSetting("BralaTor Systems", "Win2PDF Desktop", "LastHeight", dlg.DesktopBounds.Height.ToString)
                                dismissed = dlg.IsCancelled
                                ' The password from the dialog is kept both for the next loop pass
                                ' and in DesktopModule._password.
                                password = dlg.userpass
                                DesktopModule._password = dlg.userpass
                            End Using
                        End Using
                    End Using
                    ' If activefile was changed while the dialog was open, the earlier file is
                    ' deleted, now that the Using blocks have released it.
                    If activefile <> sourcefile AndAlso IO.File.Exists(sourcefile) Then IO.File.Delete(sourcefile)
                Else
                    ' Without a usable file, the dialog opens with no document but still restores
                    ' and saves its size.
                    Using dlg As New CoolPrintPreviewDialog(Nothing, Nothing)
                        Dim rect As Rectangle = Screen.FromPoint(dlg.Location).WorkingArea
                        Dim w As Integer = CInt(Math.Max(CInt(GetSetting("BralaTor Systems", "Win2PDF Desktop", "LastWidth", rect.Width.ToString)), rect.Width / 4))
                        Dim h As Integer = CInt(Math.Max(CInt(GetSetting("BralaTor Systems", "Win2PDF Desktop", "LastHeight", rect.Height.ToString)), rect.Height / 4))
                        dlg.SetDesktopBounds(0, 0, w, h)
                        dlg.Name = ""
                        dlg.ShowDialog()
                        SaveSetting("BralaTor Systems", "Win2PDF Desktop", "LastWidth", dlg.DesktopBounds.Width.ToString)
                        SaveSetting("BralaTor Systems", "Win2PDF Desktop", "LastHeight", dlg.DesktopBounds.Height.ToString)
                        dismissed = dlg.IsCancelled
                    End Using
                End If
            Catch ex As IncorrectPasswordException
                ' A wrong password prompts for a new one: OK repeats the loop with it, and Cancel
                ' ends the loop with the result still True.
                Console.WriteLine(ex.Message)
                Using dlg As New EnterPDFPassword("")
                    dlg.StartPosition = FormStartPosition.CenterScreen
                    If dlg.ShowDialog() = DialogResult.Cancel Then
                        dismissed = True
                    Else
                        dismissed = False
                        password = dlg.Password
                        DesktopModule._password = dlg.Password
                    End If
                End Using
            Catch ex As Exception
                ' Any other error ends the loop, and the function returns False.
                dismissed = True
                Console.WriteLine(ex.Message)
                WriteToEventLog(String.Format("win2pdf ShowPrintPreview exception, {0}, {1}", ex.Message, ex.ToString), EventLogEntryType.Error, "Win2PDF Desktop", "Application")
                success = False
            End Try
        Loop Until dismissed
        Return success
    End Function

End Module
