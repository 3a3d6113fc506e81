''' <summary>
''' Adds a text layer found by OCR to a PDF, so its text can be searched.
''' </summary>
Public Class OcrAndMakeSearchable
    Public Shared Function OCRMain(src As String, dest As String, lang As String) As Boolean
        Throw New NotImplementedException("Document conversions: office, web, XPS, OCR")
    End Function
End Class
