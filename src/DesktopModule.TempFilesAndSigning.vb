' Option Compare Text makes the = and <> string comparisons in this file case-insensitive; method
' calls such as StartsWith and String.Equals keep their own case rules. The file turns files and
' web pages into PDFs, creates and removes temporary working copies, and signs PDFs.
' GetWebTempFile puts each copy it makes in the temp folder under a GUID name ending in
' ".win2pdftemp". DeleteWebTemp removes only files that match both of those, so it never touches a
' caller's original. DocoticSignPDF keeps the source's encryption or PDF/A form when it writes the
' signed file.
Option Compare Text

Imports System.IO
Imports System.Reflection
Imports BitMiracle.Docotic.Pdf

Partial Public Class DesktopModule





    ''' <summary>
    ''' Three routes are tried in order: direct conversion, then direct printing, then shell
    ''' printing. Only the last two read the output name that is stored in the VB program settings
    ''' beforehand. The result is False only when all three routes fail.
    ''' </summary>
    Private Shared Function PrintFileNameToWin2PDF(filename As String, outfilename As String, waitforcomplete As Boolean) As Boolean
        Dim retval As Boolean = True
        If Not ConvertFileNameDirect(filename, outfilename) Then
            Dim PostParam As String = "PDFFileName"

            ' The post-file-name key is the one that the wait loop at the end polls.
            If waitforcomplete Then
                PostParam = REGSTR_PDFPOSTFILENAME
            End If

            SaveSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, PostParam, outfilename)
            If Not PrintFileNameDirect(filename, outfilename) Then
                If Not PrintFileNameWithShell(filename, True) Then
                    retval = False

                    ' Every route failed, so the stored output name is removed; an error while
                    ' deleting it is ignored.
                    If GetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, PostParam) IsNot "" Then

                        Try
                            DeleteSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, PostParam)
                        Catch
                        End Try
                    End If

                End If
            End If

            'Wait for Win2PDF to Process the file
            If waitforcomplete Then
                ' This loop has no timeout. Sleep(0) only yields the rest of the time slice, so
                ' the thread keeps reading the setting until it comes back empty.
                Do While GetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, PostParam) IsNot ""
                    System.Threading.Thread.Sleep(0)
                Loop
            End If

        End If

        Return retval
    End Function

    ''' <summary>
    ''' Declining the UAC prompt makes Start throw a Win32Exception, which is not caught here and
    ''' reaches the caller.
    ''' </summary>
    Private Shared Sub StartAsAdmin(arguments As String)

        ' A copy started here that is still no administrator could not be elevated: it ends, as a
        ' declined elevation does, and starts no other.
        If Environment.GetEnvironmentVariable("WIN2PDF_RESTARTED_AS_ADMIN") IsNot Nothing Then Return
        ' The variable is set in this process before Start, so the elevated child inherits it and
        ' returns early if it ever calls this method again.
        Environment.SetEnvironmentVariable("WIN2PDF_RESTARTED_AS_ADMIN", "1")
        'start ourselves again as an administrator
        Dim startInfo As ProcessStartInfo = New System.Diagnostics.ProcessStartInfo(System.Reflection.Assembly.GetEntryAssembly().Location, arguments)
        startInfo.Verb = "runas"

        Dim myprocess = New Process With {.EnableRaisingEvents = True, .StartInfo = startInfo}
        myprocess.Start()
        ' The caller stays blocked until the elevated copy exits.
        myprocess.WaitForExit()  'wait for the process to exit
        Return
    End Sub

    ''' <summary>
    ''' Returns True only when the PDF exists after printing. InputBox returns "" on Cancel, which
    ''' ends the method without any action.
    ''' </summary>
    Public Shared Function Web2PDF() As Boolean
        Web2PDF = False
        Try
            Dim strweburl As String = InputBox("Enter the Web Page Address (" & Chr(34) & "www.example.com" & Chr(34) & ")", "Win2PDF - Web Page To PDF")
            If strweburl.Length > 0 Then
                Dim strsavefolder = GetSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, "")
                Dim web_uri As System.Uri

                If Not File.Exists(strweburl) AndAlso Not strweburl.StartsWith("http") Then
                    strweburl = "http://" & strweburl
                End If

                web_uri = New System.Uri(strweburl)

                Dim strdefaultfilename As String = web_uri.Segments.Last
                If strdefaultfilename.Length < 2 Then
                    strdefaultfilename = web_uri.Host
                End If

                'remove invalid file/path characters from filename'
                strdefaultfilename = strdefaultfilename.Trim(System.IO.Path.GetInvalidFileNameChars)
                ' Trim removes invalid characters only at the two ends; an invalid character in
                ' the middle of the name stays.
                strdefaultfilename = strdefaultfilename.Trim(System.IO.Path.GetInvalidPathChars)
                strdefaultfilename = strdefaultfilename & ".pdf"

                Dim save_dialog As New System.Windows.Forms.SaveFileDialog With {.InitialDirectory = strsavefolder _
                    , .Filter = PDF_FILTER _
                    , .FilterIndex = 1 _
                    , .RestoreDirectory = True _
                    , .FileName = strdefaultfilename _
                    , .Title = "Win2PDF Desktop - Web Page To PDF"
                    }
                If save_dialog.ShowDialog = DialogResult.OK Then
                    ' The chosen folder becomes the dialog's starting folder the next time.
                    SaveSetting(WIN2PDF_COMPANY, WIN2PDF_DESKTOP_VERSION, LASTSAVEPATH, System.IO.Path.GetDirectoryName(save_dialog.FileName))
                    PrintHTMLPage(strweburl, save_dialog.FileName, True, "letter", 0, 0, 0, 0, 0, Nothing, Nothing)
                    ' Success is judged only by whether the output file exists, not by any result
                    ' from PrintHTMLPage.
                    Web2PDF = File.Exists(save_dialog.FileName)
                    If Web2PDF Then
                        Try
                            Process.Start(save_dialog.FileName)
                        Catch ex As ComponentModel.Win32Exception
                            ' No program on this machine opens the PDF; it is written all the same.
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any error is reported twice, and the method returns False. This includes a malformed
            ' address rejected by New Uri.
            DisplayException(ex)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, WIN2PDF_DESKTOP_VERSION)
        End Try
    End Function

    ''' <summary>
    ''' GetTempFileName creates an empty file and throws IOException when it cannot. The fallback
    ''' only builds a unique name under the temp path and creates no file.
    ''' </summary>
    Public Shared Function MyGetTempFileName() As String
        Try
            Return Path.GetTempFileName ' this function has an internal max of 65,534 files for the same prefix...

        Catch ex As Exception
            ' if the function above throws then create a temp file name
            Return Path.GetTempPath & System.Guid.NewGuid.ToString & ".tmp"
        End Try
    End Function

    ''' <summary>
    ''' The input comes back unchanged unless a temp copy is made. A missing local path starting
    ''' with "http:" or "https:" is downloaded. An existing non-PDF file in a supported format is
    ''' converted when AutoConvert is set. Any other existing file is copied when LocalTemp is set.
    ''' Callers can tell a temp copy apart from the original only by the returned path.
    ''' </summary>
    Public Shared Function GetWebTempFile(inputfile As String, Optional ByVal LocalTemp As Boolean = False, Optional ByVal AutoConvert As Boolean = False) As String


        GetWebTempFile = inputfile
        Try
            ' StartsWith is case-sensitive here, so "HTTP:" is not downloaded. A missing path that
            ' is not a URL is returned as given.
            If Not File.Exists(inputfile) Then
                If inputfile.StartsWith("http:") OrElse inputfile.StartsWith("https:") Then

                    Using webclient As New System.Net.WebClient
                        Dim strTemp As String = Path.GetTempPath & System.Guid.NewGuid.ToString & ".win2pdftemp"
                        webclient.DownloadFile(inputfile, strTemp)

                        If File.Exists(strTemp) Then
                            GetWebTempFile = strTemp
                        End If

                    End Using

                End If
            ElseIf AutoConvert AndAlso Not Path.GetExtension(inputfile).ToUpper = ".PDF" _
                AndAlso directconvert_format_supported(Path.GetExtension(inputfile)) Then

                Dim strTemp As String = Path.GetTempPath & System.Guid.NewGuid.ToString & ".win2pdftemp"
                ' The conversion's outcome is judged only by whether the temp file exists
                ' afterwards.
                frmConvertFolder.ConvertFile(inputfile, strTemp, "pdf", False)

                If File.Exists(strTemp) Then
                    GetWebTempFile = strTemp
                End If

            ElseIf LocalTemp Then
                Dim strTemp As String = Path.GetTempPath & System.Guid.NewGuid.ToString & ".win2pdftemp"
                File.Copy(inputfile, strTemp)

                If File.Exists(strTemp) Then
                    GetWebTempFile = strTemp
                End If

            End If
        Catch ex As Exception
            ' The error is only logged; the return value stays whatever was assigned last,
            ' normally the input path.
            WriteExceptionToEventLog("getwebtempfile exception", ex)
        End Try

    End Function

    ''' <summary>
    ''' The low 16 bits of an HRESULT carry the Win32 error code. For example, 0x80070020 And
    ''' &amp;HFFFF gives 32, a sharing violation; 33 is a lock violation.
    ''' </summary>
    Private Shared Function IsFileLocked(ByVal exception As Exception) As Boolean
        Dim errorCode As Integer = System.Runtime.InteropServices.Marshal.GetHRForException(exception) And ((1 << 16) - 1)
        Return errorCode = 32 OrElse errorCode = 33
    End Function

    Public Shared Sub DeleteWebTemp(inputfile As String)
        Try
            ' Path.GetTempPath ends in a separator, so GetDirectoryName yields the temp folder
            ' itself. For example, "C:\Temp\" gives "C:\Temp", which matches
            ' "C:\Temp\x.win2pdftemp" but not a file in a subfolder. The extension check is
            ' ordinal and case-sensitive.
            If inputfile.Length > 0 AndAlso Path.GetDirectoryName(inputfile).Equals(Path.GetDirectoryName(Path.GetTempPath)) AndAlso Path.GetExtension(inputfile).Equals(".win2pdftemp") AndAlso File.Exists(inputfile) Then
                File.Delete(inputfile)
            End If
        Catch ex As Exception
            ' A file still held open by another process is left in place without any message.
            If Not (TypeOf ex Is IO.IOException AndAlso IsFileLocked(ex)) Then
                DisplayException(ex)
            End If
        End Try

    End Sub
    Public Shared Function AreFileContentsEqual(path1 As String, path2 As String) As Boolean
        ' Both files are read entirely into memory. A missing file throws instead of returning
        ' False.
        Return System.Linq.Enumerable.SequenceEqual(System.IO.File.ReadAllBytes(path1), System.IO.File.ReadAllBytes(path2))
    End Function

    ''' <summary>
    ''' Returns 0 on success. ERROR_ACCESS_DENIED stays the result when permissions forbid changes
    ''' or the output comes out empty. A missing file gives ERROR_FILE_NOT_FOUND, a signature
    ''' failure gives ERROR_BAD_FORMAT, and any other error gives 5. A visible signature field is
    ''' added only when all four coordinates are given.
    ''' </summary>
    Private Shared Function DocoticSignPDF(inputFileName As String, outputFileName As String, certpath As String, certpass As String, Optional masterpass As String = "", Optional reason As String = "", Optional location As String = "", Optional contactinfo As String = "", Optional signaturex As String = "", Optional signaturey As String = "", Optional signaturewidth As String = "", Optional signatureheight As String = "") As Integer

        DocoticSignPDF = ERROR_ACCESS_DENIED ' security error

        Try
            Dim is_sourceOverwrite As Boolean = False

            ' Because of Option Compare Text, "A.pdf" and "a.pdf" count as the same file. The
            ' signed output then goes to a side file that replaces the source at the end.
            If inputFileName = outputFileName Then
                is_sourceOverwrite = True
                outputFileName = inputFileName & PDFTEMP_EXTENSION
            End If
            ' A stale output file is removed before signing. For an in-place run, this is the side
            ' file.
            If File.Exists(outputFileName) Then File.Delete(outputFileName)
            BitMiracle.Docotic.LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)


            ' The encryption info is read before the document is opened so that the source's
            ' scheme and permissions can be carried over.
            Dim EncInfo As PdfEncryptionInfo = PdfDocument.GetEncryptionInfo(inputFileName)

            'using statement makes sure PDF document is disposed
            Using doc As New PdfDocument(inputFileName, New PdfStandardDecryptionHandler(masterpass))

                ' Clearing is_sourceOverwrite keeps the source from being deleted when nothing was
                ' signed.
                If Not doc.GrantedPermissions.ModifyContents Then
                    DisplayError($"document permissions do not allow signing", False)
                    If is_sourceOverwrite Then
                        is_sourceOverwrite = False
                    End If
                Else

                    'specify options for encryption
                    Dim saveOpt As New PdfSaveOptions() With {.UpdateCreator = False, .UpdateProducer = False}
                    'Docotic.Pdf encryption will be used.
                    'encrypt output file here to save the encryption of all content in one step.
                    If EncInfo IsNot Nothing AndAlso TypeOf EncInfo Is PdfStandardEncryptionInfo AndAlso masterpass.Length > 0 Then
                        'set new master password and build user's password based on the original's user permissions
                        Dim encryption = New PdfStandardEncryptionHandler(masterpass, "")
                        ' The re-encrypted file uses the master password as the owner password, an
                        ' empty user password and AES-256.
                        encryption.Algorithm = PdfEncryptionAlgorithm.Aes256Bit
                        ' The user permission flags are copied from the source so the signed file
                        ' grants the same rights.
                        encryption.UserPermissions.Flags = DirectCast(EncInfo, PdfStandardEncryptionInfo).UserPermissions.Flags

                        'Try to save the file encrypted if it is encrypted
                        ' assign handler for encryption to save options
                        saveOpt.EncryptionHandler = encryption
                    ElseIf doc.GetPdfaConformance <> Nothing Then
                        ' PDF/A output is requested only when the file is not being re-encrypted.
                        saveOpt.ProducePdfA = True
                    End If

                    Dim signOpt As New PdfSigningOptions(certpath, certpass) With {
                        .DigestAlgorithm = PdfDigestAlgorithm.Sha256,
                        .Format = PdfSignatureFormat.Pkcs7Detached,
                        .Reason = reason,
                        .Location = location,
                        .ContactInfo = contactinfo
                    }

                    ' The height string's Length is used as a Boolean, so any nonzero length
                    ' passes. CType parses with the current culture, and a non-numeric value
                    ' throws, which gives result 5. The field always goes on the first page.
                    If signaturex.Length > 0 AndAlso signaturey.Length > 0 AndAlso signaturewidth.Length > 0 AndAlso signatureheight.Length Then
                        Dim sf = doc.Pages(0).AddSignatureField(CType(signaturex, Double), CType(signaturey, Double), CType(signaturewidth, Double), CType(signatureheight, Double))
                        signOpt.Field = sf
                        signOpt.Appearance.IncludeName = True
                        signOpt.Appearance.IncludeReason = True
                        signOpt.Appearance.IncludeDate = True
                    End If
                    doc.Info.Producer = GetPDFProducerString()
                    doc.Info.Creator = WIN2PDF_DESKTOP_VERSION
                    doc.SyncMetadata(False) ' sync metadata for PDF/A-3 or encrypted documents'
                    doc.SignAndSave(signOpt, outputFileName, saveOpt)

                    ' Success needs an output file that exists and is not empty.
                    If File.Exists(outputFileName) AndAlso My.Computer.FileSystem.GetFileInfo(outputFileName).Length > 0 Then
                        DocoticSignPDF = 0
                    End If

                End If
            End Using
            ' This runs after the Using block has closed the document, so the source can be
            ' deleted and the side file moved into its place.
            If is_sourceOverwrite Then
                File.Delete(inputFileName)
                System.IO.File.Move(outputFileName, inputFileName)
            End If
        Catch ex As FileNotFoundException
            DisplayException(ex)
            Return ERROR_FILE_NOT_FOUND
        Catch ex As DigitalSignatureException
            DisplayException(ex)
            Return ERROR_BAD_FORMAT
        Catch ex As Exception
            DisplayException(ex)
            Return 5 '  general error
        End Try

    End Function

    ''' <summary>
    ''' Returns True for docx, rtf, odt or xps output, or for a source ending in .DOCX, .DOC, .RTF,
    ''' .ODT or .TXT. For example, ("pdf", "notes.txt") gives True and ("pdf", "scan.tif") gives
    ''' False.
    ''' </summary>
    Private Shared Function convertto_requires_pro(destformat, sourcefile) As Boolean
        If destformat = "docx" OrElse destformat = "rtf" OrElse destformat = "odt" OrElse destformat = "xps" _
            OrElse Path.GetExtension(sourcefile).ToUpper = ".DOCX" OrElse Path.GetExtension(sourcefile).ToUpper = ".DOC" _
                OrElse Path.GetExtension(sourcefile).ToUpper = ".RTF" OrElse Path.GetExtension(sourcefile).ToUpper = ".ODT" _
                OrElse Path.GetExtension(sourcefile).ToUpper = ".TXT" Then
            Return True
        Else
            Return False
        End If
    End Function

    ' Checks if the current code is executing from a unit test
    Private Shared Function isUnitTest() As Boolean
        isUnitTest = False
        ' Loop through the loaded assemblies checking for a unit test framework
        For Each _assembly As Assembly In AppDomain.CurrentDomain.GetAssemblies
            ' Only assemblies already loaded are checked, and the name test ignores case.
            If _assembly.FullName.ToLowerInvariant.StartsWith("nunit.framework") Then
                isUnitTest = True
                Exit For
            End If
        Next

    End Function

End Class
