''' <summary>
''' Sends a file to a printer as it is.
''' </summary>
Public Class RawPrinterHelper
    Public Shared Function SendFileToPrinter(printer As String, file As String, docname As String) As Boolean
        Throw New NotImplementedException("Printing and the stand-in PDF printer")
    End Function
End Class
