Imports Microsoft.Data.SqlClient

''' <summary>
''' Проверяет не идёт ли на указанном модуле сейчас ротация SIM.
''' Во время ротации прибор на время переключения пропадает на GSM —
''' и ответы на посылаемые команды теряются.
''' Чтобы пользователь не пережидал вслепую, перед отправкой команды
''' вызывается <see cref="BlockIfBusy"/>: если ротация идёт —
''' показывается сообщение и команда не отправляется.
''' </summary>
Public Module SimRotationGuard

    ''' <summary>
    ''' Через сколько секунд без heartbeat запись считается протухшей
    ''' (служба упала/перезапускалась, а строку не стёрла). Должно быть
    ''' заметно больше интервала heartbeat-стука (20 с).
    ''' </summary>
    Private Const StaleSeconds As Integer = 60

    ''' <summary>
    ''' Возвращает True, если идёт ротация SIM.
    ''' </summary>
    ''' <param name="modulId">Id прибора в tbl_LIST_MODUL.</param>
    ''' <param name="since">Момент старта ротации (для сообщения).</param>
    Public Function IsBusy(modulId As Integer, ByRef [since] As DateTime) As Boolean
        ' Reset first, so since is MinValue whenever False is returned.
        [since] = DateTime.MinValue
        Try
            Using conn As New SqlConnection(New ZenlaRia.ConnectionString().ConnectopnString)
                conn.Open()

                ' Rows whose heartbeat is more than StaleSeconds old on the server clock count as
                ' free. For example, a last beat 61 s ago is ignored.
                Dim sql As String =
                "SELECT [DT_START] " &
                " FROM dbo.tbl_SIM_ROTATE_BUSY" &
                " WHERE [MODUL] = @MODUL" &
                "   AND DATEDIFF(second, [DT_BEAT], GETDATE()) <= @STALE"

                Using cmd As New SqlCommand(sql, conn)
                    cmd.Parameters.Add("@MODUL", System.Data.SqlDbType.Int).Value = modulId
                    cmd.Parameters.Add("@STALE", System.Data.SqlDbType.Int).Value = StaleSeconds

                    ' No row gives Nothing and a NULL start gives DBNull. Both mean free.
                    Dim result = cmd.ExecuteScalar()
                    If result Is Nothing OrElse IsDBNull(result) Then Return False

                    [since] = CDate(result)
                    Return True
                End Using
            End Using
        Catch ex As Exception
            ' Database errors are logged and reported as not busy, so a failed check never blocks
            ' a command.
            LogMessage($"Проверка занятости модуля: {ex.Message}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Если идёт ротация — показывает сообщение и возвращает True
    ''' (метод вызывающий сабж должен выйти, команду на модуль НЕ высылать).
    ''' Если свободен — возвращает False.
    ''' </summary>
    Public Function BlockIfBusy(owner As IWin32Window, modulId As Integer, modulNum As String) As Boolean
        Dim since As DateTime
        If Not IsBusy(modulId, [since]) Then Return False

        ' Under a minute reads as words, otherwise whole minutes rounded down. For example, 150 s
        ' shows "2 мин".
        Dim elapsed = DateTime.Now - [since]
        Dim elapsedText As String =
            If(elapsed.TotalMinutes < 1, "меньше минуты", $"{CInt(Math.Floor(elapsed.TotalMinutes))} мин")

        MessageBox.Show(owner,
                        $"Модуль № {modulNum} сейчас занят службой ротации SIM." & Environment.NewLine &
                        $"Операция идёт {elapsedText}." & Environment.NewLine & Environment.NewLine &
                        "Прибор в это время переключается, и команды до него не дойдут." & Environment.NewLine &
                        "Попробуйте через несколько минут.",
                        "Модуль занят", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' True means the caller must return without sending the command.
        Return True
    End Function

End Module
