Imports System.Drawing.Printing
Imports BitMiracle.Docotic.Pdf

''' <summary>
''' The program's main window: shows the pages of a PDF, prints them, and opens the editing dialogs.
''' </summary>
Public Class CoolPrintPreviewDialog
    Inherits Form

    Public Property Document As PrintDocument
    Public Property DisablePrint As Boolean
    Public Property DisableModify As Boolean
    Public Property EncryptionEnabled As Boolean
    Public Property Password As String = ""
    Public Property userpass As String = ""
    Public Property IsCancelled As Boolean = True

    Public Sub New(owner As Form, pdf As PdfDocument)
        Throw New NotImplementedException("Preview window, its dialogs, and opening files")
    End Sub
End Class
