Imports System.IO
Imports PuppeteerSharp
Imports PuppeteerSharp.Media

Namespace BitMiracle.Docotic.Pdf.HtmlToPdf

    ''' <summary>Where the browser lives. The stand-in ignores Path and always runs /usr/bin/chromium.</summary>
    Public NotInheritable Class HtmlEngineOptions
        ''' <summary>The folder of the browser used for conversion (ignored by the stand-in).</summary>
        Public Property Path As String
    End Class

    ''' <summary>Paper, margins (points, 1/72 inch) and header/footer templates of the output.</summary>
    Public NotInheritable Class PdfPageOptions
        Friend Sub New()
        End Sub

        Public Sub SetSize(size As PdfPaperSize, landscape As Boolean)
            Me.Size = size
            Me.Landscape = landscape
        End Sub

        Friend Property Size As PdfPaperSize = PdfPaperSize.A4
        Friend Property Landscape As Boolean
        ''' <summary>Points.</summary>
        Public Property MarginLeft As Double
        ''' <summary>Points.</summary>
        Public Property MarginTop As Double
        ''' <summary>Points.</summary>
        Public Property MarginRight As Double
        ''' <summary>Points.</summary>
        Public Property MarginBottom As Double
        ''' <summary>HTML drawn in the top margin of every page (Chromium template classes such as pageNumber work).</summary>
        Public Property HeaderTemplate As String
        ''' <summary>HTML drawn in the bottom margin of every page.</summary>
        Public Property FooterTemplate As String

        ''' <summary>Width and height in inches, portrait.</summary>
        Friend Shared Function Inches(size As PdfPaperSize) As Decimal()
            Select Case size
                Case PdfPaperSize.Letter, PdfPaperSize.LetterSmall : Return {8.5D, 11D}
                Case PdfPaperSize.Legal : Return {8.5D, 14D}
                Case PdfPaperSize.Tabloid : Return {11D, 17D}
                Case PdfPaperSize.A2 : Return {16.54D, 23.39D}
                Case PdfPaperSize.A3 : Return {11.69D, 16.54D}
                Case PdfPaperSize.A5 : Return {5.83D, 8.27D}
                Case PdfPaperSize.Csheet : Return {17D, 22D}
                Case PdfPaperSize.Dsheet : Return {22D, 34D}
                Case PdfPaperSize.Esheet : Return {34D, 44D}
                Case Else : Return {8.27D, 11.69D} ' A4, A4Small
            End Select
        End Function
    End Class

    Public NotInheritable Class HtmlConversionOptions
        Public ReadOnly Property Page As New PdfPageOptions()
        ''' <summary>Milliseconds allowed for loading the page; zero or less keeps the default (30 s).</summary>
        Public Property Timeout As Integer
    End Class

    ''' <summary>One headless Chromium, driven through PuppeteerSharp; each conversion opens a new tab.</summary>
    Public NotInheritable Class HtmlConverter
        Implements IDisposable

        Friend Const BrowserPath As String = "/usr/bin/chromium"
        Private Const DefaultTimeout As Integer = 30000
        Private _browser As IBrowser

        Private Sub New(browser As IBrowser)
            _browser = browser
        End Sub

        Public Shared Async Function CreateAsync(options As HtmlEngineOptions) As Task(Of HtmlConverter)
            ' Unlike Docotic's converter, which downloads a Chromium build the first time it is
            ' needed, this stub fails at once with HtmlConverterException when that file is
            ' absent.
            If Not File.Exists(BrowserPath) Then Throw New HtmlConverterException("Failed to create a converter.")
            Dim launch = New LaunchOptions() With {
                .Headless = True,
                .ExecutablePath = BrowserPath,
                .Args = {"--no-sandbox", "--disable-gpu", "--disable-background-networking",
                         "--disable-component-update", "--disable-sync", "--no-first-run"}
            }
            Try
                Return New HtmlConverter(Await Puppeteer.LaunchAsync(launch).ConfigureAwait(False))
            Catch ex As Exception
                Throw New HtmlConverterException("Failed to create a converter.", ex)
            End Try
        End Function

        Public Async Function CreatePdfAsync(url As Uri, options As HtmlConversionOptions) As Task(Of PdfDocument)
            If url Is Nothing Then Throw New ArgumentNullException(NameOf(url))
            If _browser Is Nothing Then Throw New ObjectDisposedException(NameOf(HtmlConverter))
            If options Is Nothing Then options = New HtmlConversionOptions()
            Dim timeout = If(options.Timeout > 0, options.Timeout, DefaultTimeout)
            Dim pageOpts = options.Page

            Dim bytes As Byte()
            Dim tab As IPage = Nothing
            Try
                tab = Await _browser.NewPageAsync().ConfigureAwait(False)
                tab.DefaultTimeout = timeout
                tab.DefaultNavigationTimeout = timeout
                Dim nav = New NavigationOptions() With {.Timeout = timeout, .WaitUntil = {WaitUntilNavigation.Load}}
                Dim response = Await tab.GoToAsync(url.AbsoluteUri, nav).ConfigureAwait(False)
                If response IsNot Nothing AndAlso CInt(response.Status) >= 400 Then
                    Throw New HtmlConverterException($"Failed to load {url.AbsoluteUri}: HTTP {CInt(response.Status)} {response.StatusText}")
                End If

                Dim wh = PdfPageOptions.Inches(pageOpts.Size)
                Dim pdf = New PdfOptions() With {
                    .Format = New PaperFormat(wh(0), wh(1)),
                    .Landscape = pageOpts.Landscape,
                    .PrintBackground = True,
                    .Timeout = timeout,
                    .MarginOptions = New MarginOptions() With {
                        .Left = Points(pageOpts.MarginLeft), .Top = Points(pageOpts.MarginTop),
                        .Right = Points(pageOpts.MarginRight), .Bottom = Points(pageOpts.MarginBottom)}
                }
                Dim hasHeader = Not String.IsNullOrEmpty(pageOpts.HeaderTemplate)
                Dim hasFooter = Not String.IsNullOrEmpty(pageOpts.FooterTemplate)
                If hasHeader OrElse hasFooter Then
                    pdf.DisplayHeaderFooter = True
                    ' An unset template would otherwise show Chromium's own date/title line.
                    pdf.HeaderTemplate = If(hasHeader, pageOpts.HeaderTemplate, "<span></span>")
                    pdf.FooterTemplate = If(hasFooter, pageOpts.FooterTemplate, "<span></span>")
                End If
                bytes = Await tab.PdfDataAsync(pdf).ConfigureAwait(False)
            Catch ex As HtmlConverterException
                Throw
            Catch ex As PuppeteerException
                ' Navigation errors carry Chromium's code, e.g. "net::ERR_NAME_NOT_RESOLVED at http://...".
                ' PuppeteerSharp's message can name the address twice ("... at URL at URL").
                Dim message = ex.Message
                Dim twice = " at " & url.AbsoluteUri & " at " & url.AbsoluteUri
                If message.EndsWith(twice, StringComparison.Ordinal) Then message = message.Substring(0, message.Length - twice.Length \ 2)
                Throw New HtmlConverterException(message, ex)
            Finally
                ' VB cannot Await in Finally: close the tab without waiting, observing any fault.
                If tab IsNot Nothing Then
                    Dim closing = tab.CloseAsync().ContinueWith(Sub(t) If t.Exception IsNot Nothing Then t.Exception.Handle(Function(e) True))
                End If
            End Try

            Dim tmp = Path.Combine(Path.GetTempPath(), "docotic-html-" & Guid.NewGuid().ToString("N") & ".pdf")
            Try
                File.WriteAllBytes(tmp, bytes)
                Return New PdfDocument(tmp) ' reads the whole file into memory
            Finally
                Try
                    File.Delete(tmp)
                Catch
                End Try
            End Try
        End Function

        Private Shared Function Points(value As Double) As String
            Return Math.Max(0, value).ToString(Globalization.CultureInfo.InvariantCulture) & "pt"
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Dim browser = _browser
            _browser = Nothing
            If browser Is Nothing Then Return
            Try
                browser.CloseAsync().Wait(10000)
            Catch
            End Try
            Try
                browser.Dispose()
            Catch
            End Try
        End Sub
    End Class

    Public Class HtmlConverterException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace
