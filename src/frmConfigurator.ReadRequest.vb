' Talks to SQL Server for the configurator form: it looks up a module's type, submits a packet
' query for a module and session, and waits for the database to record an answer. Each call opens
' and disposes its own connection from ConString, so the methods share no connection state.
' Progress goes to the splash caption and failures to LogMessage. SendData runs the stored
' procedure and then polls a scalar result once a second, while LoadData polls a table function
' once a second until rows with positive IDs arrive. Both polls give up after about thirty seconds
' and report False rather than throwing.
Imports System.CodeDom.Compiler
Imports Microsoft.Data.SqlClient


Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns PTYPE from the first row that fn_get_modul_type yields for ADT; with no row, or on
    ''' any error (which is logged), the result stays 0.
    ''' </summary>
    Private Async Function CheckModulType(ADT As Integer) As Task(Of Integer)
        Dim i As Integer = 0
        Try
            Using sqlcon As New SqlConnection(ConString)
                Await sqlcon.OpenAsync
                Using sqlcmd As New SqlCommand("SELECT [PTYPE] FROM [dbo].[fn_get_modul_type] (@ADT)", sqlcon)
                    sqlcmd.Parameters.Add("@ADT", SqlDbType.Int).Value = ADT
                    Dim sdrrd As SqlDataReader = Await sqlcmd.ExecuteReaderAsync
                    If Await sdrrd.ReadAsync Then
                        i = sdrrd("PTYPE")
                    End If
                End Using
            End Using
        Catch ex As Exception
            LogMessage("SELECT [PTYPE] FROM [dbo].[fn_get_modul_type] (@ADT)" & ex.Message)
        End Try

        Return i
    End Function

    'Запрос1
    Private Async Function LoadData(MODULID As Integer, MAXID As Integer) As Task(Of Boolean)
        ' Ending is True at the start of every pass, because a pass that clears it returns at
        ' once. A positive ID turns it False, and a 0 row turns it back to True and stops the
        ' pass.
        Dim Ending As Boolean = True
        Try
            Using sqlcon As New SqlConnection(ConString)
                Await sqlcon.OpenAsync
                Using sqlcmd As New SqlCommand("SELECT * FROM [dbo].[fn_get_full_answer] (@MODUL,@MAXID) ", sqlcon)
                    sqlcmd.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                    sqlcmd.Parameters.Add("@MAXID", SqlDbType.Int).Value = MAXID
                    'Как только Ответ не присвоен пробуем получить его 1 раз в секунду не больше 30-ти раз
                    Dim i As Integer = 0
                    ' i runs from 0 to 30, so there are up to 31 reads about a second apart; on
                    ' the last pass without a positive result the check below returns False.
                    While i <= 30
                        UpdateSplashCaption(splash, $"Ждем ответ - {i}")
                        Using sdrrd As SqlDataReader = Await sqlcmd.ExecuteReaderAsync
                            While Await sdrrd.ReadAsync
                                ' Rows are scanned in order: -1 fails the whole call, 0 stops this
                                ' pass, and positive IDs mark an answer as present. Example: IDs
                                ' 4, 9 give True; IDs 4, 0 wait and retry.
                                Select Case Convert.ToInt32(sdrrd("ID"))
                                    Case -1
                                        'Конец данных без присвоенного Ответа
                                        Return False
                                    Case 0
                                        'получены данные без присвоенного Ответа
                                        Ending = True
                                        Exit While
                                    Case > 0
                                        'выполняем, пока не получим запись без ответов
                                        Ending = False
                                End Select
                            End While
                            'таймаут выборки и проверка конца
                            If Not Ending Then
                                Return True
                            Else
                                If i >= 30 Then
                                    Return False
                                End If
                            End If
                        End Using
                        ' The delay comes after the reader is disposed, so the same command can
                        ' run again on the still-open connection.
                        Await Task.Delay(1000)
                        i += 1
                    End While

                End Using
            End Using
        Catch ex As Exception
            LogMessage($"Ошибка: [dbo].[fn_get_full_answer] {ex.Message}")
            ' Errors are logged and reported as no answer rather than rethrown.
            Return False
        End Try
        Return False
    End Function

    'Запрос 2
    Private Async Function SendData(MODULID As Integer, SID As String) As Task(Of (Boolean, Integer, Integer))
        Dim Result As Boolean = False
        Dim MAXID As Integer = 0 'Сюда присваиваем MAXID добавленной строки в БД
        Dim QMAXID As Integer = 0
        Dim ANSWER As Integer = 0 '0 - процесс, ответ не присвоен. -1 - типа ошибка при отправке , не присвоен.
        'Запускаем   EXECUTE [dbo].[sp_QUERY_ALL_PACKETS] @MODUL, @SID
        Try
            Using sqlcn As New SqlConnection(ConString)
                Await sqlcn.OpenAsync
                Using sqlcmd As New SqlCommand("EXECUTE [dbo].[sp_QUERY_ALL_PACKETS] @MODUL, @SID", sqlcn)
                    sqlcmd.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                    sqlcmd.Parameters.Add("@SID", SqlDbType.VarChar).Value = SID
                    Dim sdrrd As SqlDataReader = Await sqlcmd.ExecuteReaderAsync
                    Try
                        ' Each row overwrites both values, so the last row decides; column MAXID
                        ' goes into QMAXID and column QMAXID into MAXID.
                        While sdrrd.Read
                            QMAXID = sdrrd("MAXID")
                            MAXID = sdrrd("QMAXID")
                            If QMAXID < 0 Or MAXID < 0 Then
                                'Это -1 ошибка запроса, это 0 DISPOSABLE запрещен
                                Return (False, 0, 0)
                            End If
                        End While
                    Catch ex As Exception
                        ' A failure while reading returns without logging.
                        Return (False, 0, 0)
                    End Try
                End Using
            End Using

            'Что бы не повиснуть идем в цикл - каждую секунду, не больше 30 раз, проверяем присвоен ли Ответ
            Dim i As Integer = 0
            ' Each attempt waits a second before asking, so the first check comes one second after
            ' the procedure ran, with at most 30 checks.
            While i < 30
                UpdateSplashCaption(splash, $"Отправляем данные  - {i + 1} попытка. ")
                i += 1
                Await Task.Delay(1000)
                Using sqlcon As New SqlConnection(ConString)
                    Await sqlcon.OpenAsync
                    Using sqlcmd As New SqlCommand("Select [dbo].[fn_get_query_result] (@SID ,@MAXID)", sqlcon)
                        sqlcmd.Parameters.Add("@SID", SqlDbType.VarChar).Value = SID
                        sqlcmd.Parameters.Add("@MAXID", SqlDbType.Int).Value = MAXID
                        ' Each check uses a fresh connection; an answer of 0 means still pending
                        ' and lets the loop continue.
                        ANSWER = Await sqlcmd.ExecuteScalarAsync()
                    End Using
                End Using
                ' Only -1 and positive answers end the loop; 0 or other values fall through, and
                ' after 30 of them Result keeps its initial False.
                Select Case ANSWER
                    Case -1
                        ' -1 Не верный запрос
                        Result = False
                        Exit While
                    Case > 0
                        ' 1 - Запись внесена изменения БД. 
                        Result = True 'Запись внесена в БД.
                        Exit While
                End Select
            End While
            If i > 30 Then
                'таймаут, ошибка записать не можем - выходим. И ошибка не присвоен Ответ.
                Result = False
            End If
        Catch ex As Exception
            ' After logging, the returned tuple still carries the IDs read so far, with Result as
            ' last set.
            LogMessage($"EXECUTE [dbo].[sp_QUERY_ALL_PACKETS] Ошибка в SendData: {ex.Message}")
        End Try
        ' The caller gets the success flag plus both IDs; on timeout the IDs are still returned,
        ' paired with False.
        Return (Result, MAXID, QMAXID)
    End Function
End Class
