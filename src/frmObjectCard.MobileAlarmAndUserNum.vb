' Saves two settings of an object card to the SQL Server database. The mobile-app alarm checkbox
' looks up the card's row ID, writes a packed FLAG integer to tbl_CARD, and reverts the box if the
' save fails. A positive number typed into the NUM cell of the responsible-persons grid is saved
' through UpdateUserNum. Each control is disabled while its save task is awaited through a
' progress-bar wrapper.
Imports System.Threading
Imports Microsoft.Data.SqlClient

Partial Public Class frmObjectCard
    Inherits Form


#Region "#БАРРЕР"


    ' Barrier Add ' 
    Private Async Function StartLoadDataWithProgressBarAccelerationInteger(_task As Task(Of Integer)) As Task(Of Integer)

        ProgressBar.Value = 0
        Dim isTaskCompleted As Boolean = False
        Dim progressStep As Integer = 1
        Dim sleepmstime As Integer = 100
        ' The ticker runs on a pool thread and shares isTaskCompleted, progressStep and
        ' sleepmstime with this method, and it changes the bar only through Invoke. While the load
        ' runs it adds 1 every 100 ms, so a load longer than about 10 s fills the bar and stops
        ' the ticker early.
        Dim progressTask = Task.Run(Sub()
                                        ' Пока таск загрузки данных не завершен
                                        While ProgressBar.Value < 100
                                            Thread.Sleep(sleepmstime) ' задержка значения sleepmstime перед увеличением прогресса
                                            ' Проверяем, что контрол все еще жив
                                            If Not IsHandleCreated OrElse IsDisposed Then Exit While
                                            Try
                                                Invoke(Sub()
                                                           If isTaskCompleted = False Then
                                                               ProgressBar.Value += 1
                                                           Else
                                                               ' Плавное увеличение значения прогресса
                                                               ProgressBar.Value = Math.Min(100, ProgressBar.Value + progressStep)
                                                               ' Once the task is done, the increment grows 1, 3,
                                                               ' 5, 7, 9 and then stays at 10, while the delay
                                                               ' drops 10 ms per tick down to 10. Starting from 50,
                                                               ' the bar goes 51, 54, 59, 66, 75, 85, 95, 100.
                                                               progressStep = Math.Min(10, progressStep + 2) ' Увеличиваем шаг, чтобы ускорить заполнение ProgressBar
                                                               sleepmstime = Math.Max(10, sleepmstime - 10) ' Уменьшаем задержку, чтобы ускорить выполнение
                                                           End If
                                                       End Sub)
                                            Catch ex As InvalidOperationException
                                                ' The form closed between the check and the call; ObjectDisposedException is one too.
                                                Exit While
                                            End Try
                                        End While
                                    End Sub)

        ' If _task throws, the exception leaves here before isTaskCompleted is set, and the ticker
        ' keeps crawling one step per tick.
        Dim _result = Await _task ' ждем завершения таска получения данных

        isTaskCompleted = True ' Таск обработки/загрузки данных завершен
        Await progressTask

        ProgressBar.Value = 0

        Return _result
    End Function


    ' Table EditCard Add ' 
    ' Отправка параметра mob_alarm_btn из формы в базу на сервер
    Private Async Function EditCard_mob_alarm_btn(ID As Integer, mob_alarm_btn As Boolean) As Task(Of Boolean)
        Try
            Using sqlConnection As New SqlConnection(ConString)
                Await sqlConnection.OpenAsync()

                Using command = New SqlCommand("UPDATE [dbo].[tbl_CARD] SET [FLAG] = @FLAG WHERE ID =@ID", sqlConnection)
                    command.Parameters.Add("@ID", SqlDbType.Int).Value = ID

                    ' Установка бит флагов в FLAG
                    Dim _FLAG = BitConverter.GetBytes(0)
                    ' GetBytes(0) gives four zero bytes. Byte 0 is always set to 1, and byte 1 is
                    ' set to 1 or 0. On a little-endian machine the stored value is 257 with the
                    ' option on and 1 with it off, and it overwrites every other bit of FLAG.
                    _FLAG(0) = BitConverter.GetBytes(Convert.ToInt32(True))(0)   'BIT0
                    _FLAG(1) = BitConverter.GetBytes(Convert.ToInt32(mob_alarm_btn))(0)   'BIT1

                    command.Parameters.Add("@FLAG", SqlDbType.Int).Value = BitConverter.ToInt32(_FLAG, 0)
                    ' The affected-row count is ignored, so the method returns True even if no row
                    ' has this ID. Any exception, including a failed connection, is logged and
                    ' becomes False.
                    Await command.ExecuteNonQueryAsync()
                End Using
            End Using

        Catch ex As Exception
            LogMessage($"UPDATE [dbo].[tbl_CARD] : { ex.Message}")
            Return False
        End Try

        Return True
    End Function

    Private Async Function Set_Mobile_App_Btn(mob_alarm_btn As Boolean) As Task(Of Boolean)

        Dim _dataCard_ID = Await GetCardID(ModulID) ' Получаем ID модуля в таблице tbl_CARD

        ' A non-positive ID means no card was found, and nothing is written.
        If _dataCard_ID <= 0 Then Return False

        Return Await EditCard_mob_alarm_btn(_dataCard_ID, mob_alarm_btn)

    End Function


    ' ОТПРАВКА НОВОГО ЗНАЧЕНИЯ В БД ' 
    Private Async Sub CheckBox_Mob_App_Alarm_Btn_Click(sender As Object, e As EventArgs) Handles CheckBox_Mob_App_Alarm_Btn.Click


        ' When Click fires, Checked already holds the toggled value, which is the value saved.
        ' Disabling the box blocks further clicks until the save finishes.
        CheckBox_Mob_App_Alarm_Btn.Enabled = False

        Dim _result As Boolean = Await StartLoadDataWithProgressBarAccelerationBoolean(Set_Mobile_App_Btn(CheckBox_Mob_App_Alarm_Btn.Checked))

        If _result Then
            MessageBox.Show($"Изменения сохранены!", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show($"Ошибка сохранения изменений!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' On failure the box returns to its previous state, which the database still holds.
            CheckBox_Mob_App_Alarm_Btn.Checked = Not CheckBox_Mob_App_Alarm_Btn.Checked
        End If

        CheckBox_Mob_App_Alarm_Btn.Enabled = True

    End Sub

    Private Async Sub DataGridView_Resp_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView_Resp.CellEndEdit

        Dim datagrid_responsible As DataGridView = DirectCast(sender, DataGridView)


        If (datagrid_responsible.Columns(e.ColumnIndex).Name = "NUM") Then

            Dim cell As DataGridViewCell = datagrid_responsible.Rows(e.RowIndex).Cells(e.ColumnIndex)

            ' A cleared cell becomes 0 and is not sent to the server.
            If cell.Value Is Nothing OrElse String.IsNullOrWhiteSpace(cell.Value.ToString()) Then
                datagrid_responsible.Rows(e.RowIndex).Cells("NUM").Value = 0
                Return
            End If

            Dim Value As Integer
            ' Non-numeric text stays in the cell after the warning and is not saved.
            If Not Integer.TryParse(cell.Value.ToString(), Value) Then
                MessageBox.Show("Введите корректное число!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Dim resp_ID = datagrid_responsible.Rows(e.RowIndex).Cells("ID").Value
            ' Zero and negative numbers stop here without any database call.
            If Value <= 0 Then

                Exit Sub
            End If

            DataGridView_Resp.Enabled = False

            Dim isOK As Boolean = Await StartLoadDataWithProgressBarAccelerationBoolean(UpdateUserNum(CInt(resp_ID), Value))

            ' On failure the cell still shows the edited number, though the server did not store
            ' it.
            If isOK = False Then
                MessageBox.Show($"Ошибка сохранения изменений!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End If

            DataGridView_Resp.Enabled = True

        End If

    End Sub

#End Region


End Class
