' Sends a remote command for a module section through one stored procedure, then polls a second
' procedure once per second until an answer arrives, showing elapsed seconds on the splash
' caption. Action reports every outcome, including exceptions, in the returned ActionRes instead
' of throwing. UpdateUserInterfase looks up the card for a module and switches its user interface
' on or off through another procedure, returning False when no card is found or the call fails.
Imports Microsoft.Data.SqlClient
Imports MaterialSkin
Imports OpenCvSharp

Partial Public Class frmConfigurator
    Inherits Form

    ''' <summary>
    ''' Res starts with ERR_CODE -1 and a timeout text; -1 also means "no answer yet", so if no poll
    ''' returns a row this initial result is what comes back.
    ''' </summary>
    Private Async Function Action(ModulNum As Integer, PCN As Integer, SectionNum As Integer, _Action As Integer, ZoneBypass As Boolean) As Task(Of ActionRes)
        ' Получение номера задачи
        Dim Res As New ActionRes With {.ERR_CODE = -1,
                                      .EVT = "0",
                                      .DEF = "Превышен интервал ожидания"
                                      }
        Dim TaskId As Integer = 0
        Dim TaskRes As Integer = 0
        Try
            Using conn As New SqlConnection(ConString)
                Await conn.OpenAsync()
                Using CMD As New SqlCommand("[dbo].[sp_REMOTE_GSM_M] @MODUL_NUM,@PCN,@SNUM,@OP,@AZONES", conn)
                    With CMD.Parameters
                        .Add("@MODUL_NUM", SqlDbType.Int).Value = ModulNum
                        .Add("@PCN", SqlDbType.Int).Value = PCN
                        .Add("@SNUM", SqlDbType.Int).Value = SectionNum
                        .Add("@OP", SqlDbType.Int).Value = _Action
                        ' The Boolean goes to the procedure as 1 or 0.
                        .Add("@AZONES", SqlDbType.Int).Value = Convert.ToInt32(ZoneBypass)
                    End With
                    Dim DR As SqlDataReader = Await CMD.ExecuteReaderAsync()
                    ' If several rows come back, the last row's values are kept.
                    Do While Await DR.ReadAsync()
                        TaskId = CInt(DR("TASKID"))
                        TaskRes = CInt(DR("RES"))
                    Loop
                End Using
            End Using
            ' Polling needs both a positive task id and a zero result; for example, TaskId 0 with
            ' TaskRes 0 falls to the Select below and reports the generic error.
            If TaskId > 0 And TaskRes = 0 Then
                Dim WaitCounter As Integer = 0
                ' At most 60 polls with a one-second pause between them, so roughly a minute plus
                ' query time.
                Do While WaitCounter < 60
                    WaitCounter += 1
                    UpdateSplashCaption(splash, $"Выполнение команды: {WaitCounter}сек.")
                    Using conn As New SqlConnection(ConString)
                        Await conn.OpenAsync()
                        Using CMD As New SqlCommand("[dbo].[sp_GET_REMOTE_RESULT] @TASKID", conn)
                            With CMD.Parameters
                                .Add("@TASKID", SqlDbType.Int).Value = TaskId
                            End With
                            Dim DR As SqlDataReader = Await CMD.ExecuteReaderAsync()
                            Do While Await DR.ReadAsync()
                                With Res
                                    .EVT = DR("EVENT")
                                    .DEF = DR("DEF")
                                    .ERR_CODE = DR("ERR_CODE")
                                    .DONE = DR("DONE")
                                    ' For event R773 the error code is appended, so ERR_CODE 4
                                    ' gives a description ending in "  #4".
                                    If .EVT = "R773" Then
                                        .DEF += "  #" + .ERR_CODE.ToString
                                    End If
                                End With
                            Loop
                        End Using
                    End Using
                    ' Any code other than -1, including 0, counts as an answer and stops polling.
                    If Res.ERR_CODE <> -1 Then Exit Do
                    'ожидаем ответа
                    Await Task.Delay(1000)
                Loop
            Else
                ' Codes not listed here, including 0, get the generic error text.
                Select Case TaskRes
                    Case 1
                        Res.DEF = "Модуля нет"
                    Case 2
                        Res.DEF = "Модуль не в коннекте"
                    Case 5
                        Res.DEF = "Нет раздела"
                    Case 7
                        Res.DEF = "Команда уже выполняется"
                    Case 8
                        Res.DEF = "Модуль не поддерживает удаленные операции"
                    Case 9
                        Res.DEF = "Ошибка отправки команды"
                    Case Else
                        Res.DEF = "Ошибка!"
                End Select
            End If
        Catch ex As Exception
            ' Only the description changes; ERR_CODE keeps whatever the last poll set, or -1.
            Res.DEF = ex.Message
        End Try
        Return Res
    End Function


    Private Async Function UpdateUserInterfase(ModulId As Integer, Enable As Boolean) As Task(Of Boolean)
        Dim CardID = Await GetCardIdByModulID(ModulId)
        ' A card id of 0 or less means no card, so nothing is sent.
        If CardID > 0 Then
            Try
                Using conn As New SqlConnection(ConString)
                    Await conn.OpenAsync()
                    Using CMD As New SqlCommand("EXECUTE [dbo].[sp_SET_USER_INTERFACE] @CARD ,@ENA", conn)
                        With CMD.Parameters
                            .Add("@CARD", SqlDbType.Int).Value = CardID
                            .Add("@ENA", SqlDbType.Int).Value = Convert.ToInt32(Enable)
                        End With
                        ' The procedure runs only for its effect; no rows are read.
                        Dim DR As SqlDataReader = Await CMD.ExecuteReaderAsync()
                    End Using
                End Using
            Catch ex As Exception
                ' The failure is logged and reported to the caller as False.
                LogMessage($": {ex.Message}")
                Return False
            End Try
            Return True
        Else
            Return False
        End If
    End Function
End Class
