Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>One message as the server received it: the envelope and the DATA bytes, dot-stuffing undone.</summary>
Public Class ReceivedMail
    ''' <summary>
    ''' Runs a throwaway SMTP server for tests and records each message it accepts as a
    ''' ReceivedMail. The constructor starts the listener on a free loopback port and an accept
    ''' thread, and each connection gets its own thread running Serve. Serve handles one command per
    ''' line and keeps the message in progress in a local variable. A finished DATA is added to the
    ''' shared received list under its lock, and all waiters are pulsed, which wakes
    ''' WaitForMessages. Tests read Port, point the client at it, and then wait for the messages;
    ''' Dispose stops the listener, which ends the accept loop.
    ''' </summary>
    Public Property MailFrom As String
    ''' <summary>
    ''' Only recipients the server accepted are added; refused ones never appear here.
    ''' </summary>
    Public ReadOnly Property Recipients As New List(Of String)
    ''' <summary>
    ''' The message lines, each ending in CR LF, with the terminating dot line excluded.
    ''' </summary>
    Public Property Data As Byte()
End Class

''' <summary>
''' A minimal SMTP server on 127.0.0.1 and a port of the system's choosing, for tests. It speaks
''' EHLO, HELO, AUTH (PLAIN and LOGIN, any credentials pass), MAIL FROM, RCPT TO, DATA, RSET, NOOP
''' and QUIT, offers no STARTTLS, and keeps every message it accepts. RCPT TO an address in
''' Refused is answered 550.
''' </summary>
Public Class SmtpTestServer
    Implements IDisposable

    ''' <summary>
    ''' Port 0 lets the system choose a free port, which Port reports once the listener has started.
    ''' </summary>
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 0)
    ''' <summary>
    ''' Shared between the connection threads and the test thread, and also used as the monitor that
    ''' Serve pulses and WaitForMessages waits on.
    ''' </summary>
    Private ReadOnly received As New List(Of ReceivedMail)
    Private ReadOnly acceptThread As Thread
    Private stopping As Boolean

    ''' <summary>
    ''' Compared with the extracted address by exact, case-sensitive string equality; entries must
    ''' be added before the client sends RCPT.
    ''' </summary>
    Public ReadOnly Property Refused As New List(Of String)

    Public Sub New()
        listener.Start()
        ' A background thread, so a server that is never disposed does not keep the test process
        ' alive.
        acceptThread = New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        acceptThread.Start()
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Public ReadOnly Property Messages As List(Of ReceivedMail)
        Get
            SyncLock received
                ' A copy, so callers can enumerate it while connection threads keep adding.
                Return received.ToList()
            End SyncLock
        End Get
    End Property

    ''' <summary>Waits until count messages have arrived or the timeout passes, and returns those there are.</summary>
    Public Function WaitForMessages(count As Integer, timeoutMilliseconds As Integer) As List(Of ReceivedMail)
        Dim sw = Stopwatch.StartNew()
        SyncLock received
            While received.Count < count AndAlso sw.ElapsedMilliseconds < timeoutMilliseconds
                ' Wait releases the lock while it waits, so Serve can add messages. The 200 ms cap
                ' re-checks the timeout even when no pulse comes: a count of 2 with 5000 ms gives
                ' at most about 25 waits. Fewer messages than asked for may come back.
                Monitor.Wait(received, 200)
            End While
            Return received.ToList()
        End SyncLock
    End Function

    Private Sub AcceptLoop()
        While Not stopping
            Dim client As TcpClient
            Try
                ' Blocks until a client connects. After Dispose stops the listener this call
                ' throws, and the return ends the loop.
                client = listener.AcceptTcpClient()
            Catch ex As Exception
                Return
            End Try
            Dim t As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            t.Start()
        End While
    End Sub

    ''' <summary>
    ''' Latin-1 maps every byte from 0 to 255 to one character and back, so 8-bit DATA passes
    ''' through ReadLine and GetBytes unchanged.
    ''' </summary>
    Private Shared ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    ''' <summary>Reads one line without its CR LF, byte for byte as Latin-1; Nothing at end of stream.</summary>
    Private Shared Function ReadLine(stream As Stream) As String
        Dim bytes As New List(Of Byte)
        Do
            ' Reads byte by byte, with no buffering, so nothing after the line's LF is taken from
            ' the stream.
            Dim b = stream.ReadByte()
            If b < 0 Then
                If bytes.Count = 0 Then Return Nothing
                Exit Do
            End If
            If b = 10 Then Exit Do
            bytes.Add(CByte(b))
        Loop
        ' A bare LF also ends a line; one trailing CR is removed, so QUIT CR LF gives QUIT.
        If bytes.Count > 0 AndAlso bytes(bytes.Count - 1) = 13 Then bytes.RemoveAt(bytes.Count - 1)
        Return Latin1.GetString(bytes.ToArray())
    End Function

    Private Shared Sub Reply(stream As Stream, text As String)
        Dim bytes = Latin1.GetBytes(text & vbCrLf)
        stream.Write(bytes, 0, bytes.Length)
        stream.Flush()
    End Sub

    Private Shared Function Address(arg As String) As String
        Dim start = arg.IndexOf("<"c)
        Dim finish = arg.IndexOf(">"c)
        ' Takes the text between angle brackets: MAIL FROM:<a@b> SIZE=10 gives a@b, and <> gives
        ' an empty string.
        If start >= 0 AndAlso finish > start Then Return arg.Substring(start + 1, finish - start - 1)
        ' Without brackets, the text after the last colon is used, trimmed: RCPT TO: x@y gives
        ' x@y.
        Return arg.Split(":"c).Last().Trim()
    End Function

    Private Sub Serve(client As TcpClient)
        Using client
            Try
                Dim stream = client.GetStream()
                Dim current As ReceivedMail = Nothing
                Reply(stream, "220 localhost test SMTP ready")
                Do
                    Dim line = ReadLine(stream)
                    If line Is Nothing Then Exit Do
                    ' The verb is the first space-separated word, in upper case, so ehlo and EHLO
                    ' are treated alike.
                    Dim verb = line.Split(" "c)(0).ToUpperInvariant()
                    Select Case verb
                        Case "EHLO"
                            ' Lines with a hyphen after the code continue the reply; the final
                            ' line uses a space. The SIZE limit is only advertised, and DATA does
                            ' not enforce it.
                            Reply(stream, "250-localhost")
                            Reply(stream, "250-AUTH PLAIN LOGIN")
                            Reply(stream, "250-8BITMIME")
                            Reply(stream, "250 SIZE 104857600")
                        Case "HELO"
                            Reply(stream, "250 localhost")
                        Case "AUTH"
                            Dim parts = line.Split(" "c)
                            Dim mech = If(parts.Length > 1, parts(1).ToUpperInvariant(), "")
                            If mech = "PLAIN" Then
                                ' If the credentials are not on the AUTH line, one empty challenge
                                ' is sent and one line is read. The credentials are never checked.
                                If parts.Length < 3 Then
                                    Reply(stream, "334 ")
                                    ReadLine(stream)
                                End If
                                Reply(stream, "235 2.7.0 Authentication successful")
                            ElseIf mech = "LOGIN" Then
                                ' If the username is on the AUTH line, only the password prompt is
                                ' sent; otherwise both prompts are sent, with one line read after
                                ' each.
                                If parts.Length < 3 Then
                                    Reply(stream, "334 VXNlcm5hbWU6")
                                    ReadLine(stream)
                                End If
                                Reply(stream, "334 UGFzc3dvcmQ6")
                                ReadLine(stream)
                                Reply(stream, "235 2.7.0 Authentication successful")
                            Else
                                Reply(stream, "504 5.5.4 Unrecognized authentication type")
                            End If
                        Case "MAIL"
                            ' MAIL starts a new envelope and discards any one in progress, even
                            ' without a greeting first.
                            current = New ReceivedMail With {.MailFrom = Address(line)}
                            Reply(stream, "250 2.1.0 OK")
                        Case "RCPT"
                            If current Is Nothing Then
                                Reply(stream, "503 5.5.1 MAIL first")
                            ElseIf Refused.Contains(Address(line)) Then
                                Reply(stream, "550 5.1.1 No such user")
                            Else
                                current.Recipients.Add(Address(line))
                                Reply(stream, "250 2.1.5 OK")
                            End If
                        Case "DATA"
                            ' DATA needs at least one accepted recipient, so a message whose
                            ' recipients were all refused is answered 503.
                            If current Is Nothing OrElse current.Recipients.Count = 0 Then
                                Reply(stream, "503 5.5.1 RCPT first")
                            Else
                                Reply(stream, "354 End data with <CR><LF>.<CR><LF>")
                                Dim data As New MemoryStream()
                                Do
                                    Dim dataLine = ReadLine(stream)
                                    If dataLine Is Nothing OrElse dataLine = "." Then Exit Do
                                    ' Undoes dot-stuffing: a line sent as ..x is stored as .x.
                                    If dataLine.StartsWith(".") Then dataLine = dataLine.Substring(1)
                                    ' Each line is stored with CR LF, even if it arrived with a
                                    ' bare LF.
                                    Dim bytes = Latin1.GetBytes(dataLine & vbCrLf)
                                    data.Write(bytes, 0, bytes.Length)
                                Loop
                                current.Data = data.ToArray()
                                SyncLock received
                                    received.Add(current)
                                    ' Wakes every WaitForMessages caller so it can re-check the
                                    ' count.
                                    Monitor.PulseAll(received)
                                End SyncLock
                                ' The next message needs a new MAIL command.
                                current = Nothing
                                Reply(stream, "250 2.0.0 OK queued")
                            End If
                        Case "RSET"
                            current = Nothing
                            Reply(stream, "250 2.0.0 OK")
                        Case "NOOP"
                            Reply(stream, "250 2.0.0 OK")
                        Case "QUIT"
                            Reply(stream, "221 2.0.0 Bye")
                            Exit Do
                        Case Else
                            Reply(stream, "502 5.5.2 Command not implemented")
                    End Select
                Loop
            Catch ex As IOException
            Catch ex As ObjectDisposedException
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Stopping the listener makes the blocked accept throw, which ends AcceptLoop. Sessions
    ''' already running continue on their own threads until their clients leave.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        stopping = True
        listener.Stop()
    End Sub
End Class
