' Stand-in for SQL Server (and the monitoring server behind it) used by ZenlaRia's client.
' Speaks TDS 7.4 on 127.0.0.1 and runs each request on PostgreSQL through Npgsql.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Npgsql

Module Program
    Public Db As NpgsqlDataSource
    ' lower-case name -> spelling found in the loaded .sql files (first one with an upper-case letter)
    Public ReadOnly SchemaSpellings As New Dictionary(Of String, String)

    Sub Main(args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim port = 14333
        Dim pg = "Host=127.0.0.1;Port=55432;Username=postgres;Database=zenlaria"
        Dim schemaDir = AppContext.BaseDirectory
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : port = CInt(args(i + 1))
                Case "--pg" : pg = args(i + 1)
                Case "--schema-dir" : schemaDir = args(i + 1)
            End Select
        Next
        LoadSpellings(schemaDir)
        Db = NpgsqlDataSource.Create(pg)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}")
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            Dim session As New TdsSession(client)
            Dim th As New Threading.Thread(AddressOf session.Run) With {.IsBackground = True}
            th.Start()
        Loop
    End Sub

    Private Sub LoadSpellings(dir As String)
        If Not Directory.Exists(dir) Then Return
        For Each file In Directory.GetFiles(dir, "*.sql").OrderBy(Function(f) f)
            Dim text = Regex.Replace(IO.File.ReadAllText(file), "--[^\n]*|/\*.*?\*/", " ", RegexOptions.Singleline)
            For Each m As Match In Regex.Matches(text, "[A-Za-z_][A-Za-z0-9_]*")
                Dim key = m.Value.ToLowerInvariant()
                If m.Value <> key AndAlso Not SchemaSpellings.ContainsKey(key) Then SchemaSpellings(key) = m.Value
            Next
        Next
    End Sub

    ' Result column name as the client spells it: query text first, then the .sql files.
    Public Function Spell(name As String, query As Dictionary(Of String, String)) As String
        If name = "?column?" Then Return ""
        Dim s As String = Nothing
        If query.TryGetValue(name, s) OrElse SchemaSpellings.TryGetValue(name, s) Then Return s
        Return name
    End Function
End Module
