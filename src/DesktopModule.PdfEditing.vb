' Shared helpers that use the Docotic PDF library to merge, rotate, split by page count or by
' found text, watermark, and set document information, plus helpers that report a configured text
' field and count pages. Each editing routine registers the license, opens its source with
' _password or an owner password, and checks the permission the operation needs. It then saves
' with creator and producer updates turned off, after setting its own values. When the destination
' names a source, output goes to that name plus PDFTEMP_EXTENSION and is then moved over the
' source. Option Compare Text makes every string = here case-insensitive, including path and mode
' comparisons.
Option Compare Text

Imports System.IO
Imports BitMiracle.Docotic
Imports BitMiracle.Docotic.Pdf
Imports Microsoft.Win32
Imports Win2PDF_Desktop.StartupModule

Partial Public Class DesktopModule



    ''' <summary>
    ''' Looks up the field name configured for PrinterName, reads that field's text through
    ''' CopyPageObjects.GetTextFromField, and writes it to standard output with no trailing newline.
    ''' Returns True only when both the name and the text are non-empty. A missing name is reported
    ''' as an error, while empty text only logs a warning.
    ''' </summary>
    Public Shared Function SetContentField(PrinterName As String, pdfFileName As String, password As String) As Boolean
        Dim bretv As Boolean = False
        Try
            ' The license is registered before any PdfDocument is built, and every routine repeats
            ' this so each can be called on its own.
            LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
            Using myPdf As New BitMiracle.Docotic.Pdf.PdfDocument(pdfFileName, New PdfStandardDecryptionHandler(password))

                Dim fieldname As String = Get_infosetting(PrinterName, REGSTR_AUTO_NAME_CONTENT_FIELD, RegistryValueOptions.None)
                If fieldname.Length > 0 Then
                    Dim contentfield As String = CopyPageObjects.GetTextFromField(myPdf, fieldname)
                    If contentfield.Length > 0 Then
                        ' Switching the console to UTF-8 keeps non-ASCII field text intact for
                        ' whatever reads standard output, and the setting stays in force for later
                        ' console writes in the process.
                        System.Console.OutputEncoding = System.Text.Encoding.GetEncoding("utf-8")
                        Console.Write(contentfield)
                        bretv = True
                    Else
                        WriteToEventLog($"content field not found {pdfFileName}", EventLogEntryType.Warning, WIN2PDF_DESKTOP_VERSION, "Application")
                    End If
                Else
                    DisplayError($"content field definition Not found {pdfFileName}", False)
                End If

            End Using
        Catch ex As Exception
            DisplayException(ex)
        End Try
        Return bretv
    End Function

    ''' <summary>
    ''' Reports only whether AutoNameConfig.GetSearchField finds non-empty text for SearchWord, and
    ''' unlike SetContentField it prints nothing. It is declared without a return type, so the
    ''' Boolean comes back as Object. An empty SearchWord returns False without logging.
    ''' </summary>
    Public Shared Function GetContentSearchField(pdfFileName As String, password As String, SearchWord As String, Optional Length As Integer = 0, Optional multiple_search As Boolean = False, Optional below As Boolean = False)
        Dim bretv As Boolean = False
        Try
            LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
            Using myPdf As New BitMiracle.Docotic.Pdf.PdfDocument(pdfFileName, New PdfStandardDecryptionHandler(password))

                If SearchWord.Length > 0 Then
                    Dim contentfield As String = AutoNameConfig.GetSearchField(myPdf, SearchWord, Length, multiple_search, below)
                    If contentfield.Length > 0 Then
                        bretv = True
                    Else
                        WriteToEventLog($"search field not found {pdfFileName}", EventLogEntryType.Warning, WIN2PDF_DESKTOP_VERSION, "Application")
                    End If
                End If

            End Using
        Catch ex As Exception
            DisplayException(ex)
        End Try
        Return bretv
    End Function

    ''' <summary>
    ''' Empties author, subject, title and keywords and stamps WIN2PDF_PRODUCT as producer and
    ''' creator, in memory only, so the caller must still save the document.
    ''' </summary>
    Private Sub SetPDFInfo(ByRef pdf As PdfDocument)
        pdf.Info.Author = ""
        pdf.Info.Subject = ""
        pdf.Info.Title = ""
        pdf.Info.Keywords = ""
        pdf.Info.Producer = WIN2PDF_PRODUCT
        pdf.Info.Creator = WIN2PDF_PRODUCT
    End Sub

    ''' <summary>
    ''' Always writes to the console and to the event log as an Error. The message box appears only
    ''' when forcemsgbox is set or activefile holds a name, and every caller in this file passes
    ''' False, so there activefile alone decides.
    ''' </summary>
    Public Shared Sub DisplayError(message As String, Optional forcemsgbox As Boolean = False)
        Console.WriteLine(message)
        WriteToEventLog(message, EventLogEntryType.Error, WIN2PDF_DESKTOP_VERSION, "Application")
        If forcemsgbox OrElse (activefile IsNot Nothing AndAlso activefile.Length > 0) Then
            MsgBox(message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, WIN2PDF_DESKTOP_VERSION)
        End If
    End Sub

    ''' <summary>
    ''' Classifies the exception by searching the text of ex.ToString(), which includes inner
    ''' exceptions and stack frames. The first match wins, so text containing both markers is
    ''' treated as an invalid PDF. Only the last branch shows inner-exception detail.
    ''' </summary>
    Public Shared Sub DisplayException(ex As Exception)
        If (ex.ToString().Contains("Unexpected PDF structure")) Then
            WriteExceptionToEventLog($"win2pdf desktop exception, invalid PDF", ex)
            Console.WriteLine("invalid PDF")
            If activefile IsNot Nothing AndAlso activefile.Length > 0 Then
                MsgBox("invalid PDF", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, WIN2PDF_DESKTOP_VERSION)
            End If
        ElseIf (ex.ToString().Contains("System.DllNotFoundException")) Then
            WriteExceptionToEventLog($"win2pdf desktop exception, OCR component missing", ex)
            Console.WriteLine(OCR_REQUIRED_ERROR)
            If activefile IsNot Nothing AndAlso activefile.Length > 0 Then
                MsgBox(OCR_REQUIRED_ERROR, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, WIN2PDF_DESKTOP_VERSION)
            End If
        Else
            Console.WriteLine(ex.Message)
            If activefile IsNot Nothing AndAlso activefile.Length > 0 Then
                If Not ex.InnerException Is Nothing Then
                    MsgBox(ex.Message & " " & ex.InnerException.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, WIN2PDF_DESKTOP_VERSION)
                Else
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, WIN2PDF_DESKTOP_VERSION)
                End If
            End If
            ' MsgBox is modal, so in the interactive case this event log entry is written only
            ' after the user dismisses the box.
            WriteExceptionToEventLog($"win2pdf desktop exception", ex)
            If Not ex.InnerException Is Nothing Then
                Dim WriteMessage As String = $"win2pdf desktop inner exception, {ex.InnerException.Message}"
                WriteToEventLog(WriteMessage, EventLogEntryType.Error, WIN2PDF_DESKTOP_VERSION, "Application")
                Console.WriteLine(WriteMessage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends file2's pages after file1's and writes the result to fileDest. If exactly one input
    ''' exists, it is copied unchanged. If neither exists, opening file1 throws, DisplayException
    ''' handles it, and the result is False because fileDest was already deleted. Only file1 is
    ''' opened with _password, and file2 is appended by path.
    ''' </summary>
    Public Shared Function DocoticMergeDocuments(file1 As String, file2 As String, fileDest As String) As Boolean
        Try
            Dim destSameAsFirst As Boolean = False
            Dim destSameAsSecond As Boolean = False

            ' Because this is ElseIf, only one flag can be set, so a call with all three paths
            ' equal is handled as writing over file1.
            If file1 = fileDest Then
                destSameAsFirst = True
                fileDest = fileDest & PDFTEMP_EXTENSION
            ElseIf file2 = fileDest Then
                destSameAsSecond = True
                fileDest = fileDest & PDFTEMP_EXTENSION
            End If

            ' This clears the real destination or a temp file left behind by an earlier in-place
            ' run, so the later Copy or Save does not collide with it.
            If File.Exists(fileDest) Then
                File.Delete(fileDest)
            End If
            ' Example: if file1 is missing and file2 exists, file2 is copied. If both exist or
            ' both are missing, the Docotic merge branch runs.
            If File.Exists(file1) AndAlso Not File.Exists(file2) Then
                File.Copy(file1, fileDest)
            ElseIf Not File.Exists(file1) AndAlso File.Exists(file2) Then
                File.Copy(file2, fileDest)
            Else
                LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
                Using myPdf As New BitMiracle.Docotic.Pdf.PdfDocument(file1, New PdfStandardDecryptionHandler(_password))
                    ' When appending is refused, nothing is saved, fileDest stays absent and the
                    ' function returns False.
                    If Not myPdf.GrantedPermissions.AssembleDocument Then
                        DisplayError($"document permissions do not allow appending", False)
                    Else
                        Dim saveoptionspdfa As New PdfSaveOptions With {
                            .UpdateCreator = False,
                            .UpdateProducer = False
                        }
                        ' PDF/A output is requested only when file1 already claims a conformance
                        ' level, so a plain PDF is not converted.
                        If myPdf.GetPdfaConformance() <> PdfaConformance.None Then
                            saveoptionspdfa.ProducePdfA = True
                        End If

                        myPdf.Append(file2)
                        ' These explicit producer and creator values survive because the save
                        ' options turn automatic updates off. SyncMetadata then aligns the XMP
                        ' metadata with the info values before saving.
                        myPdf.Info.Producer = GetPDFProducerString()
                        myPdf.Info.Creator = WIN2PDF_DESKTOP_VERSION
                        myPdf.SyncMetadata(False)
                        myPdf.Save(fileDest, saveoptionspdfa)
                        Using myPdf2 As New BitMiracle.Docotic.Pdf.PdfDocument(fileDest)
                            myPdf2.Info.Author = myPdf.Info.Author
                            myPdf2.Info.Subject = myPdf.Info.Subject
                            myPdf2.Info.Title = myPdf.Info.Title
                            myPdf2.Info.Author = myPdf.Info.Author
                            myPdf2.Info.Keywords = myPdf.Info.Keywords
                        End Using
                    End If
                End Using
            End If

            ' The original is deleted and the temp file is moved into its place. fileDest is then
            ' pointed back at the original name so the final check tests the replaced file.
            If destSameAsFirst AndAlso File.Exists(fileDest) Then
                File.Delete(file1)
                File.Move(fileDest, file1)
                fileDest = file1
            ElseIf destSameAsSecond AndAlso File.Exists(fileDest) Then
                File.Delete(file2)
                File.Move(fileDest, file2)
                fileDest = file2
            End If

        Catch ex As Exception
            DisplayException(ex)
        End Try
        ' Success is judged only by a non-empty file at fileDest, not by which branch ran. A
        ' permission refusal or an in-place save that never happened therefore gives False.
        Return File.Exists(fileDest) AndAlso My.Computer.FileSystem.GetFileInfo(fileDest).Length > 0
    End Function

    ''' <summary>
    ''' rotation is in degrees and must be 0, 90, 180 or 270. pagenum is 1-based, and 0 means every
    ''' page. The chosen value replaces each page's rotation rather than adding to it. Example:
    ''' pagenum 3 sets Pages(2).
    ''' </summary>
    Public Shared Function DocoticRotatePage(file1 As String, rotation As Integer, pagenum As Integer, fileDest As String) As Boolean
        Dim bRotation As PdfRotation = PdfRotation.None
        Dim error1 As Boolean = False

        Select Case rotation
            Case 0
                bRotation = PdfRotation.None
            Case 90
                bRotation = PdfRotation.Rotate90
            Case 180
                bRotation = PdfRotation.Rotate180
            Case 270
                bRotation = PdfRotation.Rotate270
            Case Else
                DisplayError($"invalid rotation {rotation}", False)
                error1 = True
        End Select

        ' With an invalid rotation, nothing is opened or deleted, and the return value reflects
        ' whatever already sits at fileDest.
        If error1 = False Then
            Try
                Dim destSameAsFirst As Boolean = False
                If file1 = fileDest Then
                    destSameAsFirst = True
                    fileDest = fileDest & PDFTEMP_EXTENSION
                End If

                If File.Exists(fileDest) Then
                    File.Delete(fileDest)
                End If

                LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
                Using myPdf As New BitMiracle.Docotic.Pdf.PdfDocument(file1, New PdfStandardDecryptionHandler(_password))
                    If Not myPdf.GrantedPermissions.ModifyContents Then
                        DisplayError($"document permissions do not allow rotation", False)
                    Else
                        Dim saveoptionspdfa As New PdfSaveOptions With {
                            .ProducePdfA = myPdf.GetPdfaConformance(),
                            .UpdateCreator = False,
                            .UpdateProducer = False
                        }
                        If pagenum = 0 Then
                            For Each page As PdfPage In myPdf.Pages
                                page.Rotation = bRotation
                            Next

                            myPdf.Info.Producer = GetPDFProducerString()
                            myPdf.Info.Creator = WIN2PDF_DESKTOP_VERSION
                            myPdf.SyncMetadata(False)
                            myPdf.Save(fileDest, saveoptionspdfa)
                        ElseIf pagenum <= myPdf.PageCount Then
                            myPdf.Pages(pagenum - 1).Rotation = bRotation
                            myPdf.Info.Producer = GetPDFProducerString()
                            myPdf.Info.Creator = WIN2PDF_DESKTOP_VERSION
                            myPdf.SyncMetadata(False)
                            myPdf.Save(fileDest, saveoptionspdfa)
                        Else
                            DisplayError($"invalid page number for pdf {file1}, page number {pagenum}, number of pages {myPdf.PageCount}", False)
                        End If
                    End If
                End Using
                If destSameAsFirst AndAlso File.Exists(fileDest) Then
                    File.Delete(file1)
                    File.Move(fileDest, file1)
                    fileDest = file1
                End If
            Catch ex As Exception
                DisplayException(ex)
            End Try
        End If
        Return File.Exists(fileDest) AndAlso My.Computer.FileSystem.GetFileInfo(fileDest).Length > 0
    End Function

    ''' <summary>
    ''' Writes the document produced by pdf.CopyPages(pagenum, pagesplit) to destfilename, replacing
    ''' any existing file. PDF/A output follows the source's conformance level.
    ''' </summary>
    Private Shared Sub SplitPage(pdf As PdfDocument, destfilename As String, pagenum As Integer, pagesplit As Integer)

        Using destpdf As PdfDocument = pdf.CopyPages(pagenum, pagesplit)
            pdf.RemoveUnusedResources()

            Dim saveoptionspdfa As New PdfSaveOptions With {
                .ProducePdfA = pdf.GetPdfaConformance,
                .UpdateCreator = False,
                .UpdateProducer = False
            }
            If File.Exists(destfilename) Then
                File.Delete(destfilename)
            End If
            destpdf.SyncMetadata(False)
            destpdf.Save(destfilename, saveoptionspdfa)
        End Using
    End Sub

    ''' <summary>
    ''' Cuts sourcefile into runs of splitpageincrement pages, named &lt;source base
    ''' name&gt;.&lt;first page&gt;.pdf inside destfolder, which is created if needed. A non-numeric
    ''' increment fails the implicit conversion and goes to DisplayException.
    ''' </summary>
    Public Shared Function DocoticSplitPDF(sourcefile As String, destfolder As String, splitpageincrement As String, Optional oddpages As Boolean = False) As Boolean
        Dim splitfile As String = ""

        Try

            LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)

            Using myPdf As New BitMiracle.Docotic.Pdf.PdfDocument(sourcefile, New PdfStandardDecryptionHandler(_password))

                If Not myPdf.GrantedPermissions.AssembleDocument Then
                    DisplayError("Document permissions don't allow page extraction", False)
                Else
                    ' The string increment is converted implicitly, for example "3" becomes 3.
                    Dim splitpage As Integer = splitpageincrement
                    Dim firstpage As Integer = 1

                    If Not IO.Directory.Exists(destfolder) Then
                        IO.Directory.CreateDirectory(destfolder)
                    End If

                    ' Example with oddpages, increment 2 and 6 pages: page 1 alone goes to .1.pdf,
                    ' then the loop writes .2.pdf (2-3), .4.pdf (4-5) and .6.pdf (requested range
                    ' 6-7). Any increment other than 2 sets splitpage to 0, so no pages are split.
                    If oddpages Then
                        If splitpageincrement = 2 Then
                            splitfile = destfolder & "\" & System.IO.Path.GetFileNameWithoutExtension(sourcefile) & ".1.pdf"
                            DocoticExtractDocumentPages(myPdf, 1, 1, splitfile)
                            firstpage = 2
                        Else
                            'bogus error
                            splitpage = 0
                            DisplayError("Invalid page increment count. Must be 2 for oddpages.", False)
                        End If
                    End If

                    ' This guard keeps a zero or negative step out of the For loop, where a step
                    ' of 0 would never end. Example: 7 pages with step 3 gives the ranges 1-3, 4-6
                    ' and 7-9. The last range's end can pass PageCount and is handed to
                    ' DocoticExtractDocumentPages as is.
                    If splitpage > 0 Then
                        For iterate As Integer = firstpage To myPdf.PageCount Step splitpage
                            splitfile = destfolder & "\" & System.IO.Path.GetFileNameWithoutExtension(sourcefile) & "." & iterate.ToString & ".pdf"
                            DocoticExtractDocumentPages(myPdf, iterate, iterate + splitpage - 1, splitfile)
                        Next
                    End If
                End If
            End Using
        Catch ex As Exception
            DisplayException(ex)
        End Try
        ' Only the last file written is checked. A refused permission leaves splitfile empty, and
        ' File.Exists("") gives False.
        Return File.Exists(splitfile) AndAlso My.Computer.FileSystem.GetFileInfo(splitfile).Length > 0
    End Function

    ''' <summary>
    ''' Gets text for one 1-based page from DocoticExtractTextDocument through a temporary file,
    ''' then scans it line by line for SearchWord. IndexOf is case-sensitive regardless of Option
    ''' Compare Text. A phrase broken across two lines of extracted text does not match. The temp
    ''' file is deleted only when extraction reports success.
    ''' </summary>
    Private Shared Function FindPageContent(pdf As PdfDocument, SearchWord As String, pageNum As Integer)
        Dim bretv As Object = False
        If SearchWord.Length > 0 And Not IsNothing(pdf) Then
            Dim splittxtfile As String = MyGetTempFileName()
            If DocoticExtractTextDocument(pdf, splittxtfile, 0, pageNum) Then
                'search for the page
                Using reader As New System.IO.StreamReader(splittxtfile)
                    While reader.Peek() >= 0
                        If reader.ReadLine().IndexOf(SearchWord) >= 0 Then
                            bretv = True
                            Exit While
                        End If
                    End While
                End Using
                File.Delete(splittxtfile)
            End If
        End If

        Return bretv
    End Function

    ''' <summary>
    ''' Splits sourcefile at every page containing search. With splitafter, a matching page ends its
    ''' piece; without it, a matching page starts a new piece. Files are named
    ''' &lt;base&gt;.&lt;first page&gt;.pdf in destfolder. If no page matches, nothing is written
    ''' and the result is False.
    ''' </summary>
    Public Shared Function DocoticSplitWithSearch(sourcefile As String, destfolder As String, search As String, splitafter As Boolean) As Boolean
        Dim bretv As Boolean = False
        Dim splitfile As String = ""
        Try

            LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)

            Using MyPdf As New BitMiracle.Docotic.Pdf.PdfDocument(sourcefile, New PdfStandardDecryptionHandler(_password))
                If Not MyPdf.GrantedPermissions.AssembleDocument Then
                    DisplayError("Document permissions don't allow page extraction", False)
                Else
                    Dim startpage As Integer = 1
                    If Not IO.Directory.Exists(destfolder) Then
                        IO.Directory.CreateDirectory(destfolder)
                    End If

                    ' Each page is extracted to its own temp text file, so the cost grows with the
                    ' page count.
                    For iterate As Integer = 1 To MyPdf.PageCount
                        If FindPageContent(MyPdf, search, iterate) Then
                            bretv = True
                            splitfile = destfolder & "\" & System.IO.Path.GetFileNameWithoutExtension(sourcefile) & "." & startpage.ToString & ".pdf"
                            If splitafter Then
                                DocoticExtractDocumentPages(MyPdf, startpage, iterate, splitfile)
                                startpage = iterate + 1
                            Else
                                ' When page 1 matches with splitafter False, there is nothing
                                ' before it to write, and startpage stays 1.
                                If iterate > 1 Then
                                    DocoticExtractDocumentPages(MyPdf, startpage, iterate - 1, splitfile)
                                End If
                                startpage = iterate
                            End If
                        End If
                    Next
                    'make sure last pages get split
                    If bretv = True AndAlso startpage <= MyPdf.PageCount Then
                        bretv = True
                        ' Example with 5 pages and a match on page 3: with splitafter, pages 1-3
                        ' went to .1.pdf and 4-5 go here to .4.pdf. Without splitafter, pages 1-2
                        ' went to .1.pdf and 3-5 go here to .3.pdf. With splitafter and a match on
                        ' the last page, startpage passes PageCount and nothing more is written.
                        splitfile = destfolder & "\" & System.IO.Path.GetFileNameWithoutExtension(sourcefile) & "." & startpage.ToString & ".pdf"
                        DocoticExtractDocumentPages(MyPdf, startpage, MyPdf.PageCount, splitfile)
                    End If
                End If
            End Using
        Catch ex As Exception
            DisplayException(ex)
        End Try

        ' True means at least one page matched. It does not confirm that the files were written.
        Return bretv
    End Function

    ''' <summary>
    ''' Draws a page of filewatermark over or under pages of file1 and saves to fileDest, optionally
    ''' encrypted with passwordOwner. excludepre and excludepost choose which pages are stamped. In
    ''' the link modes the two files swap roles and each page index gets its own source page. The
    ''' destination may equal either input.
    ''' </summary>
    Public Shared Function DocoticWatermarkPDF(file1 As String, filewatermark As String, fileDest As String, mode As String, excludepre As Integer, excludepost As Integer, Optional keyStoreOwner As String = "", Optional passwordOwner As String = "") As Boolean
        Try
            Dim background As Boolean = False
            Dim passwordSource As String = ""
            Dim passwordBackground As String = ""

            ' Any mode other than the two link modes takes the plain overlay path, including
            ' "watermark" and "background". The comparison ignores case.
            If mode = "watermarklink" Or mode = "backgroundlink" Then
                'reverse order of file1 and filewatermark
                'the underlying watermark code will always build the watermark based
                'on file1 with filewatermark being a layer on file1
                'the user wants file1 to overlay filewatermark
                Dim atemp As String
                atemp = file1
                file1 = filewatermark
                filewatermark = atemp
                background = True

                'watermark file's password
                passwordBackground = _password
                ' In both branches the password ends up on the caller's original file1. The
                ' caller's other file is opened with an empty password unless the key store path
                ' at the watermark open applies.
                If passwordOwner.Length > 0 Then
                    passwordBackground = passwordOwner
                End If
            Else
                'source file's password
                passwordSource = _password
                If passwordOwner.Length > 0 Then
                    passwordSource = passwordOwner
                End If
            End If

            ' In the link modes the caller's file is filewatermark, and writing over it is the same
            ' case as writing over file1.
            Dim destSameAsFirst As Boolean = False
            Dim sourceDest As String = fileDest
            If file1 = fileDest OrElse filewatermark = fileDest Then
                destSameAsFirst = True
                fileDest = fileDest & PDFTEMP_EXTENSION
            End If
            If File.Exists(fileDest) Then
                File.Delete(fileDest)
            End If

            LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)

            Using myPdf As New BitMiracle.Docotic.Pdf.PdfDocument(file1, New PdfStandardDecryptionHandler(passwordSource))
                ' Supplying an owner password skips the ModifyContents permission check.
                If (passwordOwner.Length = 0) AndAlso Not myPdf.GrantedPermissions.ModifyContents Then
                    DisplayError("Document permissions do not allow watermarks.", False)
                Else
                    ' Both keyStoreOwner and passwordOwner must be non-empty to use public-key
                    ' decryption. Otherwise the watermark document opens with passwordBackground,
                    ' which is still empty outside the link modes.
                    Using myWatermarkPdf As BitMiracle.Docotic.Pdf.PdfDocument = If((keyStoreOwner.Length > 0) AndAlso (passwordOwner.Length > 0), New PdfDocument(filewatermark, New PdfPublicKeyDecryptionHandler(keyStoreOwner, passwordOwner)), New PdfDocument(filewatermark, New PdfStandardDecryptionHandler(passwordBackground)))
                        ' Outside the link modes, this single XObject from the watermark's first
                        ' page is drawn on every stamped page.
                        Dim xobj As PdfXObject = myPdf.CreateXObject(myWatermarkPdf.Pages(0))
                        ' current is the first stamped 0-based page index and start is one past
                        ' the last, so the stamped pages are current to start-1.
                        Dim start As Integer = myPdf.PageCount
                        Dim current As Integer = 0
                        Dim final As Integer = start
                        ' "background" and "watermarklink" draw the XObject behind the existing
                        ' page content. In "backgroundlink" the caller's file1 pages are drawn on
                        ' top of the caller's watermark file.
                        If (mode = "background") OrElse (mode = "watermarklink") Then
                            xobj.DrawOnBackground = True
                        End If
                        ' In the link modes the range is sized by myWatermarkPdf, which now holds
                        ' the caller's file1. final records the full count for the trailing insert
                        ' loop.
                        If background Then
                            final = myWatermarkPdf.PageCount
                            start = myWatermarkPdf.PageCount
                        End If

                        Dim saveoptionsProtection As New PdfSaveOptions With {
                            .ProducePdfA = myPdf.GetPdfaConformance(),
                            .UpdateCreator = False,
                            .UpdateProducer = False
                        }
                        If passwordOwner.Length > 0 Then
                            saveoptionsProtection.EncryptionHandler = New PdfStandardEncryptionHandler(passwordOwner, _password)
                        End If

                        If excludepre < 0 Then
                            'exceptions trump inclusion
                            excludepre = Math.Abs(excludepre)
                            ' A negative excludepre keeps only the first |excludepre| pages.
                            ' Example: 10 pages and -3 give start 3, so indices 0-2 are stamped. A
                            ' count at or above the page count stamps all pages.
                            If excludepre < start Then
                                start = excludepre
                            End If
                        ElseIf excludepost < 0 Then
                            'exceptions trump inclusion
                            excludepost = Math.Abs(excludepost)
                            ' A negative excludepost keeps only the last |excludepost| pages.
                            ' Example: 10 pages and -3 give current 7, so indices 7-9 are stamped.
                            If excludepost < start Then
                                current = start - excludepost
                            End If
                        Else

                            ' Non-negative values skip pages at each end. Example: 10 pages with
                            ' excludepre 2 and excludepost 1 give start 9 and current 2, so
                            ' indices 2-8 (pages 3-9) are stamped. If excludepost is at least the
                            ' page count, start becomes 0 and nothing is drawn.
                            If start > excludepost Then
                                start = start - excludepost
                            Else
                                start = 0
                            End If

                            ' current is capped at start, so the stamping loop is empty when
                            ' excludepre reaches past the remaining range.
                            If start > excludepre Then
                                current = excludepre
                            Else
                                current = start
                            End If
                        End If

                        ' With start 0, no drawing happens, but the file is still saved with the
                        ' new producer and creator.
                        If start > 0 Then
                            ' In the link modes, each leading index below current gets a new page
                            ' inserted at i, with page i of myWatermarkPdf drawn across its full
                            ' size. At i = 0 the page pushed to index 1 is removed.
                            If background AndAlso current > 0 Then
                                For i As Integer = 0 To current - 1
                                    xobj = myPdf.CreateXObject(myWatermarkPdf.Pages(i))
                                    myPdf.InsertPage(i)
                                    myPdf.Pages(i).Canvas.DrawXObject(xobj, 0, 0, myPdf.Pages(i).Width, myPdf.Pages(i).Height, 0)

                                    If i = 0 Then
                                        'happens because first page is deleted
                                        myPdf.RemovePage(i + 1)
                                    End If
                                Next
                            End If

                            ' The XObject is stretched from origin 0,0 to each target page's own
                            ' width and height, so differing page sizes still get full coverage.
                            For i As Integer = current To start - 1
                                ' In the link modes, every index after 0 takes its XObject from
                                ' the matching page of myWatermarkPdf. file1 is appended to myPdf
                                ' before page i is drawn on.
                                If background AndAlso (i > 0) Then
                                    xobj = myPdf.CreateXObject(myWatermarkPdf.Pages(i))
                                    If mode = "watermarklink" Then
                                        xobj.DrawOnBackground = True
                                    End If
                                    myPdf.Append(file1)
                                End If
                                myPdf.Pages(i).Canvas.DrawXObject(xobj, 0, 0, myPdf.Pages(i).Width, myPdf.Pages(i).Height, 0)
                            Next


                            ' This runs in the link modes when exclusions pulled start below
                            ' final. Example: 10 pages with excludepost 2 give start 8 and final
                            ' 10, so pages are inserted at indices 8-9, each carrying the matching
                            ' page of myWatermarkPdf.
                            If background AndAlso start < final Then
                                For i As Integer = start To final - 1
                                    xobj = myPdf.CreateXObject(myWatermarkPdf.Pages(i))
                                    myPdf.InsertPage(i)
                                    myPdf.Pages(i).Canvas.DrawXObject(xobj, 0, 0, myPdf.Pages(i).Width, myPdf.Pages(i).Height, 0)
                                Next
                            End If

                        End If

                        'special case:  if the original file has one, the watermark
                        'code actually takes one off and re-inserts it upon save,
                        'so when we get it back, we need to set the attributes as if
                        'this was not a concern
                        myPdf.Info.Producer = GetPDFProducerString()
                        myPdf.Info.Creator = WIN2PDF_DESKTOP_VERSION
                        myPdf.SyncMetadata(False)
                        ' The save uses the encryption handler from above whenever passwordOwner
                        ' was given.
                        myPdf.Save(fileDest, saveoptionsProtection)
                        ' The output is opened with the owner password it was saved with, and saved
                        ' again beside itself, then moved over it.
                        If background Then
                            ' In the link modes this copies the descriptive info of
                            ' myWatermarkPdf, which holds the caller's file1, into the output. It
                            ' saves to a sibling temp name and then replaces the output with it.
                            Using myPdf2 As New BitMiracle.Docotic.Pdf.PdfDocument(fileDest, New PdfStandardDecryptionHandler(passwordOwner))
                                myPdf2.Info.Author = myWatermarkPdf.Info.Author
                                myPdf2.Info.Subject = myWatermarkPdf.Info.Subject
                                myPdf2.Info.Title = myWatermarkPdf.Info.Title
                                myPdf2.Info.Author = myWatermarkPdf.Info.Author
                                myPdf2.Info.Keywords = myWatermarkPdf.Info.Keywords
                                myPdf2.Save(fileDest & PDFTEMP_EXTENSION, saveoptionsProtection)
                            End Using
                            File.Delete(fileDest)
                            File.Move(fileDest & PDFTEMP_EXTENSION, fileDest)
                        End If
                    End Using
                End If
            End Using
            ' sourceDest keeps the caller's destination path, and the temp output is moved onto
            ' it.
            If destSameAsFirst AndAlso File.Exists(fileDest) Then
                File.Delete(sourceDest)
                File.Move(fileDest, sourceDest)
                fileDest = sourceDest
            End If
        Catch ex As Exception
            DisplayException(ex)
        End Try

        ' The result is False whenever the output is missing or empty, including after a
        ' permission refusal.
        Return File.Exists(fileDest) AndAlso My.Computer.FileSystem.GetFileInfo(fileDest).Length > 0
    End Function

    ''' <summary>
    ''' A Nothing argument leaves that info field unchanged, while an empty string clears it.
    ''' Example: Title "" removes the title, but Title Nothing keeps the existing one.
    ''' </summary>
    Public Shared Function DocoticSetDocumentInfo(file1 As String, fileDest As String, Optional Author As String = Nothing, Optional Subject As String = Nothing, Optional Title As String = Nothing, Optional Keywords As String = Nothing, Optional Producer As String = Nothing, Optional Creator As String = Nothing) As Boolean
        Try
            Dim destSameAsFirst As Boolean = False
            If file1 = fileDest Then
                destSameAsFirst = True
                fileDest = fileDest & PDFTEMP_EXTENSION
            End If
            If File.Exists(fileDest) Then
                File.Delete(fileDest)
            End If
            LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
            Using myPdf As New BitMiracle.Docotic.Pdf.PdfDocument(file1, New PdfStandardDecryptionHandler(_password))
                If Not myPdf.GrantedPermissions.ModifyContents Then
                    DisplayError("Document permissions do not allow document information to be updated", False)
                Else
                    If Not Author Is Nothing Then
                        myPdf.Info.Author = Author
                    End If
                    If Not Subject Is Nothing Then
                        myPdf.Info.Subject = Subject
                    End If
                    If Not Title Is Nothing Then
                        myPdf.Info.Title = Title
                    End If
                    If Not Keywords Is Nothing Then
                        myPdf.Info.Keywords = Keywords
                    End If
                    If Not Producer Is Nothing Then
                        myPdf.Info.Producer = Producer
                    End If
                    If Not Creator Is Nothing Then
                        myPdf.Info.Creator = Creator
                    End If

                    ' With automatic updates off, the given Producer and Creator, or the file's
                    ' existing ones, are saved exactly as they stand.
                    Dim saveoptionspdfa As New PdfSaveOptions With {
                        .ProducePdfA = myPdf.GetPdfaConformance,
                        .UpdateCreator = False,
                        .UpdateProducer = False
                    }
                    myPdf.SyncMetadata(False)
                    myPdf.Save(fileDest, saveoptionspdfa)
                End If
            End Using
            If destSameAsFirst AndAlso File.Exists(fileDest) Then
                File.Delete(file1)
                File.Move(fileDest, file1)
                fileDest = file1
            End If
        Catch ex As Exception
            DisplayException(ex)
        End Try
        Return File.Exists(fileDest) AndAlso My.Computer.FileSystem.GetFileInfo(fileDest).Length > 0
    End Function

    Public Shared Function DocoticSetDocumentInfoFromPrinter(file1 As String, fileDest As String) As Boolean
        ' Every value Get_infosetting returns, even an empty string, is written, because only
        ' Nothing skips a field. Creator is always WIN2PDF_DESKTOP_VERSION.
        Return DocoticSetDocumentInfo(file1, fileDest,
                                  Get_infosetting(StartupModule.PrinterName, REGSTR_PDFAUTHOR, RegistryValueOptions.None),
                                  Get_infosetting(StartupModule.PrinterName, REGSTR_PDFSUBJECT, RegistryValueOptions.None),
                                  Get_infosetting(StartupModule.PrinterName, REGSTR_PDFTITLE, RegistryValueOptions.None),
                                  Get_infosetting(StartupModule.PrinterName, REGSTR_PDFKEYWORDS, RegistryValueOptions.None),
                                  Get_infosetting(StartupModule.PrinterName, REGSTR_PDFPRODUCER, RegistryValueOptions.None),
                                  WIN2PDF_DESKTOP_VERSION)
    End Function

    ''' <summary>
    ''' Builds the printer driver folder under the system directory.
    ''' Environment.Is64BitOperatingSystem chooses x64\3 or w32x86\3 by OS bitness, not process
    ''' bitness.
    ''' </summary>
    Public Shared Function GetPrinterDriverDirectory() As String
        Dim printerdriverdir As String = Environment.SystemDirectory
        If Environment.Is64BitOperatingSystem Then
            printerdriverdir = printerdriverdir & "\spool\drivers\x64\3"
        Else
            printerdriverdir = printerdriverdir & "\spool\drivers\w32x86\3"
        End If

        Return printerdriverdir
    End Function

    Private Shared Function ITextGetNumPages(fileName As String) As Integer
        ' The page count is the integer MyShell returns from running win2pdfe.exe numpages from
        ' the driver folder. A negative result is treated as 0.
        Dim numpages As Integer = MyShell(GetPrinterDriverDirectory() & "\win2pdfe.exe numpages """ & fileName, True)
        If numpages < 0 Then
            numpages = 0
        End If
        Return numpages
    End Function

    ''' <summary>
    ''' Counts pages by opening fileName with _password. There is no Try here, so open failures
    ''' propagate to the caller.
    ''' </summary>
    Private Shared Function DocoticGetNumPages(fileName As String) As Integer
        Dim numpages As Integer
        Using myPdf As New BitMiracle.Docotic.Pdf.PdfDocument(fileName, New PdfStandardDecryptionHandler(_password))
            numpages = myPdf.PageCount
        End Using
        If numpages < 0 Then
            numpages = 0
        End If
        Return numpages
    End Function

End Class
