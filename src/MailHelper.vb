' Composes and delivers an e-mail with one PDF attachment, either over SMTP through MailKit and
' MimeKit or by handing the message to a desktop mail client. The Load handler fills the address,
' note and subject boxes and the smtp* fields from per-printer registry settings with shared
' fallbacks. Depending on the MailHelperEnabled setting and NoInteraction, it may then send at
' once, or call SendOutlookMail or SendThunderbirdMail and close. btnOK_Click validates the three
' address boxes, builds a multipart message and sends it, recording the outcome in sentResult;
' OnMessageSent sets that to 0 on success, and SaveResult writes it to the registry. Closing the
' form saves the recipients, note, signature and auto-send choice so the next Load can offer them
' again.
Option Compare Text
Imports System.IO
Imports System.IO.IsolatedStorage
Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Win2PDF_Desktop.xMailHelper.Common.Mail
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Net.NetworkInformation
Imports System.Net
''' <summary>
''' Load must run before any send method, because it fills smtpserver, smtpPort, the credentials,
''' smtpAttachment and attachmentStripped that the send paths read.
''' </summary>
Public Class MailHelper
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These are overwritten in the Load handler; if Load leaves early through its catch block, the
    ''' later ones keep these initial values, so smtpPort stays 25.
    ''' </summary>
    Dim smtpserver As String = ""
    Dim smtpuser As String = ""
    Dim smtppassword As String = ""
    Dim smtpMailFrom As String = ""
    Dim smtpReplyTo As String = ""
    ''' <summary>
    ''' When True, btnOK_Click authenticates with smtpuser and smtppassword after connecting; Load
    ''' sets it to True.
    ''' </summary>
    Dim smtpAuthentication As Boolean = True
    Dim smtpAttachment As String = ""
    Dim smtpPort As Integer = 25
    Dim smtpSSL As Boolean = True
    ''' <summary>
    ''' When True, btnOK_Click adds smtpReplyTo as Reply-To and appends a fixed line to the
    ''' signature; Load sets it to False before any send it starts.
    ''' </summary>
    Dim bWin2PDFEmail As Boolean = True
    'Declaration statements for API functions and constants
    Declare Function GetDlgCtrlID Lib "user32" (ByVal hwnd As Long) As Long
    Private Declare Function IsIconic Lib "user32" (ByVal handle As Integer) As Integer
    Private Declare Function ShowWindow Lib "user32" (ByVal handle As IntPtr, ByVal nCmdShow As Integer) As Integer
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal handle As IntPtr) As Integer
    Const SW_SHOWNORMAL As Integer = 1
    ''' <summary>
    ''' Becomes True only inside OnMessageSent; btnOK_Click clears it before each attempt and polls
    ''' it after Send.
    ''' </summary>
    Dim sentState As Boolean
    ''' <summary>
    ''' 0 means sent. Other values are an SMTP error code, a fixed per-case code, 3 for any other
    ''' exception, or WAIT_TIMEOUT; it is public so the caller can read it after the dialog closes.
    ''' </summary>
    Public sentResult As Integer = 0
    ''' <summary>
    ''' Counts started attempts; the Do loop in btnOK_Click stops once it reaches MAX_SENT_RETRIES.
    ''' </summary>
    Dim sentRetries As Integer
    Const LAST_ADDRESS = "LastEmail"
    Const LAST_ADDRESS1 = "LastEmail1"
    Const LAST_ADDRESS2 = "LastEmail2"
    Const LAST_ADDRESS3 = "LastEmail3"
    Const LAST_ADDRESS4 = "LastEmail4"
    Const LAST_ADDRESS5 = "LastEmail5"
    Const LAST_ADDRESS6 = "LastEmail6"
    Const LAST_ADDRESS7 = "LastEmail7"
    Const LAST_ADDRESS8 = "LastEmail8"
    Const LAST_ADDRESS9 = "LastEmail9"
    Const LAST_MAILNOTE = "LastMailNote"
    Const LAST_SIGNATURE = "LastMailSignature"
    Const LAST_CCADDRESS = "LastCCEmail"
    Const LAST_BCCADDRESS = "LastBCCEmail"
    Public Const APPNAME As String = "Win2PDF Desktop"
    Public Const THUNDERBIRD_PATH = "Thunderbird Path"
    ''' <summary>
    ''' With the limit at 1, sentRetries is 1 after the first pass, so the Do loop makes exactly one
    ''' attempt whatever sentResult holds.
    ''' </summary>
    Const MAX_SENT_RETRIES = 1
    ''' <summary>
    ''' The wait loop sleeps 100 ms per pass, so this allows at most 600 passes before giving up on
    ''' the MessageSent event.
    ''' </summary>
    Const SEND_TIMEOUT_MILLISECONDS = 60000
    ''' <summary>
    ''' Stored in sentResult when a pass ends with neither a MessageSent event nor a recorded error.
    ''' </summary>
    Const WAIT_TIMEOUT As Integer = 258
    ''' <summary>
    ''' The attachment's file name without its folder, computed in Load; it labels the form and
    ''' names the Outlook attachment.
    ''' </summary>
    Dim attachmentStripped As String
    ''' <summary>
    ''' These three arrays are parallel: slot i of each names the per-printer value, the default
    ''' value and the encrypted history value that get_mailsetting tries in turn for dropdown entry
    ''' i, 0 to 9.
    ''' </summary>
    Dim lastaddress() As String = {LAST_ADDRESS, LAST_ADDRESS1, LAST_ADDRESS2, LAST_ADDRESS3, LAST_ADDRESS4, LAST_ADDRESS5, LAST_ADDRESS6, LAST_ADDRESS7, LAST_ADDRESS8, LAST_ADDRESS9}
    Dim lastrecipents() As String = {"PDFMailRecipients", "PDFMailRecipients1", "PDFMailRecipients2", "PDFMailRecipients3", "PDFMailRecipients4", "PDFMailRecipients5", "PDFMailRecipients6", "PDFMailRecipients7", "PDFMailRecipients8", "PDFMailRecipients9"}
    Dim lastdefaultrecipients() As String = {"PDFMailDefaultRecipients", "PDFMailDefaultRecipients1", "PDFMailDefaultRecipients2", "PDFMailDefaultRecipients3", "PDFMailDefaultRecipients4", "PDFMailDefaultRecipients5", "PDFMailDefaultRecipients6", "PDFMailDefaultRecipients7", "PDFMailDefaultRecipients8", "PDFMailDefaultRecipients9"}

    ''' <summary>
    ''' Writes the value twice: through VB SaveSetting, and directly under
    ''' HKCU\Software\&lt;CompanyName&gt;\&lt;ProductName&gt;. The direct write happens only if that
    ''' key already exists, because OpenSubKey returns Nothing for a missing key and nothing creates
    ''' it here.
    ''' </summary>
    Private Sub SaveResult(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal Value As String)
        SaveSetting(CompanyName, ProductName, ValueName, Value)
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim subRegKey As String = "Software\" & CompanyName & "\" & ProductName

        regKey = Registry.CurrentUser.OpenSubKey(subRegKey, True)
        If Not regKey Is Nothing Then
            regKey.SetValue(ValueName, Value)
            regKey.Close()
        End If
    End Sub

    ''' <summary>
    ''' Appends the DNS domain to the host name unless the host name already contains it. For host
    ''' "pc1" and domain "corp.example" the result is "pc1.corp.example". When the domain is empty,
    ''' Contains("") is True, so the bare host name is returned.
    ''' </summary>
    Private Function GetFQDN() As String
        Dim domainName As String = IPGlobalProperties.GetIPGlobalProperties().DomainName
        Dim hostName As String = Dns.GetHostName()
        Dim RetString As String = ""
        If Not hostName.Contains(domainName) Then
            RetString = hostName + "." + domainName
        Else
            RetString = hostName
        End If
        Return RetString
    End Function

    Private Sub ParseAddressList(addresses As String, ByRef list As MimeKit.InternetAddressList)

        Dim recipients As String() = addresses.Replace(";", ",").Split(New Char() {","c})
        For Each address In recipients

            Dim internetAddress As MimeKit.InternetAddress = Nothing
            If MimeKit.InternetAddress.TryParse(address, internetAddress) Then
                list.Add(internetAddress)
            End If
        Next
    End Sub

    ''' <summary>
    ''' MailKit raises MessageSent from inside Send once the server accepts the message; setting
    ''' sentState here lets the polling loop in btnOK_Click end and marks the attempt as a success.
    ''' </summary>
    Private Sub OnMessageSent(ByVal sender As Object, ByVal eventArgs As MailKit.MessageSentEventArgs)
        sentResult = 0
        sentState = True
        Console.WriteLine("The message was sent!")
        WriteToEventLog("Received OnMessageSent event", EventLogEntryType.Information, APPNAME, "Application")
        ' The confirmation box appears only for an interactive, non-auto-send run, so unattended
        ' sends never block on a dialog.
        If AutoSend = False AndAlso Not NoInteraction Then
            MessageBox.Show("      Mail Sent!      ", "Win2PDF Mail", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Writes Err.Number, the message and the stack trace as one comma-separated error entry in the
    ''' Application log, under APPNAME as source.
    ''' </summary>
    Private Sub LogEvent(exp As Exception)
        Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
        ObjAppEventLog.WriteEntry((Err.Number & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
        ObjAppEventLog.Close()
    End Sub

    ''' <summary>
    ''' Runs the whole SMTP send: validate addresses, build the MIME message, connect, authenticate,
    ''' send, wait for the event, then save sentResult to the registry and close. It is also called
    ''' directly from the Load handler for unattended runs.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' To is checked whenever it has text, and also when CC and BCC are both empty, so at
            ' least one address box is always passed to ValidateEmailAddress.
            If txtAddress.Text.Trim() <> "" OrElse (txtCCAddress.Text.Trim() = "" And txtBCCAddress.Text.Trim() = "") Then
                Try
                    ValidateEmailAddress(txtAddress.Text, True)
                Catch exp As Exception
                    Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
                    ObjAppEventLog.WriteEntry((Err.Number & " ," & txtAddress.ToString() & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
                    ObjAppEventLog.Close()
                    ' On a validation failure the bad text is selected, the error icon is set and
                    ' the handler returns before Me.Close, so the dialog stays open for
                    ' correction.
                    txtAddress.Select(0, txtAddress.Text.Length)
                    erpEmailAddresses.SetError(txtAddress, exp.Message)
                    Exit Sub
                End Try
            End If
            If txtCCAddress.Text.Trim() <> "" Then
                Try
                    ValidateEmailAddress(txtCCAddress.Text, True)
                Catch exp As Exception
                    Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
                    ObjAppEventLog.WriteEntry((Err.Number & " ," & txtCCAddress.ToString() & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
                    ObjAppEventLog.Close()
                    txtCCAddress.Select(0, txtCCAddress.Text.Length)
                    erpCCAddresses.SetError(txtCCAddress, exp.Message)
                    Exit Sub
                End Try
            End If
            If txtBCCAddress.Text.Trim() <> "" Then
                Try
                    ValidateEmailAddress(txtBCCAddress.Text, True)
                Catch exp As Exception
                    Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
                    ObjAppEventLog.WriteEntry((Err.Number & " ," & txtBCCAddress.ToString() & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
                    ObjAppEventLog.Close()
                    txtBCCAddress.Select(0, txtBCCAddress.Text.Length)
                    erpBCCAddresses.SetError(txtBCCAddress, exp.Message)
                    Exit Sub
                End Try
            End If

            ' Reset here so each click starts a fresh attempt count.
            sentRetries = 0
            ' The comparison ignores case. For this address nothing is sent, sentState stays False
            ' and sentResult stays 0, so the check after the loop records WAIT_TIMEOUT.
            If txtAddress.Text.ToUpper() <> "NOREPLY@MAILER.EXAMPLE" Then
                Do
                    ' A new client is made for each attempt, so no connection or authentication
                    ' state carries over between passes.
                    Dim client As New MailKit.Net.Smtp.SmtpClient()
                    Dim msSend = 0
                    sentState = False
                    sentResult = 0
                    Trace.WriteLine("starting SMTP send sequence...")
                    WriteToEventLog(String.Format("starting SMTP send sequence, retries {0}", sentRetries), EventLogEntryType.Information, APPNAME, "Application")
                    ' Incremented before the send, so the loop condition sees 1 after the first
                    ' pass even if it fails.
                    sentRetries = sentRetries + 1
                    With client
                        Dim message = New MimeKit.MimeMessage()
                        ' Both branches add the From address; MailboxAddress.Parse throws on an
                        ' empty or malformed smtpMailFrom, which the outer catch reports as an
                        ' unknown error.
                        If bWin2PDFEmail = True Then
                            message.ReplyTo.Add(MimeKit.MailboxAddress.Parse(smtpReplyTo.Trim()))
                            message.From.Add(MimeKit.MailboxAddress.Parse(smtpMailFrom.Trim()))
                        Else
                            message.From.Add(MimeKit.MailboxAddress.Parse(smtpMailFrom.Trim()))
                        End If

                        ' Each address box is parsed only when it has text, and each box gets its
                        ' own event-log entry listing the raw text.
                        If txtAddress.Text.Trim.Length > 0 Then
                            ParseAddressList(txtAddress.Text.Trim, message.To)
                            WriteToEventLog(String.Format("sending To {0}", txtAddress.Text.Trim), EventLogEntryType.Information, APPNAME, "Application")
                        End If
                        If txtCCAddress.Text.Trim.Length > 0 Then
                            ParseAddressList(txtCCAddress.Text.Trim, message.Cc)
                            WriteToEventLog(String.Format("sending CC {0}", txtCCAddress.Text.Trim), EventLogEntryType.Information, APPNAME, "Application")
                        End If
                        If txtBCCAddress.Text.Trim.Length > 0 Then
                            ParseAddressList(txtBCCAddress.Text.Trim, message.Bcc)
                            WriteToEventLog(String.Format("sending BCC {0}", txtBCCAddress.Text.Trim), EventLogEntryType.Information, APPNAME, "Application")
                        End If

                        message.Subject = txtSubject.Text
                        Dim strSignature As String = txtSignature.Text
                        If bWin2PDFEmail = True Then
                            strSignature = strSignature + vbCrLf + vbCrLf + "Sent with Win2PDF"
                        End If
                        ' An empty last-location argument means the HTML body never falls back to
                        ' a saved history value, only to the per-printer or default setting.
                        Dim htmlbody As String = get_mailsetting("PDFMailHTML", "PDFMailDefaultHTML", "")

                        If htmlbody.Length = 0 Then
                            ' CRLF pairs are replaced before the lone LF and CR passes, so each
                            ' pair becomes one <br> and not two. Example: "a" & vbCrLf & "b" &
                            ' vbLf & "c" becomes "a<br>b<br>c".
                            ' The plain text is HTML-encoded first, so & and < read as text.
                            Dim stringNoteHTML = System.Net.WebUtility.HtmlEncode(txtMailNote.Text).Replace(vbCrLf, "<br>")
                            Dim stringSignatureHTML = System.Net.WebUtility.HtmlEncode(strSignature).Replace(vbCrLf, "<br>")
                            Dim newBodyHTML = stringNoteHTML.Replace(vbLf, "<br>").Replace(vbCr, "<br>")
                            stringSignatureHTML = stringSignatureHTML.Replace(vbLf, "<br>")
                            stringSignatureHTML = stringSignatureHTML.Replace(vbCr, "<br>")
                            htmlbody = newBodyHTML + "<br>" + stringSignatureHTML
                        End If
                        ' The plain part is added first and the HTML part second; readers that
                        ' understand HTML show the later part and others fall back to the plain
                        ' text.
                        Dim builder As New MimeKit.MultipartAlternative()
                        builder.Add(New MimeKit.TextPart("plain") With {
                        .Text = txtMailNote.Text + vbCrLf + strSignature
                    })
                        If htmlbody.Length > 0 Then
                            builder.Add(New MimeKit.TextPart("html") With {
                            .Text = htmlbody
                            })
                        End If

                        ' The outer multipart/mixed holds the text alternatives first and the PDF
                        ' after them.
                        Dim bodyPart = New MimeKit.Multipart("mixed")
                        bodyPart.Add(builder)
                        ' If no attachment path is set or the file is gone, nothing is connected
                        ' or sent. sentResult stays 0 and sentState stays False, so the later
                        ' check records WAIT_TIMEOUT.
                        If smtpAttachment.Length > 0 AndAlso System.IO.File.Exists(smtpAttachment) Then
                            ' Connect, Send and Disconnect all sit inside this Using, because
                            ' MimeContent reads the file stream only when the message is written
                            ' out during Send.
                            Using stream As FileStream = File.OpenRead(smtpAttachment)
                                Dim attachment = New MimeKit.MimePart("application", "pdf") With {
                                .Content = New MimeKit.MimeContent(stream, MimeKit.ContentEncoding.[Default]),
                                .ContentDisposition = New MimeKit.ContentDisposition(MimeKit.ContentDisposition.Attachment),
                                .ContentTransferEncoding = MimeKit.ContentEncoding.Base64,
                                .FileName = Path.GetFileName(smtpAttachment)
                            }
                                bodyPart.Add(attachment)
                                message.Body = bodyPart
                                Try
                                    ' Port 465 gets TLS from the first byte, with certificate
                                    ' revocation checking turned off for that case only. Any other
                                    ' port uses Auto, where MailKit upgrades with STARTTLS when
                                    ' the server offers it; Load defaults the port to 587 when
                                    ' none is configured.
                                    If smtpPort = 465 Then
                                        .CheckCertificateRevocation = False
                                        .Connect(smtpserver, smtpPort, MailKit.Security.SecureSocketOptions.SslOnConnect)
                                    Else
                                        .Connect(smtpserver, smtpPort, MailKit.Security.SecureSocketOptions.Auto)
                                    End If
                                    ' The handler is attached before Send so the event raised
                                    ' during Send reaches OnMessageSent.
                                    AddHandler .MessageSent, AddressOf OnMessageSent
                                    If smtpAuthentication Then
                                        ' Removing XOAUTH2 keeps Authenticate from choosing a
                                        ' token-based mechanism, so the user name and password are
                                        ' sent through a password mechanism.
                                        .AuthenticationMechanisms.Remove("XOAUTH2")
                                        .[Authenticate](smtpuser, smtppassword)
                                    End If
                                    .Send(message)
                                    ' If OnMessageSent already ran inside Send, sentState is True
                                    ' and the loop exits at once with msSend 0; otherwise it waits
                                    ' in 100 ms steps up to SEND_TIMEOUT_MILLISECONDS.
                                    While Not sentState And msSend < SEND_TIMEOUT_MILLISECONDS
                                        Thread.Sleep(100)
                                        msSend = msSend + 100
                                    End While
                                    WriteToEventLog(String.Format("Send completed after {0} milliseconds", msSend), EventLogEntryType.Information, APPNAME, "Application")
                                Catch smtpExp As MailKit.Net.Smtp.SmtpCommandException
                                    LogEvent(smtpExp)
                                    Select Case smtpExp.ErrorCode
                                        Case MailKit.Net.Smtp.SmtpErrorCode.RecipientNotAccepted
                                            sentResult = 12007
                                            Console.WriteLine(vbTab + "Recipient not accepted: {0}", smtpExp.Mailbox)
                                            If AutoSend = False Then
                                                MessageBox.Show(String.Format("Recipient not accepted: {0}", smtpExp.Mailbox), "Win2PDF Mail", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            End If
                                        Case MailKit.Net.Smtp.SmtpErrorCode.SenderNotAccepted
                                            sentResult = 12006
                                            Console.WriteLine(vbTab + "Sender not accepted: {0}", smtpExp.Mailbox)
                                            If AutoSend = False Then
                                                MessageBox.Show(String.Format("Sender not accepted: {0}", smtpExp.Mailbox), "Win2PDF Mail", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            End If
                                        Case MailKit.Net.Smtp.SmtpErrorCode.MessageNotAccepted
                                            sentResult = 10040
                                            Console.WriteLine(vbTab + "Message not accepted.")
                                            If AutoSend = False Then
                                                MessageBox.Show(String.Format("Message not accepted: {0}", smtpExp.Message), "Win2PDF Mail", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            End If
                                        Case Else
                                            ' Any other rejection stores the server's numeric
                                            ' reply code, such as 550, taken from the StatusCode
                                            ' enum.
                                            sentResult = smtpExp.StatusCode
                                            Console.WriteLine(vbTab + String.Format("SMTP Error: {0}", smtpExp.Message))
                                            If AutoSend = False Then
                                                MessageBox.Show(String.Format("SMTP Error: {0}", smtpExp.Message), "Win2PDF Mail", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            End If
                                    End Select

                                Catch exp As Exception
                                    LogEvent(exp)
                                    If AutoSend = False Then
                                        MessageBox.Show(String.Format("Error: {0}", exp.Message), "Win2PDF Mail", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End If
                                    sentResult = 3
                                Finally
                                    ' Runs on success and on every error path, sending QUIT before
                                    ' the client is dropped.
                                    .Disconnect(True)
                                End Try
                            End Using
                        Else
                            WriteToEventLog(String.Format("Missing attachment {0}", smtpAttachment), EventLogEntryType.Error, APPNAME, "Application")
                        End If
                    End With
                Loop While sentResult <> 0 And sentRetries < MAX_SENT_RETRIES
            Else
                WriteToEventLog("Skipping send to noreply@mailer.example", EventLogEntryType.Information, APPNAME, "Application")
            End If
            ' No event and no error means the send never completed within the wait, or never
            ' started.
            If sentState = False And sentResult = 0 Then
                'timed out, return resultcode 
                sentResult = WAIT_TIMEOUT
                WriteToEventLog("Send Timed Out", EventLogEntryType.Error, APPNAME, "Application")
            End If
            ' Str puts a leading space before non-negative numbers, so a success is stored as " 0"
            ' and a timeout as " 258".
            SaveResult("BriviRex", PrinterName, "MailHelperResult", Str(sentResult))
            WriteToEventLog(String.Format("Setting MailHelperResult to {0}", sentResult), EventLogEntryType.Information, APPNAME, "Application")
        Catch exp As Exception
            LogEvent(exp)
            If AutoSend = False Then
                MessageBox.Show(String.Format("Unknown Error: {0}", exp.Message), "Win2PDF Mail", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try

        ' Reached after a send attempt or an unexpected error; closing raises MailHelper_Closed,
        ' which saves the form contents.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Looks up a value in three tiers: the per-printer SDK value, then the per-printer default,
    ''' then the decrypted last-used value. The last tier is tried only when LastLocation is
    ''' non-empty and the run is interactive or AutoSend is on; with NoInteraction True and AutoSend
    ''' False it is skipped and "" is returned.
    ''' </summary>
    Private Function get_mailsetting(ByVal SDKLocation As String, ByVal DefaultLocation As String, ByVal LastLocation As String) As String
        Dim RetVal As String

        RetVal = MyGetSetting("BriviRex", PrinterName, SDKLocation, "") 'PDF Mail
        If RetVal = "" Then
            RetVal = MyGetSetting("BriviRex", PrinterName, DefaultLocation, "")
            If RetVal = "" And (Not NoInteraction OrElse AutoSend) And LastLocation <> "" Then
                RetVal = Decrypt(MyGetSetting("BriviRex", PrinterName, LastLocation, ""), ",:*&%#@?")
            End If
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Starts the program by name when no process with that name runs. Otherwise it restores the
    ''' first match's main window if it is minimized and brings it to the foreground.
    ''' </summary>
    Private Sub FocusApp(ByVal ExeName As String)
        Dim proc() As Process = Process.GetProcessesByName(ExeName)
        If proc.Length = 0 Then
            Process.Start(ExeName)
        Else
            If IsIconic(proc(0).MainWindowHandle) Then
                ShowWindow(proc(0).MainWindowHandle, SW_SHOWNORMAL)
            End If
            SetForegroundWindow(proc(0).MainWindowHandle)
        End If
    End Sub

    ''' <summary>
    ''' Writes the message as an .eml file in the temp folder and opens it with the shell's handler
    ''' for that file type. Only subject, note and attachment come from the form; the From address
    ''' is fixed.
    ''' </summary>
    Public Sub SendWindows10AppMail()
        'not being used but works. Win10 process based on user email being set up
        Try
            If txtAddress.Text.ToUpper() <> "NOREPLY@MAILER.EXAMPLE" Then
                Using message As New MailMessage
                    message.From = New MailAddress("sender@mailer.example")
                    message.Subject = txtSubject.Text
                    message.IsBodyHtml = False
                    message.Body = txtMailNote.Text
                    message.Attachments.Add(New Attachment(smtpAttachment))
                    Dim emlPath = Path.GetTempPath() + "/win2pdf.eml"
                    xMailHelper.Common.Mail.MailUtility.Save(message, emlPath, True)
                    Process.Start(emlPath)
                End Using
            End If
        Catch exp As Exception
            Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
            ObjAppEventLog.WriteEntry((Err.Number & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
            ObjAppEventLog.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a draft in the running mail client through NetOffice.OutlookApi instead of sending
    ''' over SMTP. Display(True) is modal, so the call returns only after the user closes the item
    ''' window.
    ''' </summary>
    Public Sub SendOutlookMail()
        ' Create a new instance of the Outlook Application.
        Try
            If txtAddress.Text.ToUpper() <> "NOREPLY@MAILER.EXAMPLE" Then
                ' Called first so the client's process exists and is in front before the COM
                ' application object is created.
                FocusApp("Outlook")
                Dim objOutlook As New NetOffice.OutlookApi.Application

                ' Create a new message by using the CreateItem method.
                Dim objMail As NetOffice.OutlookApi._MailItem
                objMail = objOutlook.CreateItem(NetOffice.OutlookApi.Enums.OlItemType.olMailItem)

                ' Add the message subject.
                objMail.Subject = txtSubject.Text

                ' Add the To recipients of the message.
                objMail.To = txtAddress.Text

                ' 1 is the position argument. Only subject, To and the attachment are copied into
                ' the item.
                objMail.Attachments.Add(smtpAttachment, NetOffice.OutlookApi.Enums.OlAttachmentType.olByValue, 1, attachmentStripped)

                ' The message is displayed.
                objMail.Display(True)
            End If
        Catch exp As Exception
            Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
            ObjAppEventLog.WriteEntry((Err.Number & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
            ObjAppEventLog.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Wraps the value in double quotes using the Windows command-line escaping rules. Backslashes
    ''' are kept as-is unless they come before a quote or the closing quote. For a\"b the single
    ''' backslash becomes three before the quote, giving "a\\\"b"; for C:\dir\ the trailing
    ''' backslash is doubled, giving "C:\dir\\".
    ''' </summary>
    Private Shared Function QuoteCommandLineArgument(ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder()
        sb.Append(""""c)
        Dim backslashes As Integer = 0
        For Each c As Char In value
            If c = "\"c Then
                backslashes += 1
            ElseIf c = """"c Then
                ' Each pending backslash is doubled and one more escapes the quote itself: one
                ' backslash before a quote becomes three.
                sb.Append("\"c, backslashes * 2 + 1)
                backslashes = 0
                sb.Append(c)
            Else
                If backslashes > 0 Then
                    sb.Append("\"c, backslashes)
                    backslashes = 0
                End If
                sb.Append(c)
            End If
        Next
        If backslashes > 0 Then
            ' Trailing backslashes are doubled so the closing quote added next is not read as
            ' escaped.
            sb.Append("\"c, backslashes * 2)
        End If
        sb.Append(""""c)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Opens a compose window in the desktop client at THUNDERBIRD_PATH with all fields pre-filled,
    ''' and blocks until that process exits. The path is read from the shared product key, not the
    ''' per-printer one.
    ''' </summary>
    Public Sub SendThunderbirdMail()
        Try
            If txtAddress.Text.ToUpper() <> "NOREPLY@MAILER.EXAMPLE" Then
                ' get setting
                Dim thunderbirdAppPath = GetSetting("BriviRex", "Win2PDF", THUNDERBIRD_PATH, "C:\Program Files (x86)\Mozilla Thunderbird\Thunderbird.exe")
                Dim tbProcess As Process
                ' Known install folders are tried in order, and the first existing one is saved,
                ' so later runs skip this search.
                If Not File.Exists(thunderbirdAppPath) Then
                    Dim arrAppPath(0 To 3) As String
                    arrAppPath(0) = "C:\Program Files\Mozilla Thunderbird\Thunderbird.exe"
                    arrAppPath(1) = "C:\Program Files (x86)\Thunderbird\Thunderbird.exe"
                    arrAppPath(2) = "C:\Program Files\Thunderbird\Thunderbird.exe"
                    arrAppPath(3) = "C:\Program Files (x86)\Mozilla Thunderbird\Thunderbird.exe"
                    For Each iAppPath In arrAppPath
                        If File.Exists(iAppPath) Then
                            thunderbirdAppPath = iAppPath
                            'do this once...
                            SaveSetting("BriviRex", "Win2PDF", THUNDERBIRD_PATH, iAppPath)
                            Exit For
                        End If
                    Next
                End If

                ' If still not found, the user may browse for the exe; a chosen file is saved for
                ' later runs, and a cancelled dialog leads to the "Could not find" message below.
                If Not File.Exists(thunderbirdAppPath) Then
                    Dim openDialog As New System.Windows.Forms.OpenFileDialog() With {
                        .Title = "Browse Thunderbird Program Location",
                        .InitialDirectory = Path.GetDirectoryName(thunderbirdAppPath),
                        .Filter = "Application (*.exe)|*.exe",
                        .RestoreDirectory = True
                    }
                    MessageBox.Show(String.Format("Could not find Thunderbird. Browse to location of Thunderbird.exe."), "Win2PDF Mail", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    If openDialog.ShowDialog() = DialogResult.OK Then
                        thunderbirdAppPath = openDialog.FileName
                        SaveSetting("BriviRex", "Win2PDF", THUNDERBIRD_PATH, thunderbirdAppPath)
                    End If
                End If

                If File.Exists(thunderbirdAppPath) Then
                    ' Every value is wrapped in single quotes inside one -compose argument, which
                    ' is then quoted as a whole so spaces and quotes in the fields survive the
                    ' command line.
                    Dim composeFields = String.Format("to='{0}',cc='{1}',bcc='{2}',subject='{3}',attachment='{4}',body='{5}'", txtAddress.Text, txtCCAddress.Text, txtBCCAddress.Text, txtSubject.Text, smtpAttachment, txtMailNote.Text)
                    Dim args = " -compose " & QuoteCommandLineArgument(composeFields)
                    ' send
                    tbProcess = Process.Start(New ProcessStartInfo(thunderbirdAppPath) With {.Arguments = args})
                    ' Blocks the UI thread until the launched process ends; a non-zero exit code
                    ' is then reported with the full command line.
                    tbProcess.WaitForExit()
                    If tbProcess.HasExited AndAlso tbProcess.ExitCode <> 0 Then
                        MessageBox.Show(String.Format("Could not launch Thunderbird: {0} {1}, error code {2}", thunderbirdAppPath, args, tbProcess.ExitCode), "Win2PDF Mail", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    MessageBox.Show(String.Format("Could not find Thunderbird."), "Win2PDF Mail", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch exp As Exception
            Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
            ObjAppEventLog.WriteEntry((Err.Number & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
            ObjAppEventLog.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Loads everything the send paths need, then dispatches on MailHelperSelected. With
    ''' NoInteraction, any value other than 4 sends at once over SMTP; otherwise 2 hands off to
    ''' SendOutlookMail, 3 to SendThunderbirdMail, and other values leave the dialog open.
    ''' </summary>
    Private Sub MailHelper_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            CenterForm(Me, Me.ParentForm)
            Dim loc As Integer, port As String
            Dim MailHelperEnabled As String = MyGetSetting("BriviRex", PrinterName, "MailHelperEnabled", "")
            Dim MailHelperSelected = 0
            ' The setting string is converted to a number on assignment; an empty setting leaves
            ' the mode at 0, and a non-numeric one throws into the catch below.
            If Not IsNothing(MailHelperEnabled) And MailHelperEnabled.Length >= 1 Then
                MailHelperSelected = MailHelperEnabled
            End If

            If MailSubject = "" Then
                txtSubject.Text = get_mailsetting("PDFMailSubject", "PDFMailDefaultSubject", "")
            Else
                txtSubject.Text = MailSubject
            End If
            ' Values passed in by the caller win; saved history is used only in mode 1, and any
            ' other mode starts with an empty box.
            If MailRecipients <> "" Then
                txtAddress.Text = MailRecipients
            ElseIf MailHelperSelected = 1 Then
                loc = 0
                Dim cnt2 As Integer = lastaddress.Count() - 1
                Dim addressVal As String

                ' Fills the dropdown from up to ten history slots, skipping empty slots and exact
                ' duplicates.
                While loc <= cnt2
                    addressVal = get_mailsetting(lastrecipents(loc), lastdefaultrecipients(loc), lastaddress(loc))
                    If addressVal.Length > 0 Then
                        If Not txtAddress.Items().Contains(addressVal) Then
                            txtAddress.Items().Add(addressVal)
                            ' Reset after every addition, so the box ends up showing the first
                            ' entry added.
                            txtAddress.SelectedIndex = 0
                        End If
                    End If
                    loc = loc + 1
                End While
            Else
                txtAddress.Text = ""
            End If

            If MailNote <> "" Then
                txtMailNote.Text = MailNote
            ElseIf MailHelperSelected = 1 Then
                txtMailNote.Text = get_mailsetting("PDFMailNote", "PDFMailDefaultNote", LAST_MAILNOTE)
            Else
                txtMailNote.Text = ""
            End If

            ' The signature is restored whatever the mode, unlike the To, note, CC and BCC boxes.
            txtSignature.Text = get_mailsetting("PDFMailSignature", "PDFMailDefaultSignature", LAST_SIGNATURE)

            If MailCCAddress <> "" Then
                txtCCAddress.Text = MailCCAddress
            ElseIf MailHelperSelected = 1 Then
                txtCCAddress.Text = get_mailsetting("PDFMailCCRecipients", "PDFMailDefaultCCRecipients", LAST_CCADDRESS)
            Else
                txtCCAddress.Text = ""
            End If

            If MailBCCAddress <> "" Then
                txtBCCAddress.Text = MailBCCAddress
            ElseIf MailHelperSelected = 1 Then
                txtBCCAddress.Text = get_mailsetting("PDFMailBCCRecipients", "PDFMailDefaultBCCRecipients", LAST_BCCADDRESS)
            Else
                txtBCCAddress.Text = ""
            End If

            If MailAttachment = "" Then
                smtpAttachment = MyGetSetting("BriviRex", PrinterName, "SMTPAttachment", "")
            Else
                smtpAttachment = MailAttachment
            End If
            ' InStrRev gives the 1-based position of the last backslash, and Substring uses
            ' 0-based indexes, so Substring(loc) starts just after it. For "C:\out\doc.pdf" loc is
            ' 7, giving "doc.pdf".
            loc = InStrRev(smtpAttachment.Trim, "\", -1, CompareMethod.Text)
            If loc > 0 Then
                attachmentStripped = smtpAttachment.Trim.Substring(loc)
            Else
                attachmentStripped = smtpAttachment.Trim
            End If
            lblAttachment.Text = attachmentStripped
            ' An empty subject defaults to the attachment's file name with " attached" after it.
            If txtSubject.Text = "" Then
                txtSubject.Text = attachmentStripped + " attached"
            End If

            ' Sender, server, user, port and password use the same cascade: plain per-printer
            ' value, then encrypted per-printer value, then encrypted shared default. The Reply-To
            ' is read only from the shared default.
            smtpMailFrom = MyGetSetting("BriviRex", PrinterName, "PDFMailFrom", "")
            If smtpMailFrom = "" Then
                smtpMailFrom = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPFromEncrypted", ""), ",:*&%#@?")
                If smtpMailFrom = "" Then
                    smtpMailFrom = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultFromEncrypted", ""), ",:*&%#@?")
                End If
            End If
            smtpReplyTo = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultReplyToEncrypted", ""), ",:*&%#@?")

            bWin2PDFEmail = False
            smtpserver = MyGetSetting("BriviRex", PrinterName, "PDFMailServerName", "")
            If smtpserver = "" Then
                smtpserver = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPServerNameEncrypted", ""), ",:*&%#@?")
                If smtpserver = "" Then
                    smtpserver = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultServerNameEncrypted", ""), ",:*&%#@?")
                End If
            End If
            smtpuser = MyGetSetting("BriviRex", PrinterName, "PDFMailUserName", "")
            If smtpuser = "" Then
                smtpuser = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPUserNameEncrypted", ""), ",:*&%#@?")
                If smtpuser = "" Then
                    smtpuser = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultUserNameEncrypted", ""), ",:*&%#@?")
                End If
            End If

            port = MyGetSetting("BriviRex", PrinterName, "PDFMailPort", "")
            If port = "" Then
                port = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPPortEncrypted", ""), ",:*&%#@?")
                If port = "" Then
                    port = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultPortEncrypted", ""), ",:*&%#@?")
                End If
            End If
            ' With no port found at any level, 587 is used; a non-numeric port makes CInt throw,
            ' and the rest of Load is skipped.
            If port = "" Then
                smtpPort = 587
            Else
                smtpPort = CInt(port)
            End If

            smtppassword = MyGetSetting("BriviRex", PrinterName, "PDFMailPassword", "")
            If smtppassword = "" Then
                smtppassword = Decrypt(MyGetSetting("BriviRex", PrinterName, "SMTPPasswordEncrypted", ""), ",:*&%#@?")
                If smtppassword = "" Then
                    smtppassword = Decrypt(MyGetSetting("BriviRex", "Win2PDF", "SMTPDefaultPasswordEncrypted", ""), ",:*&%#@?")
                End If
            End If
            smtpAuthentication = True
            smtpSSL = True
            ' Setting Checked from code raises chkAutoSend_CheckedChanged, which may show its
            ' confirmation box.
            chkAutoSend.Checked = AutoSend
            If bDisableAutoSend Then chkAutoSend.Visible = False

            ' The send runs only after every smtp* field above is filled, because btnOK_Click
            ' reads them directly.
            If NoInteraction AndAlso MailHelperSelected <> 4 Then
                btnOK_Click(sender, e)
            ElseIf MailHelperSelected = 2 Then
                SendOutlookMail()
                Me.Close()
            ElseIf MailHelperSelected = 3 Then
                SendThunderbirdMail()
                Me.Close()
            End If


        Catch exp As Exception
            Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
            ObjAppEventLog.WriteEntry((Err.Number & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
            ObjAppEventLog.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Turning off validation keeps the Validating handlers from cancelling focus changes, so the
    ''' form can close with invalid addresses in the boxes.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        txtAddress.CausesValidation = False
        txtCCAddress.CausesValidation = False
        txtBCCAddress.CausesValidation = False
        Me.Close()

    End Sub
    ''' <summary>
    ''' Saves a non-empty value encrypted. An empty value deletes the entry instead; the exception
    ''' DeleteSetting raises when the entry is already missing is swallowed.
    ''' </summary>
    Private Sub SaveOrDeleteSetting(ByVal company As String, PrinterName As String, ByVal last_value As String, ByVal encrypt_val As String)
        If encrypt_val <> "" Then
            MySaveSetting(company, PrinterName, last_value, Encrypt(encrypt_val, ",:*&%#@?"))
        Else
            'When the value is empty, delete the registry entry:
            Try
                DeleteSetting(company, PrinterName, last_value)
            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Runs on every close, whether after a send or after Cancel, and saves what the form shows for
    ''' the next Load.
    ''' </summary>
    Private Sub MailHelper_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Dim defaultMailRecipents As String = get_mailsetting("PDFMailRecipients", "PDFMailDefaultRecipients", LAST_ADDRESS)
        ' History is rewritten only when the To text differs from what get_mailsetting would
        ' return now.
        If txtAddress.Text <> defaultMailRecipents Then
            SaveOrDeleteSetting("BriviRex", PrinterName, LAST_ADDRESS, txtAddress.Text)
            'save Dropdown
            Dim recipCount As Integer = txtAddress.Items().Count
            Dim loc = 1
            Dim item As String
            While loc <= recipCount
                item = txtAddress.Items()(loc - 1).ToString()
                ' Dropdown item n goes into history slot n+1, skipping the item equal to the
                ' current text and stopping at slot 9. With items {"a","b"} and text "c",
                ' LastEmail gets "c", LastEmail1 gets "a" and LastEmail2 gets "b".
                If item <> txtAddress.Text AndAlso loc < lastaddress.Count Then
                    SaveOrDeleteSetting("BriviRex", PrinterName, lastaddress(loc), item)
                End If
                loc = loc + 1
            End While
        End If
        ' These go through SaveOrDeleteSetting, so clearing a box removes its saved value rather
        ' than storing an empty one.
        SaveOrDeleteSetting("BriviRex", PrinterName, LAST_MAILNOTE, txtMailNote.Text)
        SaveOrDeleteSetting("BriviRex", PrinterName, LAST_SIGNATURE, txtSignature.Text)
        SaveOrDeleteSetting("BriviRex", PrinterName, LAST_CCADDRESS, txtCCAddress.Text)
        SaveOrDeleteSetting("BriviRex", PrinterName, LAST_BCCADDRESS, txtBCCAddress.Text)
        ' Saved as "1" or "0" on every close, independent of whether a send happened.
        If chkAutoSend.Checked Then
            MySaveSetting("BriviRex", PrinterName, "PDFMailAutoSend", "1")
        Else
            MySaveSetting("BriviRex", PrinterName, "PDFMailAutoSend", "0")
        End If
    End Sub

    'this is the ultimate fix for the bug where this form was not closing correctly
    'this Windows API message is sent to the form when the close button
    'is clicked, even before validation and other actions. So this grabs the message before
    'it can be processed and turns off the validation so the close can proceed as usual.
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Const WM_SYSCOMMAND As Integer = &H112
        Const SC_CLOSE As Integer = &HF060
        ' Only the system-menu Close command is caught; other messages go straight to the base
        ' WndProc.
        If m.Msg = WM_SYSCOMMAND AndAlso m.WParam.ToInt32() = SC_CLOSE Then
            ' Cancel validation
            txtAddress.CausesValidation = False
            txtCCAddress.CausesValidation = False
            txtBCCAddress.CausesValidation = False
        End If
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Once validation passes, the error icon for that box is cleared.
    ''' </summary>
    Private Sub txtAddress_Validated(ByVal sender As Object, ByVal e As System.EventArgs)
        erpEmailAddresses.SetError(CType(sender, TextBox), "")
    End Sub

    Private Sub txtCCAddress_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCCAddress.Validated
        erpCCAddresses.SetError(CType(sender, TextBox), "")
    End Sub

    Private Sub txtBCCAddress_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBCCAddress.Validated
        erpBCCAddresses.SetError(CType(sender, TextBox), "")
    End Sub

    ''' <summary>
    ''' Unlike the CC and BCC handlers, this checks only the selected portion of the text and runs
    ''' even when the box is empty.
    ''' </summary>
    Private Sub txtAddress_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim tb As TextBox = CType(sender, TextBox)
        Try
            ValidateEmailAddress(tb.SelectedText, False)
        Catch exp As Exception
            e.Cancel = True
            tb.Select(0, tb.Text.Length)
            erpEmailAddresses.SetError(tb, exp.Message)
        End Try
    End Sub
    Private Sub txtCCAddress_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles txtCCAddress.Validating
        Dim tb As TextBox = CType(sender, TextBox)
        ' An empty CC box passes without calling ValidateEmailAddress; on failure, focus is held
        ' on the box and the error icon is set.
        If txtCCAddress.Text.Trim() <> "" Then
            Try
                ValidateEmailAddress(tb.Text, False)
            Catch exp As Exception
                e.Cancel = True
                tb.Select(0, tb.Text.Length)
                erpCCAddresses.SetError(tb, exp.Message)
            End Try
        End If
    End Sub

    Private Sub txtBCCAddress_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBCCAddress.Validating
        Dim tb As TextBox = CType(sender, TextBox)
        If txtBCCAddress.Text.Trim() <> "" Then
            Try
                ValidateEmailAddress(tb.Text, False)
            Catch exp As Exception
                e.Cancel = True
                tb.Select(0, tb.Text.Length)
                erpBCCAddresses.SetError(tb, exp.Message)
            End Try
        End If
    End Sub


    Private Sub MailHelper_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    End Sub

    ''' <summary>
    ''' Shows the address-book picker for the address list whose contacts folder is the default
    ''' Contacts folder, then copies the chosen recipients into the To, CC and BCC boxes by their
    ''' type.
    ''' </summary>
    Private Sub Outlook_Address()

        Dim olNs As NetOffice.OutlookApi._NameSpace
        Dim objAddresses As NetOffice.OutlookApi.AddressLists
        Dim objFolder As NetOffice.OutlookApi.Folder
        Dim objGalAddrList As NetOffice.OutlookApi.Folder
        Dim objAllContacts As NetOffice.OutlookApi.AddressList

        Try
            olNs = New NetOffice.OutlookApi.Application().Session
            objFolder = olNs.GetDefaultFolder(NetOffice.OutlookApi.Enums.OlDefaultFolders.olFolderContacts)
            objAddresses = olNs.AddressLists

            For Each objAllContacts In objAddresses
                objGalAddrList = objAllContacts.GetContactsFolder()
                If objGalAddrList IsNot Nothing Then
                    ' Folders are matched by EntryID through CompareEntryIDs, so only the list
                    ' backed by the default Contacts folder opens the picker.
                    If olNs.CompareEntryIDs(objFolder.EntryID, objGalAddrList.EntryID) Then
                        Dim segAddr As NetOffice.OutlookApi.SelectNamesDialog
                        segAddr = olNs.GetSelectNamesDialog
                        segAddr.InitialAddressList = objAllContacts
                        segAddr.Display()
                        Dim addressToCnt As Integer
                        Dim addressCcCnt As Integer
                        Dim addressBccCnt As Integer

                        ' Picking nothing leaves all three boxes untouched.
                        If segAddr.Recipients.Count > 0 Then
                            addressToCnt = 0
                            addressCcCnt = 0
                            addressBccCnt = 0

                            For Each rcpnt As NetOffice.OutlookApi.Recipient In segAddr.Recipients
                                Dim strAdressEntryID As String = rcpnt.EntryID
                                Dim objAddressEntry As NetOffice.OutlookApi.AddressEntry = olNs.GetAddressEntryFromID(strAdressEntryID)

                                ' dependent upon rcpnt type add rcpnt to the to, cc or bcc userform text box

                                If rcpnt.Type = NetOffice.OutlookApi.Enums.OlMailRecipientType.olTo Then
                                    If addressToCnt = 0 Then
                                        txtAddress.Text = ""
                                    Else
                                        txtAddress.Text = txtAddress.Text + ","
                                    End If
                                    addressToCnt = addressToCnt + 1
                                    ' GetContact returns Nothing for entries that are not
                                    ' contacts; the null-conditional then appends nothing, leaving
                                    ' just the comma.
                                    txtAddress.Text = txtAddress.Text + objAddressEntry.GetContact()?.Email1Address
                                ElseIf rcpnt.Type = NetOffice.OutlookApi.Enums.OlMailRecipientType.olCC Then
                                    If addressCcCnt = 0 Then
                                        txtCCAddress.Text = ""
                                    Else
                                        txtCCAddress.Text = txtCCAddress.Text + ","
                                    End If
                                    addressCcCnt = addressCcCnt + 1
                                    txtCCAddress.Text = txtCCAddress.Text + objAddressEntry.GetContact()?.Email1Address
                                ElseIf rcpnt.Type = NetOffice.OutlookApi.Enums.OlMailRecipientType.olBCC Then
                                    If addressBccCnt = 0 Then
                                        txtBCCAddress.Text = ""
                                    Else
                                        txtBCCAddress.Text = txtBCCAddress.Text + ","
                                    End If
                                    addressBccCnt = addressBccCnt + 1
                                    txtBCCAddress.Text = txtBCCAddress.Text + objAddressEntry.GetContact()?.Email1Address
                                End If
                            Next
                        End If
                    End If
                End If
            Next

        Catch exp As Exception
            Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
            ObjAppEventLog.WriteEntry((Err.Number & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
            ObjAppEventLog.Close()
            ' Only this error number gets a message to the user; other failures are logged without
            ' one.
            If Err.Number = 287 Then
                MsgBox("Access to the Outlook address book was denied.", MsgBoxStyle.Exclamation, APPNAME)
            End If 'Need to catch Outlook permission issues. 
        End Try
    End Sub

    ''' <summary>
    ''' The three address-book buttons share one handler body, and any of them fills all three
    ''' boxes.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddressBook.Click
        Try
            Outlook_Address()
        Catch exp As Exception
            Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
            ObjAppEventLog.WriteEntry((Err.Number & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
            ObjAppEventLog.Close()
            MsgBox("Could not locate address book. This feature requires Outlook 2007 or above.", MsgBoxStyle.Exclamation, APPNAME)
        End Try
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Outlook_Address()
        Catch exp As Exception
            Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
            ObjAppEventLog.WriteEntry((Err.Number & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
            ObjAppEventLog.Close()
            MsgBox("Could not locate address book. This feature requires Outlook 2007 or above.", MsgBoxStyle.Exclamation, APPNAME)
        End Try

    End Sub

    Private Sub btnBCC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBCC.Click

        Try
            Outlook_Address()
        Catch exp As Exception
            Dim ObjAppEventLog As New EventLog("Application", System.Environment.MachineName, APPNAME)
            ObjAppEventLog.WriteEntry((Err.Number & " ," & exp.Message & " ," & exp.StackTrace), EventLogEntryType.Error, 0)
            ObjAppEventLog.Close()
            MsgBox("Could not locate address book. This feature requires Outlook 2007 or above.", MsgBoxStyle.Exclamation, APPNAME)
        End Try
    End Sub

    ''' <summary>
    ''' The confirmation appears only when the box becomes checked in an interactive run; choosing
    ''' Cancel unchecks it again, which raises this event once more with the box unchecked.
    ''' </summary>
    Private Sub chkAutoSend_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoSend.CheckedChanged
        If NoInteraction = False AndAlso chkAutoSend.CheckState = CheckState.Checked Then
            If MessageBox.Show("Future e-mail will be sent automatically using these settings with no prompts. Run ""Configure Win2PDF Mail"" from the Start menu to cancel.", "Win2PDF Mail", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
                chkAutoSend.Checked = False
            End If
        End If
    End Sub

End Class
