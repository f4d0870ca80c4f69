' Stand-in for the mail/port-check web server ZenlaRia's client calls (ConnectionString.httpServerName).
' It sends no mail: /sendReminderEmail.aspx writes each message as a UTF-8 text file into the outbox.
' /Confirm.aspx and /ForgetPassword.aspx set tbl_USER_SH.ENA (1 = e-mail confirmed, 3 = password reset confirmed)
' for the row with that TOKEN. /CheckPort.ashx tries a TCP connection: "10" connected, "11" not, "0" malformed ip/port.
' Arguments: --port 18080 --pg "<npgsql connection string>" --outbox <folder>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.Json
Imports Npgsql

Public Class MailRequest
    Public Property subject As String
    Public Property message As String
    Public Property fromEmail As String
    Public Property fromName As String
    Public Property toEmail As String
End Class

Module Program
    Private Db As NpgsqlDataSource
    Private Outbox As String
    Private ReadOnly Utf8 As New UTF8Encoding(False)
    Private ReadOnly FileLock As New Object()

    Sub Main(args As String())
        Dim port = 18080
        Dim pg = "Host=127.0.0.1;Port=55432;Username=postgres;Database=zenlaria"
        Outbox = "./outbox"
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--pg" : pg = args(i + 1)
                Case "--outbox" : Outbox = args(i + 1)
            End Select
        Next
        Outbox = Path.GetFullPath(Outbox)
        Directory.CreateDirectory(Outbox)
        Db = NpgsqlDataSource.Create(pg)
        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Console.WriteLine($"WebServer stand-in on http://127.0.0.1:{port}/ outbox={Outbox}")
        While True
            Dim ctx = listener.GetContext()
            Task.Run(Function() HandleAsync(ctx))
        End While
    End Sub

    Private Async Function HandleAsync(ctx As HttpListenerContext) As Task
        Dim req = ctx.Request
        Dim pathName = req.Url.AbsolutePath.ToLowerInvariant()
        Dim status = 200, body = "", type = "text/plain; charset=utf-8"
        Try
            If pathName = "/sendreminderemail.aspx" AndAlso req.HttpMethod = "POST" Then
                Dim text As String
                Using r As New StreamReader(req.InputStream, Encoding.UTF8)
                    text = Await r.ReadToEndAsync()
                End Using
                body = "{""success"": " & If(WriteMail(text), "true", "false") & "}"
                type = "application/json; charset=utf-8"
            ElseIf (pathName = "/confirm.aspx" OrElse pathName = "/forgetpassword.aspx") AndAlso req.HttpMethod = "GET" Then
                Dim confirm = pathName = "/confirm.aspx"
                Dim found = Await SetEnaAsync(req.QueryString("token"), If(confirm, 1, 3))
                status = If(found, 200, 404)
                type = "text/html; charset=utf-8"
                body = Page(If(Not found, "Ссылка недействительна: пользователь не найден.",
                            If(confirm, "E-mail подтверждён. Теперь можно войти в ZenlaRia.",
                               "Восстановление пароля подтверждено. Задайте новый пароль в программе ZenlaRia.")))
            ElseIf pathName = "/checkport.ashx" AndAlso req.HttpMethod = "GET" Then
                body = Await CheckPortAsync(req.QueryString("ip"), req.QueryString("port"))
            Else
                status = 404 : body = "Not found"
            End If
        Catch ex As Exception
            Console.Error.WriteLine($"error: {ex.Message}")
            status = 500 : body = "Internal server error" : type = "text/plain; charset=utf-8"
        End Try
        Console.WriteLine($"{DateTime.Now:HH:mm:ss} {req.HttpMethod} {req.Url.PathAndQuery} -> {status} {If(body.Length > 40, body.Substring(0, 40), body)}")
        Try
            Dim bytes = Utf8.GetBytes(body)
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = type
            ctx.Response.ContentLength64 = bytes.Length
            Await ctx.Response.OutputStream.WriteAsync(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Catch ex As Exception
            Console.Error.WriteLine($"response error: {ex.Message}")
        End Try
    End Function

    ' Writes one message file into the outbox; False when the JSON is bad, has no recipient, or the write fails.
    Private Function WriteMail(json As String) As Boolean
        Try
            Dim m = JsonSerializer.Deserialize(Of MailRequest)(json, New JsonSerializerOptions With {.PropertyNameCaseInsensitive = True})
            If m Is Nothing OrElse String.IsNullOrWhiteSpace(m.toEmail) Then Return False
            Dim safeTo = String.Concat(m.toEmail.Trim().Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse "@.-_".Contains(c), c, "_"c)))
            Dim content = $"From: {m.fromName} <{m.fromEmail}>{vbLf}To: {m.toEmail.Trim()}{vbLf}Subject: {m.subject}{vbLf}" &
                          $"Date: {DateTime.Now:yyyy-MM-dd HH:mm:ss}{vbLf}{vbLf}{m.message}{vbLf}"
            SyncLock FileLock
                Directory.CreateDirectory(Outbox)
                Dim baseName = $"{DateTime.Now:yyyyMMdd-HHmmss-fff}_{safeTo}"
                Dim file = Path.Combine(Outbox, baseName & ".txt")
                Dim n = 1
                While IO.File.Exists(file)
                    n += 1 : file = Path.Combine(Outbox, $"{baseName}_{n}.txt")
                End While
                IO.File.WriteAllText(file, content, Utf8)
                Console.WriteLine($"mail to {m.toEmail} -> {file}")
            End SyncLock
            Return True
        Catch ex As Exception
            Console.Error.WriteLine($"mail error: {ex.Message}")
            Return False
        End Try
    End Function

    ' Sets ENA for the user with this TOKEN; False when no row has it.
    Private Async Function SetEnaAsync(token As String, ena As Integer) As Task(Of Boolean)
        If String.IsNullOrWhiteSpace(token) Then Return False
        Using cmd = Db.CreateCommand("UPDATE tbl_user_sh SET ena = @e WHERE token = @t")
            cmd.Parameters.AddWithValue("e", ena)
            cmd.Parameters.AddWithValue("t", token.Trim())
            Return Await cmd.ExecuteNonQueryAsync() > 0
        End Using
    End Function

    ' "10" = connected, "11" = not reachable within ~2 s, "0" = malformed ip or port.
    Private Async Function CheckPortAsync(ip As String, portText As String) As Task(Of String)
        Dim addr As IPAddress = Nothing, port As Integer
        If ip Is Nothing OrElse ip.Split("."c).Length <> 4 OrElse Not IPAddress.TryParse(ip, addr) OrElse
           Not Integer.TryParse(portText, port) OrElse port < 1 OrElse port > 65535 Then Return "0"
        Using client As New TcpClient(AddressFamily.InterNetwork)
            Try
                Using cts As New Threading.CancellationTokenSource(TimeSpan.FromSeconds(2))
                    Await client.ConnectAsync(addr, port, cts.Token)
                End Using
                Return "10"
            Catch ex As Exception
                Return "11"
            End Try
        End Using
    End Function

    Private Function Page(text As String) As String
        Return "<!DOCTYPE html><html lang=""ru""><head><meta charset=""utf-8""><title>ZenlaRia</title></head>" &
               $"<body><p>{WebUtility.HtmlEncode(text)}</p></body></html>"
    End Function
End Module
