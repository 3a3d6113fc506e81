' Wraps the Docotic PDF library for the shared DesktopModule class, plus license checks and form
' centering. The PDF code reads encryption permissions, checks and raises a file's PDF version,
' counts, deletes and extracts pages, encrypts with owner and user passwords, and extracts text.
' Most PDF methods register the library license data and open the file with the shared _password
' through a standard decryption handler. The methods that write a file stamp Producer and Creator
' themselves and turn off the library's own updates of those fields. When the output path equals
' the input path, the code saves to a temporary path and replaces the original only after the
' save. Option Compare Text makes the string comparisons here case-insensitive, including
' file-path equality, version keywords and encryption-type keywords.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Printing
Imports System.Drawing.Printing

Imports BitMiracle.Docotic.Pdf

Imports Win2PDF_Desktop.NetSparkleUpdater.Enums
Imports Win2PDF_Desktop.NetSparkleUpdater.Interfaces
Imports Win2PDF_Desktop.NetSparkleUpdater.SparkleUpdater
Imports System.Runtime.InteropServices


Partial Public Class DesktopModule



#Region "PDF Parameters"

#Region "PDFPermissions"


    ''' <summary>
    ''' Returns the permission flags the shared _password grants for the file. An unencrypted file
    ''' reports Everything from its encryption info alone, without being opened as a document.
    ''' </summary>
    Private Shared Function DocoticGetDocumentPermissionFlags(ByVal fileName As String) As PdfPermissionFlags
        Dim flags As PdfPermissionFlags = PdfPermissionFlags.Everything

        Dim info = PdfDocument.GetEncryptionInfo(fileName)
        If info.Algorithm = PdfEncryptionAlgorithm.None Then
            flags = PdfPermissionFlags.Everything
        Else
            Using doc = New PdfDocument(fileName, New PdfStandardDecryptionHandler(_password))
                flags = doc.GrantedPermissions.Flags
            End Using
        End If

        Return flags
    End Function

#End Region

#Region "PDFVersion"

    ''' <summary>
    ''' Maps a version keyword to the library enum. Both "1" and "1.0" give Pdf10, and any other
    ''' string, such as "2.0" or "", throws ArgumentException; SetPDFVersion catches that exception
    ''' to report an invalid version.
    ''' </summary>
    Private Shared Function StringToPDFVer(ByVal Version As String) As PdfVersion

        Select Case Version
            Case "1"
                Return PdfVersion.Pdf10
            Case "1.0"
                Return PdfVersion.Pdf10
            Case "1.1"
                Return PdfVersion.Pdf11
            Case "1.2"
                Return PdfVersion.Pdf12
            Case "1.3"
                Return PdfVersion.Pdf13
            Case "1.4"
                Return PdfVersion.Pdf14
            Case "1.5"
                Return PdfVersion.Pdf15
            Case "1.6"
                Return PdfVersion.Pdf16
            Case "1.7"
                Return PdfVersion.Pdf17
        End Select
        Throw New ArgumentException()

    End Function

    ''' <summary>
    ''' Opens the document with the shared _password only to read its header version. Errors from
    ''' opening the file go to the caller.
    ''' </summary>
    Private Shared Function GetPDFVersion(ByVal pdffile As String) As PdfVersion
        Dim exsistingPDFVersion As PdfVersion = PdfVersion.Pdf10
        Using doc As PdfDocument = New PdfDocument(pdffile, New PdfStandardDecryptionHandler(_password))
            exsistingPDFVersion = doc.Version
        End Using
        Return exsistingPDFVersion
    End Function

    ''' <summary>
    ''' Gives each version a numeric value so that versions can be ordered. SetPDFVersion uses it to
    ''' refuse downgrades.
    ''' </summary>
    Private Shared Function PDFVersionToDouble(ByVal pdfver As PdfVersion) As Double
        Select Case pdfver
            Case PdfVersion.Pdf10
                Return 1.0
            Case PdfVersion.Pdf11
                Return 1.1
            Case PdfVersion.Pdf12
                Return 1.2
            Case PdfVersion.Pdf13
                Return 1.3
            Case PdfVersion.Pdf14
                Return 1.4
            Case PdfVersion.Pdf15
                Return 1.5
            Case PdfVersion.Pdf16
                Return 1.6
            Case PdfVersion.Pdf17
                Return 1.7
        End Select
        Throw New ArgumentException()
    End Function

    Public Shared Function GetPDFVersionDouble(ByVal pdffile As String) As Double
        Return PDFVersionToDouble(GetPDFVersion(pdffile))
    End Function

    ''' <summary>
    ''' Throws ArgumentException for an unknown version string instead of returning False.
    ''' </summary>
    Public Shared Function CheckPDFVersion(ByVal pdffile As String, ByVal version As String) As Boolean
        Dim returnval As Boolean = False

        If StringToPDFVer(version) = GetPDFVersion(pdffile) Then
            returnval = True
        End If
        Return returnval
    End Function

    ''' <summary>
    ''' Writes inputfile to outputfile at the requested version and returns True only when the
    ''' result can be confirmed. An equal version is copied byte for byte, a lower one is refused,
    ''' and a higher one is re-saved and then reopened to check its version.
    ''' </summary>
    Private Shared Function SetPDFVersion(ByVal inputfile As String, ByVal version As String, ByVal outputfile As String) As Boolean
        Dim returnval As Boolean = False

        Try
            BitMiracle.Docotic.LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
            returnval = False
            Dim desiredPDFVer = DesktopModule.StringToPDFVer(version)

            Dim samePDFversion As Boolean = False
            Dim exsistingPDFVersion As PdfVersion = GetPDFVersion(inputfile)
            If exsistingPDFVersion = desiredPDFVer Then
                samePDFversion = True
            ElseIf PDFVersionToDouble(desiredPDFVer) < PDFVersionToDouble(exsistingPDFVersion) Then
                DisplayError(String.Format("can't lower existing PDF version"), False)
                Return False
            Else
                Using doc As PdfDocument = New PdfDocument(inputfile, New PdfStandardDecryptionHandler(_password))
                    ' Object streams are switched off in the re-save, and Creator and Producer are
                    ' set by hand rather than by the library.
                    Dim saveOptions As PdfSaveOptions = New PdfSaveOptions() With {
                        .Version = desiredPDFVer,
                        .UpdateCreator = False, .UpdateProducer = False, .UseObjectStreams = False}
                    doc.Info.Producer = GetPDFProducerString()
                    doc.Info.Creator = DesktopModule.WIN2PDF_DESKTOP_VERSION
                    doc.Save(outputfile, saveOptions)
                End Using
            End If

            If samePDFversion Then
                ' With the same version, the file is copied unchanged, so its metadata is not
                ' restamped.
                File.Copy(inputfile, outputfile, True)
                returnval = True
            Else
                ' A re-saved file counts as a success only if reopening it shows the requested
                ' version.
                returnval = CheckPDFVersion(outputfile, version)
            End If

        Catch ex As ArgumentException
            DisplayError(String.Format("invalid PDF version {0}", version), False)
        Catch ex As Exception
            DisplayException(ex)
        End Try

        Return returnval
    End Function


#End Region

    ''' <summary>
    ''' The Docotic count comes first; a result of 0 switches to the ITextGetNumPages count for the
    ''' same file.
    ''' </summary>
    Public Shared Function GetNumPages(ByVal fileName As String) As Integer
        BitMiracle.Docotic.LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
        Dim cnt = DesktopModule.DocoticGetNumPages(fileName)
        If cnt = 0 Then
            cnt = DesktopModule.ITextGetNumPages(fileName)
        End If
        Return cnt
    End Function

    ''' <summary>
    ''' Removes the 1-based inclusive page range pagesFrom..pagesTo and writes the result to
    ''' destfilename. The result is True when a non-empty output file exists.
    ''' </summary>
    Private Shared Function DocoticDeletePages(ByVal fileName As String, ByVal pagesFrom As Integer, ByVal pagesTo As Integer, ByVal destfilename As String) As Boolean
        Try
            Dim samefile As Boolean = False
            ' When the output path equals the input path, the document is saved to a temporary
            ' sibling path and then moved over the original. This keeps the source file intact
            ' while the document is open.
            If (fileName = destfilename) Then
                samefile = True
                destfilename = fileName & PDFTEMP_EXTENSION
            End If

            ' Removing a stale output first means that a run which saves nothing leads to a False
            ' result rather than a leftover file.
            If File.Exists(destfilename) Then
                File.Delete(destfilename)
            End If

            BitMiracle.Docotic.LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
            Using doc = New PdfDocument(fileName, New PdfStandardDecryptionHandler(_password))
                If Not doc.GrantedPermissions.AssembleDocument Then
                    DisplayError("Document permissions don't allow page deletion", False)
                ElseIf (pagesFrom > 0) AndAlso (pagesFrom <= pagesTo) AndAlso (pagesFrom <= doc.PageCount) Then
                    If pagesTo > doc.PageCount Then pagesTo = doc.PageCount
                    ' Example: pages 3..10 of a 7-page file. pagesTo is clamped to 7, so
                    ' RemovePages(2, 5) removes pages 3 to 7.
                    doc.RemovePages(pagesFrom - 1, pagesTo - pagesFrom + 1)
                    doc.Info.Producer = GetPDFProducerString()
                    doc.Info.Creator = DesktopModule.WIN2PDF_DESKTOP_VERSION
                    Dim saveOptions As PdfSaveOptions = New PdfSaveOptions() With {
                        .ProducePdfA = (doc.GetPdfaConformance <> PdfaConformance.None),
                        .UpdateCreator = False, .UpdateProducer = False}
                    doc.SyncMetadata(False)
                    doc.Save(destfilename, saveOptions)
                End If
            End Using

            ' If permissions or the range stopped the save, no temporary file exists, so the
            ' original stays in place and the check below returns False.
            If samefile AndAlso File.Exists(destfilename) Then
                File.Delete(fileName)
                File.Move(destfilename, fileName)
                destfilename = fileName
            End If
        Catch ex As Exception
            DisplayException(ex)
        End Try

        'returns true if docoticDeletePages worked
        Return (File.Exists(destfilename) AndAlso (My.Computer.FileSystem.GetFileInfo(destfilename).Length > 0))
    End Function

    ''' <summary>
    ''' Saves pages pagesFrom..PagesTo of an already open document into a new file at destfilename.
    ''' It assumes the caller has checked the range and registered the license. A document without
    ''' assemble permission gets an error message and no output.
    ''' </summary>
    Private Shared Sub DocoticExtractDocumentPages(ByVal pdf As PdfDocument, ByVal pagesFrom As Integer, ByVal PagesTo As Integer, ByVal destfilename As String)
        If Not pdf.GrantedPermissions.AssembleDocument Then
            DisplayError("Document permissions don't allow page extraction", False)
            Return
        End If


        ' A range that covers the whole document copies every page. Other ranges copy only the
        ' clamped slice; for example, 2..99 of a 5-page file copies 4 pages, starting at index 1.
        If pagesFrom = 1 AndAlso PagesTo >= pdf.PageCount Then
            Using copy As PdfDocument = pdf.CopyPages(0, pdf.PageCount)
                Dim so As PdfSaveOptions = New PdfSaveOptions() With {
                    .ProducePdfA = (pdf.GetPdfaConformance <> PdfaConformance.None),
                    .UpdateCreator = False, .UpdateProducer = False}
                copy.Info.Producer = GetPDFProducerString()
                copy.Info.Creator = DesktopModule.WIN2PDF_DESKTOP_VERSION
                copy.SyncMetadata(False)
                copy.Save(destfilename, so)
            End Using
        Else
            If PagesTo > pdf.PageCount Then PagesTo = pdf.PageCount
            Using copy As PdfDocument = pdf.CopyPages(pagesFrom - 1, PagesTo - pagesFrom + 1)
                pdf.RemoveUnusedResources()
                Dim so As PdfSaveOptions = New PdfSaveOptions() With {
                    .ProducePdfA = (pdf.GetPdfaConformance <> PdfaConformance.None),
                    .UpdateCreator = False, .UpdateProducer = False}
                copy.Info.Producer = GetPDFProducerString()
                copy.Info.Creator = DesktopModule.WIN2PDF_DESKTOP_VERSION
                copy.SyncMetadata(False)
                copy.Save(destfilename, so)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Checks the range, opens the source with the shared _password and delegates to
    ''' DocoticExtractDocumentPages. An invalid range writes nothing, and because any existing
    ''' destination was deleted first, the result is False.
    ''' </summary>
    Public Shared Function DocoticExtractPages(ByVal fileName As String, ByVal pagesFrom As Integer, ByVal pagesTo As Integer, ByVal destfilename As String) As Boolean
        Try
            If File.Exists(destfilename) Then
                File.Delete(destfilename)
            End If

            BitMiracle.Docotic.LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
            Using pdf = New PdfDocument(fileName, New PdfStandardDecryptionHandler(_password))
                If (pagesFrom > 0) AndAlso (pagesFrom <= pagesTo) AndAlso (pagesFrom <= pdf.PageCount) Then
                    DocoticExtractDocumentPages(pdf, pagesFrom, pagesTo, destfilename)
                End If

            End Using

        Catch ex As Exception
            DisplayException(ex)
        End Try

        Return (File.Exists(destfilename) AndAlso (My.Computer.FileSystem.GetFileInfo(destfilename).Length > 0))
    End Function

    ''' <summary>
    ''' Re-saves the file with new encryption and user permissions. The owner password must open the
    ''' file with owner rights. The result is True when a non-empty destination exists.
    ''' </summary>
    Public Shared Function DocoticSecurePDF(ByVal filename As String, ByVal filenamedest As String, ByVal permissions As String,
                                             ByVal encryptiontype As String, ByVal ownerpass As String, ByVal userpass As String) As Boolean
        Try
            'types are unencrypted, 40-bit RC4, 128-bit RC4, 128-bit AES and 256-bit AES
            If ownerpass = "" Then
                Throw New Exception("owner password is required for encryption")
            End If

            Dim samefile As Boolean = False
            If (filename = filenamedest) Then
                samefile = True
                filenamedest = filename & PDFTEMP_EXTENSION
            End If

            If File.Exists(filenamedest) Then
                File.Delete(filenamedest)
            End If

            BitMiracle.Docotic.LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
            ' The source is opened with the given owner password rather than the shared _password,
            ' so IsOwner shows whether that password is the file's owner password.
            Using pdf = New PdfDocument(filename, New PdfStandardDecryptionHandler(ownerpass))
                Dim encryptionHandler = New PdfStandardEncryptionHandler(ownerpass, userpass)
                ' User permissions start at 0 and are replaced below only when an encryption
                ' algorithm is chosen.
                encryptionHandler.UserPermissions.Flags = 0
                Dim saveoptions As PdfSaveOptions = New PdfSaveOptions With {.EncryptionHandler = encryptionHandler}
                saveoptions.UpdateCreator = False : saveoptions.UpdateProducer = False
                If pdf.GrantedPermissions.IsOwner Then
                    'only encrypt with issued password
                    If encryptiontype = "none" Then
                        encryptionHandler.Algorithm = PdfEncryptionAlgorithm.None
                        ' "none" removes the handler from the save options, so the file is saved
                        ' unencrypted.
                        saveoptions.EncryptionHandler = Nothing
                    ElseIf encryptiontype = "40" Then
                        encryptionHandler.Algorithm = PdfEncryptionAlgorithm.Standard40Bit
                    ElseIf encryptiontype = "128" Then
                        encryptionHandler.Algorithm = PdfEncryptionAlgorithm.Standard128Bit
                    ElseIf encryptiontype = "128aes" Then
                        encryptionHandler.Algorithm = PdfEncryptionAlgorithm.Aes128Bit
                    Else
                        encryptionHandler.Algorithm = PdfEncryptionAlgorithm.Aes256Bit
                    End If
                Else
                    Throw New Exception("owner password required to change permissions")
                End If

                If encryptionHandler.Algorithm <> PdfEncryptionAlgorithm.None Then
                    ' A missing permissions string falls back to the built-in hex default.
                    If String.IsNullOrEmpty(permissions) Then
                        permissions = "fffffffc"
                    End If
                    ' The string is parsed as hexadecimal. Text that is not valid hex throws,
                    ' which deletes the destination in the catch block.
                    encryptionHandler.UserPermissions.Flags = Convert.ToInt32(permissions, 16)
                End If
                pdf.Info.Producer = GetPDFProducerString()
                pdf.Info.Creator = DesktopModule.WIN2PDF_DESKTOP_VERSION
                pdf.SyncMetadata(False)
                pdf.Save(filenamedest, saveoptions)
            End Using

            ' The temporary output replaces the original only after a successful save; the return
            ' value is then checked against the original path.
            If samefile Then
                File.Delete(filename)
                File.Move(filenamedest, filename)
                filenamedest = filename
            End If

        Catch ex As Exception
            'if the PDF does not open or Docotic has a problem, an exceprion will be thrown
            'please note in order to encrypt a PDF it needs to be owned by the current user

            File.Delete(filenamedest)
            ' The catch block deletes the destination, which is the temporary path when the paths
            ' were equal, so a failure returns False and leaves the source untouched.
            DisplayException(ex)
        End Try
        Return (File.Exists(filenamedest) AndAlso (My.Computer.FileSystem.GetFileInfo(filenamedest).Length > 0))
    End Function

#Region "ExtractText"

    ''' <summary>
    ''' Writes one page's text to the shared writer. Any nonzero withFormatting selects the
    ''' library's formatted layout; zero selects plain extraction that also keeps invisible text.
    ''' </summary>
    Private Shared Sub ExtractTextPage(ByVal page As PdfPage, ByVal writer As StreamWriter, ByVal withFormatting As Integer)

        If withFormatting Then
            writer.Write(page.GetTextWithFormatting())
            Return
        End If

        Dim options = New PdfTextExtractionOptions() With {
            .WithFormatting = False,
            .SkipInvisibleText = False
        }
        writer.Write(page.GetText(options))
    End Sub

    ''' <summary>
    ''' Extracts the text of all pages, or of one 1-based page, from an open document into
    ''' filenamedest. withFormatting 2 hands the job to CopyPageObjects.ExportTextObjects, where 0
    ''' means all pages. Other values write text through ExtractTextPage. The boxed Boolean result
    ''' says whether a non-empty file exists.
    ''' </summary>
    Public Shared Function DocoticExtractTextDocument(ByVal pdf As PdfDocument, ByVal filenamedest As String, ByVal withFormatting As Integer,
                                              Optional ByVal pagenum As Integer = -1) As Object
        ' Without copy permission, any existing destination file is removed and the method returns
        ' False.
        If Not pdf.GrantedPermissions.CopyContents Then
            DisplayError("Document permissions don't allow text extraction", False)
            File.Delete(filenamedest)
            Return False
        End If

        If withFormatting = 2 Then
            If pagenum = -1 Then
                CopyPageObjects.ExportTextObjects(pdf, filenamedest, 0)
            ElseIf 0 < pagenum And pagenum <= pdf.PageCount Then
                CopyPageObjects.ExportTextObjects(pdf, filenamedest, pagenum)
            Else
                DisplayError(String.Format("invalid page number for pdf, page number {0}, number of pages {1}", pagenum, pdf.PageCount), False)
            End If
        Else
            Using writer As StreamWriter = New StreamWriter(filenamedest)
                ' -1 means the whole document. A page number outside 1..PageCount shows an error
                ' and leaves the stream empty.
                If pagenum = -1 Then
                    For Each page In pdf.Pages
                        ExtractTextPage(page, writer, withFormatting)
                    Next
                Else
                    If 0 < pagenum And pagenum <= pdf.PageCount Then
                        ExtractTextPage(pdf.Pages(pagenum - 1), writer, withFormatting)
                    Else
                        DisplayError(String.Format("invalid page number for pdf, page number {0}, number of pages {1}", pagenum, pdf.PageCount), False)
                    End If
                End If
                writer.Close()
            End Using

            ' The writer has already created the file by this point, so an invalid page number
            ' would otherwise leave a zero-length file behind; deleting it makes the result False.
            If File.Exists(filenamedest) AndAlso (My.Computer.FileSystem.GetFileInfo(filenamedest).Length = 0) Then
                File.Delete(filenamedest) 'empty file should be deleted, there is no data in it
            End If
        End If

        Return (File.Exists(filenamedest) AndAlso (My.Computer.FileSystem.GetFileInfo(filenamedest).Length > 0))
    End Function

    ''' <summary>
    ''' Registers the license, opens the file with the shared _password and returns the result of
    ''' DocoticExtractTextDocument. An exception from opening or extracting is shown and gives
    ''' False.
    ''' </summary>
    Public Shared Function DocoticExtractText(ByVal filename As String, ByVal filenamedest As String,
                                               ByVal withFormatting As Integer, Optional ByVal pagenum As Integer = -1) As Object

        Dim returnValue As Object = True
        Try
            'will display all text on the current page if no page is specified
            BitMiracle.Docotic.LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
            Using pdf = New PdfDocument(filename, New PdfStandardDecryptionHandler(_password))
                returnValue = DocoticExtractTextDocument(pdf, filenamedest, withFormatting, pagenum)
            End Using
        Catch ex As Exception
            DisplayException(ex)
            Return False
        End Try

        Return returnValue
    End Function

#End Region

#End Region

#Region "LicenseCheck"

    ''' <summary>
    ''' Stores the test-mode switch that makes all three license checks below report "unlicensed".
    ''' </summary>
    Public Shared Sub SetWin2PDFLicenseTestMode(mode As Boolean)
        licenseTestMode = mode
    End Sub

    ''' <summary>
    ''' Runs the executable in the printer driver directory quietly through MyShell and treats only
    ''' the return value 212 as licensed. In test mode the command is built but never run.
    ''' </summary>
    Public Shared Function IsWin2PDFLicensed() As Boolean
        Dim l As String = DesktopModule.GetPrinterDriverDirectory() & "\win2pdfx.exe -quiet"
        If licenseTestMode Then Return False
        Return (MyShell(l, False) = 212)
    End Function

    ''' <summary>
    ''' Centers frm over the parent's client area, or over the working area of the screen that holds
    ''' the form's current location when there is no parent. Example: area Left 0, Width 1920 and a
    ''' 400-wide form give x = 0 + 1520 \ 2 = 760. A form larger than the area gets a negative
    ''' offset.
    ''' </summary>
    Public Shared Sub CenterForm(ByVal frm As Form, Optional ByVal parent As Form = Nothing)
        Dim rc As Rectangle
        If parent IsNot Nothing Then rc = parent.RectangleToScreen(parent.ClientRectangle) Else rc = Screen.FromPoint(frm.Location).WorkingArea
        Dim x As Integer = rc.Left + (rc.Width - frm.Width) \ 2
        Dim y As Integer = rc.Top + (rc.Height - frm.Height) \ 2
        frm.Location = New Point(x, y)
    End Sub


    ''' <summary>
    ''' Despite its name, this is a license check that places no window. Test mode returns False
    ''' first, the cached applicense flag returns True next, and only then is the external check
    ''' run.
    ''' </summary>
    Public Shared Function CenterWindow() As Boolean
        ' centerforms
        ' return true only if licensed
        Try
            ' report unlicensed if we're in test mode
            If licenseTestMode Then Return False

            ' already did the commericial check and we're in the win2pdf application
            If applicense Then Return True

            ' no commerical license - we need to do the license test
            Dim eFlags As Integer
            Dim parentproc As String = ProcessExtensions.GetParentProcessName(Process.GetCurrentProcess)
            ' The parent process name is passed upper-cased in quotes as the appname argument.
            Dim l As String = DesktopModule.GetWin2PDFPath & " -quiet -appname=""" & parentproc.ToUpper & """"
            eFlags = MyShell(l, False)
            Return (eFlags = 212) 'test not permitted mode - if we are unlicensed the app will not run
        Catch ex As Exception
            DesktopModule.WriteExceptionToEventLog("CenterWindow", ex)
            Return True 'make sure if there's a problem with the license then make sure PDF center doesn't shutdown
        End Try

    End Function

    ''' <summary>
    ''' Unlike CenterWindow, this check ignores applicense and adds a product argument to the
    ''' command. The parent-process lookup runs before the test-mode check, so an exception there
    ''' returns True even in test mode.
    ''' </summary>
    Public Shared Function CenterWindows() As Boolean
        Try
            ' centerforms
            ' return true only if licensed
            Dim parentproc As String = ProcessExtensions.GetParentProcessName(Process.GetCurrentProcess)
            Dim l As String = DesktopModule.GetWin2PDFPath & " -quiet -appname=""" & parentproc.ToUpper & """ -product Win2PDF for Servers"
            If licenseTestMode Then
                Return False
            Else
                Return (MyShell(l, False) = 212) 'test not permitted mode - if we are unlicensed the app will not run
            End If
        Catch ex As Exception
            DesktopModule.WriteExceptionToEventLog("CenterWindows", ex)
            Return True 'make sure if there's a problem with the license then make sure PDF center doesn't shutdown
        End Try

    End Function

    ''' <summary>
    ''' Shows the license error, then asks the shell to open the purchase page with the default
    ''' handler.
    ''' </summary>
    Public Shared Sub DisplayLicenseWindow()
        MsgBox(LICENSE_ERROR, vbExclamation, DesktopModule.WIN2PDF_DESKTOP_VERSION)
        Try
            Process.Start("http://www.pdfvendor.example/purchase/purchase.htm")
        Catch ex As ComponentModel.Win32Exception
            ' No program on this machine opens the page; the refusal goes on.
        End Try
    End Sub

#End Region

End Class
