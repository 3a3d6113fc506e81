Imports System.IO

Namespace xMailHelper.Common.Mail
    ''' <summary>
    ''' Writes a mail message as an .eml file.
    ''' </summary>
    Public Class MailUtility
        ''' <summary>
        ''' Lets SmtpClient write the message to a fresh temp folder as a pickup file, then moves
        ''' that one file to path, replacing a file already there. With unsent the line
        ''' "X-Unsent: 1" goes first, so a mail program opens the file as a draft to send.
        ''' </summary>
        Public Shared Sub Save(message As System.Net.Mail.MailMessage, path As String, unsent As Boolean)
            If message Is Nothing Then Throw New ArgumentNullException(NameOf(message))
            If String.IsNullOrEmpty(path) Then Throw New ArgumentNullException(NameOf(path))
            Dim tempDir = IO.Path.Combine(IO.Path.GetTempPath(), "w2pmail" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(tempDir)
            Try
                Using client As New System.Net.Mail.SmtpClient() With {
                    .DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory,
                    .PickupDirectoryLocation = tempDir}
                    client.Send(message)
                End Using
                Dim files = Directory.GetFiles(tempDir)
                If files.Length <> 1 Then
                    Throw New IOException(String.Format("Expected one message file in {0}, found {1}", tempDir, files.Length))
                End If
                Dim fullPath = IO.Path.GetFullPath(path)
                Dim folder = IO.Path.GetDirectoryName(fullPath)
                If Not String.IsNullOrEmpty(folder) Then Directory.CreateDirectory(folder)
                If unsent Then
                    Using output As New FileStream(fullPath, FileMode.Create, FileAccess.Write)
                        Dim header = Text.Encoding.ASCII.GetBytes("X-Unsent: 1" & vbCrLf)
                        output.Write(header, 0, header.Length)
                        Using input = File.OpenRead(files(0))
                            input.CopyTo(output)
                        End Using
                    End Using
                Else
                    If File.Exists(fullPath) Then File.Delete(fullPath)
                    File.Move(files(0), fullPath)
                End If
            Finally
                Try
                    Directory.Delete(tempDir, True)
                Catch ex As IOException
                End Try
            End Try
        End Sub
    End Class
End Namespace
