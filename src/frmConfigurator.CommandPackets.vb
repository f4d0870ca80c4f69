' Wraps stored-procedure calls for the configurator form and gathers one batch of packet inserts.
' Each wrapper opens its own connection from ConString, binds its arguments as typed parameters,
' and converts the procedure's scalar result to an Integer. A failure while executing or
' converting is logged through LogMessage and reported as -1, so callers treat -1 as the error
' mark. GetMaxIDAsync sends a list of Request objects to INSERT_CMD_PACKET concurrently and folds
' their results into one value.
Imports Microsoft.Data.SqlClient

Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Calls sp_SET_CMD_PACKET_USERS for the id range MINID..MAXID and returns its scalar, or -1 if
    ''' the call or the cast fails.
    ''' </summary>
    Private Async Function SET_CMD_PACKET_USERS(MINID As Integer, MAXID As Integer, SID As String, MODUL As Integer) As Task(Of Integer)
        Using conn As New SqlConnection(ConString)
            ' The open happens outside the Try, so a connection failure is thrown to the caller
            ' rather than logged and turned into -1.
            Await conn.OpenAsync()
            Using cmmn As New SqlCommand("EXECUTE [dbo].[sp_SET_CMD_PACKET_USERS] @MINID,@MAXID,@SID,@MODUL", conn)
                cmmn.Parameters.Add("@MINID", SqlDbType.Int).Value = MINID
                cmmn.Parameters.Add("@MAXID", SqlDbType.Int).Value = MAXID
                cmmn.Parameters.Add("@SID", SqlDbType.VarChar).Value = SID
                cmmn.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODUL
                Try
                    ' CInt turns Nothing (no row returned) into 0, while a DBNull value throws
                    ' InvalidCastException, which the Catch turns into -1.
                    Return CInt(Await cmmn.ExecuteScalarAsync())
                Catch ex As Exception
                    LogMessage($"Ошибка: EXECUTE [dbo].[sp_SET_CMD_PACKET_USERS]  {ex.Message}")
                    Return -1
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Calls the same procedure as INSERT_CMD_PACKET but accepts a Long value.
    ''' </summary>
    Private Async Function INSERT_CMD_PACKET_64(SID As String, MODUL As Integer, PACKET As Integer, NEWPACKET As Integer, FIELDNAME As String, SUBNAME As String, VAL As Long) As Task(Of Integer)
        Using conn As New SqlConnection(ConString)
            Await conn.OpenAsync()
            Using cmmn As New SqlCommand("EXECUTE [dbo].[sp_INSERT_CMD_PACKET] @SID,@MODUL,@PACKET,@NEWPACKET,@FIELDNAME,@SUBNAME,@VAL", conn)
                cmmn.Parameters.Add("@SID", SqlDbType.VarChar).Value = SID
                cmmn.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODUL
                cmmn.Parameters.Add("@PACKET", SqlDbType.Int).Value = PACKET
                cmmn.Parameters.Add("@NEWPACKET", SqlDbType.Int).Value = NEWPACKET
                cmmn.Parameters.Add("@FIELDNAME", SqlDbType.VarChar).Value = FIELDNAME
                cmmn.Parameters.Add("@SUBNAME", SqlDbType.VarChar).Value = SUBNAME
                ' The Long is sent as sql_variant, so the procedure receives a bigint inside the
                ' variant, whereas INSERT_CMD_PACKET sends a plain int.
                cmmn.Parameters.Add("@VAL", SqlDbType.Variant).Value = VAL
                Try
                    Return CInt(Await cmmn.ExecuteScalarAsync())
                Catch ex As Exception
                    LogMessage($"EXECUTE [dbo].[sp_INSERT_CMD_PACKET]  {ex.Message}")
                    Return -1
                End Try
            End Using
        End Using
    End Function

    Private Async Function INSERT_CMD_PACKET(SID As String, MODUL As Integer, PACKET As Integer, NEWPACKET As Integer, FIELDNAME As String, SUBNAME As String, VAL As Integer) As Task(Of Integer)
        ' Holds -1 until a scalar converts; the Catch returns -1 itself, so the final Return only
        ' ever gives back a converted value.
        Dim RES As Integer = -1
        Using conn As New SqlConnection(ConString)
            Await conn.OpenAsync()
            Using cmmn As New SqlCommand("EXECUTE [dbo].[sp_INSERT_CMD_PACKET] @SID,@MODUL,@PACKET,@NEWPACKET,@FIELDNAME,@SUBNAME,@VAL", conn)
                cmmn.Parameters.Add("@SID", SqlDbType.VarChar).Value = SID
                cmmn.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODUL
                cmmn.Parameters.Add("@PACKET", SqlDbType.Int).Value = PACKET
                cmmn.Parameters.Add("@NEWPACKET", SqlDbType.Int).Value = NEWPACKET
                cmmn.Parameters.Add("@FIELDNAME", SqlDbType.VarChar).Value = FIELDNAME
                cmmn.Parameters.Add("@SUBNAME", SqlDbType.VarChar).Value = SUBNAME
                cmmn.Parameters.Add("@VAL", SqlDbType.Int).Value = VAL
                Try
                    RES = CInt(Await cmmn.ExecuteScalarAsync())
                Catch ex As Exception
                    LogMessage($"EXECUTE [dbo].[sp_INSERT_CMD_PACKET]  {ex.Message}")
                    Return -1
                End Try
            End Using
        End Using
        Return RES
    End Function

    ''' <summary>
    ''' Same shape as SET_CMD_PACKET_USERS but runs sp_SET_CMD_PACKET_07, and it is Public.
    ''' </summary>
    Public Async Function SET_CMD_PACKET_07(MINID As Integer, MAXID As Integer, SID As String, MODUL As Integer) As Task(Of Integer)
        Using conn As New SqlConnection(ConString)
            Await conn.OpenAsync()
            Using cmmn As New SqlCommand("EXECUTE [dbo].[sp_SET_CMD_PACKET_07] @MINID,@MAXID,@SID,@MODUL", conn)
                cmmn.Parameters.Add("@MINID", SqlDbType.Int).Value = MINID
                cmmn.Parameters.Add("@MAXID", SqlDbType.Int).Value = MAXID
                cmmn.Parameters.Add("@SID", SqlDbType.VarChar).Value = SID
                cmmn.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODUL
                Try
                    Return CInt(Await cmmn.ExecuteScalarAsync())
                Catch ex As Exception
                    LogMessage($"Ошибка: EXECUTE [dbo].[sp_SET_CMD_PACKET_07]  {ex.Message}")
                    Return -1
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Every request is started at once, each on its own connection, so the inserts can run in any
    ''' order. A failed insert yields -1, and then the whole batch gives -1. For results {12, 15}
    ''' the answer is 15, for {12, -1, 15} it is -1; an empty list gives Integer.MinValue. The
    ''' requests parameter hides the field of the same name.
    ''' </summary>
    Private Async Function GetMaxIDAsync(requests As List(Of Request)) As Task(Of Integer)
        ' Список задач для вставки данных
        Dim insertTasks As New List(Of Task(Of Integer))

        ' Создание задач для вставки
        For Each request As Request In requests
            ' Calling an Async function runs it up to its first Await, so each connection open
            ' starts here, before any result is awaited.
            insertTasks.Add(INSERT_CMD_PACKET(request.SID, request.MODUL, request.PACKET, request.NEWPACKET, request.FIELDNAME, request.SUBNAME, request.VAL))
        Next

        ' If any task throws, for example because its connection cannot open, WhenAll rethrows and
        ' no value is returned. The results keep the list's order.
        Dim results As Integer() = Await Task.WhenAll(insertTasks)
        ' The check for -1 comes before Max so that a larger successful id cannot hide a failure.
        Return If(results.Any(), If(results.Contains(-1), -1, results.Max()), Integer.MinValue) ' Используем Any() для проверки на пустоту
    End Function

End Class
