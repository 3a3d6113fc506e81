Option Strict On
Imports System.Drawing.Printing
Imports System.IO
Imports BitMiracle.Docotic.Pdf

Public Enum PrintSize
    ''' <summary>Each page is scaled to the printable area, keeping its aspect ratio.</summary>
    FitPage
    ''' <summary>Each page is printed at its own size, centred on the printable area.</summary>
    ActualSize
End Enum

''' <summary>
''' Prints each page of a PDF, drawn by the PDF library, on the printer's page.
''' </summary>
Public Class PdfPrintDocument
    Implements IDisposable

    ''' <summary>Resolution used when the printer reports none (the Draft/Low/Medium/High kinds are negative).</summary>
    Private Const DefaultDpi As Integer = 300

    Private ReadOnly _pdf As PdfDocument
    Private ReadOnly _size As PrintSize
    ' Zero-based index of the next page to print, and of the last one.
    Private _next, _last As Integer

    Public ReadOnly Property PrintDocument As PrintDocument

    Public Sub New(pdf As PdfDocument, size As PrintSize)
        _pdf = pdf
        _size = size
        PrintDocument = New PrintDocument()
        AddHandler PrintDocument.BeginPrint, AddressOf OnBeginPrint
        AddHandler PrintDocument.QueryPageSettings, AddressOf OnQueryPageSettings
        AddHandler PrintDocument.PrintPage, AddressOf OnPrintPage
    End Sub

    ''' <summary>
    ''' Prints with these settings. With PrintRange = SomePages only FromPage..ToPage are printed
    ''' (clipped to the document); a range holding no page of the document throws.
    ''' </summary>
    Public Sub Print(printer As PrinterSettings, page As PageSettings)
        If Not printer.IsValid Then Throw New InvalidPrinterException(printer)
        If printer IsNot PrintDocument.PrinterSettings Then PrintDocument.PrinterSettings = printer
        If page IsNot PrintDocument.DefaultPageSettings Then PrintDocument.DefaultPageSettings = page
        Dim first = 1, last = _pdf.PageCount
        If printer.PrintRange = PrintRange.SomePages Then
            first = Math.Max(first, printer.FromPage)
            last = Math.Min(last, printer.ToPage)
        End If
        If first > last Then
            Throw New ArgumentOutOfRangeException(NameOf(printer), String.Format("Pages {0}-{1} are not in the document ({2} pages).", printer.FromPage, printer.ToPage, _pdf.PageCount))
        End If
        PrintDocument.Print()
    End Sub

    ''' <summary>
    ''' Brings a printer resolution to one pages are drawn at: a resolution that is not positive
    ''' becomes 300 dpi, and one above 300 dpi is scaled down to it, keeping the X:Y ratio.
    ''' </summary>
    Public Shared Sub ScaleResolution(resolution As PrinterResolution)
        If resolution Is Nothing Then Return
        Dim x = resolution.X, y = resolution.Y
        If x <= 0 OrElse y <= 0 Then
            x = DefaultDpi
            y = DefaultDpi
        End If
        Dim larger = Math.Max(x, y)
        If larger > DefaultDpi Then
            x = Math.Max(1, x * DefaultDpi \ larger)
            y = Math.Max(1, y * DefaultDpi \ larger)
        End If
        resolution.Kind = PrinterResolutionKind.Custom
        resolution.X = x
        resolution.Y = y
    End Sub

    ' The range is read at each print so that a preview, which prints again, starts over.
    Private Sub OnBeginPrint(sender As Object, e As PrintEventArgs)
        Dim settings = PrintDocument.PrinterSettings
        _next = 0
        _last = _pdf.PageCount - 1
        If settings.PrintRange = PrintRange.SomePages Then
            _next = Math.Max(0, settings.FromPage - 1)
            _last = Math.Min(_last, settings.ToPage - 1)
        End If
        If _next > _last Then e.Cancel = True
    End Sub

    ' A page wider than tall, as shown (crop box, then rotation), prints landscape. Mono's preview
    ' draws every page on portrait paper and would turn it back, so the preview keeps it portrait.
    Private Sub OnQueryPageSettings(sender As Object, e As QueryPageSettingsEventArgs)
        If _next > _last Then Return
        Dim page = _pdf.Pages(_next)
        Dim box = page.CropBox
        Dim turned = page.Rotation = PdfRotation.Rotate90 OrElse page.Rotation = PdfRotation.Rotate270
        Dim width = If(turned, box.Height, box.Width), height = If(turned, box.Width, box.Height)
        Dim controller = DirectCast(sender, PrintDocument).PrintController
        e.PageSettings.Landscape = width > height AndAlso Not (controller IsNot Nothing AndAlso controller.IsPreview)
    End Sub

    Private Sub OnPrintPage(sender As Object, e As PrintPageEventArgs)
        If _next > _last Then
            e.HasMorePages = False
            Return
        End If
        Dim resolution = e.PageSettings.PrinterResolution
        Dim dpiX As Integer = If(resolution IsNot Nothing AndAlso resolution.X > 0, resolution.X, DefaultDpi)
        Dim dpiY As Integer = If(resolution IsNot Nothing AndAlso resolution.Y > 0, resolution.Y, DefaultDpi)
        Dim options = PdfDrawOptions.Create()
        options.HorizontalResolution = dpiX
        options.VerticalResolution = dpiY
        options.BackgroundColor = New PdfRgbColor(255, 255, 255)
        options.Compression = ImageCompressionOptions.CreatePng()
        Using png As New MemoryStream()
            _pdf.Pages(_next).Save(png, options)
            png.Position = 0
            Using image = System.Drawing.Image.FromStream(png)
                ' The printable area in 1/100 inch (the paper when the printer gives none, as under
                ' Mono), turned as the paper comes out (PageBounds); the graphics origin is at the
                ' hard margins, so the area is placed relative to them.
                Dim area = e.PageSettings.PrintableArea
                If area.Width <= 0 OrElse area.Height <= 0 Then
                    area = New RectangleF(e.PageSettings.HardMarginX, e.PageSettings.HardMarginY, e.PageSettings.PaperSize.Width, e.PageSettings.PaperSize.Height)
                End If
                If (e.PageBounds.Width > e.PageBounds.Height) <> (area.Width > area.Height) AndAlso area.Width <> area.Height Then
                    area = New RectangleF(area.Y, area.X, area.Height, area.Width)
                End If
                area.Offset(-e.PageSettings.HardMarginX, -e.PageSettings.HardMarginY)
                ' A printer that keeps the page portrait although landscape was asked for (Mono's
                ' does) gets the drawing turned a quarter, as a landscape page comes out.
                If (image.Width > image.Height) <> (area.Width > area.Height) AndAlso e.PageSettings.Landscape Then
                    image.RotateFlip(RotateFlipType.Rotate270FlipNone)
                    Dim swap = dpiX : dpiX = dpiY : dpiY = swap
                End If
                Dim w = image.Width * 100.0F / dpiX, h = image.Height * 100.0F / dpiY
                If _size = PrintSize.FitPage Then
                    Dim scale = Math.Min(area.Width / w, area.Height / h)
                    w *= scale
                    h *= scale
                End If
                e.Graphics.DrawImage(image, area.X + (area.Width - w) / 2, area.Y + (area.Height - h) / 2, w, h)
            End Using
        End Using
        _next += 1
        e.HasMorePages = _next <= _last
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PrintDocument?.Dispose()
    End Sub
End Class
