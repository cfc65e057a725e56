Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Text

''' <summary>
''' A small SMTP server on 127.0.0.1 for the tests: it takes one session at a time (EHLO, AUTH PLAIN/LOGIN,
''' MAIL, RCPT, DATA, QUIT) and keeps each message as received.
''' </summary>
Public Class SmtpListener
    Implements IDisposable

    ''' <summary>
    ''' Port 0 lets the system pick a free port, and the Port property reads the chosen one back.
    ''' </summary>
    Private ReadOnly _listener As TcpListener
    ''' <summary>
    ''' Messages and Recipients collect across all sessions; additions to Messages are locked, while
    ''' additions to Recipients and AuthUser are not.
    ''' </summary>
    Public ReadOnly Property Messages As New List(Of String)
    Public ReadOnly Property Recipients As New List(Of String)
    Public Property AuthUser As String = ""

    Public Sub New()
        _listener = New TcpListener(IPAddress.Loopback, 0)
        _listener.Start()
        ' Serve runs on a pool thread until Dispose stops the listener; AcceptTcpClient then
        ' throws, and the Catch ends the loop.
        Task.Run(AddressOf Serve)
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(_listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub Serve()
        Try
            Do
                ' Only one client is served at a time, and the next is accepted after this
                ' session's stream, reader and writer are disposed.
                Using client = _listener.AcceptTcpClient(), s = client.GetStream(),
                      r As New StreamReader(s, Encoding.ASCII), w As New StreamWriter(s, Encoding.ASCII)
                    ' SMTP lines end in CRLF, and AutoFlush sends each reply at once instead of
                    ' leaving the client waiting.
                    w.NewLine = vbCrLf : w.AutoFlush = True
                    w.WriteLine("220 localhost ESMTP")
                    Do
                        Dim line = r.ReadLine()
                        ' A closed connection ends the session as QUIT would.
                        If line Is Nothing Then Exit Do
                        Dim cmd = line.ToUpperInvariant()
                        If cmd.StartsWith("EHLO") Then
                            ' In this multi-line reply, 250- lines continue and the 250 line ends
                            ' it; AUTH PLAIN and LOGIN are announced so the client can sign in.
                            w.WriteLine("250-localhost") : w.WriteLine("250-AUTH PLAIN LOGIN") : w.WriteLine("250 8BITMIME")
                        ElseIf cmd.StartsWith("HELO") Then
                            w.WriteLine("250 localhost")
                        ElseIf cmd.StartsWith("AUTH PLAIN") Then
                            ' The initial response may follow "AUTH PLAIN " on the same line (11
                            ' characters); if not, an empty 334 asks for it on the next line.
                            Dim data = If(line.Length > 11, line.Substring(11), "")
                            If data = "" Then w.WriteLine("334 ") : data = r.ReadLine()
                            ' The decoded PLAIN answer holds fields separated by zero characters;
                            ' the second is kept as the user name, and the password is never
                            ' checked.
                            AuthUser = Encoding.UTF8.GetString(Convert.FromBase64String(data)).Split(ChrW(0))(1)
                            w.WriteLine("235 ok")
                        ElseIf cmd.StartsWith("AUTH LOGIN") Then
                            Dim user = If(line.Length > 11, line.Substring(11), "")
                            ' Without a user name on the command line the server prompts for it,
                            ' then prompts for the password and discards the answer.
                            If user = "" Then w.WriteLine("334 VXNlcm5hbWU6") : user = r.ReadLine()
                            w.WriteLine("334 UGFzc3dvcmQ6") : r.ReadLine()
                            AuthUser = Encoding.UTF8.GetString(Convert.FromBase64String(user))
                            w.WriteLine("235 ok")
                        ElseIf cmd.StartsWith("RCPT TO") Then
                            ' Cutting 8 characters removes "RCPT TO:", and Trim strips spaces and
                            ' angle brackets, leaving the bare address.
                            Recipients.Add(line.Substring(8).Trim(" "c, "<"c, ">"c))
                            w.WriteLine("250 ok")
                        ElseIf cmd = "DATA" Then
                            w.WriteLine("354 go on")
                            Dim sb As New StringBuilder
                            Do
                                Dim d = r.ReadLine()
                                If d Is Nothing OrElse d = "." Then Exit Do
                                ' A lone dot ends DATA, and a line starting with two dots is
                                ' dot-stuffed by the client, so one dot is removed.
                                sb.Append(If(d.StartsWith(".."), d.Substring(1), d)).Append(vbCrLf)
                            Loop
                            SyncLock Messages : Messages.Add(sb.ToString) : End SyncLock
                            w.WriteLine("250 queued")
                        ElseIf cmd = "QUIT" Then
                            w.WriteLine("221 bye") : Exit Do
                        Else
                            ' Any other command, such as MAIL FROM or RSET, gets 250, so the
                            ' client carries on.
                            w.WriteLine("250 ok")
                        End If
                    Loop
                End Using
            Loop
        Catch ex As Exception
            ' the listener was stopped
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Stop()
    End Sub
End Class
