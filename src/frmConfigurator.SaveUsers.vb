' Writes the user list from DataGridView_Users to a panel module by queueing command-packet
' records in SQL Server, then polling the database until the save and the module's reply are
' confirmed. fn_SetConfigUser first deletes the existing user records. For each grid row it then
' inserts attribute records keyed USER_n: the flags one by one, the section flags as one batch
' through the shared requests list, and the code last. Next it builds the save packet and polls
' fn_get_query_result_1 until it returns 1, then polls fn_get_query_answer until it returns a
' positive value. A -1 from any step, a timeout or an exception makes it return False, and the
' splash caption shows progress.
Imports System.Text
Imports Microsoft.Data.SqlClient

Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Добавляет/изменяет запись администратора на пульте
    ''' </summary>
    ''' <param name="SID">ID пульта</param>
    ''' <param name="MODUL">ID модуля пульта</param>
    ''' <returns>True если операция добавления отработала без ошибок</returns>  
    Public Async Function fn_SetConfigUser(SID As String, MODUL As Integer) As Task(Of Boolean)
        Dim I As Integer = 0
        Dim USR_ID As Integer = 0
        ' MAXID starts at Integer.MaxValue only for the first DEL_CMD_PACKET call. After that it
        ' holds the id returned by the latest insert, and the last one (the final PWD insert) is
        ' passed to SET_CMD_PACKET_USERS.
        Dim MAXID As Integer = Integer.MaxValue
        ' PT changes through the run: 7 for the first delete, 21 for every insert, 20 for the
        ' delete after the save packet. The answer query uses a literal 6 instead.
        Dim PT As Integer = 7
        Dim USER_TYPE As Integer = 0
        Dim result As Integer = 0
        Dim row As DataGridViewRow = Nothing


        Dim USER_KEY As String = ""
        Dim CUR_U_PWD As String = ""
        Dim SQLCON1 As SqlConnection
        Dim Command As SqlCommand
        Dim SQLCON2 As SqlConnection
        Dim MAX_SQLID As Integer = 0
        Dim verifyCommand As SqlCommand
        Dim counter As Integer = 0
        Dim SAVE_STATE As Integer
        Dim ANSWER As Integer
        Try

            'Удаляем все записи впользователей. 
            'Удаляются ТОЛЬКО записи удаленные на главном окне  
            Await Me.DEL_CMD_PACKET(USR_ID, MAXID, SID, MODUL, PT)
            'Пишем записи пользователей 
            PT = 21
            USER_TYPE = 20 'Type - Пользователь
            I = 0

            ' At most 32 users are sent, and the loop stops early when the grid has fewer rows.
            While (I < 32)
                If Me.DataGridView_Users.Rows.Count < 0 Or I >= Me.DataGridView_Users.Rows.Count Then
                    Exit While
                End If
                row = Me.DataGridView_Users.Rows(I)
                Dim OBJ As Object = row.Cells("PWD").Value
                ' A DBNull code becomes an empty string, so its length is below four and the PWD
                ' attribute is later sent as -1.
                CUR_U_PWD = If(Not IsDBNull(OBJ), OBJ.ToString(), "")

                I = I + 1
                USER_KEY = "USER_" + I.ToString()
                Dim ATTRIBUTE_NAME As String
                Dim ATTRIBUTE_VALUE As Long

                ' For proxy modules, DURESS and both key fob flags are always sent as 0.
                ' FORCE_STAY is read from the grid only when ModulGroup is 3.
                If IsProxy(Me.ModulType) Then
                    ATTRIBUTE_NAME = "DURESS"
                    ATTRIBUTE_VALUE = 0
                    MAXID = Await Me.INSERT_CMD_PACKET(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE)
                    'КЗ
                    ATTRIBUTE_NAME = "FORCE_STAY"
                    If Me.ModulGroup = 3 Then
                        OBJ = row.Cells(ATTRIBUTE_NAME).Value
                        ATTRIBUTE_VALUE = If(Not IsDBNull(OBJ), Convert.ToInt32(OBJ), 0)
                    Else
                        ATTRIBUTE_VALUE = 0
                    End If

                    MAXID = Await Me.INSERT_CMD_PACKET(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE)
                    'KEYFOB_ALARM
                    ATTRIBUTE_NAME = "KEYFOB_ALARM"
                    ATTRIBUTE_VALUE = 0
                    MAXID = Await Me.INSERT_CMD_PACKET(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE)
                    'KEYFOB_SA
                    ATTRIBUTE_NAME = "KEYFOB_SA"
                    ATTRIBUTE_VALUE = 0
                    MAXID = Await Me.INSERT_CMD_PACKET(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE)
                Else
                    'Duress
                    ATTRIBUTE_NAME = "DURESS"
                    OBJ = row.Cells(ATTRIBUTE_NAME).Value
                    ATTRIBUTE_VALUE = If(I = 1, 1, If(Not IsDBNull(OBJ), Convert.ToInt32(OBJ), 0))
                    MAXID = Await Me.INSERT_CMD_PACKET(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE)
                    'КЗ
                    ATTRIBUTE_NAME = "FORCE_STAY"
                    OBJ = row.Cells(ATTRIBUTE_NAME).Value
                    ATTRIBUTE_VALUE = If(I = 1, 1, If(Not IsDBNull(OBJ), Convert.ToInt32(OBJ), 0))
                    MAXID = Await Me.INSERT_CMD_PACKET(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE)
                    'SA
                    ATTRIBUTE_NAME = "KEYFOB_SA"
                    OBJ = row.Cells(ATTRIBUTE_NAME).Value
                    ATTRIBUTE_VALUE = If(Not IsDBNull(OBJ), Convert.ToInt32(OBJ), 0)
                    MAXID = Await Me.INSERT_CMD_PACKET(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE)
                    'ALARM
                    ATTRIBUTE_NAME = "KEYFOB_ALARM"
                    OBJ = row.Cells(ATTRIBUTE_NAME).Value
                    ATTRIBUTE_VALUE = If(Not IsDBNull(OBJ), Convert.ToInt32(OBJ), 0)
                    MAXID = Await Me.INSERT_CMD_PACKET(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE)
                End If
                ' SC runs from 1 to 8, but a request is added only for sections up to
                ' SectionCount. With SectionCount = 3, only SECTION_1..SECTION_3 are sent. counter
                ' counts the sections sent as 1, and it decides whether the code is kept.
                Dim SC As Integer = 0
                counter = 0
                requests.Clear()
                While (SC < 8)
                    SC += 1
                    If SC <= SectionCount Then
                        ATTRIBUTE_NAME = "SECTION_" + SC.ToString()
                        OBJ = row.Cells(String.Format("USER_{0}", ATTRIBUTE_NAME)).Value
                        ' Proxy modules keep section flags only when the code has 16 characters.
                        ' Non-proxy modules keep them only for 4-character codes, and the first
                        ' user then gets every section. Any other length sends all sections as 0.
                        If IsProxy(Me.ModulType) Then
                            If CUR_U_PWD.Length = 16 Then
                                ATTRIBUTE_VALUE = If(Not IsDBNull(OBJ), Convert.ToInt32(OBJ), 0)
                                If (ATTRIBUTE_VALUE = 1) Then
                                    counter += 1
                                End If
                            Else
                                ATTRIBUTE_VALUE = 0
                            End If
                        ElseIf CUR_U_PWD.Length = 4 Then
                            If I = 1 Then
                                ATTRIBUTE_VALUE = 1
                            Else
                                ATTRIBUTE_VALUE = If(Not IsDBNull(OBJ), Convert.ToInt32(OBJ), 0)
                            End If
                            If (ATTRIBUTE_VALUE = 1) Then
                                counter += 1
                            End If
                        Else
                            ATTRIBUTE_VALUE = 0
                        End If
                        requests.Add(CreateRequest(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE))
                    End If
                End While

                UpdateSplashCaption(splash, String.Format("Передаем полльзователя №:{0}", I))
                ' The section requests go as one batch; -1 means one of its inserts failed. The
                ' MAXID from this call is then overwritten by the PWD insert.
                MAXID = Await Me.GetMaxIDAsync(Me.requests)
                requests.Clear()
                If (MAXID = -1) Then Return False
                Dim enc As New ASCIIEncoding
                'Ставим пароль 
                ATTRIBUTE_NAME = "PWD"
                ' Without at least one enabled section the code is sent as -1, as it is for codes
                ' shorter than four characters. Paradox modules have no sections here.
                If counter > 0 OrElse IsParadox(Me.ModulType) Then
                    If CUR_U_PWD.Length < 4 Then
                        ATTRIBUTE_VALUE = -1
                    ElseIf CUR_U_PWD.Length = 4 Then
                        ' A 4-character code is reversed and its ASCII bytes are read as an Int32.
                        ' For "1234", the reversed string is "4321" with bytes 34 33 32 31 (hex),
                        ' which on a little-endian machine gives 0x31323334.
                        ATTRIBUTE_VALUE = BitConverter.ToInt32(enc.GetBytes(StrReverse(CUR_U_PWD)), 0)
                    Else
                        ' Any other length of at least four characters is parsed as hexadecimal.
                        ' Non-hex characters raise an exception, which the outer Catch turns into
                        ' False.
                        ATTRIBUTE_VALUE = Convert.ToInt64(CUR_U_PWD, 16)

                    End If
                Else
                    ATTRIBUTE_VALUE = -1
                End If

                ' A 16-digit hexadecimal proxy code can exceed the Int32 range, and proxy modules
                ' send the code through INSERT_CMD_PACKET_64.
                If Me.IsProxy(Me.ModulType) Then
                    MAXID = Await Me.INSERT_CMD_PACKET_64(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE)
                Else
                    MAXID = Await Me.INSERT_CMD_PACKET(SID, MODUL, PT, USER_TYPE, USER_KEY, ATTRIBUTE_NAME, ATTRIBUTE_VALUE)
                End If


                If (MAXID = -1) Then
                    Return False
                End If
            End While

            ' MAX_SQLID is read before the save packet is built. The answer poll passes it as
            ' @MAXID.
            MAX_SQLID = Await Me.fn_get_in_maxid()
            'ASK Basa
            'Разделяем одну большую транзакцию из SQL в 2е транзакции
            'Первая подготовка файла записи
            result = Await Me.SET_CMD_PACKET_USERS(USR_ID, MAXID, SID, MODUL)
            PT = 20
            ' The PT 20 delete runs before result is checked, so it also runs when the save packet
            ' step returned -1.
            Await Me.DEL_CMD_PACKET(USR_ID, MAXID, SID, MODUL, PT)
            If (result = -1) Then
                Return False
            End If
            UpdateSplashCaption(splash, "Ожидаем выполнения команды сохранения..")
            counter = 0

            ' This polls once a second for up to 31 checks. A state of 1 ends the wait, -1 fails
            ' at once, and any other value keeps waiting.
            While (counter <= 30)
                Await Task.Delay(1000)
                counter = counter + 1
                'Ожидаем появления записей в CMD_PACKET_DATA
                'все записи должны быть сохранены
                Try
                    SQLCON1 = New SqlConnection(ConString)
                    Using SQLCON1
                        Await SQLCON1.OpenAsync()
                        Command = New SqlCommand("Select [dbo].[fn_get_query_result_1] (@MAXID)", SQLCON1)
                        Using Command
                            Command.Parameters.Add("@MAXID", SqlDbType.Int).Value = result
                            Dim data = Await Command.ExecuteScalarAsync()
                            ' SAVE_STATE is assigned from the scalar by implicit conversion. A
                            ' value that cannot convert throws inside this Try and ends in False.
                            SAVE_STATE = data
                        End Using
                    End Using
                Catch ex As Exception
                    LogMessage($"Произошла ошибка: {ex.Message}")
                    Return False
                End Try
                If (SAVE_STATE = -1) Then
                    Return False
                ElseIf (SAVE_STATE = 1) Then
                    Exit While 'Exit of Counter
                End If
            End While
            ' Reaching here without state 1 means the wait ran out.
            If (SAVE_STATE <> 1) Then
                Return False
            End If

            'Получение ответа от пульта
            counter = 0
            ' This polls for up to 61 seconds. A positive answer is success, -1 fails at once, and
            ' 0 keeps waiting. MODUL is sent as VarChar, and the query uses a PT of 6.
            While (counter <= 60)
                UpdateSplashCaption(splash, String.Format("Ожидаем ответа от модуля.. {0} сек.", counter))
                Await Task.Delay(1000)
                counter = counter + 1
                'Обрабатываем ответ от пульта
                Try
                    SQLCON2 = New SqlConnection(ConString)
                    Using SQLCON2
                        Await SQLCON2.OpenAsync()
                        Dim COM_RETR As String = "SELECT [dbo].[fn_get_query_answer] (@MODUL,@MAXID,@PT)"
                        verifyCommand = New SqlCommand(COM_RETR, SQLCON2)
                        Using verifyCommand
                            verifyCommand.Parameters.Add("@MODUL", SqlDbType.VarChar).Value = MODUL
                            verifyCommand.Parameters.Add("@MAXID", SqlDbType.Int).Value = MAX_SQLID
                            verifyCommand.Parameters.Add("@PT", SqlDbType.Int).Value = 6
                            Dim data = Await verifyCommand.ExecuteScalarAsync()
                            ANSWER = data
                        End Using
                    End Using
                Catch ex As Exception
                    LogMessage($"Произошла ошибка: {ex.Message}")
                    Return False
                End Try
                If (ANSWER = -1) Then
                    Return False
                ElseIf (ANSWER > 0) Then
                    Exit While
                End If
            End While
            ' ANSWER still at or below 0 after the loop means the module never replied in time.
            If (ANSWER <= 0) Then
                Return False
            End If
        Catch ex As Exception
            ' The shared requests list is emptied so that no partial section batch is left for the
            ' next call.
            requests.Clear()
            UpdateSplashCaption(splash, "Ошибка ответа от модуля..")
            LogMessage($"Произошла ошибка: {ex.Message}")
            Return False

        End Try
        Return True
    End Function


End Class
