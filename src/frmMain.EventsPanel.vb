' The code shows a panel of events for one module, read from a SQL Server table-valued function
' into the shared _Evant_Table bound to DataGridView_Events. Panel_Evants_Show resets the counters
' and the table, sets visibility and the timer, and runs the first load. After that,
' Timer_Update_Event_Tick reloads on a cycle. Each query passes _Max_Row_Id, the highest ID read
' so far, so the rows returned are added to the rows already held. A separate routine fills
' ProgressBar_load_moduls while LoadDataAsync runs.
Imports Microsoft.Data.SqlClient
Imports System.Net.NetworkInformation
Imports MaterialSkin
Imports MaterialSkin.Controls
Imports Newtonsoft.Json.Linq
Imports OpenCvSharp
Imports ZenlaRia.LoggerModule
Imports ZenlaRia.MySQL
Imports ZenlaRia.Settings

Partial Public Class frmMain
    Inherits Form

    ' Метод для загрузки данных с индикацией прогресс-бара с ускорением
    Private Async Function StartLoadDataWithProgressBarAcceleration(filter As Integer) As Task(Of DataTable)
        ' Returns Nothing when no PCN id is set, so callers must handle a Nothing table.
        If GLOBAL_PCNID <= 0 Then Return Nothing
        ProgressBar_load_moduls.Value = 0
        Dim isTaskComplete As Boolean = False
        Dim progressValue As Integer = 1
        Dim maxProgressValue As Integer = 100
        ' With a step of 2 from 1 and a 10 ms delay, the bar shows 1, 3, …, 99 and stops after 50
        ' steps unless the load finishes first.
        Dim progressIncrement As Integer = 2 ' Увеличиваем скорость заполнения
        ' Запускаем заполнение прогресс-бара
        Dim progressTask As Task = Task.Run(Async Function()
                                                While Not isTaskComplete AndAlso progressValue < maxProgressValue
                                                    Me.Invoke(Sub() ProgressBar_load_moduls.Value = progressValue)
                                                    progressValue += progressIncrement
                                                    Await Task.Delay(10) ' Небольшая задержка для обновления UI
                                                End While
                                            End Function)
        ' Загружаем данные
        Dim dataTable As DataTable = Await LoadDataAsync(filter, 0)
        ' Устанавливаем флаг завершения
        isTaskComplete = True
        ' Awaiting the loop first means no queued Invoke can write a value after the bar is reset
        ' to 0.
        Await progressTask
        ' Завершаем прогресс-бар
        ProgressBar_load_moduls.Value = 0
        Return dataTable
    End Function

    Protected Async Sub Panel_Evants_Show(enable As Boolean, modulnum As Integer)
        Menu_ShowEvents.Checked = enable
        Timeline_EventsShown(enable)
        ' Сброс переменных
        timer_Update_Count = 0
        ' Resetting _Max_Row_Id together with clearing the table makes the next query start again
        ' from ID 0.
        _Max_Row_Id = 0
        ProgressBar_Load_Event.Value = 0
        ' The tick writes counts from 0 up to timer_Max_Count, so this maximum matches the highest
        ' value the bar is given.
        ProgressBar_Load_Event.Maximum = timer_Max_Count
        _Evant_Table.Clear()
        ' Обновление UI
        MODUL_NUM_Form_Update_Events = modulnum
        Splitter.Visible = enable
        Panel_Evants.Visible = enable
        Timer_Update_Event.Enabled = enable
        ' Асинхронная загрузка данных при необходимости
        If enable Then
            Await UpdateDataGridViewAsync(modulnum)
        End If
    End Sub

    Private Async Function UpdateDataGridViewAsync(MODULNUM As Integer) As Task
        ' Подготовка таблицы (добавление столбцов и настройка параметров)
        With _Evant_Table
            ' Columns are created only on the first call. The table object persists across loads
            ' and panel openings.
            If _Evant_Table.Columns.Count = 0 Then
                .Columns.Add("N")
                .Columns.Add("ID", System.Type.GetType("System.Int32"))
                .Columns.Add("MODUL", System.Type.GetType("System.Int32"))
                .Columns.Add("DT")
                .Columns.Add("EVENTCOD")
                .Columns.Add("EVENTDEF")
                .Columns.Add("EVENTTYPE")
                .Columns.Add("SECTION")
                .Columns.Add("ZONE")
                .Columns.Add("CHANNEL")
                .Columns.Add("EVENTTYPEID")
                .Columns.Add("USER")
                .DefaultView.ApplyDefaultSort = True
                ' Sorting by ID descending puts the newest event first, which is why the grid
                ' scrolls to row 0 after each load.
                .DefaultView.Sort = "ID Desc"
            End If
        End With
        ' Подключение к базе данных и выполнение запроса
        Try
            Using connection As New SqlConnection(ConString)
                Await connection.OpenAsync()
                Using command As New SqlCommand("SELECT * FROM [dbo].[fn_get_modul_event_id_sh] (@PCN, @NUM, @ID)", connection)
                    command.Parameters.Add("@PCN", SqlDbType.Int).Value = GLOBAL_PCNID
                    command.Parameters.Add("@NUM", SqlDbType.Int).Value = MODULNUM
                    command.Parameters.Add("@ID", SqlDbType.Int).Value = _Max_Row_Id
                    Dim reader As SqlDataReader = Await command.ExecuteReaderAsync()
                    ' Цикл чтения данных
                    While reader.Read()
                        If Not IsDBNull(reader("ID")) Then
                            Dim currentId As Integer = Convert.ToInt32(reader("ID"))
                            If _Max_Row_Id < currentId Then
                                _Max_Row_Id = currentId ' Обновляем максимальный ID
                            End If
                        End If
                        ' Создаем новую строку и заполняем её
                        Dim newRow As DataRow = _Evant_Table.NewRow()
                        ' Values are copied by column name, so the function result must contain
                        ' every column listed above. A missing column throws, and the rows added
                        ' before it are kept.
                        For Each column As DataColumn In _Evant_Table.Columns
                            Dim columnName As String = column.ColumnName
                            newRow(columnName) = reader(columnName)
                        Next
                        _Evant_Table.Rows.Add(newRow)
                    End While
                    ' After the awaits this may run on another thread, so binding goes through
                    ' Invoke when required.
                    If Me.InvokeRequired Then
                        Me.Invoke(Sub()
                                      DataGridView_Events.DataSource = _Evant_Table
                                      If DataGridView_Events.Rows.Count > 0 Then DataGridView_Events.FirstDisplayedScrollingRowIndex = 0
                                  End Sub)
                    Else
                        DataGridView_Events.DataSource = _Evant_Table
                        If DataGridView_Events.Rows.Count > 0 Then DataGridView_Events.FirstDisplayedScrollingRowIndex = 0
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Failures are only logged. _Max_Row_Id and the rows already added stay as they are.
            LogMessage($"Ошибка выполнения запроса: {ex.Message}")
        End Try
    End Function

    Private Async Sub Timer_Update_Event_Tick(sender As Object, e As EventArgs) Handles Timer_Update_Event.Tick
        If MODUL_NUM_Form_Update_Events > 0 Then
            ' With timer_Max_Count = 5, the counts run 0..5 and the value 6 resets to 0. A load
            ' therefore happens on every sixth tick.
            If timer_Update_Count > timer_Max_Count Then timer_Update_Count = 0
            If timer_Update_Count = 0 Then
                Await UpdateDataGridViewAsync(MODUL_NUM_Form_Update_Events)
            End If
            If Me.InvokeRequired Then
                Me.Invoke(Sub() ProgressBar_Load_Event.Value = timer_Update_Count)
            Else
                ProgressBar_Load_Event.Value = timer_Update_Count
            End If

            timer_Update_Count += 1
        Else
            ' A module number of 0 or less stops the timer and resets the cycle until the panel is
            ' shown again.
            Timer_Update_Event.Enabled = False
            timer_Update_Count = 0
        End If
    End Sub

    Private Async Sub RefresModuls_Click(sender As Object, e As EventArgs) Handles Menu_RefresModuls.Click
        ' Reloads the module list using the current filter_param.
        Await StartLoadData(filter_param)
    End Sub

End Class
