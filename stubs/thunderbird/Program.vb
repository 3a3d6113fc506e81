' Stand-in for Mozilla Thunderbird (Thunderbird.exe), the mail program Win2PDF Mail hands a message
' to when MailHelperEnabled is 3. The program starts it, from the "Thunderbird Path" setting, as
'     Thunderbird.exe -compose "to='…',cc='…',bcc='…',subject='…',attachment='…',body='…'"
' and waits for it to end. This stand-in opens no window: it records its arguments, one to a line,
' and exits 0. The record is appended to the file named by the environment variable
' WIN2PDF_THUNDERBIRD_RECORD, or else to thunderbird.record.txt next to this program.
Imports System.IO

Module Program
    Function Main(args As String()) As Integer
        Dim record As String = Environment.GetEnvironmentVariable("WIN2PDF_THUNDERBIRD_RECORD")
        If String.IsNullOrEmpty(record) Then
            record = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "thunderbird.record.txt")
        End If
        File.AppendAllLines(record, args)
        Return 0
    End Function
End Module
