Imports System.Drawing.Printing
Imports BitMiracle.Docotic.Pdf

Public Enum PrintSize
    FitPage
    ActualSize
End Enum

''' <summary>
''' Prints each page of a PDF, drawn by the PDF library, on the printer's page.
''' </summary>
Public Class PdfPrintDocument
    Implements IDisposable

    Public ReadOnly Property PrintDocument As PrintDocument

    Public Sub New(pdf As PdfDocument, size As PrintSize)
        Throw New NotImplementedException("Printing and the stand-in PDF printer")
    End Sub

    Public Sub Print(printer As PrinterSettings, page As PageSettings)
        Throw New NotImplementedException("Printing and the stand-in PDF printer")
    End Sub

    Public Shared Sub ScaleResolution(resolution As PrinterResolution)
        Throw New NotImplementedException("Printing and the stand-in PDF printer")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        PrintDocument?.Dispose()
    End Sub
End Class
