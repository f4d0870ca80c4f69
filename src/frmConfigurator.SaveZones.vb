' Saves the alarm settings and the per-zone grid of this form to a module as command rows in a SQL
' Server database, then waits for the module to confirm. fn_SetConfigZone first deletes
' packet-part-7 commands and inserts an ATZON command straight away, whose returned id becomes
' cmd_code. It then queues the general and per-zone parameters in the form's requests list, which
' GetMaxIDAsync writes as one batch. After that it calls SET_CMD_PACKET_07 and deletes packet part
' 7 again. It then polls two database functions once a second: first for the command result, then
' for the module's answer. Any failed insert, error result, exhausted wait or exception returns
' False.
Imports Microsoft.Data.SqlClient

Partial Public Class frmConfigurator
    Inherits Form

    Public Async Function fn_SetConfigZone(SID As String, MODUL As Integer) As Task(Of Boolean)
        Dim cmd_code, maxid, packet_part, packet_type As Integer
        Dim param, value As String
        cmd_code = 0
        ' The first delete gets cmd_code 0 and Integer.MaxValue as its id pair; after that, maxid
        ' holds the ids returned by the inserts.
        maxid = Integer.MaxValue

        ' Packet part 7 is used only for the two deletes; every parameter row is written with part
        ' 11 and type 7.
        packet_part = 7

        Try
            UpdateSplashCaption(splash, $"Подключение к модулю.")
            Await DEL_CMD_PACKET(cmd_code, maxid, SID, MODUL, packet_part)
            packet_part = 11
            packet_type = 7
            'Команды
            param = "ATZON"
            value = ""
            ' ATZON is inserted at once rather than queued, so its returned id is known before the
            ' batch and can be kept as cmd_code for SET_CMD_PACKET_07 and the final delete.
            maxid = Await INSERT_CMD_PACKET(SID, MODUL, packet_part, packet_type, param, value, IsCheckedToInt(Ch_ATZ))
            cmd_code = maxid

            Await Task.Delay(2)
            ' Each caption names the parameter just handled, because it is shown before param is
            ' overwritten; here it still reads ATZON.
            UpdateSplashCaption(splash, $"Передаем параметры - {param}")
            param = "PARALLEL"
            value = ""

            ' PARALLEL carries its own checkbox only when ATZ is both enabled and checked;
            ' otherwise it is sent as 0 whatever its box shows.
            If Ch_ATZ.Enabled And Ch_ATZ.Checked Then
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, IsCheckedToInt(Ch_PARALLEL)))
            Else
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, 0))
            End If

            Await Task.Delay(2)
            UpdateSplashCaption(splash, $"Передаем параметры - {param}")
            param = "DEVICE_CONFIG"
            value = "DISABLE_LOST_STAY"
            requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, IsCheckedToInt(Ch_DISABLE_LOST_STAY)))

            Await Task.Delay(2)
            UpdateSplashCaption(splash, $"Передаем параметры - {param}")
            param = "DEVICE_CONFIG"
            value = "INDELAY"
            requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, IsCheckedToInt(Ch_INDELAY)))

            Await Task.Delay(2)
            UpdateSplashCaption(splash, $"Передаем параметры - {param}")
            param = "ENABLE_SIREN_ALARM_BUTTON"
            value = ""
            requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, IsCheckedToInt(Ch_ENABLE_SIREN_ALARM_BUTTON)))

            Await Task.Delay(2)
            UpdateSplashCaption(splash, $"Передаем параметры - {param}")
            param = "SHORT_SIREN"
            value = "SIREN_ON_EXIT"
            Dim inputValue As Integer = 0
            requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, inputValue))

            Await Task.Delay(2)
            UpdateSplashCaption(splash, $"Передаем параметры - {param}")
            param = "SHORT_SIREN"
            value = "SIREN_ON_ENTRY"
            requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, IsCheckedToInt(Ch_SIREN_ON_ENTRY)))

            Await Task.Delay(2)
            UpdateSplashCaption(splash, $"Передаем параметры - {param}")
            param = "SIREN_ALARM_TIME"
            value = ""
            Dim number As Integer
            Dim inputString As String = txb_SIREN_ALARM_TIME.Text
            ' Empty or non-numeric text is sent as 0, for example "abc" gives 0 and "30" gives 30;
            ' the same rule holds for the two timer fields below.
            inputValue = If(Integer.TryParse(inputString, number), number, 0)
            requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, inputValue))

            Await Task.Delay(2)
            UpdateSplashCaption(splash, $"Передаем параметры - {param}")
            param = "SIREN_ALARM_TIME_OFF"
            value = ""
            inputValue = If(Integer.TryParse(txb_SIREN_ALARM_TIME_OFF.Text, number), number, 0)
            requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, inputValue))

            Await Task.Delay(2)
            UpdateSplashCaption(splash, $"Передаем параметры - {param}")
            param = "SIREN_ALARM_TIME_ON"
            value = ""
            inputValue = If(Integer.TryParse(txb_SIREN_ALARM_TIME_ON.Text, number), number, 0)
            requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, inputValue))

            Await Task.Delay(2)
            UpdateSplashCaption(splash, $"Передаем параметры - {param}")
            Dim ZONENUM As Integer = 0
            ' One grid row is read per zone up to MaxZoneCount. The index is read before it is
            ' incremented, so row 0 is saved as ZONE_1. A grid with fewer rows throws here, which
            ' the outer Catch turns into False.
            Do While ZONENUM < MaxZoneCount
                If DataGridView_Zone.Rows.Count < 0 Then Exit Do
                UpdateSplashCaption(splash, $"Сохраняем параметры зоны №{ZONENUM}")
                Dim row As DataGridViewRow = DataGridView_Zone.Rows(ZONENUM)
                ZONENUM = ZONENUM + 1
                Dim cellValue As Object
                Dim SAVE_BOOL_VALUE As Integer
                Dim ZONE_TYPE As Integer
                Dim SAVE_CMP_VALUE As Integer
                param = "ZONE_" & ZONENUM.ToString()

                value = "BYPASS"
                cellValue = row.Cells(value).Value
                ' A DBNull cell is sent as 0; a checked Boolean cell converts to 1.
                SAVE_BOOL_VALUE = If(Not IsDBNull(cellValue), Convert.ToInt32(cellValue), 0)
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_BOOL_VALUE))

                value = "CONPARAM"
                cellValue = row.Cells(value).Value
                ' CONPARAM is never sent below 1: null, 0 or -3 all become 1, while 4 stays 4.
                SAVE_BOOL_VALUE = If(Not IsDBNull(cellValue), If(Convert.ToInt32(cellValue) <= 0, 1, Convert.ToInt32(cellValue)), 1)
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_BOOL_VALUE))

                value = "ENTRANCE"
                cellValue = row.Cells(value).Value
                SAVE_BOOL_VALUE = If(Not IsDBNull(cellValue), Convert.ToInt32(cellValue), 0)
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_BOOL_VALUE))

                value = "ENTRYTIMEOUT"
                cellValue = row.Cells(value).Value
                SAVE_BOOL_VALUE = If(Not IsDBNull(cellValue), Convert.ToInt32(cellValue), 0)
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_BOOL_VALUE))

                value = "EXITTIMEOUT"
                cellValue = row.Cells(value).Value
                SAVE_BOOL_VALUE = If(Not IsDBNull(cellValue), Convert.ToInt32(cellValue), 0)
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_BOOL_VALUE))

                value = "RTR"
                cellValue = row.Cells(value).Value
                ' Only -1 is mapped to 0 here and in SENSORID and the section cells; any other
                ' value, for example -2, passes through unchanged.
                SAVE_BOOL_VALUE = If(Not IsDBNull(cellValue), If(Convert.ToInt32(cellValue) = -1, 0, Convert.ToInt32(cellValue)), 0)
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_BOOL_VALUE))

                value = "RESTORETIMEOUT"
                cellValue = row.Cells(value).Value
                SAVE_BOOL_VALUE = If(Not IsDBNull(cellValue), Convert.ToInt32(cellValue), 0)
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_BOOL_VALUE))

                value = "SENSORID"
                cellValue = row.Cells(value).Value
                SAVE_BOOL_VALUE = If(Not IsDBNull(cellValue), If(Convert.ToInt32(cellValue) = -1, 0, Convert.ToInt32(cellValue)), 0)
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_BOOL_VALUE))

                value = "ZONETYPE"
                cellValue = row.Cells(value).Value
                ' For Paradox modules the stored type is raised by one, so a cell of 0 becomes 1.
                ' That keeps its sections from being forced to zero, and the reduction before
                ' ZONE_TYPE is sent restores the value: cell 0 gives 1 here and 0 on the wire.
                If IsParadox(ModulType) Then
                    ZONE_TYPE = If(Not IsDBNull(cellValue), Convert.ToInt32(cellValue), 0) + 1
                Else
                    ZONE_TYPE = If(Not IsDBNull(cellValue), Convert.ToInt32(cellValue), 0)
                End If
                Dim I As Integer
                Dim CMP_VAL As Integer = 0
                UpdateSplashCaption(splash, $"Сохраняем параметры зоны №{ZONENUM}..")
                ' At most eight sections are sent, and fewer when SectionCount is smaller; with
                ' SectionCount 4, only SECTION_1 to SECTION_4 are sent.
                For I = 1 To 8
                    If I > SectionCount Then Exit For
                    Await Task.Delay(2)
                    value = "SECTION_" & I.ToString()
                    ' A zone type of 0 sends every section as 0 without reading the cells, so
                    ' CMP_VAL stays 0.
                    If ZONE_TYPE = 0 Then
                        SAVE_BOOL_VALUE = 0
                        requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_BOOL_VALUE))
                    Else
                        cellValue = row.Cells(value).Value
                        SAVE_BOOL_VALUE = If(Not IsDBNull(cellValue), If(Convert.ToInt32(cellValue) = -1, 0, Convert.ToInt32(cellValue)), 0)
                        CMP_VAL = CMP_VAL + SAVE_BOOL_VALUE
                        requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_BOOL_VALUE))
                    End If
                Next
                value = "ZONE_TYPE"
                ' Paradox modules send the zone type whatever their sections hold. Other modules
                ' send it only when at least one section value adds up above 0; otherwise they
                ' send 0.
                If IsParadox(ModulType) Then
                    SAVE_CMP_VALUE = ZONE_TYPE
                ElseIf CMP_VAL > 0 Then
                    SAVE_CMP_VALUE = ZONE_TYPE
                Else
                    SAVE_CMP_VALUE = 0
                End If
                ' Positive values are lowered by one and 0 stays 0. For a non-Paradox row of type
                ' 3 with SECTION_1 = 1, the value sent is 2; with all sections 0, the value sent
                ' is 0.
                If SAVE_CMP_VALUE > 0 Then SAVE_CMP_VALUE = SAVE_CMP_VALUE - 1
                requests.Add(CreateRequest(SID, MODUL, packet_part, packet_type, param, value, SAVE_CMP_VALUE))
            Loop

            UpdateSplashCaption(splash, $"Обработка данных...")
            ' GetMaxIDAsync writes the whole queued batch and returns the id that is later passed
            ' to SET_CMD_PACKET_07 and the delete.
            maxid = Await GetMaxIDAsync(requests)

            ' requests is a form field and holds the whole batch. It is cleared here, and in the
            ' Catch below, so the next save starts empty.
            requests.Clear()
            ' -1 means at least one insert of the batch failed.
            If maxid = -1 Then Return False

            ' IN_MAXID is read after the batch is written and before the commands are passed on,
            ' and it becomes @MAXID in the answer polling below.
            Dim IN_MAXID As Integer = Await fn_get_in_maxid()

            ' The id returned here, not the batch id, is what the first wait polls for.
            Dim MAXID_05 As Integer = Await SET_CMD_PACKET_07(cmd_code, maxid, SID, MODUL)

            packet_part = 7
            Await DEL_CMD_PACKET(cmd_code, maxid, SID, MODUL, packet_part)

            UpdateSplashCaption(splash, $"Ожидаем выполнения команды сохранения..")
            Dim cpt As Integer = 0
            Dim RES As Integer
            ' cpt runs from 0 to 30, so there are at most 31 one-second polls. A result of 1 moves
            ' on, -1 fails at once, and any other value keeps waiting.
            Do While cpt <= 30
                Await Task.Delay(1000)
                cpt = cpt + 1
                Try
                    ' A new connection is opened on each poll, and any exception during a poll is
                    ' logged and ends the save with False rather than retrying.
                    Using connection As New SqlConnection(ConString)
                        Await connection.OpenAsync()
                        Using command As New SqlCommand("Select [dbo].[fn_get_query_result_1] (@MAXID)", connection)
                            command.Parameters.Add("@MAXID", SqlDbType.Int).Value = MAXID_05
                            RES = CInt(Await command.ExecuteScalarAsync())
                        End Using
                    End Using
                Catch ex As Exception
                    LogMessage($"Произошла ошибка: {ex.Message}")
                    Return False
                End Try
                If RES = -1 Then Return False
                If RES = 1 Then Exit Do
            Loop

            If RES <> 1 Then
                Return False
            Else
                ' cpt is reset so that the answer wait gets its own budget.
                cpt = 0
            End If

            ' At most 61 polls. A positive answer jumps to FINISH_WAIT and the method returns
            ' True; -1 fails at once.
            Do While cpt <= 60
                UpdateSplashCaption(splash, $"Ожидаем ответа от модуля.. {cpt} сек.")
                Await Task.Delay(1000)
                cpt = cpt + 1
                Dim RES_ANSWER As Integer
                Try
                    Using connection As New SqlConnection(ConString)
                        Await connection.OpenAsync()
                        Using command As New SqlCommand("SELECT [dbo].[fn_get_query_answer] (@MODUL,@MAXID,@PT)", connection)
                            command.Parameters.Add("@MODUL", SqlDbType.VarChar).Value = MODUL
                            command.Parameters.Add("@MAXID", SqlDbType.Int).Value = IN_MAXID
                            ' The answer is looked up with packet type 6, not the type 7 used for
                            ' the queued rows.
                            command.Parameters.Add("@PT", SqlDbType.Int).Value = 6
                            RES_ANSWER = CInt(Await command.ExecuteScalarAsync())
                        End Using
                    End Using
                Catch ex As Exception
                    LogMessage($"Произошла ошибка: {ex.Message}")
                    Return False
                End Try

                If RES_ANSWER = -1 Then Return False
                If RES_ANSWER > 0 Then GoTo FINISH_WAIT
            Loop
            ' If the loop runs out without a reply, cpt ends above 60 and the save is reported as
            ' failed. A reply jumps past this check.
            If cpt >= 60 Then Return False
FINISH_WAIT:

        Catch ex As Exception
            ' Any exception, including one thrown while the batch is half built, clears the shared
            ' list so that the next save starts empty.
            requests.Clear()
            UpdateSplashCaption(splash, $"Ошибка ответа от модуля..")
            LogMessage($"Произошла ошибка: {ex.Message}")
            Return False
        End Try

        Return True
    End Function
End Class
