' Converts a web address or local HTML file into a PDF file with the Docotic HtmlToPdf converter,
' which runs a Chromium engine kept under the user's local application data folder. The single
' function normalizes the address, applies page size, margins, optional header and footer
' templates and a timeout, then saves the PDF with the program's own producer and creator
' metadata. Errors do not propagate: each is reported, with a message box only when interactive,
' and the function returns False.
Option Compare Text

Imports System
Imports System.Reflection
Imports System.IO
Imports System.IO.Path
Imports System.IO.Ports
Imports System.Io.Compression
Imports System.Threading
Imports Microsoft.VisualBasic
Imports System.Diagnostics
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Printing
Imports System.Printing.IndexedProperties
Imports BitMiracle.Docotic.Pdf
Imports BitMiracle.Docotic.Pdf.HtmlToPdf

Partial Public Class DesktopModule

    Private Shared Async Function convertUrlToPdfAsync(urlString As String, pdfFileName As String, interactive As Boolean, paperSize As String,
                                        timeout As Integer, marginleft As Integer, margintop As Integer, marginright As Integer, marginbottom As Integer,
                                         headertemplate As String, footertemplate As String) As Task(Of Boolean)

        Dim options = New HtmlEngineOptions()
        Dim chromiumPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Win2PDF\.local-chromium"
        options.Path = chromiumPath

        If Not File.Exists(urlString) AndAlso Not urlString.StartsWith("http") Then urlString = "http://" & urlString

        Try
            ' A local file is given by its full path, so a relative one works too. A string that is
            ' still not a valid address throws here and is handled by the general Catch, which
            ' returns False.
            Dim targetUri = New Uri(If(File.Exists(urlString), Path.GetFullPath(urlString), urlString))

            Using converter = Await HtmlConverter.CreateAsync(options)

                Dim conversionOptions = New HtmlConversionOptions()

                ' A4 portrait is the starting value handed to GetPaperSize together with the
                ' requested name.
                Dim psize As PdfPaperSize = PdfPaperSize.A4
                Dim landscape As Boolean = False

                GetPaperSize(paperSize, psize, landscape)
                conversionOptions.Page.SetSize(psize, landscape)

                conversionOptions.Page.MarginLeft = marginleft
                conversionOptions.Page.MarginTop = margintop
                conversionOptions.Page.MarginRight = marginright
                conversionOptions.Page.MarginBottom = marginbottom

                ' Nothing or an empty path means no header; a path to a missing file is only
                ' reported, and the conversion continues without a header.
                If headertemplate IsNot Nothing AndAlso headertemplate.Length > 0 Then
                    If File.Exists(headertemplate) Then
                        conversionOptions.Page.HeaderTemplate = File.ReadAllText(headertemplate)
                    Else
                        Console.WriteLine("Could not find header template file " & headertemplate)
                    End If
                End If

                ' The footer follows the same rule as the header.
                If footertemplate IsNot Nothing AndAlso footertemplate.Length > 0 Then
                    If File.Exists(footertemplate) Then
                        conversionOptions.Page.FooterTemplate = File.ReadAllText(footertemplate)
                    Else
                        Console.WriteLine("Could not find footer template file " & footertemplate)
                    End If
                End If

                ' Zero or a negative value keeps the converter's own timeout.
                If timeout > 0 Then conversionOptions.Timeout = timeout

                Using document = Await converter.CreatePdfAsync(targetUri, conversionOptions)

                    Dim saveOptions = New PdfSaveOptions()

                    ' Turning off the automatic Creator and Producer updates keeps Save from
                    ' replacing the values assigned just below.
                    saveOptions.UpdateCreator = False
                    saveOptions.UpdateProducer = False

                    document.Info.Producer = GetPDFProducerString()
                    document.Info.Creator = WIN2PDF_DESKTOP_VERSION
                    document.SyncMetadata(False)

                    ' A target file that another program holds open fails here with the
                    ' IOException handled below.
                    document.Save(pdfFileName, saveOptions)

                End Using

            End Using

            ' True is reached only after both Using blocks have disposed the document and the
            ' converter.
            Return True

        Catch ex As HtmlConverterException

            Dim message = ex.Message

            ' Under Option Compare Text this = comparison ignores case. An engine that cannot be
            ' created is reported as a failed download.
            If ex.Message = "Failed to create a converter." Then
                message = "Could not download HTML component. Make sure you are connected to the internet."
            ElseIf ex.Message.Contains("ERR_NAME_NOT_RESOLVED") Then
                message = $"Could not load {urlString}. Make sure address is correct and that you are connected to the internet."
            End If

            If interactive Then MsgBox(message, MsgBoxStyle.Exclamation, WIN2PDF_DESKTOP_VERSION)

            Console.WriteLine(message)
            WriteExceptionToEventLog($"win2pdf desktop exception, {message}", ex)
            Return False

        Catch ex As System.IO.IOException
            Dim message = ex.Message
            ' A sharing violation gets an extra hint appended after a blank line.
            If ex.Message.Contains("because it is being used by another process.") Then
                message = message & vbCrLf & vbCrLf & "Make sure the document is not open in Adobe Acrobat."
            End If
            If interactive Then MsgBox(message, MsgBoxStyle.Exclamation, WIN2PDF_DESKTOP_VERSION)

            Console.WriteLine(message)
            WriteExceptionToEventLog($"win2pdf desktop exception, {message}", ex)
            Return False

        Catch ex As Exception
            ' Anything else, including an address that Uri rejects, ends here and also returns
            ' False.
            DisplayException(ex)
            If interactive Then MsgBox(ex.Message, MsgBoxStyle.Exclamation, WIN2PDF_DESKTOP_VERSION)
            Return False
        End Try

    End Function

End Class
