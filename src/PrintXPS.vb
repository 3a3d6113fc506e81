Imports System.IO
Imports System.Printing
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Windows.Xps.Packaging

Class printxps
    ''' <summary>
    ''' Adds an XPS document to the specified print queue.
    ''' The default print queue on the user's machine will be used
    ''' if another queue is not specified.
    ''' </summary>
    ''' <param name="xpsFilePath">
    ''' A string containing the path to an XPS document.
    ''' </param>
    ''' <param name="fastCopy">
    ''' True to send the XPS spool file directly to the printer.
    ''' False to have the XPS spool file converted to the printer's
    ''' native format.
    ''' </param>
    ''' <param name="printerName">
    ''' Optional. Contains the name of a print queue.
    ''' </param>
    Public Function AddXPSToPrintQueue(xpsFilePath As String, fastCopy As Boolean, Optional printerName As String = Nothing) As Boolean
        ' Only a PrintJobException yields False. Any other exception, including one from an
        ' unknown printerName, reaches the caller.
        Dim bRet As Boolean = True
        ' Initialize a new print queue instance to null.
        Dim pq As PrintQueue = Nothing

        ' Get the name of the file without the directory path.
        Dim docName As String = Path.GetFileName(xpsFilePath)

        ' Only Nothing selects the default queue. An empty string is passed on as a queue name.
        If printerName Is Nothing Then
            '' Get the default user print queue on the local machine.
            pq = LocalPrintServer.GetDefaultPrintQueue()
        Else
            pq = New PrintQueue(New LocalPrintServer(), printerName)
        End If

        Try
            pq.AddJob(docName, xpsFilePath, fastCopy)
        Catch ex As PrintJobException
            bRet = False
        Finally
            ' The server either branch made the queue on is released with it.
            pq.HostingPrintServer.Dispose()
            pq.Dispose()
        End Try
        Return bRet
    End Function

    Public Function BatchAddToPrintQueue(xpsFilePaths As IEnumerable(Of String), fastCopy As Boolean,
         Optional PrinterName As String = Nothing) As Boolean

        Dim bRet As Boolean = True
        ' One failed file does not stop the rest. The result is True only if every file was
        ' queued, and an empty list gives True.
        For Each theXpsFilePath As String In xpsFilePaths
            If Not AddXPSToPrintQueue(theXpsFilePath, fastCopy, PrinterName) Then
                bRet = False
            End If
        Next
        Return bRet
    End Function

    ''' <summary>
    ''' False when the file could not be opened or printed; the reason is written to the console.
    ''' </summary>
    Public Shared Function PrintXPSToDefaultPrinter(FilePath As String) As Boolean
        Try
            'Creating a PrintDialog object
            Dim printDialog As New PrintDialog()
            ' No dialog is shown. PrintDocument sends the job to the dialog's default queue.
            printDialog.PageRangeSelection = PageRangeSelection.AllPages
            printDialog.UserPageRangeEnabled = True

            'Creating a FileInfo object based on selected file 
            Dim fileInfo As New FileInfo(FilePath)

            'Creating a XPS page from selected file; the package is closed once printed
            Using xpsDoc = New XpsDocument(FilePath, FileAccess.ReadWrite)
                Dim fixedDocSeq As FixedDocumentSequence
                fixedDocSeq = xpsDoc.GetFixedDocumentSequence()


                printDialog.PrintDocument(fixedDocSeq.DocumentPaginator, fileInfo.Name)
            End Using
            Return True
        Catch ex As IOException
            Console.WriteLine("The file is being used by some other process.")
        Catch ex As Exception 'general exception
            Console.WriteLine("Exception occured : {0}", ex.Message)
        End Try
        Return False
    End Function
End Class
