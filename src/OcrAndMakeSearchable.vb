Imports System.IO
Imports System.Text
Imports BitMiracle.Docotic.Pdf

''' <summary>
''' Adds a text layer found by OCR to a PDF, so its text can be searched.
''' </summary>
''' <remarks>
''' Each page is drawn as a 300 dpi PNG, the tesseract program turns every image into a one-page
''' PDF (the image with invisible recognised text over it), and the one-page PDFs are joined into
''' the target. The pages therefore look as they did, but are images afterwards.
''' </remarks>
Public Class OcrAndMakeSearchable
    Private Const OCR_DPI As Integer = 300

    ''' <summary>
    ''' Makes <paramref name="dest"/> a searchable copy of <paramref name="src"/> (they may be the
    ''' same file), recognising text in language <paramref name="lang"/> (tesseract names such as
    ''' "eng" or "deu+fra"). Returns False after reporting the problem, leaving dest untouched.
    ''' </summary>
    Public Shared Function OCRMain(src As String, dest As String, lang As String) As Boolean
        OCRMain = False
        If String.IsNullOrWhiteSpace(lang) Then lang = "eng"
        Dim work As String = Path.Combine(Path.GetTempPath(), "win2pdf-ocr-" & Guid.NewGuid().ToString("N"))
        Try
            Directory.CreateDirectory(work)
            Dim pagePdfs As New List(Of String)
            Using doc As New PdfDocument(src)
                Dim options As PdfDrawOptions = PdfDrawOptions.Create()
                options.HorizontalResolution = OCR_DPI
                options.VerticalResolution = OCR_DPI
                options.BackgroundColor = New PdfRgbColor(255, 255, 255)
                options.Compression = ImageCompressionOptions.CreatePng()
                For i As Integer = 0 To doc.PageCount - 1
                    Dim image As String = Path.Combine(work, "page" & (i + 1).ToString("D5") & ".png")
                    doc.Pages(i).Save(image, options)
                    Dim outbase As String = Path.Combine(work, "page" & (i + 1).ToString("D5"))
                    Dim message As String = Nothing
                    If Not RunTesseract(image, outbase, lang, message) OrElse Not File.Exists(outbase & ".pdf") Then
                        DisplayError(String.Format("Could not recognise text on page {0} of {1} (language ""{2}""): {3}",
                                                   i + 1, src, lang, message))
                        Return False
                    End If
                    File.Delete(image)
                    pagePdfs.Add(outbase & ".pdf")
                Next
            End Using
            If pagePdfs.Count = 0 Then
                DisplayError("No pages to recognise in " & src)
                Return False
            End If

            ' The first one-page PDF is opened and the rest appended, so no empty page is left over.
            ' The result is written beside the target and moved over it only when complete.
            Dim temp As String = Path.Combine(work, "searchable.pdf")
            Using merged As New PdfDocument(pagePdfs(0))
                For i As Integer = 1 To pagePdfs.Count - 1
                    merged.Append(pagePdfs(i))
                Next
                merged.Save(temp)
            End Using
            If File.Exists(dest) Then File.Delete(dest)
            File.Copy(temp, dest)
            OCRMain = True
        Catch ex As Exception
            DisplayException(ex)
        Finally
            Try
                If Directory.Exists(work) Then Directory.Delete(work, True)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Runs "tesseract image outbase -l lang pdf", which writes outbase.pdf. Returns True on exit
    ''' code 0; otherwise message holds what tesseract wrote to its error stream.
    ''' </summary>
    Private Shared Function RunTesseract(image As String, outbase As String, lang As String, ByRef message As String) As Boolean
        Dim psi As New ProcessStartInfo("tesseract",
            String.Format("""{0}"" ""{1}"" --dpi {2} -l {3} pdf", image, outbase, OCR_DPI, lang.Replace("""", ""))) With {
            .UseShellExecute = False,
            .CreateNoWindow = True,
            .RedirectStandardOutput = True,
            .RedirectStandardError = True
        }
        psi.EnvironmentVariables("OMP_THREAD_LIMIT") = "1"
        Try
            Using p As Process = Process.Start(psi)
                Dim errText = p.StandardError.ReadToEndAsync()
                Dim outText = p.StandardOutput.ReadToEndAsync()
                p.WaitForExit()
                message = (errText.Result & outText.Result).Trim()
                If p.ExitCode <> 0 AndAlso message.Length = 0 Then message = "tesseract exit code " & p.ExitCode
                Return p.ExitCode = 0
            End Using
        Catch ex As System.ComponentModel.Win32Exception
            message = "the tesseract program could not be started (" & ex.Message & ")"
            Return False
        End Try
    End Function
End Class
