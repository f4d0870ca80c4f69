' Saves a user's responsible-section checkboxes from the DataGridView_Resp grid to the database
' and then reloads the grid. A checkbox edit collects every checkbox value in the row and sends
' them with the row ID to a stored procedure. The save runs inside a progress-bar wrapper, which
' animates the bar on a thread-pool thread until the save's task completes. The grid stays
' disabled from the edit until the reload ends, so the user cannot make overlapping saves.
Imports System.Runtime.CompilerServices
Imports Microsoft.Data.SqlClient

Partial Public Class frmObjectCard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reacts only to checkbox columns and data rows, since a negative RowIndex is the header row.
    ''' </summary>
    Private Async Sub DataGridView_Resp_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView_Resp.CellValueChanged
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If e.RowIndex >= 0 AndAlso TypeOf dgv.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
            Dim col_name As String = dgv.Columns(e.ColumnIndex).Name
            ' Turned back on at the ID-error exit and after the reload.
            Me.DataGridView_Resp.Enabled = False
            ' Обрабатываем только изменения в чекбоксах
            Dim ckb As DataGridViewCheckBoxCell = CType(dgv.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewCheckBoxCell)
            Dim ckb_row As DataGridViewRow = dgv.Rows(e.RowIndex)
            Dim list_ckb As New List(Of Integer)
            ' Values go in column order, so the first checkbox column becomes @S1 in
            ' UpdateUserSection. A missing or non-numeric value is sent as 0.
            For Each ckb_cell As DataGridViewCell In ckb_row.Cells
                If TypeOf ckb_cell Is DataGridViewCheckBoxCell Then
                    Dim chk As DataGridViewCheckBoxCell = CType(ckb_cell, DataGridViewCheckBoxCell)
                    If chk.Value IsNot Nothing AndAlso IsNumeric(chk.Value) Then
                        list_ckb.Add(CInt(chk.Value))
                    Else
                        list_ckb.Add(0)
                    End If
                End If
            Next
            ' Получаем ID из строки
            Dim id As Object = dgv.Rows(e.RowIndex).Cells("ID").Value
            ' A null, DBNull or non-numeric ID becomes 0, which the next check treats as "no row
            ' ID".
            Dim id_val As Integer = If(id IsNot Nothing AndAlso Not IsDBNull(id) AndAlso IsNumeric(id), CInt(id), 0)

            If id_val = 0 Then
                MessageBox.Show("Не удалось определить ID строки!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.DataGridView_Resp.Enabled = True
                Exit Sub
            End If
            ' Обновляем пользователя в основной таблице
            If Await StartLoadDataWithProgressBarAccelerationBoolean(Me.UpdateUserSection(id_val, list_ckb)) = False Then
                ' The reset after a failed save starts no second save.
                RemoveHandler DataGridView_Resp.CellValueChanged, AddressOf DataGridView_Resp_CellValueChanged
                ' Only the clicked box is cleared. The handler is detached first so this reset
                ' does not fire the handler again.
                ckb.Value = False
                AddHandler DataGridView_Resp.CellValueChanged, AddressOf DataGridView_Resp_CellValueChanged
                MessageBox.Show("Внимание! Произошла ошибка.", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' The grid is reloaded whether or not the save succeeded, so it shows what the server
            ' holds.
            Dim card_id = Await GetCardID(ModulID)
            If card_id > 0 Then
                Dim dt = Await LoadDataRespAsync(card_id)
                If dt IsNot Nothing Then
                    Dim selectedRowIndex As Integer = -1
                    If dgv.CurrentRow IsNot Nothing Then
                        selectedRowIndex = dgv.CurrentRow.Index
                    End If
                    dgv.DataSource = dt
                    ' Selection is restored by position, not by ID. If row 5 was current and the
                    ' reload returns 4 rows, no row is reselected.
                    If selectedRowIndex >= 0 AndAlso selectedRowIndex < dgv.Rows.Count Then
                        dgv.CurrentCell = dgv.Rows(selectedRowIndex).Cells(0)
                        dgv.Rows(selectedRowIndex).Selected = True
                    End If
                End If
            End If
            dgv.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Sends the ID and number to sp_EDIT_CARD_RESP. Any exception is logged and turned into False.
    ''' </summary>
    Private Async Function UpdateUserNum(id As Integer, Num As Integer) As Task(Of Boolean)
        Try
            Using connection As New SqlConnection(ConString)
                Await connection.OpenAsync()
                Using command As New SqlCommand("EXECUTE [dbo].[sp_EDIT_CARD_RESP] @CFIO,@NUM", connection)
                    command.Parameters.Add("@CFIO", SqlDbType.Int).Value = id
                    command.Parameters.Add("@NUM", SqlDbType.Int).Value = Num
                    Await command.ExecuteNonQueryAsync()
                End Using
            End Using
        Catch ex As Exception
            LoggerModule.LogMessage($"EXECUTE [dbo].[sp_UPDATE_USER_NUM]: {ex.Message}")
            Return False
        End Try
        Return True
    End Function

    Private Async Function UpdateUserSection(id As Integer, section_state As List(Of Integer)) As Task(Of Boolean)
        Try
            ' The same procedure runs twice, first with @OP 1 and then with @OP 2. Each run opens
            ' a new connection.
            For OP = 1 To 2
                Using connection As New SqlConnection(ConString)
                    Await connection.OpenAsync()
                    Using command As New SqlCommand("EXECUTE [dbo].[sp_SET_USER_SECTION_OPT] @CFIO, @OP, @S1, @S2, @S3, @S4, @S5, @S6, @S7, @S8", connection)
                        command.Parameters.Add("@CFIO", SqlDbType.Int).Value = id
                        command.Parameters.Add("@OP", SqlDbType.Int).Value = OP
                        For j = 0 To section_state.Count - 1
                            ' Parameter names are built from the list position, so entry 0 becomes
                            ' @S1 and entry 7 becomes @S8.
                            command.Parameters.Add($"@S{j + 1}", SqlDbType.Int).Value = section_state(j)
                        Next
                        Using reader As SqlDataReader = Await command.ExecuteReaderAsync()
                            If Await reader.ReadAsync() Then
                                ' A DBNull RES becomes -1, so it counts as a failure. If the
                                ' procedure returns no row, that pass counts as success.
                                Dim RES As Integer = If(Not IsDBNull(reader("RES")), CInt(reader("RES")), -1)
                                ' A failure in pass 1 returns at once, so pass 2 never runs. For
                                ' example, RES 0 then RES 3 gives False.
                                If RES <> 0 Then
                                    Return False
                                End If
                            End If
                        End Using
                    End Using
                End Using
            Next
        Catch ex As Exception
            LoggerModule.LogMessage($"EXECUTE [dbo].[sp_SET_USER_SECTION_OPT]: {ex.Message}")
            Return False
        End Try

        Return True
    End Function


    Private Async Function StartLoadDataWithProgressBarAccelerationBoolean(_task As Task(Of Boolean)) As Task(Of Boolean)
        ProgressBar.Value = 0
        ' Запускаем долгую процедуру в фоновом потоке
        Dim stopFlag As Boolean = False
        Dim stepValue As Integer = 1
        Dim maxValue As Integer = 100
        ' The animation runs on the thread pool, so the UI thread stays free for the awaited save
        ' and for the Invoke calls.
        Dim progressTask As Task = Task.Run(Sub() SimulateLongTask(stopFlag, stepValue, maxValue))
        Dim Result = Await _task ' Ждём завершения долгой работы

        ' Указывает, что долгая работа завершена, чтобы завершить ProgressBar корректно
        stopFlag = True
        ' Waiting here lets the final fill to maxValue reach the bar before it is reset.
        Await progressTask ' Ждём, пока ProgressBar достигнет 100%

        ProgressBar.Value = 0 ' Вернуть ProgressBar в начальное состояние
        Return Result
    End Function

    ' Шагает ProgressBar на stepValue, пока вызывающий не выставит stopFlag (он виден по ссылке),
    ' затем заполняет его до maxValue.
    Private Sub SimulateLongTask(ByRef stopFlag As Boolean, stepValue As Integer, maxValue As Integer)
        Do
            ' The bar advances once every 100 ms. For a 1.5 s save it reaches about 15, is capped
            ' at 99 while running, and is then filled to 100.
            System.Threading.Thread.Sleep(100)
            If Not IsHandleCreated OrElse IsDisposed Then Exit Do
            ' The flag is read once, so the same value decides both the bar value and whether to
            ' exit.
            Dim done As Boolean = stopFlag
            Try
                ' Invoke runs the update on the UI thread and waits for it. This does not
                ' deadlock, because the UI thread is awaiting rather than blocked.
                Invoke(Sub() ProgressBar.Value = If(done, maxValue, Math.Min(maxValue - 1, ProgressBar.Value + stepValue)))
            Catch ex As InvalidOperationException
                ' The form closed between the check and the call; ObjectDisposedException is one too.
                Exit Do
            End Try
            If done Then Exit Do
        Loop
    End Sub

End Class
