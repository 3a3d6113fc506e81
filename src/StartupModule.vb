Option Compare Text
Imports System.Drawing.Printing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports BitMiracle.Docotic.Pdf
Imports System.Management

Module StartupModule

    ''' <summary>
    ''' Win32 window message and system command codes, kept as public constants for code that
    ''' inspects window messages.
    ''' </summary>
    Public Const WM_SYSCOMMAND As Integer = &H112
    Public Const SC_CLOSE As Integer = &HF060
    Public Const WM_COMMAND As Integer = &H111
    Public Const WM_LBUTTONDOWN As Integer = &H201
    Public Const WM_PARENTNOTIFY As Integer = &H210

    ''' <summary>
    ''' Registry path parts: the settings helpers below build
    ''' "Software\&lt;WIN2PDF_COMPANY&gt;\&lt;section&gt;" keys, and the product name doubles as the
    ''' shared section that holds defaults for every printer.
    ''' </summary>
    Public Const WIN2PDF_COMPANY = "BriviRex"
    Public Const WIN2PDF_PRODUCT = "Win2PDF"
    Public Const MAILHELPER_PRODUCT = "Win2PDF Mail"

    ''' <summary>
    ''' Value names for per-printer mail fields; the WIN2PDF_DEFAULT_ names below hold the same
    ''' fields as shared defaults.
    ''' </summary>
    Public Const REGSTR_MAIL_SUBJECT = "PDFMailSubject"
    Public Const REGSTR_MAIL_RECIPIENTS = "PDFMailRecipients"
    Public Const REGSTR_MAIL_CCRECIPIENTS = "PDFMailCCRecipients"
    Public Const REGSTR_MAIL_BCCRECIPIENTS = "PDFMailBCCRecipients"
    Public Const REGSTR_MAIL_NOTE = "PDFMailNote"
    Public Const REGSTR_MAIL_HTML = "PDFMailHTML"
    Public Const REGSTR_MAIL_SIGNATURE = "PDFMailSignature"

    Public Const WIN2PDF_DEFAULT_SUBJECT = "PDFMailDefaultSubject"
    Public Const WIN2PDF_DEFAULT_RECIPIENTS = "PDFMailDefaultRecipients"
    Public Const WIN2PDF_DEFAULT_CCRECIPIENTS = "PDFMailDefaultCCRecipients"
    Public Const WIN2PDF_DEFAULT_BCCRECIPIENTS = "PDFMailDefaultBCCRecipients"
    Public Const WIN2PDF_DEFAULT_NOTE = "PDFMailDefaultNote"
    Public Const WIN2PDF_DEFAULT_HTML = "PDFMailDefaultHTML"
    Public Const WIN2PDF_DEFAULT_SIGNATURE = "PDFMailDefaultSignature"

    Public Const SMTP_FROMADDRESS = "PDFMailFrom"
    Public Const SMTP_SERVERNAME = "PDFMailServerName"
    Public Const SMTP_USERNAME = "PDFMailUserName"
    Public Const SMTP_PASSWORD = "PDFMailPassword"
    Public Const SMTP_AUTHENTICATION = "PDFMailAuthentication"
    Public Const SMTP_PORT = "PDFMailPort"
    Public Const SMTP_REQUIRE_SSL = "PDFMailRequireSSL"
    Public Const SMTP_DISABLE_AUTO_SEND = "PDFMailDisableAutoSend"
    ''' <summary>
    ''' Encrypted variants of the SMTP values; MailMain treats a server name stored in either plain
    ''' or encrypted form as configured.
    ''' </summary>
    Public Const SMTP_FROMADDRESS_ENCRYPTED = "SMTPFromEncrypted"
    Public Const SMTP_REPLYTO_ENCRYPTED = "SMTPReplyToEncrypted"
    Public Const SMTP_SERVERNAME_ENCRYPTED = "SMTPServerNameEncrypted"
    Public Const SMTP_USERNAME_ENCRYPTED = "SMTPUserNameEncrypted"
    Public Const SMTP_PASSWORD_ENCRYPTED = "SMTPPasswordEncrypted"
    Public Const SMTP_AUTHENTICATION_ENCRYPTED = "SMTPAuthenticationEncrypted"
    Public Const SMTP_PORT_ENCRYPTED = "SMTPPortEncrypted"
    Public Const SMTP_REQUIRE_SSL_ENCRYPTED = "PDFMailRequireSSLEncrypted"

    Public Const SMTP_DEFAULT_FROMADDRESS_ENCRYPTED = "SMTPDefaultFromEncrypted"
    Public Const SMTP_DEFAULT_REPLYTO_ENCRYPTED = "SMTPDefaultReplyToEncrypted"
    Public Const SMTP_DEFAULT_SERVERNAME_ENCRYPTED = "SMTPDefaultServerNameEncrypted"
    Public Const SMTP_DEFAULT_USERNAME_ENCRYPTED = "SMTPDefaultUserNameEncrypted"
    Public Const SMTP_DEFAULT_PASSWORD_ENCRYPTED = "SMTPDefaultPasswordEncrypted"
    Public Const SMTP_DEFAULT_AUTHENTICATION_ENCRYPTED = "SMTPDefaultAuthenticationEncrypted"
    Public Const SMTP_DEFAULT_PORT_ENCRYPTED = "SMTPDefaultPortEncrypted"
    Public Const SMTP_DEFAULT_REQUIRE_SSL_ENCRYPTED = "PDFMailDefaultRequireSSLEncrypted"
    Public Const SMTP_DEFAULT_DISABLE_AUTO_SEND = "PDFMailDefaultDisableAutoSend"

    Public Const SMTP_DEFAULT_WIN2PDF_SERVERNAME_ENCRYPTED = "Config1"
    Public Const SMTP_DEFAULT_WIN2PDF_USERNAME_ENCRYPTED = "Config2"
    Public Const SMTP_DEFAULT_WIN2PDF_PASSWORD_ENCRYPTED = "Config3"

    Public Const MAILHELPER_PATH = "MailHelper path"
    Public Const REGSTR_MAIL_AUTO_SEND = "PDFMailAutoSend"
    Public Const SMTP_ATTACHMENT = "SMTPAttachment"
    Public Const MAILHELPER_ENABLED = "MailHelperEnabled"
    Public Const MAILHELPER_DEFAULT_ENABLED = "MailHelperDefaultEnabled"
    Public Const MAILHELPER_PROVIDER = "MailHelperProvider"

    ''' <summary>
    ''' Key string for Encrypt and Decrypt; only its first 8 characters become the DES key.
    ''' </summary>
    Public Const EncryptKey = ",:*&%#@?"

    ''' <summary>
    ''' Module-wide state that MailMain fills from the command line and the registry before any mail
    ''' form is shown.
    ''' </summary>
    Public NoInteraction As Boolean = False
    Public AutoSend As Boolean = False
    Public bDisableAutoSend As Boolean = False

    Public PrinterName As String = WIN2PDF_PRODUCT
    Public MailRecipients As String = ""
    Public MailCCAddress As String = ""
    Public MailBCCAddress As String = ""
    Public MailSubject As String = ""
    Public MailNote As String = ""
    Public MailAttachment As String = ""

    'checks to see whether user is running Win2PDF as admin 
    Friend Function IsRunAsAdmin() As Boolean
        Return (New WindowsPrincipal(WindowsIdentity.GetCurrent).IsInRole(WindowsBuiltInRole.Administrator))
    End Function
    ''' <summary>
    ''' Throws when the address fails a loose check that only requires some "." and some "@"
    ''' anywhere, so "a.b@c" passes. An empty string is accepted only when checkNull is False, and
    ''' txt must not be Nothing because Length is read first.
    ''' </summary>
    Public Sub ValidateEmailAddress(txt As String, Optional checkNull As Boolean = True)
        If txt.Length = 0 Then
            If checkNull Then
                Throw New Exception("Email address is a required field")
            End If
        ElseIf txt.IndexOf(".") = -1 Or txt.IndexOf("@") = -1 Then
            Throw New Exception("E-mail address must be valid e-mail address format." & vbCr & "For example 'someone@microsoft.com'")
        End If
    End Sub
    ''' <summary>
    ''' DES-encrypts the UTF-8 bytes of strText and returns them as Base64. The key is the UTF-8
    ''' encoding of the first 8 characters of strEncrKey, which gives the 8 bytes DES needs only
    ''' when those characters are single-byte; on any exception, including a wrong key length, its
    ''' message becomes the return value.
    ''' </summary>
    Public Function Encrypt(strText As String, strEncrKey As String) As String
        Dim byKey As Byte() = New Byte(7) {}
        ' Fixed IV shared with Decrypt; both must match for a round trip.
        Dim IV As Byte() = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
        Try
            byKey = System.Text.Encoding.UTF8.GetBytes(Left(strEncrKey, 8))
            Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
            Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(strText)
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(byKey, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()

            Return Convert.ToBase64String(ms.ToArray())
        Catch ex As System.Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Reverses Encrypt by Base64-decoding and then DES-decrypting with the same key derivation and
    ''' IV, so Decrypt(Encrypt(s, k), k) returns s. Empty input comes back unchanged, and a failure
    ''' such as bad Base64, a wrong key or bad padding returns the exception message.
    ''' </summary>
    Public Function Decrypt(strText As String, sDecrKey As String) As String
        If strText <> "" Then
            Dim byKey() As Byte = {}
            Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
            Dim inputByteArray As Byte() = New Byte(strText.Length) {}
            Try
                byKey = System.Text.Encoding.UTF8.GetBytes(Left(sDecrKey, 8))
                Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
                inputByteArray = Convert.FromBase64String(strText)
                Dim ms As New System.IO.MemoryStream()
                Dim cs As New System.Security.Cryptography.CryptoStream(ms, des.CreateDecryptor(byKey, IV), System.Security.Cryptography.CryptoStreamMode.Write)
                cs.Write(inputByteArray, 0, inputByteArray.Length)
                cs.FlushFinalBlock()
                Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
            Catch ex As Exception
                Return ex.Message
            End Try
        Else
            Return strText
        End If
    End Function


    ''' <summary>
    ''' Looks a value up in three places and stops at the first non-empty one: the VB per-user
    ''' settings store under AppName\section, then HKCU\Software\&lt;WIN2PDF_COMPANY&gt;\section,
    ''' then the same path under HKLM. A missing key or value compares equal to "" and moves the
    ''' search on.
    ''' </summary>
    Private Function MyGetSetting1(AppName As String, section As String, KeyName As String) As String
        Dim sReturn As String
        sReturn = GetSetting(AppName, section, KeyName, "")
        If sReturn = "" Then
            Dim regKey As Microsoft.Win32.RegistryKey
            Dim keyPath As String
            ' Built from WIN2PDF_COMPANY rather than AppName, so both registry fallbacks ignore
            ' AppName.
            keyPath = "Software\" + WIN2PDF_COMPANY + "\" + section
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath, False)
            If regKey IsNot Nothing Then
                sReturn = CStr(regKey.GetValue(KeyName))
                regKey.Close()
            End If
            If sReturn = "" Then
                regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(keyPath, False)
                If regKey IsNot Nothing Then
                    sReturn = CStr(regKey.GetValue(KeyName))
                    regKey.Close()
                End If
            End If
        End If
        Return sReturn
    End Function

    ''' <summary>
    ''' Adds a second tier over MyGetSetting1: when the named section yields nothing, the shared
    ''' WIN2PDF_PRODUCT section is tried, then DefValue. For example, an empty per-printer
    ''' PDFMailPort falls back to the shared section's PDFMailPort; the case-insensitive compare
    ''' keeps that section from being searched twice.
    ''' </summary>
    Public Function MyGetSetting(AppName As String, section As String, KeyName As String, Optional DefValue As String = "") As String
        Dim sReturn As String

        sReturn = MyGetSetting1(AppName, section, KeyName)
        If sReturn = "" And String.Compare(section, WIN2PDF_PRODUCT, True) <> 0 Then
            sReturn = MyGetSetting1(AppName, WIN2PDF_PRODUCT, KeyName)
        End If
        If sReturn = "" Then
            sReturn = DefValue
        End If

        Return sReturn

    End Function

    ''' <summary>
    ''' Always writes to the per-user VB settings store; when the process is elevated it also writes
    ''' HKLM\Software\CompanyName\ProductName, but only if that key already exists, since OpenSubKey
    ''' does not create it.
    ''' </summary>
    Public Sub MySaveSetting1(CompanyName As String, ProductName As String, ValueName As String, Value As String)
        SaveSetting(CompanyName, ProductName, ValueName, Value)

        If (IsRunAsAdmin()) Then
            Dim regKey As Microsoft.Win32.RegistryKey
            Dim keyPath As String
            keyPath = "Software\" + CompanyName + "\" + ProductName
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(keyPath, True)
            If regKey IsNot Nothing Then
                regKey.SetValue(ValueName, Value)
                regKey.Close()
            End If
        End If
        SaveSetting(CompanyName, ProductName, ValueName, Value)

    End Sub

    Public Sub MySaveSetting(CompanyName As String, ProductName As String, ValueName As String, Value As String)
        MySaveSetting1(CompanyName, ProductName, ValueName, Value)
    End Sub

    ''' <summary>
    ''' Stores Value twice, under ValueName in the given section and under ValueNameDefault in the
    ''' shared WIN2PDF_PRODUCT section, where other sections fall back to it.
    ''' </summary>
    Public Sub MySaveDefaultSetting(CompanyName As String, ProductName As String, ValueName As String, ValueNameDefault As String, Value As String)
        MySaveSetting1(CompanyName, ProductName, ValueName, Value)
        MySaveSetting1(CompanyName, WIN2PDF_PRODUCT, ValueNameDefault, Value)
    End Sub

    ''' <summary>
    ''' Writes an Integer, which SetValue stores as a DWORD, straight into
    ''' HKCU\Software\CompanyName\ProductName and, when elevated, the matching HKLM key; each write
    ''' happens only if that key exists. Unlike MySaveSetting1, this skips the VB settings store.
    ''' </summary>
    Public Sub MySaveSettingDword1(CompanyName As String, ProductName As String, ValueName As String, Value As Integer)
        Dim keyPath As String
        keyPath = "Software\" + CompanyName + "\" + ProductName

        Dim regKey As Microsoft.Win32.RegistryKey
        If (IsRunAsAdmin()) Then
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(keyPath, True)
            If regKey IsNot Nothing Then
                regKey.SetValue(ValueName, Value)
                regKey.Close()
            End If
        End If
        regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath, True)
        If regKey IsNot Nothing Then
            regKey.SetValue(ValueName, Value)
            regKey.Close()
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the value into the shared WIN2PDF_PRODUCT section unless ProductName already is that
    ''' section, compared without case.
    ''' </summary>
    Public Sub MySaveSettingDword(CompanyName As String, ProductName As String, ValueName As String, Value As Integer)
        MySaveSettingDword1(CompanyName, ProductName, ValueName, Value)
        If String.Compare(ProductName, WIN2PDF_PRODUCT, True) <> 0 Then
            MySaveSettingDword1(CompanyName, WIN2PDF_PRODUCT, ValueName, Value)
        End If

    End Sub
    ''' <summary>
    ''' Centers frm over the parent's client area in screen coordinates, or over the working area of
    ''' the screen that holds frm's location. Example: a client area at (100, 50) sized 800x600 and
    ''' a 400x300 form give x = 100 + (800 - 400) \ 2 = 300 and y = 50 + 150 = 200.
    ''' </summary>
    Public Sub CenterForm(frm As System.Windows.Forms.Form, Optional parent As System.Windows.Forms.Form = Nothing)
        Dim rect As System.Drawing.Rectangle
        If parent IsNot Nothing Then
            rect = parent.RectangleToScreen(parent.ClientRectangle)
        Else
            rect = Screen.FromPoint(frm.Location).WorkingArea
        End If

        Dim x As Integer = rect.Left + (rect.Width - frm.Width) \ 2
        Dim y As Integer = rect.Top + (rect.Height - frm.Height) \ 2
        frm.Location = New System.Drawing.Point(x, y)
    End Sub

    ''' <summary>
    ''' Opening with FileShare.None fails while another handle is open; any IOException, which
    ''' includes a missing file, counts as locked.
    ''' </summary>
    Private Function IsFileLocked(filename As String) As Boolean
        Dim file As New FileInfo(filename)

        Try
            Using stream1 As FileStream = file.Open(FileMode.Open, FileAccess.Read, FileShare.None)
                stream1.Close()
            End Using
        Catch ex As IOException
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Parses the arguments into module state, decides auto-send from the registry, then shows
    ''' either the settings dialog or the mail form. It returns 0 on every path, including after an
    ''' exception has been logged.
    ''' </summary>
    Public Function MailMain(CmdArgs() As String) As Integer

        Dim bConfigure As Boolean = False
        Dim bDeleteOK As Boolean = False
        ' Index of the printer name among the arguments: 1 after a leading keyword, 0 when the
        ' first argument is itself the printer name.
        Dim CmdOffset As Integer = 1

        Try
            If CmdArgs.Length > 0 Then
                Select Case CmdArgs(0).ToUpper
                    Case "CONFIG"
                        bConfigure = True
                    Case "QUIET"
                        NoInteraction = True
                    Case "DELETE"
                        bDeleteOK = True
                    Case "QUIETDELETE"
                        NoInteraction = True
                        bDeleteOK = True
                    Case Else
                        PrinterName = CmdArgs(0)
                        CmdOffset = 0
                End Select
                ' Two arguments mean a keyword plus a printer name, e.g. CONFIG Office. A full
                ' mail request is printer, attachment, to, cc, bcc, subject and note: 8 arguments
                ' after a keyword, or 7 without one.
                If CmdArgs.Length = 2 Then
                    PrinterName = CmdArgs(CmdOffset)
                ElseIf CmdArgs.Length = CmdOffset + 7 Then
                    PrinterName = CmdArgs(CmdOffset + 0)
                    MailAttachment = CmdArgs(CmdOffset + 1)
                    MailRecipients = CmdArgs(CmdOffset + 2)
                    MailCCAddress = CmdArgs(CmdOffset + 3)
                    MailBCCAddress = CmdArgs(CmdOffset + 4)
                    MailSubject = CmdArgs(CmdOffset + 5)
                    MailNote = CmdArgs(CmdOffset + 6)
                End If

            End If

            Dim sDisableAutoSend As String

            ' The per-printer disable flag wins; the shared default is read only when the
            ' per-printer value is empty.
            sDisableAutoSend = MyGetSetting(WIN2PDF_COMPANY, PrinterName, SMTP_DISABLE_AUTO_SEND)
            If sDisableAutoSend = "" Then
                sDisableAutoSend = MyGetSetting(WIN2PDF_COMPANY, WIN2PDF_PRODUCT, SMTP_DEFAULT_DISABLE_AUTO_SEND)
            End If

            ' Auto-send is considered only when it is not disabled, and turning it on also
            ' suppresses interaction.
            If sDisableAutoSend = "1" Then
                bDisableAutoSend = True
            ElseIf MyGetSetting(WIN2PDF_COMPANY, PrinterName, REGSTR_MAIL_AUTO_SEND) = "1" Then
                NoInteraction = True
                AutoSend = True
            End If

            ' And binds tighter than OrElse, so the settings dialog opens when neither a plain nor
            ' an encrypted server name is stored for this printer, or when CONFIG was given.
            If MyGetSetting(WIN2PDF_COMPANY, PrinterName, SMTP_SERVERNAME) = "" And MyGetSetting(WIN2PDF_COMPANY, PrinterName, SMTP_SERVERNAME_ENCRYPTED) = "" OrElse bConfigure Then
                Dim frmSettings As New mailsettings
                frmSettings.ShowDialog()
            Else
                Dim frmMail As New MailHelper

                Call WriteToEventLog($"Sending {MailAttachment}", EventLogEntryType.Information, "Win2PDF Desktop", "Application")
                frmMail.Text = "Win2PDF Mail - " & PrinterName
                frmMail.ShowDialog()
                ' A sentResult of 0 is logged as success; any other value is logged as an error
                ' code.
                If frmMail.sentResult = 0 Then
                    Call WriteToEventLog($"Sent {MailAttachment}", EventLogEntryType.Information, "Win2PDF Desktop", "Application")
                Else
                    Call WriteToEventLog($"Error {frmMail.sentResult} Sending {MailAttachment}", EventLogEntryType.Error, "Win2PDF Desktop", "Application")
                End If
                Dim i As Integer = 0
                ' The attachment is deleted only for DELETE or QUIETDELETE. An IOException, such
                ' as the file still being open, waits one second and retries, for at most 10
                ' failed attempts; other exceptions leave the loop and reach the outer handler.
                If bDeleteOK Then
                    Dim bDeleted As Boolean = False
                    Do
                        Try
                            IO.File.Delete(MailAttachment)
                            bDeleted = True
                        Catch ex As IOException
                            Thread.Sleep(1000)
                            i += 1
                        End Try
                    Loop Until bDeleted OrElse i >= 10
                    Call WriteToEventLog($"Deleted {MailAttachment}", EventLogEntryType.Information, "Win2PDF Desktop", "Application")

                End If
                Return 0
            End If
        Catch ex As Exception

            ' Logs the error number, message and stack trace to the Application event log under
            ' the product's Desktop source, then falls through to return 0.
            Dim objAppLog As New System.Diagnostics.EventLog("Application", System.Environment.MachineName, WIN2PDF_PRODUCT + " Desktop")
            objAppLog.WriteEntry(Err.Number & " ," & ex.Message & " ," & ex.StackTrace, EventLogEntryType.Error, 0)
            objAppLog.Close()
        End Try

        Return 0
    End Function
End Module
