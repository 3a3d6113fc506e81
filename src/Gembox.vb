Namespace GemboxDOCX2PDF
    ''' <summary>
    ''' Converts a word-processing file (DOCX, DOC, RTF, ODT, TXT) to PDF.
    ''' </summary>
    Public Class GemboxDOCX2PDF
        Public Shared Function Convert(src As String, dest As String, format As String, landscape As Boolean) As Boolean
            Throw New NotImplementedException("Document conversions: office, web, XPS, OCR")
        End Function
    End Class
End Namespace

Namespace GemboxPDF2DOCX
    ''' <summary>
    ''' Converts a PDF to the word-processing format that dest's extension names.
    ''' </summary>
    Public Class GemboxPDF2DOCX
        Public Shared Function Convert(src As String, dest As String, options As String) As Boolean
            Throw New NotImplementedException("Document conversions: office, web, XPS, OCR")
        End Function
    End Class
End Namespace
