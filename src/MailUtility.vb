Namespace xMailHelper.Common.Mail
    ''' <summary>
    ''' Writes a mail message as an .eml file.
    ''' </summary>
    Public Class MailUtility
        Public Shared Sub Save(message As System.Net.Mail.MailMessage, path As String, unsent As Boolean)
            Throw New NotImplementedException("Mail")
        End Sub
    End Class
End Namespace
