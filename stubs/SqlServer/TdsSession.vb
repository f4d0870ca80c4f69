' Stand-in for SQL Server (and the monitoring server behind it) used by ZenlaRia's client.
' One TDS connection: PRELOGIN, LOGIN7, SQL batches, sp_executesql RPCs and attention.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports Npgsql
Imports NpgsqlTypes

Public Class PgArg
    Public Type As NpgsqlDbType
    Public Value As Object
    Public Sub New(type As NpgsqlDbType, value As Object)
        Me.Type = type
        Me.Value = If(value, DBNull.Value)
    End Sub
End Class

Public Class TdsSession
    ' Cyrillic_General_CI_AS: LCID 0x0419, case/kana/width insensitive, so varchar uses code page 1251
    Private Shared ReadOnly Collation As Byte() = {&H19, &H4, &HD0, 0, 0}
    Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1251)
    Private Shared ReadOnly Uni As Encoding = Encoding.Unicode
    Private Const DoneMore = &H1, DoneError = &H2, DoneCount = &H10, DoneAttn = &H20

    Private ReadOnly _client As TcpClient
    Private ReadOnly _net As NetworkStream
    Private ReadOnly _gate As New Object
    Private _packetSize As Integer = 4096
    Private _busy, _attention As Boolean
    Private _cmd As NpgsqlCommand
    Private _work As Task = Task.CompletedTask

    Public Sub New(client As TcpClient)
        _client = client
        _net = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type, status As Byte
                Dim data = ReadMessage(type, status)
                If data Is Nothing Then Exit Do
                Select Case type
                    ' Every PRELOGIN gets the same fixed reply, which reports encryption as not
                    ' supported, so TLS is never negotiated. SQL Server can encrypt the login or
                    ' the whole connection when the client asks for it.
                    Case 18 : Send(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                                               15, 0, 7, 208, 0, 0, 2, 0, 0}) ' version 15.0.2000, ENCRYPT_NOT_SUP
                    Case 16 : Send(LoginReply(data))
                    Case 6 : Attention()
                    Case 1, 3, 14 : Start(type, data, (status And 8) <> 0)
                End Select
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException
        Catch ex As Exception
            Console.Error.WriteLine("session: " & ex.ToString())
        Finally
            _client.Close()
        End Try
    End Sub

    ' Runs a request in the background so that an attention packet can still be read meanwhile.
    Private Sub Start(type As Byte, data As Byte(), reset As Boolean)
        _work.Wait()
        SyncLock _gate
            _busy = True
            _attention = False
        End SyncLock
        _work = Task.Factory.StartNew(Sub() Execute(type, data, reset), TaskCreationOptions.LongRunning)
    End Sub

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim body As New MemoryStream
        Dim header(7) As Byte
        Dim first = True
        Do
            If Not ReadFull(header, 8) Then Return Nothing
            If first Then type = header(0) : status = header(1) : first = False
            Dim buf(header(2) * 256 + header(3) - 9) As Byte
            If Not ReadFull(buf, buf.Length) Then Return Nothing
            body.Write(buf, 0, buf.Length)
            If (header(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadFull(buf As Byte(), count As Integer) As Boolean
        Dim got = 0
        While got < count
            Dim n = _net.Read(buf, got, count - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ' Sends one response message (type 4), split into packets of the agreed size.
    Private Sub Send(payload As Byte())
        SyncLock _gate
            Dim pos = 0, id = 1
            Do
                Dim n = Math.Min(_packetSize - 8, payload.Length - pos)
                Dim last = pos + n >= payload.Length
                Dim pkt(n + 7) As Byte
                pkt(0) = 4
                pkt(1) = CByte(If(last, 1, 0))
                pkt(2) = CByte((n + 8) >> 8)
                pkt(3) = CByte((n + 8) And 255)
                pkt(5) = 51
                pkt(6) = CByte(id And 255)
                Buffer.BlockCopy(payload, pos, pkt, 8, n)
                _net.Write(pkt, 0, pkt.Length)
                pos += n
                id += 1
                If last Then Exit Do
            Loop
        End SyncLock
    End Sub

    Private Function LoginReply(data As Byte()) As Byte()
        Dim size = BitConverter.ToInt32(data, 8)
        _packetSize = If(size = 0, 4096, Math.Max(512, Math.Min(32767, size)))
        Dim db = Uni.GetString(data, BitConverter.ToUInt16(data, 68), BitConverter.ToUInt16(data, 70) * 2)
        Dim ms As New MemoryStream, w As New BinaryWriter(ms)
        EnvChange(w, 1, If(db = "", "master", db), "master")
        w.Write(New Byte() {&HE3, 8, 0, 7, 5}) : w.Write(Collation) : w.Write(CByte(0))
        EnvChange(w, 4, _packetSize.ToString(), "4096")
        Dim prog = "Microsoft SQL Server"
        w.Write(CByte(&HAD)) : w.Write(CUShort(10 + prog.Length * 2))
        w.Write(New Byte() {1, &H74, 0, 0, 4}) ' interface T-SQL, TDS 7.4
        BVarchar(w, prog)
        w.Write(New Byte() {15, 0, 7, 208})
        Done(w, &HFD, 0, 0)
        Return ms.ToArray()
    End Function

    Private Sub Attention()
        SyncLock _gate
            If _busy Then
                _attention = True
                Try
                    _cmd?.Cancel()
                Catch
                End Try
            Else
                Send(AttentionAck())
            End If
        End SyncLock
    End Sub

    Private Shared Function AttentionAck() As Byte()
        Dim ms As New MemoryStream, w As New BinaryWriter(ms)
        Done(w, &HFD, DoneAttn, 0)
        Return ms.ToArray()
    End Function

    Private Sub Execute(type As Byte, data As Byte(), reset As Boolean)
        Dim ms As New MemoryStream, w As New BinaryWriter(ms)
        If reset Then w.Write(New Byte() {&HE3, 3, 0, 18, 0, 0}) ' reset connection ack
        Dim rpc = type = 3
        Dim sql As String = ""
        Try
            If type = 14 Then
                ' Transaction manager requests get a bare DONE and do not begin, commit or roll
                ' back anything. SQL Server carries them out and reports the transaction in an
                ' ENVCHANGE token.
                Done(w, &HFD, 0, 0) ' transaction manager request: nothing to do
            Else
                Dim args As New Dictionary(Of String, PgArg)(StringComparer.OrdinalIgnoreCase)
                Dim h = HeadersLength(data)
                sql = If(rpc, ParseRpc(data, args), Uni.GetString(data, h, data.Length - h))
                RunBatch(w, sql, args, rpc)
            End If
        Catch ex As Exception
            Console.Error.WriteLine($"error: {ex.Message} in: {Left(sql, 300)}")
            ErrorToken(w, 50000, ex.Message)
            Done(w, CByte(If(rpc, &HFE, &HFD)), DoneError, 0)
        End Try
        SyncLock _gate
            Try
                Send(If(_attention, AttentionAck(), ms.ToArray()))
            Catch
            End Try
            _busy = False
            _cmd = Nothing
        End SyncLock
    End Sub

    Private Shared Function HeadersLength(data As Byte()) As Integer
        Dim n = If(data.Length >= 4, BitConverter.ToInt32(data, 0), 0)
        Return If(n >= 4 AndAlso n <= data.Length, n, 0)
    End Function

    ' Runs each statement of the batch on PostgreSQL; result sets go back in statement order.
    Private Sub RunBatch(w As BinaryWriter, sql As String, args As Dictionary(Of String, PgArg), rpc As Boolean)
        Dim spellings As New Dictionary(Of String, String)
        TsqlRewriter.CollectSpellings(TsqlRewriter.Tokenize(sql), spellings)
        Dim doneToken = CByte(If(rpc, &HFF, &HFD))
        Dim failed = False
        ' Each batch opens its own connection from the data source, so temporary tables and
        ' settings from one batch are not sure to reach the next. On SQL Server they last for the
        ' whole session.
        Using conn = Db.OpenConnection()
            For Each st In TsqlRewriter.Translate(sql)
                Using cmd As New NpgsqlCommand(st.Sql, conn)
                    For Each name In st.Params
                        Dim a As PgArg = Nothing
                        If Not args.TryGetValue(name, a) Then Throw New Exception($"Must declare the scalar variable ""{name}"".")
                        cmd.Parameters.Add(New NpgsqlParameter With {.NpgsqlDbType = a.Type, .Value = a.Value})
                    Next
                    SyncLock _gate
                        If _attention Then Exit For
                        _cmd = cmd
                    End SyncLock
                    Try
                        Using r = cmd.ExecuteReader()
                            If r.FieldCount > 0 AndAlso Not (r.FieldCount = 1 AndAlso r.GetDataTypeName(0) = "void") Then
                                Done(w, doneToken, DoneMore Or DoneCount, WriteResult(w, r, spellings), &HC1)
                            Else
                                Dim isVoid = r.FieldCount > 0
                                While r.Read() : End While
                                Dim n = r.RecordsAffected
                                Done(w, doneToken, DoneMore Or If(n >= 0 AndAlso Not isVoid, DoneCount, 0), Math.Max(n, 0))
                            End If
                        End Using
                    Catch ex As PostgresException
                        Console.Error.WriteLine($"pg error {ex.SqlState}: {ex.MessageText} in: {Left(st.Sql, 300)}")
                        ' Only unique violations keep a SQL Server number (2601), and every other
                        ' PostgreSQL error becomes 50000 with state 1 and severity 16. SQL Server
                        ' reports each error with its own number, state and severity.
                        ErrorToken(w, If(ex.SqlState = "23505", 2601, 50000), ex.MessageText)
                        failed = True
                        Exit For
                    End Try
                End Using
            Next
        End Using
        If rpc Then
            ' The return status is always 0, and no output parameter values come back. SQL Server
            ' returns the procedure's RETURN value and a RETURNVALUE token for each output
            ' parameter.
            w.Write(CByte(&H79)) : w.Write(0) ' return status 0
            Done(w, &HFE, If(failed, DoneError, 0), 0)
        Else
            Done(w, &HFD, If(failed, DoneError, 0), 0)
        End If
    End Sub

    ' Writes COLMETADATA and the rows; returns the row count. Rows are read first, so a failure writes nothing.
    Private Function WriteResult(w As BinaryWriter, r As NpgsqlDataReader, spellings As Dictionary(Of String, String)) As Long
        Dim n = r.FieldCount
        Dim kinds(n - 1) As String, scales(n - 1) As Integer
        For i = 0 To n - 1
            kinds(i) = ColumnKind(r.GetDataTypeName(i), r.GetFieldType(i))
        Next
        Dim rows As New List(Of Object())
        While r.Read()
            Dim row(n - 1) As Object
            For i = 0 To n - 1
                If r.IsDBNull(i) Then Continue For
                Select Case kinds(i)
                    Case "date" : row(i) = r.GetFieldValue(Of DateTime)(i)
                    Case "str" : row(i) = Convert.ToString(r.GetValue(i), CultureInfo.InvariantCulture)
                    Case Else : row(i) = r.GetValue(i)
                End Select
                If kinds(i) = "dec" Then scales(i) = Math.Max(scales(i), (Decimal.GetBits(CDec(row(i)))(3) >> 16) And 255)
                If TypeOf row(i) Is DateTime AndAlso CDate(row(i)).Kind = DateTimeKind.Utc Then row(i) = CDate(row(i)).ToLocalTime()
            Next
            rows.Add(row)
        End While

        w.Write(CByte(&H81)) : w.Write(CUShort(n))
        For i = 0 To n - 1
            ' Every column is reported as nullable, whatever its definition. SQL Server sets this
            ' flag from the actual column or expression.
            w.Write(0) : w.Write(CUShort(9)) ' user type, flags: nullable, updatability unknown (not read-only)
            Select Case kinds(i)
                Case "i2" : w.Write(New Byte() {&H26, 2})
                Case "i4" : w.Write(New Byte() {&H26, 4})
                Case "i8" : w.Write(New Byte() {&H26, 8})
                Case "bit" : w.Write(New Byte() {&H68, 1})
                Case "f4" : w.Write(New Byte() {&H6D, 4})
                Case "f8" : w.Write(New Byte() {&H6D, 8})
                Case "dec" : w.Write(New Byte() {&H6A, 17, 38, CByte(scales(i))})
                Case "dt" : w.Write(New Byte() {&H6F, 8})
                Case "date" : w.Write(CByte(&H28))
                Case "guid" : w.Write(New Byte() {&H24, 16})
                Case "bin" : w.Write(New Byte() {&HA5, &HFF, &HFF})
                ' Text and any type not matched above go out as nvarchar(max) with this fixed
                ' collation. SQL Server would report the column's declared type, length and
                ' collation.
                Case Else : w.Write(New Byte() {&HE7, &HFF, &HFF}) : w.Write(Collation)
            End Select
            BVarchar(w, Spell(r.GetName(i), spellings))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i = 0 To n - 1
                WriteValue(w, kinds(i), scales(i), row(i))
            Next
        Next
        Return rows.Count
    End Function

    Private Shared Function ColumnKind(pgType As String, t As Type) As String
        If pgType = "date" Then Return "date"
        If t Is GetType(Short) Then Return "i2"
        If t Is GetType(Integer) Then Return "i4"
        If t Is GetType(Long) Then Return "i8"
        If t Is GetType(Boolean) Then Return "bit"
        If t Is GetType(Single) Then Return "f4"
        If t Is GetType(Double) Then Return "f8"
        If t Is GetType(Decimal) Then Return "dec"
        If t Is GetType(DateTime) Then Return "dt"
        If t Is GetType(Guid) Then Return "guid"
        If t Is GetType(Byte()) Then Return "bin"
        Return "str"
    End Function

    Private Shared Sub WriteValue(w As BinaryWriter, kind As String, scale As Integer, v As Object)
        If v Is Nothing Then
            If kind = "bin" OrElse kind = "str" Then w.Write(ULong.MaxValue) Else w.Write(CByte(0))
            Return
        End If
        Select Case kind
            Case "i2" : w.Write(CByte(2)) : w.Write(CShort(v))
            Case "i4" : w.Write(CByte(4)) : w.Write(CInt(v))
            Case "i8" : w.Write(CByte(8)) : w.Write(CLng(v))
            Case "bit" : w.Write(CByte(1)) : w.Write(CByte(If(CBool(v), 1, 0)))
            Case "f4" : w.Write(CByte(4)) : w.Write(CSng(v))
            Case "f8" : w.Write(CByte(8)) : w.Write(CDbl(v))
            Case "dec"
                Dim d = CDec(v), bits = Decimal.GetBits(d)
                Dim m = (New BigInteger(CUInt(bits(2))) << 64) + (New BigInteger(CUInt(bits(1))) << 32) + New BigInteger(CUInt(bits(0)))
                m *= BigInteger.Pow(10, scale - ((bits(3) >> 16) And 255))
                Dim b(15) As Byte
                Dim mb = m.ToByteArray()
                Array.Copy(mb, b, Math.Min(16, mb.Length))
                w.Write(CByte(17)) : w.Write(CByte(If(d < 0, 0, 1))) : w.Write(b)
            Case "dt"
                Dim dt = CDate(v)
                If dt.Year < 1753 Then dt = New DateTime(1753, 1, 1)
                Dim days = (dt.Date - New DateTime(1900, 1, 1)).Days
                Dim ticks = CLng(Math.Round(dt.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If ticks >= 300L * 86400 Then days += 1 : ticks = 0
                w.Write(CByte(8)) : w.Write(days) : w.Write(CUInt(ticks))
            Case "date"
                Dim days = (CDate(v).Date - DateTime.MinValue).Days
                w.Write(CByte(3)) : w.Write(CByte(days And 255)) : w.Write(CByte((days >> 8) And 255)) : w.Write(CByte(days >> 16))
            Case "guid" : w.Write(CByte(16)) : w.Write(CType(v, Guid).ToByteArray())
            Case "bin" : Plp(w, CType(v, Byte()))
            Case Else : Plp(w, Uni.GetBytes(CStr(v)))
        End Select
    End Sub

    Private Shared Sub Plp(w As BinaryWriter, b As Byte())
        w.Write(CULng(b.Length))
        If b.Length > 0 Then w.Write(CUInt(b.Length)) : w.Write(b)
        w.Write(0UI)
    End Sub

    ' RPC request: sp_executesql (statement, declarations, parameters) or a procedure called by name.
    Private Function ParseRpc(data As Byte(), args As Dictionary(Of String, PgArg)) As String
        Dim rd As New BinaryReader(New MemoryStream(data))
        rd.BaseStream.Position = HeadersLength(data)
        Dim nameLen = rd.ReadUInt16()
        Dim proc = If(nameLen = &HFFFF, "#" & rd.ReadUInt16(), Uni.GetString(rd.ReadBytes(nameLen * 2)))
        rd.ReadUInt16() ' option flags
        Dim names As New List(Of String), values As New List(Of PgArg)
        While rd.BaseStream.Position < data.Length
            Dim len = rd.ReadByte()
            ' Any RPCs after the first in the same request are dropped without an error. SQL
            ' Server runs each batched call in turn.
            If len >= &H80 Then Exit While ' batch separator: only one call is expected
            names.Add(Uni.GetString(rd.ReadBytes(len * 2)))
            rd.ReadByte() ' status flags
            values.Add(ReadParam(rd))
        End While
        If proc = "#10" OrElse proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            For k = 2 To values.Count - 1
                args(names(k)) = values(k)
            Next
            Return CStr(values(0).Value)
        End If
        For k = 0 To values.Count - 1
            args(names(k)) = values(k)
        Next
        Return "EXECUTE " & proc & " " & String.Join(", ", names.Select(Function(x) x & " = " & x))
    End Function

    ' Int and BigInt (also inside sql_variant) and VarBinary keep their type; everything else goes as
    ' untyped text, which PostgreSQL converts by context as SQL Server converts implicitly.
    Private Shared Function ReadParam(rd As BinaryReader) As PgArg
        Dim t = rd.ReadByte()
        Select Case t
            Case &H26, &H68, &H6D, &H6F, &H24 ' INTN, BITN, FLTN, DATETIMN, GUID
                Dim max = rd.ReadByte(), len = rd.ReadByte()
                If len = 0 Then Return New PgArg(If(t <> &H26, NpgsqlDbType.Unknown, If(max = 8, NpgsqlDbType.Bigint, NpgsqlDbType.Integer)), Nothing)
                Dim b = rd.ReadBytes(len)
                Select Case t
                    Case &H26
                        If len = 8 Then Return New PgArg(NpgsqlDbType.Bigint, BitConverter.ToInt64(b, 0))
                        Return New PgArg(NpgsqlDbType.Integer, If(len = 4, BitConverter.ToInt32(b, 0), If(len = 2, BitConverter.ToInt16(b, 0), b(0))))
                    Case &H68 : Return Text(If(b(0) <> 0, "1", "0"))
                    Case &H6D : Return Text(If(len = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0)).ToString("R", CultureInfo.InvariantCulture))
                    Case &H6F
                        Dim dt = If(len = 8,
                            New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddTicks(CLng(BitConverter.ToUInt32(b, 4) * TimeSpan.TicksPerSecond / 300.0)),
                            New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2)))
                        Return Text(dt.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture))
                    Case Else : Return Text(New Guid(b).ToString())
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                rd.ReadBytes(2)
                Dim scale = rd.ReadByte(), len = rd.ReadByte()
                If len = 0 Then Return Text(Nothing)
                Dim sign = rd.ReadByte()
                Dim digits = New BigInteger(rd.ReadBytes(len - 1).Concat({CByte(0)}).ToArray()).ToString().PadLeft(scale + 1, "0"c)
                If scale > 0 Then digits = digits.Insert(digits.Length - scale, ".")
                Return Text(If(sign = 0, "-", "") & digits)
            Case &H28 ' DATEN
                Dim len = rd.ReadByte()
                If len = 0 Then Return Text(Nothing)
                Dim b = rd.ReadBytes(3)
                Return Text(DateTime.MinValue.AddDays(b(0) + b(1) * 256 + b(2) * 65536).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD ' var/char, nvar/nchar, var/binary
                Dim max = rd.ReadUInt16()
                Dim binary = t = &HA5 OrElse t = &HAD
                If Not binary Then rd.ReadBytes(5) ' collation
                Dim b As Byte()
                If max = &HFFFF Then
                    b = ReadPlp(rd)
                Else
                    Dim len = rd.ReadUInt16()
                    b = If(len = &HFFFF, Nothing, rd.ReadBytes(len))
                End If
                If binary Then Return New PgArg(NpgsqlDbType.Bytea, b)
                Return Text(If(b Is Nothing, Nothing, If(t = &HE7 OrElse t = &HEF, Uni, Ansi).GetString(b)))
            Case &H63, &H23, &H22 ' ntext (a long statement text), text, image
                rd.ReadInt32()
                If t <> &H22 Then rd.ReadBytes(5)
                Dim len = rd.ReadInt32()
                Dim b = If(len = -1, Nothing, rd.ReadBytes(len))
                If t = &H22 Then Return New PgArg(NpgsqlDbType.Bytea, b)
                Return Text(If(b Is Nothing, Nothing, If(t = &H63, Uni, Ansi).GetString(b)))
            Case &H62 ' sql_variant
                rd.ReadUInt32()
                Dim len = rd.ReadInt32()
                If len = 0 Then Return Text(Nothing)
                Dim baseType = rd.ReadByte(), props = rd.ReadByte()
                rd.ReadBytes(props)
                Dim b = rd.ReadBytes(len - 2 - props)
                Select Case baseType
                    Case &H7F : Return New PgArg(NpgsqlDbType.Bigint, BitConverter.ToInt64(b, 0))
                    Case &H38 : Return New PgArg(NpgsqlDbType.Integer, BitConverter.ToInt32(b, 0))
                    Case &H34 : Return New PgArg(NpgsqlDbType.Integer, CInt(BitConverter.ToInt16(b, 0)))
                    Case &H30 : Return New PgArg(NpgsqlDbType.Integer, CInt(b(0)))
                    Case &HE7, &HEF : Return Text(Uni.GetString(b))
                    Case &HA7, &HAF : Return Text(Ansi.GetString(b))
                End Select
                Throw New NotSupportedException($"sql_variant base type 0x{baseType:X2}")
        End Select
        ' Parameter types not handled above, such as datetime2, money, time or table-valued
        ' parameters, fail the whole request here. SQL Server accepts them.
        Throw New NotSupportedException($"parameter type 0x{t:X2}")
    End Function

    Private Shared Function Left(s As String, n As Integer) As String
        Return If(s.Length > n, s.Substring(0, n) & "...", s)
    End Function

    Private Shared Function Text(s As String) As PgArg
        Return New PgArg(NpgsqlDbType.Unknown, s)
    End Function

    Private Shared Function ReadPlp(rd As BinaryReader) As Byte()
        If rd.ReadUInt64() = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream
        Do
            Dim chunk = rd.ReadUInt32()
            If chunk = 0 Then Return ms.ToArray()
            ms.Write(rd.ReadBytes(CInt(chunk)))
        Loop
    End Function

    Private Shared Sub BVarchar(w As BinaryWriter, s As String)
        w.Write(CByte(s.Length)) : w.Write(Uni.GetBytes(s))
    End Sub

    Private Shared Sub EnvChange(w As BinaryWriter, type As Byte, newValue As String, oldValue As String)
        w.Write(CByte(&HE3)) : w.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length))) : w.Write(type)
        BVarchar(w, newValue) : BVarchar(w, oldValue)
    End Sub

    Private Shared Sub Done(w As BinaryWriter, token As Byte, status As Integer, count As Long, Optional curCmd As Integer = 0)
        w.Write(token) : w.Write(CUShort(status)) : w.Write(CUShort(curCmd)) : w.Write(count)
    End Sub

    Private Shared Sub ErrorToken(w As BinaryWriter, number As Integer, msg As String)
        If msg.Length > 2000 Then msg = msg.Substring(0, 2000)
        Dim server = "ZENLARIA"
        w.Write(CByte(&HAA)) : w.Write(CUShort(14 + 2 * (msg.Length + server.Length)))
        w.Write(number) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CUShort(msg.Length)) : w.Write(Uni.GetBytes(msg))
        BVarchar(w, server) : BVarchar(w, "") : w.Write(1)
    End Sub
End Class
