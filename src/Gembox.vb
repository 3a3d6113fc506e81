Imports System.IO
Imports System.IO.Compression
Imports System.Text

Namespace GemboxDOCX2PDF
    ''' <summary>
    ''' Converts a word-processing file (DOCX, DOC, RTF, ODT, TXT) to PDF.
    ''' GemBox.Document is not available, so the work is handed to LibreOffice (soffice) running
    ''' headless with a private profile in the temp folder.
    ''' </summary>
    Public Class GemboxDOCX2PDF
        ''' <summary>
        ''' Converts src to dest. format is the soffice target ("pdf" from every caller). When
        ''' landscape is set the document is first turned into ODT, its page styles are switched
        ''' to landscape (width and height swapped), and that ODT is converted. Returns True only
        ''' when a non-empty dest was written; failures are reported and give False.
        ''' </summary>
        Public Shared Function Convert(src As String, dest As String, format As String, landscape As Boolean) As Boolean
            Dim work As String = Nothing
            Try
                If String.IsNullOrEmpty(src) OrElse Not File.Exists(src) Then
                    DisplayError("input file not found: " & src, False)
                    Return False
                End If
                If String.IsNullOrEmpty(format) Then format = "pdf"
                format = format.ToLowerInvariant()

                ' soffice imports a damaged or mislabelled file as plain text, so the content
                ' has to match the extension.
                If Not SofficeConverter.ContentMatchesExtension(src) Then
                    DisplayError("not a valid " & Path.GetExtension(src).TrimStart("."c).ToUpperInvariant() & " file: " & src, False)
                    Return False
                End If
                work = SofficeConverter.NewWorkDir()
                Dim input As String = SofficeConverter.CopyInput(src, work)
                If landscape Then
                    ' soffice has no orientation switch: make an ODT, set its page styles to
                    ' landscape, then convert that.
                    Dim odt As String = SofficeConverter.Run(input, "odt", Path.Combine(work, "odt"), Nothing)
                    If odt Is Nothing Then
                        DisplayError("could not convert " & src, False)
                        Return False
                    End If
                    SofficeConverter.SetOdtLandscape(odt)
                    input = odt
                End If
                Dim result As String = SofficeConverter.Run(input, format, Path.Combine(work, "out"), Nothing)
                If result Is Nothing Then
                    DisplayError("could not convert " & src, False)
                    Return False
                End If
                SofficeConverter.MoveResult(result, dest)
                Return True
            Catch ex As Exception
                DisplayException(ex)
                Return False
            Finally
                SofficeConverter.DeleteDir(work)
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Runs LibreOffice's soffice for one conversion at a time.
    ''' </summary>
    Friend NotInheritable Class SofficeConverter
        Private Sub New()
        End Sub

        ''' <summary>Longest wait for one soffice run before it is killed.</summary>
        Friend Shared TimeoutMilliseconds As Integer = 180000

        Friend Shared Function NewWorkDir() As String
            Dim d As String = Path.Combine(Path.GetTempPath(), "win2pdf-soffice-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(d)
            Return d
        End Function

        Friend Shared Sub DeleteDir(d As String)
            Try
                If Not String.IsNullOrEmpty(d) AndAlso Directory.Exists(d) Then Directory.Delete(d, True)
            Catch ex As Exception
                WriteExceptionToEventLog("soffice temp cleanup", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Copies src into work as "input.ext" so soffice sees a plain name and a known
        ''' extension. A file without a known extension (a download saved as .win2pdftemp, for
        ''' example) is told by its first bytes.
        ''' </summary>
        Friend Shared Function CopyInput(src As String, work As String) As String
            Dim ext As String = Path.GetExtension(src).ToLowerInvariant()
            Select Case ext
                Case ".docx", ".doc", ".rtf", ".odt", ".txt", ".pdf", ".fodt", ".html", ".htm"
                Case Else
                    ext = SniffExtension(src)
            End Select
            Dim input As String = Path.Combine(work, "input" & ext)
            File.Copy(src, input, True)
            Return input
        End Function

        ''' <summary>
        ''' False when a .docx/.odt is not a zip, a .rtf does not start with {\rtf, or a .doc is
        ''' neither an OLE compound file nor RTF. Other extensions are not checked.
        ''' </summary>
        Friend Shared Function ContentMatchesExtension(src As String) As Boolean
            Dim ext As String = Path.GetExtension(src).ToLowerInvariant()
            Select Case ext
                Case ".docx", ".odt", ".rtf", ".doc"
                Case Else
                    Return True
            End Select
            Dim sniffed As String = SniffExtension(src)
            Select Case ext
                Case ".docx", ".odt"
                    Return sniffed = ".docx" OrElse sniffed = ".odt"
                Case ".rtf"
                    Return sniffed = ".rtf"
                Case Else
                    Return sniffed = ".doc" OrElse sniffed = ".rtf"
            End Select
        End Function

        ''' <summary>
        ''' Moves the page-anchored frames of a Writer PDF import (content.xml) into one
        ''' paragraph per page, each after the first starting with a page break, and anchors
        ''' them to that paragraph. Their positions stay page-relative.
        ''' </summary>
        Friend Shared Sub PaginateOdt(odt As String)
            Const textNs As String = "urn:oasis:names:tc:opendocument:xmlns:text:1.0"
            Const drawNs As String = "urn:oasis:names:tc:opendocument:xmlns:drawing:1.0"
            Const officeNs As String = "urn:oasis:names:tc:opendocument:xmlns:office:1.0"
            Const styleNs As String = "urn:oasis:names:tc:opendocument:xmlns:style:1.0"
            Const foNs As String = "urn:oasis:names:tc:opendocument:xmlns:xsl-fo-compatible:1.0"
            Using z As ZipArchive = ZipFile.Open(odt, ZipArchiveMode.Update)
                Dim entry As ZipArchiveEntry = z.GetEntry("content.xml")
                If entry Is Nothing Then Return
                Dim doc As New Xml.XmlDocument()
                Using s As Stream = entry.Open()
                    doc.Load(s)
                End Using
                Dim ns As New Xml.XmlNamespaceManager(doc.NameTable)
                ns.AddNamespace("office", officeNs)
                Dim body As Xml.XmlElement = TryCast(doc.SelectSingleNode("//office:body/office:text", ns), Xml.XmlElement)
                If body Is Nothing Then Return

                Dim pages As New SortedDictionary(Of Integer, List(Of Xml.XmlElement))
                Dim empties As New List(Of Xml.XmlElement)
                For Each n As Xml.XmlNode In body.ChildNodes
                    Dim el As Xml.XmlElement = TryCast(n, Xml.XmlElement)
                    If el Is Nothing Then Continue For
                    If el.NamespaceURI = drawNs AndAlso el.LocalName = "frame" AndAlso el.GetAttribute("anchor-type", textNs) = "page" Then
                        Dim page As Integer = 1
                        Integer.TryParse(el.GetAttribute("anchor-page-number", textNs), page)
                        If page < 1 Then page = 1
                        If Not pages.ContainsKey(page) Then pages(page) = New List(Of Xml.XmlElement)
                        pages(page).Add(el)
                    ElseIf el.NamespaceURI = textNs AndAlso el.LocalName = "p" AndAlso Not el.HasChildNodes Then
                        empties.Add(el)
                    End If
                Next
                If pages.Count = 0 Then Return

                Dim styles As Xml.XmlElement = TryCast(doc.SelectSingleNode("//office:automatic-styles", ns), Xml.XmlElement)
                If styles Is Nothing Then
                    styles = doc.CreateElement("office", "automatic-styles", officeNs)
                    doc.DocumentElement.InsertBefore(styles, doc.SelectSingleNode("//office:body", ns))
                End If
                Dim st As Xml.XmlElement = doc.CreateElement("style", "style", styleNs)
                st.SetAttribute("name", styleNs, "W2PPageBreak")
                st.SetAttribute("family", styleNs, "paragraph")
                st.SetAttribute("parent-style-name", styleNs, "Standard")
                Dim pp As Xml.XmlElement = doc.CreateElement("style", "paragraph-properties", styleNs)
                pp.SetAttribute("break-before", foNs, "page")
                st.AppendChild(pp)
                styles.AppendChild(st)

                For Each e As Xml.XmlElement In empties
                    body.RemoveChild(e)
                Next
                Dim first As Boolean = True
                Dim last As Integer = 0
                For Each kv In pages
                    ' A page with no frames still gets its own paragraph so later pages keep
                    ' their numbers.
                    For pageNo As Integer = last + 1 To kv.Key
                        Dim p As Xml.XmlElement = doc.CreateElement("text", "p", textNs)
                        p.SetAttribute("style-name", textNs, If(first, "Standard", "W2PPageBreak"))
                        first = False
                        If pageNo = kv.Key Then
                            For Each f As Xml.XmlElement In kv.Value
                                body.RemoveChild(f)
                                f.SetAttribute("anchor-type", textNs, "paragraph")
                                f.RemoveAttribute("anchor-page-number", textNs)
                                p.AppendChild(f)
                            Next
                        End If
                        body.AppendChild(p)
                    Next
                    last = kv.Key
                Next
                Using s As Stream = entry.Open()
                    s.SetLength(0)
                    doc.Save(s)
                End Using
            End Using
        End Sub

        Private Shared Function SniffExtension(src As String) As String
            Dim head(7) As Byte
            Dim n As Integer
            Using fs As New FileStream(src, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                n = fs.Read(head, 0, head.Length)
            End Using
            Dim s As String = Encoding.ASCII.GetString(head, 0, n)
            If s.StartsWith("%PDF") Then Return ".pdf"
            If s.StartsWith("{\rtf") Then Return ".rtf"
            If n >= 4 AndAlso head(0) = &HD0 AndAlso head(1) = &HCF AndAlso head(2) = &H11 AndAlso head(3) = &HE0 Then Return ".doc"
            If s.StartsWith("PK") Then
                Try
                    Using z As ZipArchive = ZipFile.OpenRead(src)
                        If z.GetEntry("mimetype") IsNot Nothing Then Return ".odt"
                    End Using
                Catch
                End Try
                Return ".docx"
            End If
            Return ".txt"
        End Function

        ''' <summary>
        ''' Runs soffice --headless --convert-to fmt --outdir outDir input, with its own profile
        ''' in the temp folder. soffice exits 0 even when it fails, so the result is the path of
        ''' the non-empty output file, or Nothing.
        ''' </summary>
        Friend Shared Function Run(input As String, fmt As String, outDir As String, infilter As String) As String
            Directory.CreateDirectory(outDir)
            Dim profile As String = Path.Combine(Path.GetTempPath(), "win2pdf-soffice-profile-" & Guid.NewGuid().ToString("N"))
            Try
                Dim args As New StringBuilder
                args.Append(Quote("-env:UserInstallation=" & New Uri(profile).AbsoluteUri))
                args.Append(" --headless --norestore --nologo --nodefault --nolockcheck")
                If Not String.IsNullOrEmpty(infilter) Then args.Append(" " & Quote("--infilter=" & infilter))
                args.Append(" --convert-to " & Quote(fmt))
                args.Append(" --outdir " & Quote(outDir))
                args.Append(" " & Quote(input))

                Dim psi As New ProcessStartInfo("soffice", args.ToString())
                psi.UseShellExecute = False
                psi.CreateNoWindow = True
                psi.RedirectStandardOutput = True
                psi.RedirectStandardError = True
                Using p As Process = Process.Start(psi)
                    Dim outTask = p.StandardOutput.ReadToEndAsync()
                    Dim errTask = p.StandardError.ReadToEndAsync()
                    If Not p.WaitForExit(TimeoutMilliseconds) Then
                        Try
                            p.Kill()
                        Catch
                        End Try
                        DisplayError("soffice timed out converting " & input, False)
                        Return Nothing
                    End If
                    p.WaitForExit()
                    Dim stdout As String = outTask.Result
                    Dim stderr As String = errTask.Result
                    ' The output keeps the input's base name; the extension is the part of
                    ' fmt before any ":filter" suffix.
                    Dim ext As String = fmt.Split(":"c)(0)
                    Dim result As String = Path.Combine(outDir, Path.GetFileNameWithoutExtension(input) & "." & ext)
                    If File.Exists(result) AndAlso New FileInfo(result).Length > 0 Then Return result
                    WriteToEventLog("soffice failed: " & args.ToString() & Environment.NewLine & stdout & stderr,
                                    EventLogEntryType.Error, WIN2PDF_DESKTOP_VERSION, "Application")
                    Return Nothing
                End Using
            Finally
                DeleteDir(profile)
            End Try
        End Function

        Private Shared Function Quote(s As String) As String
            Return """" & s.Replace("""", "\""") & """"
        End Function

        Friend Shared Sub MoveResult(result As String, dest As String)
            Dim dir As String = Path.GetDirectoryName(Path.GetFullPath(dest))
            If Not String.IsNullOrEmpty(dir) AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            If File.Exists(dest) Then File.Delete(dest)
            File.Move(result, dest)
        End Sub

        ''' <summary>
        ''' Sets every page layout in an ODT's styles.xml to landscape, swapping page width and
        ''' height where the page is taller than wide.
        ''' </summary>
        Friend Shared Sub SetOdtLandscape(odt As String)
            Using z As ZipArchive = ZipFile.Open(odt, ZipArchiveMode.Update)
                Dim entry As ZipArchiveEntry = z.GetEntry("styles.xml")
                If entry Is Nothing Then Return
                Dim doc As New Xml.XmlDocument()
                doc.PreserveWhitespace = True
                Using s As Stream = entry.Open()
                    doc.Load(s)
                End Using
                Const styleNs As String = "urn:oasis:names:tc:opendocument:xmlns:style:1.0"
                Const foNs As String = "urn:oasis:names:tc:opendocument:xmlns:xsl-fo-compatible:1.0"
                Dim ns As New Xml.XmlNamespaceManager(doc.NameTable)
                ns.AddNamespace("style", styleNs)
                For Each el As Xml.XmlElement In doc.SelectNodes("//style:page-layout-properties", ns)
                    Dim w As String = el.GetAttribute("page-width", foNs)
                    Dim h As String = el.GetAttribute("page-height", foNs)
                    If w.Length > 0 AndAlso h.Length > 0 AndAlso LengthValue(w) < LengthValue(h) Then
                        el.SetAttribute("page-width", foNs, h)
                        el.SetAttribute("page-height", foNs, w)
                    End If
                    el.SetAttribute("print-orientation", styleNs, "landscape")
                Next
                Using s As Stream = entry.Open()
                    s.SetLength(0)
                    doc.Save(s)
                End Using
            End Using
        End Sub

        Private Shared Function LengthValue(v As String) As Double
            Dim i As Integer = 0
            While i < v.Length AndAlso (Char.IsDigit(v(i)) OrElse v(i) = "."c)
                i += 1
            End While
            Dim d As Double
            Double.TryParse(v.Substring(0, i), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
            Return d
        End Function
    End Class
End Namespace

Namespace GemboxPDF2DOCX
    ''' <summary>
    ''' Converts a PDF to the word-processing format that dest's extension names (DOCX, DOC,
    ''' RTF, ODT, TXT). TXT comes from the PDF library's own text extraction; the others from
    ''' LibreOffice's Writer PDF import, which goes through ODT first because a direct DOCX
    ''' export piles every page onto page 1.
    ''' </summary>
    Public Class GemboxPDF2DOCX
        Public Shared Function Convert(src As String, dest As String, options As String) As Boolean
            Dim work As String = Nothing
            Try
                If String.IsNullOrEmpty(src) OrElse Not File.Exists(src) Then
                    DisplayError("input file not found: " & src, False)
                    Return False
                End If
                Dim fmt As String = Path.GetExtension(dest).TrimStart("."c).ToLowerInvariant()
                Select Case fmt
                    Case "txt"
                        If File.Exists(dest) Then File.Delete(dest)
                        Return CBool(DocoticExtractText(src, dest, 0))
                    Case "docx", "doc", "rtf", "odt"
                    Case Else
                        DisplayError("unsupported output format: " & dest, False)
                        Return False
                End Select

                work = GemboxDOCX2PDF.SofficeConverter.NewWorkDir()
                Dim input As String = Path.Combine(work, "input.pdf")
                File.Copy(src, input, True)
                Dim odt As String = GemboxDOCX2PDF.SofficeConverter.Run(input, "odt", Path.Combine(work, "odt"), "writer_pdf_import")
                If odt Is Nothing Then
                    DisplayError("could not convert " & src, False)
                    Return False
                End If
                Dim result As String = odt
                If fmt <> "odt" Then
                    ' The import anchors each page's text frames to page N of an otherwise
                    ' empty document; DOCX, DOC and RTF exports then lose the pages, so the
                    ' frames are first put into one paragraph per page, split by page breaks.
                    GemboxDOCX2PDF.SofficeConverter.PaginateOdt(odt)
                    result = GemboxDOCX2PDF.SofficeConverter.Run(odt, fmt, Path.Combine(work, "out"), Nothing)
                    If result Is Nothing Then
                        DisplayError("could not convert " & src, False)
                        Return False
                    End If
                End If
                GemboxDOCX2PDF.SofficeConverter.MoveResult(result, dest)
                Return True
            Catch ex As Exception
                DisplayException(ex)
                Return False
            Finally
                GemboxDOCX2PDF.SofficeConverter.DeleteDir(work)
            End Try
        End Function
    End Class
End Namespace
