' Stand-in for the outside PDF library (BitMiracle.Docotic.Pdf), continued: drawing a page into a
' stream, for printing, with the same encoders as the path overload in DocoticRendering.vb.
Imports System.IO

Namespace BitMiracle.Docotic.Pdf

    Partial Public NotInheritable Class PdfPage
        ''' <summary>Draws the page into a stream as one image, in the options' format.</summary>
        Public Sub Save(stream As Stream, options As PdfDrawOptions)
            options.Compression.Save(stream, Owner.Render(Me, options))
        End Sub
    End Class

    Partial Public NotInheritable Class ImageCompressionOptions
        Friend Sub Save(stream As Stream, image As PageImage)
            Dim bytes As Byte()
            If _format = "tiff" Then
                Dim temp = Path.GetTempFileName()
                Try
                    Save(temp, image)
                    bytes = File.ReadAllBytes(temp)
                Finally
                    File.Delete(temp)
                End Try
            Else
                bytes = Encoded(image)
            End If
            stream.Write(bytes, 0, bytes.Length)
        End Sub
    End Class

End Namespace
