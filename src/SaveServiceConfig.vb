' Writes an XML service definition file that runs a fixed executable with a watchconvert command
' built from the caller's folder and format values. The single shared method deletes any existing
' file at that path, then writes a service root holding id, name, description, executable, start
' arguments, log path and a rolling-mode log element. Exceptions raised while writing are passed
' to DisplayException instead of propagating.
Imports System.Xml

Public Class SaveServiceConfig
    Public Shared Sub SaveConfigFile(fname As String, watchfolder As String, completefolder As String, convertfolder As String, convertformat As String)
        Dim xmlWrite As XmlTextWriter
        Try
            If System.IO.File.Exists(fname) Then
                System.IO.File.Delete(fname)
            End If
            xmlWrite = New XmlTextWriter(fname, System.Text.Encoding.UTF8)
            ' Write version, encoding
            xmlWrite.WriteStartDocument(True)
            xmlWrite.Formatting = Formatting.Indented
            xmlWrite.WriteStartElement("service")
            xmlWrite.WriteStartElement("id")
            xmlWrite.WriteString("Win2PDFWatchFolder")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("name")
            xmlWrite.WriteString("Win2PDF Watch Folder Service")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("description")
            xmlWrite.WriteString("Win2PDF Watch Folder and Convert")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("executable")
            xmlWrite.WriteString("%windir%\system32\spool\drivers\x64\3\win2pdfd.exe")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("startarguments")
            ' Each value is wrapped in double quotes so that folder paths containing spaces stay
            ' one argument; for example, C:\in, C:\done, C:\out and pdf give watchconvert "C:\in"
            ' "C:\done" "C:\out" "pdf".
            xmlWrite.WriteString(String.Format("watchconvert ""{0}"" ""{1}"" ""{2}"" ""{3}""", watchfolder, completefolder, convertfolder, convertformat))
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("logpath")
            xmlWrite.WriteString("%temp%")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("log")
            xmlWrite.WriteAttributeString("mode", "roll")
            xmlWrite.WriteEndElement()
            ' Close ends the still-open service element and the document before flushing to disk.
            xmlWrite.Close()
        Catch ex As Exception
            DisplayException(ex)
        End Try
    End Sub
End Class
