Imports System.IO
Imports BitMiracle.Docotic
Imports BitMiracle.Docotic.Pdf

Namespace Win2PDFDesktop
    ''' <summary>
    ''' Makes a PDF smaller; src may be the same file as dest.
    ''' </summary>
    Public Class CompressAllTechniques
        ''' <summary>
        ''' Stores the images again as JPEG at quality (1 to 100) where that makes them smaller, and
        ''' compresses the streams that are not compressed yet. True when a non-empty dest was written.
        ''' Neither PDFsharp nor System.Drawing writes JPEG 2000, so with jpeg2000 images become JPEG
        ''' as well.
        ''' </summary>
        Public Shared Function DocoticCompressPDF(src As String, quality As Integer, dest As String, jpeg2000 As Boolean) As Boolean
            Dim target As String = dest
            Try
                ' Writing to the file being read goes to a temporary file that then replaces it.
                If Path.GetFullPath(src).Equals(Path.GetFullPath(dest), StringComparison.OrdinalIgnoreCase) Then
                    target = dest & PDFTEMP_EXTENSION
                End If
                If File.Exists(target) Then
                    File.Delete(target)
                End If

                LicenseManager.AddLicenseData(WIN2PDF_DOCOTIC_LICENSE, WIN2PDF_DOCOTIC_LICENSE_COMPANY)
                Using myPdf As New PdfDocument(src, New PdfStandardDecryptionHandler(DesktopModule._password))
                    If Not myPdf.GrantedPermissions.ModifyContents Then
                        DisplayError($"document permissions do not allow compression", False)
                    Else
                        For Each image As PdfImage In myPdf.GetImages()
                            image.RecompressWithJpeg(quality)
                        Next
                        myPdf.CompressStreams()
                        Dim saveoptions As New PdfSaveOptions With {
                            .ProducePdfA = myPdf.GetPdfaConformance() <> PdfaConformance.None,
                            .UpdateCreator = False,
                            .UpdateProducer = False
                        }
                        myPdf.Info.Producer = GetPDFProducerString()
                        myPdf.Info.Creator = WIN2PDF_DESKTOP_VERSION
                        myPdf.SyncMetadata(False)
                        myPdf.Save(target, saveoptions)
                    End If
                End Using
                If target <> dest AndAlso File.Exists(target) Then
                    File.Delete(dest)
                    File.Move(target, dest)
                    target = dest
                End If
            Catch ex As Exception
                DisplayException(ex)
            End Try
            Return target = dest AndAlso File.Exists(dest) AndAlso New FileInfo(dest).Length > 0
        End Function
    End Class
End Namespace
