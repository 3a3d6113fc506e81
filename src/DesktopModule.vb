' Shared helpers for a desktop PDF tool: layered registry settings, event-log reporting, printing
' a clipboard image through a PDF printer, and starting external programs. Reads try the per-user
' store that the VB GetSetting function uses, then the current-user and machine keys, then the
' 32-bit machine view, then the product-wide section and a SaveDialog subkey, so callers get the
' most specific value found. Writes go to the per-user store and, when elevated, to the machine
' key. Printing temporarily makes the PDF printer the system default, lets a page handler read the
' shared image, then restores the previous default. Option Compare Text makes the = and <> string
' tests here case-insensitive.
Option Compare Text

Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Security.Permissions
Imports Microsoft.Win32
Imports BitMiracle.Docotic
Imports BitMiracle.Docotic.Pdf
Imports Win2PDF_Desktop.basedll
Imports Win2PDF_Desktop.win2pdf.Properties
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Security.Principal


Partial Public Class DesktopModule
    ''' <summary>
    ''' Numeric Win32-style error codes for callers; two of these names share the value 2.
    ''' </summary>
    Public Const ERROR_LOCKED As Integer = 212
    Public Const ERROR_INVALID_FUNCTION = 2
    Public Const ERROR_FILE_NOT_FOUND As Integer = 2
    Public Const ERROR_ACCESS_DENIED As Integer = 5
    Public Const ERROR_BAD_FORMAT = 11
    Public Const ERROR_INVALID_PARAMETER As Integer = 87
    Public Const ERROR_SUCCESS As Integer = 0
    Public Const ERROR_MOD_NOT_FOUND As Integer = 126
    Public Const ERROR_SCOPE_NOT_FOUND As Integer = 318

    ''' <summary>
    ''' Also the default event-log source name that the event-log helpers register and write under.
    ''' </summary>
    Public Const WIN2PDF_DESKTOP_VERSION As String = "Win2PDF Desktop"
    ''' <summary>
    ''' Full path with the hive spelled out, in the form that Registry.GetValue accepts.
    ''' </summary>
    Public Const WIN2PDF_REGISTRY_KEY As String = "HKEY_CURRENT_USER\Software\BriviRex\Win2PDF"

    Const WIN2PDF_DELETEPAGESDIRECTORY As String = "PDFDeletePagesFolder"

    Public Const WIN2PDF_DOCOTIC_LICENSE As String = "YOUR-DOCOTIC-LICENSE-KEY"
    Public Const WIN2PDF_DOCOTIC_LICENSE_COMPANY As String = "BriviRex, LLC (pdfdesk.example)"
    Public Const WIN2PDF_COMPANY As String = "BriviRex"
    Public Const WIN2PDF_PRODUCT As String = "Win2PDF"
    ''' <summary>
    ''' Names of registry values that hold document metadata and OCR settings under a settings
    ''' section.
    ''' </summary>
    Public Const REGSTR_PDFPRODUCER As String = "PDFProducer"
    Public Const REGSTR_PDFAUTHOR As String = "PDFAuthor"
    Public Const REGSTR_PDFTITLE As String = "PDFTitle"
    Public Const REGSTR_PDFTITLENOEXTENSION As String = "PDFTitleNoExtension"
    Public Const REGSTR_PDFSUBJECT As String = "PDFSubject"
    Public Const REGSTR_PDFKEYWORDS As String = "PDFKeywords"
    Public Const REGSTR_OCR_LANGUAGE As String = "OCRLanguage"
    Public Const REGSTR_PDFPOSTFILENAME As String = "PDFPostFileName"

    Public Const COMMAND_LINE_ERROR As String = "Invalid command line. "

    Public Const LICENSE_ERROR As String = "This feature requires an activated license of Win2PDF. Contact support@pdfdesk.example for a 30 day trial license."
    Public Const LICENSE_ERROR_PRO As String = "This feature requires an activated license of Win2PDF Pro. Contact support@pdfdesk.example for a 30 day trial license."
    Public Const LICENSE_ERROR_PRO_SERVER As String = "This feature requires an activated license of Win2PDF Pro TSE. Contact support@pdfdesk.example for a 30 day trial license."
    Public Const PRO_REQUIRED_ERROR As String = "This feature requires Win2PDF Pro. Contact support@pdfdesk.example for a download link and 30 day trial license."
    Public Const OCR_REQUIRED_ERROR As String = "This feature requires the Win2PDF OCR add-on available at www.pdfdesk.example/download/ocr"
    ''' <summary>
    ''' Three parallel sets of value names (no suffix, 2 and 3), each pairing a search word with a
    ''' field length and a search direction.
    ''' </summary>
    Public Const REGSTR_AUTO_NAME_CONTENT_FIELD As String = "PDFAutoNameContentField"
    Public Const REGSTR_AUTO_NAME_CONTENT_SEARCHWORD As String = "PDFAutoNameContentSearchWord"
    Public Const REGSTR_AUTO_NAME_CONTENT_SEARCHWORD2 As String = "PDFAutoNameContentSearchWord2"
    Public Const REGSTR_AUTO_NAME_CONTENT_SEARCHWORD3 As String = "PDFAutoNameContentSearchWord3"

    Public Const REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD_LEN As String = "PDFAutoNameContentLength"
    Public Const REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD2_LEN As String = "PDFAutoNameContentLength2"
    Public Const REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD3_LEN As String = "PDFAutoNameContentLength3"
    Public Const REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD_DIRECTION As String = "PDFAutoNameContentSearchDirection"
    Public Const REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD2_DIRECTION As String = "PDFAutoNameContentSearchDirection2"
    Public Const REGSTR_AUTO_NAME_CONTENT_SEARCH_FIELD3_DIRECTION As String = "PDFAutoNameContentSearchDirection3"

    Public Const REGSTR_DEFAULT_PDFFILENAME As String = "PDFDefaultFileName"

    Public Const PASS As String = "YOUR_PASSWORD_HERE"
    ''' <summary>
    ''' File-dialog filter in "description|patterns" form, with both letter cases listed in the
    ''' pattern.
    ''' </summary>
    Public Const PDF_FILTER As String = "Portable Document Files (*.PDF)|*.PDF;*.pdf"
    Public Const LASTOPENPATH As String = "LastPath"
    Public Const LASTOPENSETTINGSPATH As String = "LastSettingsPath"
    Public Const LASTOPENSETTINGSNAME As String = "LastSettingsName"
    Public Const LASTSAVEPATH As String = "LastSavePath"
    Public Const PDFTEMP_EXTENSION As String = "._pdf"

    Public Const MAX_RESOLUTION = 1800

    ''' <summary>
    ''' Native window calls; the SW_ constants below are the show commands that ShowWindow accepts.
    ''' </summary>
    Private Declare Function GetConsoleWindow Lib "kernel32.dll" () As IntPtr
    Private Declare Function ShowWindow Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal nCmdShow As Integer) As Integer
    Private Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As Integer) As Integer

    Const SW_SHOWMINNOACTIVE As Integer = 7
    Const SW_SHOWNORMAL As Integer = 1
    Const SW_HIDE As Integer = 0

    ''' <summary>
    ''' Shared fields are process-wide, so every instance and every shared method sees the same
    ''' values.
    ''' </summary>
    Public Shared _password As String = ""
    Public Shared _ownerpass As String = ""
    Dim Shared licenseTestMode As Boolean = False
    Dim Shared applicense As Boolean = False
    Public Shared originalfile As String
    Public Shared activefile As String
    Public Shared activefile_modified As Boolean = False
    ''' <summary>
    ''' Set by PrintClipboard and read by Pd_PrintPage; the print handler has no other way to reach
    ''' the image.
    ''' </summary>
    Friend Shared Print_Image As Image


    ''' <summary>
    ''' Instance property over a shared field: setting it on any instance changes the password seen
    ''' everywhere.
    ''' </summary>
    Public Property Password As String
        Get
            Return _password
        End Get
        Set(value As String)
            _password = value
        End Set
    End Property

    ''' <summary>
    ''' Checks the current token for the Administrator role; under UAC an unelevated administrator
    ''' tests false, so the machine-wide writes below are skipped.
    ''' </summary>
    Public Shared Function IsRunAsAdmin() As Boolean
        Dim windowsIdentity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim windowsPrincipal = New WindowsPrincipal(windowsIdentity)
        Return windowsPrincipal.IsInRole(WindowsBuiltInRole.Administrator)
    End Function

    ''' <summary>
    ''' Last fallback for MyGetSetting: reads from the SaveDialog subkey of the section under the
    ''' current user and returns DefValue when the value is absent.
    ''' </summary>
    Private Shared Function GetSaveSetting(AppName As String, section As String, KeyName As String, Optional DefValue As String = "", Optional expand As RegistryValueOptions = RegistryValueOptions.None) As String
        Dim keySetting As Microsoft.Win32.RegistryKey
        Dim RegKeyPath As String
        Dim KeyValue As String = ""

        RegKeyPath = "Software\BriviRex\" & section & "\SaveDialog"
        ' CreateSubKey opens the key and creates it if missing, so even a read can leave an empty
        ' key behind.
        keySetting = Registry.CurrentUser.CreateSubKey(RegKeyPath, RegistryKeyPermissionCheck.ReadSubTree)
        If keySetting IsNot Nothing Then
            KeyValue = keySetting.GetValue(KeyName, DefValue, expand)
            keySetting.Close()
        End If

        Return KeyValue
    End Function
    ''' <summary>
    ''' Reads a value in this order: the VB GetSetting store, the current-user company key, the
    ''' native machine key, and the 32-bit machine view. An empty string counts as not found, and
    ''' only the last lookup uses DefValue. Errors at each step are swallowed so the next store is
    ''' tried. If the final lookup throws, DefValue is returned.
    ''' </summary>
    Private Shared Function MyGetSetting1(AppName As String, section As String, KeyName As String, Optional DefValue As String = "", Optional expand As RegistryValueOptions = RegistryValueOptions.None) As String
        Dim keySetting As Microsoft.Win32.RegistryKey
        Dim RegKeyPath As String
        Dim KeyValue As String

        KeyValue = GetSetting(AppName, section, KeyName)
        ' A missing value (Nothing) also equals "" in VB, so absent and empty values both move on
        ' to the next store.
        If KeyValue = "" Then
            RegKeyPath = "Software\BriviRex\" & section
            Try
                keySetting = Registry.CurrentUser.CreateSubKey(RegKeyPath, RegistryKeyPermissionCheck.ReadSubTree)
                If keySetting IsNot Nothing Then
                    KeyValue = keySetting.GetValue(KeyName, "", expand)
                    keySetting.Close()
                End If
            Catch ex As Exception
            End Try
            If KeyValue = "" Then
                Try
                    ' Creating a missing key under the machine hive can fail without rights; the
                    ' Catch keeps KeyValue empty so the 32-bit view is still tried.
                    keySetting = Registry.LocalMachine.CreateSubKey(RegKeyPath, RegistryKeyPermissionCheck.ReadSubTree)
                    If keySetting IsNot Nothing Then
                        KeyValue = keySetting.GetValue(KeyName, "", expand)
                        keySetting.Close()
                    End If
                Catch ex As Exception
                End Try
            End If
            If KeyValue = "" Then
                Try
                    ' Opens the 32-bit registry view explicitly, so a 64-bit process also finds
                    ' values stored under the 32-bit machine location.
                    keySetting = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(RegKeyPath, RegistryKeyPermissionCheck.ReadSubTree)
                    If keySetting IsNot Nothing Then
                        KeyValue = keySetting.GetValue(KeyName, DefValue, expand)
                        keySetting.Close()
                    End If
                Catch ex As Exception
                    KeyValue = DefValue
                End Try
            End If
        End If

        Return KeyValue
    End Function


    ''' <summary>
    ''' Public read entry point. Example: section "PrinterA", key "PDFAuthor": all stores for
    ''' PrinterA, then all stores for the product section, then PrinterA\SaveDialog, then DefValue.
    ''' "" is passed down so an inner default cannot stop the fallback early.
    ''' </summary>
    Public Shared Function MyGetSetting(AppName As String, section As String, KeyName As String, Optional DefValue As String = "", Optional expand As RegistryValueOptions = RegistryValueOptions.None) As String
        Dim KeyValue As String

        KeyValue = MyGetSetting1(AppName, section, KeyName, "", expand)

        ' The case-insensitive compare avoids repeating the same lookup when the section already
        ' is the product section.
        If KeyValue = "" And (String.Compare(section, WIN2PDF_PRODUCT, True) <> 0) Then KeyValue = MyGetSetting1(AppName, WIN2PDF_PRODUCT, KeyName, "", expand)
        If KeyValue = "" Then KeyValue = GetSaveSetting(AppName, section, KeyName, DefValue, expand)
        If KeyValue = "" Then KeyValue = DefValue
        Return KeyValue
    End Function

    ''' <summary>
    ''' Builds the producer text from the entry assembly's file version. When there is no entry
    ''' assembly, or reading version info throws, it returns fixed text without a version.
    ''' </summary>
    Public Shared Function GetPDFProducerString() As String
        Dim PDFProducerString As String
        Dim AppInfo As System.Diagnostics.FileVersionInfo

        Try
            ' GetEntryAssembly returns Nothing when the code is hosted from unmanaged code, so
            ' Location cannot be read then.
            If System.Reflection.Assembly.GetEntryAssembly IsNot Nothing Then
                AppInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetEntryAssembly.Location)
                PDFProducerString = String.Format("Win2PDF Desktop Version {0} https://www.pdfdesk.example", AppInfo.FileVersion)
            Else
                PDFProducerString = "Win2PDF Desktop https://www.pdfdesk.example"
            End If
        Catch ex As Exception
            WriteExceptionToEventLog("win2pdf desktop version exception", ex)
            PDFProducerString = "Win2PDF Desktop https://www.pdfdesk.example"
        End Try
        Return PDFProducerString
    End Function

    ''' <summary>
    ''' Finds the converter executable: first the printer driver directory from
    ''' GetPrinterDriverDirectory, then the entry assembly's folder. Otherwise it returns the bare
    ''' file name, which leaves the lookup to whoever starts the process.
    ''' </summary>
    Public Shared Function GetWin2PDFPath() As String
        Dim Win2PDFPath As String = "win2pdf.exe"

        Try
            If File.Exists(GetPrinterDriverDirectory() & "\win2pdf.exe") Then
                Win2PDFPath = GetPrinterDriverDirectory() & "\win2pdf.exe"
            ElseIf System.Reflection.Assembly.GetEntryAssembly IsNot Nothing Then
                Dim AppPath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)
                If File.Exists(AppPath & "\win2pdf.exe") Then
                    Win2PDFPath = AppPath & "\win2pdf.exe"
                End If
            End If
        Catch ex As Exception
            WriteExceptionToEventLog("win2pdf desktop folder exception", ex)
        End Try
        Return Win2PDFPath
    End Function


    ''' <summary>
    ''' Treats the printer name as the settings section, so per-printer values fall back to
    ''' product-wide values through MyGetSetting.
    ''' </summary>
    Public Shared Function Get_infosetting(ByRef PrinterName As String, SDKLocation As String, Optional expand As RegistryValueOptions = RegistryValueOptions.None) As String
        Get_infosetting = MyGetSetting(WIN2PDF_COMPANY, PrinterName, SDKLocation, "", expand)
    End Function

    ''' <summary>
    ''' Writes the string to the per-user VB store. When elevated, it also overwrites the value in
    ''' the machine key, but only if that key already exists. On a 64-bit OS it then removes any
    ''' copy from the 32-bit machine view, so a stale value there cannot surface in a later read.
    ''' </summary>
    Public Shared Sub MySaveSetting1(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal Value As String)
        Dim strKeyPath As String
        Dim keyregistry As RegistryKey

        SaveSetting(CompanyName, ProductName, ValueName, Value)
        strKeyPath = "Software\" & CompanyName & "\" & ProductName

        If IsRunAsAdmin() Then
            keyregistry = Registry.LocalMachine.OpenSubKey(strKeyPath, True)
            If Not keyregistry Is Nothing Then
                keyregistry.SetValue(ValueName, Value)
                keyregistry.Close()
            End If
            If Environment.Is64BitOperatingSystem Then
                ' In the 32-bit view CreateSubKey creates the key if it is missing, unlike
                ' OpenSubKey in the native hive above.
                keyregistry = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(strKeyPath, RegistryKeyPermissionCheck.ReadWriteSubTree)
                If Not keyregistry Is Nothing Then
                    If keyregistry.GetValue(ValueName, Nothing) IsNot Nothing Then keyregistry.DeleteValue(ValueName)
                    keyregistry.Close()
                End If
            End If
        End If

        SaveSetting(CompanyName, ProductName, ValueName, Value)

    End Sub

    Public Shared Sub MySaveSetting(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal Value As String)
        MySaveSetting1(CompanyName, ProductName, ValueName, Value)
    End Sub

    ''' <summary>
    ''' DeleteSetting raises an error when the value is absent, so it is called only after
    ''' GetSetting finds something. Machine copies are removed only when elevated. A value under the
    ''' current-user company key stays in place, so MyGetSetting1 can still find it there.
    ''' </summary>
    Public Shared Sub MyDeleteSetting(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String)
        If GetSetting(CompanyName, ProductName, ValueName) <> "" Then DeleteSetting(CompanyName, ProductName, ValueName)
        If IsRunAsAdmin() Then
            Dim strKeyPath As String
            Dim keyregistry As RegistryKey

            strKeyPath = "Software\" & CompanyName & "\" & ProductName
            keyregistry = Registry.LocalMachine.OpenSubKey(strKeyPath, True)
            If Not keyregistry Is Nothing Then
                If keyregistry.GetValue(ValueName, Nothing) IsNot Nothing Then keyregistry.DeleteValue(ValueName)
                keyregistry.Close()
            End If
            If Environment.Is64BitOperatingSystem Then
                keyregistry = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(strKeyPath, RegistryKeyPermissionCheck.ReadWriteSubTree)
                If Not keyregistry Is Nothing Then
                    If keyregistry.GetValue(ValueName, Nothing) IsNot Nothing Then keyregistry.DeleteValue(ValueName)
                    keyregistry.Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the same value twice: under ValueName in the given section and under ValueNameDefault
    ''' in the product-wide section.
    ''' </summary>
    Public Shared Sub MySaveDefaultSetting(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal ValueNameDefault As String, ByVal Value As String)
        MySaveSetting1(CompanyName, ProductName, ValueName, Value)
        MySaveSetting1(CompanyName, WIN2PDF_PRODUCT, ValueNameDefault, Value)
    End Sub

    ''' <summary>
    ''' Writes an Integer, which SetValue stores as a DWORD. The VB store is skipped because it
    ''' holds strings only. OpenSubKey returns Nothing for a missing key, so nothing is written to a
    ''' key that does not exist yet.
    ''' </summary>
    Public Shared Sub MySaveSettingDword1(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal Value As Integer)

        Dim strKeyPath As String
        Dim keyregistry As RegistryKey

        strKeyPath = "Software\" & CompanyName & "\" & ProductName

        If IsRunAsAdmin() Then
            keyregistry = Registry.LocalMachine.OpenSubKey(strKeyPath, True)
            If Not keyregistry Is Nothing Then
                keyregistry.SetValue(ValueName, Value)
                keyregistry.Close()
            End If
        End If
        ' Writes to the current-user company key, which is the second place MyGetSetting1 reads.
        keyregistry = Registry.CurrentUser.OpenSubKey(strKeyPath, True)
        If Not keyregistry Is Nothing Then
            keyregistry.SetValue(ValueName, Value)
            keyregistry.Close()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the DWORD into the product-wide section too, unless the target already is that
    ''' section (compared case-insensitively).
    ''' </summary>
    Public Shared Sub MySaveSettingDword(ByVal CompanyName As String, ByVal ProductName As String, ByVal ValueName As String, ByVal Value As Integer)
        MySaveSettingDword1(CompanyName, ProductName, ValueName, Value)
        If (String.Compare(ProductName, WIN2PDF_PRODUCT, True) <> 0) Then MySaveSettingDword1(CompanyName, WIN2PDF_PRODUCT, ValueName, Value)
    End Sub

    ''' <summary>
    ''' Writes even when registering the source fails, because creating a source needs administrator
    ''' rights and the source may already work. Returns False only if the write itself throws;
    ''' Finally disposes the logger either way.
    ''' </summary>
    Public Shared Function ForceWriteToEventLog(ByVal Entry As String, Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal AppName As String = WIN2PDF_DESKTOP_VERSION, Optional ByVal LogName As String = "Application") As Boolean
        Dim EventLogger As New EventLog

        Try
            Try
                If Not EventLog.SourceExists(AppName) Then
                    EventLog.CreateEventSource(AppName, LogName)
                End If
            Catch ex As Exception
            End Try
            EventLogger.Source = AppName
            EventLogger.WriteEntry(Entry, EventType)
            Return True
        Catch ex As Exception
            Return False
        Finally
            EventLogger.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Errors are always logged. Other entry types are logged only when EventLogFlags is above 1;
    ''' otherwise the call returns True without writing. Example: flags 1 with an Information entry
    ''' means nothing is written.
    ''' </summary>
    Public Shared Function WriteToEventLog(ByVal Entry As String, Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal AppName As String = WIN2PDF_DESKTOP_VERSION, Optional ByVal LogName As String = "Application") As Boolean
        Dim EventLogFlags As Integer = 0
        Dim obj As Object

        Try
            obj = Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\BriviRex\Win2PDF", "EventLogFlags", 0)
            ' A current-user value counts only if it is a non-zero DWORD; otherwise the machine
            ' value is used.
            If obj Is Nothing OrElse obj.GetType IsNot GetType(Integer) OrElse CType(obj, Integer) = 0 Then
                ' Registry.GetValue returns Nothing for a missing key, which CType turns into 0. A
                ' value that cannot convert throws, the Catch swallows it, and the flags stay 0.
                obj = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\BriviRex\Win2PDF", "EventLogFlags", 0), Integer)
                If obj.GetType Is GetType(Integer) Then EventLogFlags = obj
            Else
                EventLogFlags = obj
            End If

        Catch ex As Exception
        End Try

        If EventType = EventLogEntryType.Error OrElse EventLogFlags > 1 Then
            Return ForceWriteToEventLog(Entry, EventType, AppName, LogName)
        Else
            Return (True)
        End If
    End Function

    ''' <summary>
    ''' Always passes Error, so exception details reach the log whatever EventLogFlags holds.
    ''' </summary>
    Public Shared Sub WriteExceptionToEventLog(ByVal msg As String, ByVal ex As System.Exception)
        WriteToEventLog(String.Format("{0} exception {1}, stack {2}, targetsite {3}, source {4}", msg, ex.Message, ex.StackTrace, ex.TargetSite, ex.Source), EventLogEntryType.Error, DesktopModule.WIN2PDF_DESKTOP_VERSION, "Application")
    End Sub

    ''' <summary>
    ''' Composes a transform that moves the picture's centre to the origin, scales it uniformly to
    ''' the tighter fit, and moves it to the margin centre. Append makes each later step apply after
    ''' the earlier ones. Example: picture 2000x1000 in margins 800x1000: ratios 0.5 and 1.25, so
    ''' the width decides, scale is 0.4, and the result is 800x400 centred.
    ''' </summary>
    Private Shared Sub FitPictureToMargins(ByVal gr As Graphics, ByVal picture_bounds As RectangleF, ByVal margin_bounds As RectangleF)
        ' Reset the Graphics object's transformation matrix.
        gr.ResetTransform()

        ' Translate so the center of the image is at (0, 0).
        gr.TranslateTransform( _
            -(picture_bounds.Left + picture_bounds.Width / 2), _
            -(picture_bounds.Top + picture_bounds.Height / 2))

        ' Scale to fit the margins.
        Dim margin_ratio As Single = margin_bounds.Height / _
            margin_bounds.Width
        Dim pic_ratio As Single = picture_bounds.Height / _
            picture_bounds.Width
        Dim scale As Single
        If pic_ratio > margin_ratio Then
            ' Too tall. Scale to fit the height.
            scale = margin_bounds.Height / picture_bounds.Height
        Else
            ' Too wide. Scale to fit the width.
            scale = margin_bounds.Width / picture_bounds.Width
        End If
        gr.ScaleTransform(scale, scale, MatrixOrder.Append)

        ' Translate to center the bounding box at the
        ' middle of the drawing area.
        gr.TranslateTransform( _
            margin_bounds.X + margin_bounds.Width / 2, _
            margin_bounds.Y + margin_bounds.Height / 2, _
            MatrixOrder.Append)
    End Sub

    ''' <summary>
    ''' Computes the fitted picture rectangle without a Graphics. It keeps the margin's extent on
    ''' the axis that limits the fit and centres the picture on the other axis. Example: picture
    ''' 1000x2000, margins at (100,100) sized 800x1000: scale 0.5, width 500, X = 100+400-250 = 250;
    ''' Y and height stay 100 and 1000.
    ''' </summary>
    Private Shared Function ScaleRect(ByVal picture_bounds As RectangleF, ByVal margin_bounds As RectangleF) As RectangleF
        Dim rect As RectangleF = margin_bounds
        Dim margin_ratio As Single = margin_bounds.Height / _
           margin_bounds.Width
        Dim pic_ratio As Single = picture_bounds.Height / _
            picture_bounds.Width
        Dim scale As Single
        If pic_ratio > margin_ratio Then
            ' Too tall. Scale to fit the height.
            scale = margin_bounds.Height / picture_bounds.Height
            rect.X = margin_bounds.Left + margin_bounds.Width / 2 - picture_bounds.Width * scale / 2
            rect.Width = picture_bounds.Width * scale
        Else
            ' Too wide. Scale to fit the width.
            scale = margin_bounds.Width / picture_bounds.Width
            rect.Y = margin_bounds.Top + margin_bounds.Height / 2 - picture_bounds.Height * scale / 2
            rect.Height = picture_bounds.Height * scale
        End If
        ScaleRect = rect
    End Function

    ''' <summary>
    ''' Shrinks only: an image wider or taller than the margins goes through the fitting transform,
    ''' while a smaller one is drawn unscaled and centred.
    ''' </summary>
    Private Shared Sub Pd_PrintPage(ByVal sender As Object, ByVal ev As System.Drawing.Printing.PrintPageEventArgs)

        Dim picture_bounds As New RectangleF(0, 0, Print_Image.Width, Print_Image.Height)
        Dim margin_bounds As New RectangleF(ev.MarginBounds.X, ev.MarginBounds.Y, ev.MarginBounds.Width, ev.MarginBounds.Height)

        If picture_bounds.Width > margin_bounds.Width Or picture_bounds.Height > margin_bounds.Height Then
            FitPictureToMargins(ev.Graphics, picture_bounds, margin_bounds)
            ' Draws at the image's own coordinates; the transform set just before maps them into
            ' the margins.
            ev.Graphics.DrawImage(Print_Image, picture_bounds)
        Else
            Dim picture_x As Single = CSng(margin_bounds.X + (margin_bounds.Width / 2) - Print_Image.Width / 2)
            Dim picture_y As Single = CSng(margin_bounds.Top + (margin_bounds.Height / 2) - Print_Image.Height / 2)
            ev.Graphics.DrawImage(Print_Image, picture_x, picture_y)
        End If

        ' The whole image goes on one page.
        ev.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Switches the default printer to the PDF printer and prints the clipboard image as a document
    ''' named "Clipboard". It restores the old default in Finally even when printing throws. With no
    ''' image on the clipboard, GetImage yields Nothing, and the Width access throws into the outer
    ''' handler after the restore.
    ''' </summary>
    Private Shared Sub PrintClipboard()
        Dim OldDefaultPrinter As String

        Try
            OldDefaultPrinter = SetPDFPrinter()
            Print_Image = My.Computer.Clipboard.GetImage
            Try
                Dim pd As New System.Drawing.Printing.PrintDocument()
                AddHandler pd.PrintPage, AddressOf Pd_PrintPage
                ' Wider-than-tall images print landscape; square images print portrait.
                If Print_Image.Width > Print_Image.Height Then
                    pd.DefaultPageSettings.Landscape = True
                Else
                    pd.DefaultPageSettings.Landscape = False
                End If

                pd.DocumentName = "Clipboard"
                pd.Print()
            Finally
                If OldDefaultPrinter IsNot Nothing Then SetDefaultPrinter(OldDefaultPrinter)
            End Try
        Catch ex As Exception
            DisplayException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Picks an exact, case-sensitive match on the product name first, then the first installed
    ''' printer whose name contains it (also case-sensitive, since Equals and Contains ignore Option
    ''' Compare), and finally the platform's XPS writer. If enumeration throws, it returns Nothing
    ''' or the last name examined.
    ''' </summary>
    Private Shared Function GetPDFPrinterName() As String
        Const emfprinter As String = WIN2PDF_PRODUCT
        Dim Printer As String = Nothing
        Dim pd As Boolean
        Dim PrinterName As String

        Try
            If Drawing.Printing.PrinterSettings.InstalledPrinters.Cast(Of String).Any(Function(x) x.Equals(emfprinter)) Then
                Printer = emfprinter
            Else
                pd = False
                For Each PrinterName In Drawing.Printing.PrinterSettings.InstalledPrinters
                    Printer = PrinterName
                    If Printer.Contains(WIN2PDF_PRODUCT) Then
                        pd = True
                        Exit For
                    End If
                Next PrinterName
                If Not pd Then
                    Printer = "Microsoft XPS Document Writer"
                End If
            End If
        Catch ex As Exception
            WriteExceptionToEventLog("get default printer exception", ex)
        End Try
        Return (Printer)
    End Function

    ''' <summary>
    ''' Returns the previous default printer so the caller can restore it. It returns Nothing when
    ''' no switch was needed or when the switch was undone. The new PrintDocument starts with the
    ''' current default, which is how the old name is read. Example: current default "PDF Printer
    ''' (2)" and requested "PDF Printer": Contains matches, so nothing changes and Nothing is
    ''' returned.
    ''' </summary>
    Public Shared Function SetDefaultPrinter(printerName As String) As String
        Dim OldDefaultPrinter As String = Nothing
        Dim wshnetwork As Object
        Dim pd As New System.Drawing.Printing.PrintDocument

        wshnetwork = CreateObject("WScript.Network")
        Try
            OldDefaultPrinter = pd.PrinterSettings.PrinterName
            If OldDefaultPrinter.Contains(printerName) Then
                OldDefaultPrinter = Nothing
            Else
                wshnetwork.SetDefaultPrinter(printerName)
                pd.PrinterSettings.PrinterName = printerName

                ' Checks that the requested name is a real printer; an invalid name is logged and
                ' the old default is put back.
                If pd.PrinterSettings.IsValid = False Then
                    WriteToEventLog(String.Format("failed to set default printer to {0}", printerName), EventLogEntryType.Error)
                    wshnetwork.SetDefaultPrinter(OldDefaultPrinter)
                    OldDefaultPrinter = Nothing
                End If
            End If
        Catch ex As Exception
            WriteExceptionToEventLog("get default printer exception", ex)
            ' A Nothing printerName makes Contains throw, so this handler also covers that input
            ' by re-setting the default that was read.
            wshnetwork.SetDefaultPrinter(OldDefaultPrinter)
            OldDefaultPrinter = Nothing
        Finally
            wshnetwork = Nothing
            pd = Nothing
        End Try
        Return OldDefaultPrinter
    End Function

    ''' <summary>
    ''' Returns the earlier default printer name to pass back to SetDefaultPrinter, or Nothing if
    ''' there is nothing to restore.
    ''' </summary>
    Public Shared Function SetPDFPrinter() As String
        Return SetDefaultPrinter(GetPDFPrinterName())
    End Function


    ''' <summary>
    ''' Follows extension to ProgID (the key's default value) to the shell\open\command string, then
    ''' splits that string on quotes. Example: "C:\App\v.exe" "%1" gives an empty first piece, so
    ''' the second piece C:\App\v.exe is returned. An unquoted command returns the first piece with
    ''' %1 removed. A missing key, missing value or empty extension throws and yields "".
    ''' </summary>
    Public Function GetAssociatedProgram(ByVal FileExtension As String) As String

        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim regProgram As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot
        Dim progIdValue As String
        Dim getProgramPath() As String

        Try
            If FileExtension.Substring(0, 1) <> "." Then FileExtension = "." & FileExtension
            regKey = regKey.OpenSubKey(FileExtension.Trim())
            progIdValue = regKey.GetValue("").ToString()
            regKey.Close()
            regProgram = regProgram.OpenSubKey(progIdValue & "\shell\open\command")
            getProgramPath = Split(regProgram.GetValue(Nothing).ToString, """")
            regProgram.Close()
            If getProgramPath(0).Trim.Length > 0 Then
                Return getProgramPath(0).Replace("%1", "")
            Else
                Return getProgramPath(1).Replace("%1", "")
            End If
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Starts the command with a hidden window and blocks the calling thread until it exits; the
    ''' exit code is not checked. Using releases the process handle afterwards.
    ''' </summary>
    Public Shared Sub LaunchSilentProcessAndWait(ByVal cmd As String, ByVal args As String)
        Dim pi As New ProcessStartInfo(cmd, args)
        Using p As New Process()
            p.EnableRaisingEvents = True
            p.StartInfo = pi
            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            p.Start()
            p.WaitForExit()
        End Using
    End Sub
End Class
