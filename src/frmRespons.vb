' Shows a list of contact records in a grid and lets the user search, add, edit and delete them
' through stored procedures. When the caller sets Cardid above zero, the user can also pick a
' contact, via the context menu or a double click, to link to that card, and the form then closes
' with DialogResult.OK. Loading runs LoadDataAsync alongside a background loop that animates
' ProgressBar1, and the grid is bound once both have finished. Saving goes through
' btnApplay_Click, which validates the phone, calls InsUpdate and reloads the grid only on
' success. _id_Record and btnCancel.Tag together carry the form's mode between the menu handlers,
' EnableInsUpdate and the save and cancel buttons.
Imports Microsoft.Data.SqlClient
Imports System.Text.RegularExpressions

Public Class frmRespons

    ''' <summary>
    ''' Read once per form instance; every database method opens its own short-lived SqlConnection
    ''' with this string.
    ''' </summary>
    Private ConString As String = New ConnectionString().ConnectopnString
    ''' <summary>
    ''' 0 means the next save inserts through sp_ADD_RESP, and a positive value means it updates
    ''' that ID through sp_EDIT_RESP. The Add and Edit menu handlers set it, and btnApplay_Click
    ''' passes it to InsUpdate.
    ''' </summary>
    Private _id_Record As Integer = 0
    ''' <summary>
    ''' Zero hides the Select menu item and makes selecting do nothing; only a value above zero lets
    ''' add_resp link a contact.
    ''' </summary>
    Private _Cardid As Integer = 0

    ''' <summary>
    ''' Grid row index of the last search hit; -1 makes the next search start at row 0.
    ''' </summary>
    Private currentSearchIndex As Integer = -1

    ''' <summary>
    ''' Set by the opening code before the form is shown, so ContextMenuStrip1_Opening and the
    ''' select handlers see the card to link to.
    ''' </summary>
    Public Property Cardid As Integer
        Get
            Return _Cardid
        End Get
        Set(value As Integer)
            _Cardid = value

        End Set
    End Property

    ''' <summary>
    ''' Удаление записей
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="rowindex"></param>
    ''' <param name="sender"></param>
    Private Sub Delete(ByVal id As Integer, ByVal rowindex As Integer, ByVal sender As Object)

        ' Stays Nothing when the procedure returns no result set, in which case neither the
        ' warning nor the local row removal runs.
        Dim result As Object

        Try

            Using connection As New SqlConnection(ConString)
                connection.Open()

                ' The procedure's scalar decides the outcome: a positive number is the module the
                ' record is attached to and blocks the delete, while 0 means the row was deleted
                ' on the server.
                Using command As New SqlCommand("EXECUTE [dbo].[sp_DELETE_RESP_SH] @ID", connection)
                    command.Parameters.Add("@ID", SqlDbType.Int).Value = id

                    Try
                        result = command.ExecuteScalar()

                        If result IsNot Nothing AndAlso result > 0 Then
                            MessageBox.Show(Me, $"Эту запись нельзя удалить!  Она приписана к модулю #{result}", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            ' result содержит конкретное число, возвращенное из хранимой процедуры.
                        End If

                    Catch ex As SqlException
                        MessageBox.Show(Me, $"Ошибка: {ex.Message}", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        LogMessage($"d[dbo].[sp_DELETE_RESP_SH]: {ex.Message}")
                        ' Leaving here skips the grid update, so the row stays visible after a
                        ' database error.
                        Return
                    End Try

                End Using
            End Using

        Catch ex As Exception
            MessageBox.Show(Me, $"Ошибка: {ex.Message}", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' Проверяем, что result не Nothing и равен 0
        If result IsNot Nothing AndAlso result = 0 AndAlso sender IsNot Nothing Then

            ' Получаем DataSource из DataGridView
            Dim dataTable As DataTable = CType(CType(sender, DataGridView).DataSource, DataTable)

            ' Проверяем корректность индекса строки
            If rowindex >= 0 AndAlso rowindex < dataTable.Rows.Count Then
                Try
                    ' The row is found through DataBoundItem instead of by index into the
                    ' DataTable, because once the grid is sorted a grid row index no longer
                    ' matches the table's row order. Removing it locally avoids reloading the
                    ' whole list.
                    dataTable.Rows.Remove(CType(CType(sender, DataGridView).Rows(rowindex).DataBoundItem, DataRowView).Row)
                Catch ex As Exception
                    MessageBox.Show("Индекс строки вне диапазона.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    LogMessage($"Проблема удалния из DataTable,  Индекс строки вне диапазона. {ex.Message}")
                Finally
                    ' Сообщаем пользователю об успешном удалении
                    MessageBox.Show("Запись удалена.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Try

            End If
        End If
    End Sub


    ''' <summary>
    ''' Finds the next row after the last hit whose FIO or P_PHONE text contains the query, then
    ''' selects that cell and scrolls to it. Each click continues from the previous hit even if the
    ''' query text changed in between.
    ''' </summary>
    Private Sub SearchInDataGridView(ByVal query As String)
        Dim found As Boolean = False

        ' Итерируем по строкам, начиная с currentSearchIndex + 1
        For i As Integer = currentSearchIndex + 1 To DataGridView_Respon.Rows.Count - 1
            Dim row As DataGridViewRow = DataGridView_Respon.Rows(i)

            ' Итерируем по нужным столбцам
            For Each column As DataGridViewColumn In DataGridView_Respon.Columns
                If column.Name = "FIO" Or column.Name = "P_PHONE" Then
                    Dim cell As DataGridViewCell = row.Cells(column.Index)
                    ' The match is a case-insensitive substring test, so the query "ива" finds a
                    ' cell holding "Иванов". Empty cells are skipped.
                    If cell.Value IsNot Nothing AndAlso cell.Value.ToString().ToLower().Contains(query.ToLower()) Then
                        DataGridView_Respon.CurrentCell = cell
                        row.Selected = True
                        DataGridView_Respon.FirstDisplayedScrollingRowIndex = row.Index
                        ' Remembering the row makes the next click resume from the row below it.
                        currentSearchIndex = i
                        found = True
                        Exit For
                    End If
                End If
            Next

            If found Then
                Exit For
            End If
        Next

        ' Resetting to -1 makes the following click wrap around and search again from the top.
        If Not found Then
            MessageBox.Show("Поиск завершен. Больше совпадений не найдено.", "Результат поиска", MessageBoxButtons.OK, MessageBoxIcon.Information)
            currentSearchIndex = -1
        End If
    End Sub

    Private Sub DataGridView_Respon_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataGridView_Respon.CellFormatting
        ' Only the phone column is centered; every other column keeps its designer alignment.
        If CType(sender, DataGridView).Columns(e.ColumnIndex).Name = "P_PHONE" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
    End Sub

    Private Sub btn_search_Click(sender As Object, e As EventArgs) Handles btn_search.Click
        ' Если строка поиска не пустая, начинаем поиск
        If Not String.IsNullOrWhiteSpace(txb_search.Text) Then
            ' The text is passed untrimmed, so leading or trailing spaces become part of the
            ' substring searched for.
            SearchInDataGridView(txb_search.Text)
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Tag 0 marks browse mode, where the button closes the dialog with Cancel. Tag 1 marks
        ' edit mode, where it only abandons the edit. EnableInsUpdate keeps the Tag and the
        ' caption in step.
        If CType(sender, Button).Tag = 0 Then
            DataGridView_Respon.DataSource = Nothing 'Очищаем в случае выхода таблицу с данными
            DialogResult = DialogResult.Cancel
            Close()
        Else
            EnableInsUpdate(False)

        End If
    End Sub

    Private Sub ToolStripMenuItem_Delete_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_Delete.Click


        ' Guards against reading CurrentRow on an empty grid.
        If DataGridView_Respon.RowCount > 0 Then

            If MessageBox.Show("Вы действительно хотите удалить запись?", "Подтверждение удаления",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

                ' The same current row supplies both the ID sent to the server and the index that
                ' Delete uses to remove the row locally.
                Dim Id As Integer = CInt(DataGridView_Respon.Item("ID", DataGridView_Respon.CurrentRow.Index).Value)
                Dim rowindex As Integer = DataGridView_Respon.CurrentRow.Index

                Delete(Id, rowindex, DataGridView_Respon)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Switches between edit mode (True: input group and Apply enabled, Cancel button turned into
    ''' "Отмена" with Tag 1) and browse mode (False: inputs cleared and disabled, Tag 0).
    ''' </summary>
    Private Sub EnableInsUpdate(flag As Boolean)

        If flag Then  ' Режим редактирования

            GroupBox_Data.Enabled = True
            btnApplay.Enabled = True

            btnCancel.Text = "Отмена"
            btnCancel.Tag = 1

            ' Places the caret in the name box so the user can type straight away.
            txb_fio.Select()

        Else

            ' Only the name and phone are cleared here; txb_refix keeps its last value until Add
            ' or Edit overwrites it.
            txb_fio.Text = ""
            txb_Phone.Text = ""

            GroupBox_Data.Enabled = False
            btnApplay.Enabled = False

            btnCancel.Text = "Закрыть"
            btnCancel.Tag = 0

        End If
    End Sub

    Private Sub ToolStripMenuItem_Edit_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_Edit.Click

        If DataGridView_Respon.RowCount > 0 Then

            ' Loading a non-zero ID makes the next save go to sp_EDIT_RESP for this row. The name,
            ' prefix and phone are copied from the grid's FIO, PREFIX and PHONE columns.
            _id_Record = CInt(DataGridView_Respon.Item("ID", DataGridView_Respon.CurrentRow.Index).Value?.ToString())
            txb_fio.Text = DataGridView_Respon.Item("FIO", DataGridView_Respon.CurrentRow.Index).Value?.ToString()
            txb_refix.Text = DataGridView_Respon.Item("PREFIX", DataGridView_Respon.CurrentRow.Index).Value?.ToString
            txb_Phone.Text = DataGridView_Respon.Item("PHONE", DataGridView_Respon.CurrentRow.Index).Value?.ToString
            EnableInsUpdate(True)

        End If


    End Sub

    Private Sub ToolStripMenuItem_Add_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_Add.Click

        ' Resetting the ID to 0 routes the next save to sp_ADD_RESP. The prefix box starts as
        ' "+7".
        _id_Record = 0
        txb_fio.Text = ""
        txb_refix.Text = "+7"
        txb_Phone.Text = ""
        EnableInsUpdate(True)

    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

        ' All three row actions depend on the grid having at least one row.
        ToolStripMenuItem_Edit.Enabled = DataGridView_Respon.Rows.Count > 0 AndAlso DataGridView_Respon.Columns.Count >= 0
        ToolStripMenuItem_Delete.Enabled = ToolStripMenuItem_Edit.Enabled
        ToolStripMenuItem_Select.Enabled = ToolStripMenuItem_Edit.Enabled

        ' The Select item and its separator appear only when the form was opened with a card to
        ' link to.
        If Cardid = 0 Then

            ToolStripMenuItem_Select.Visible = False
            ToolStripSeparator_Select.Visible = False

        Else

            ToolStripMenuItem_Select.Visible = True
            ToolStripSeparator_Select.Visible = True

        End If
    End Sub

    Private Sub txb_Phone_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txb_Phone.KeyPress
        ' Only digits and control keys such as Backspace reach the box. The regex check on save
        ' still validates the final text.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Function IsValidPhoneNumber(phoneNumber As String) As Boolean
        ' Регулярное выражение для проверки номера телефона
        Dim pattern As String = "^\d{10}$|^8\d{10}$"
        ' Accepts exactly 10 digits, or 11 digits starting with 8. For example, "1234567890" and
        ' "81234567890" pass, while "71234567890" and "123456789" fail.
        Return Regex.IsMatch(phoneNumber, pattern)
    End Function


    ''' <summary>
    ''' Links contact resp_id to card card_id through sp_ADD_CARD_RESP. It returns True only when
    ''' the call completed, and the messages for every failure are shown here, so callers just test
    ''' the result.
    ''' </summary>
    Private Async Function add_resp(card_id As Integer, resp_id As Integer) As Task(Of Boolean)
        Dim result As Boolean
        Try
            Using Con As New SqlConnection(ConString)
                Await Con.OpenAsync
                Using CMD As New SqlCommand("EXECUTE [dbo].[sp_ADD_CARD_RESP] @CARDID ,@FIOID", Con)

                    CMD.Parameters.Add("@CARDID", SqlDbType.Int).Value = card_id
                    CMD.Parameters.Add("@FIOID", SqlDbType.Int).Value = resp_id

                    Await CMD.ExecuteNonQueryAsync()
                End Using
            End Using

            result = True

        Catch ex As Exception
            ' Проверка на системную ошибку дубликата записи в БД
            ' 2601 means this contact is already linked to the card; any other error is logged and
            ' shown. Every failure returns False, so the dialog stays open.
            If TypeOf ex Is SqlException AndAlso CType(ex, SqlException).Number = 2601 Then
                ' Выводим сообщение о дубликате
                MessageBox.Show("Контактное лицо с таким номером уже было добавлено ранее.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                LogMessage($"EXECUTE [dbo].[sp_ADD_CARD_RESP]: {ex.Message}")
                MessageBox.Show($"Ошибка: {ex.Message}", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            result = False
        End Try

        Return result
    End Function
    Private Async Sub ToolStripMenuItem_Select_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_Select.Click


        ' The value comes from the grid's ID column of the current row.
        Dim id As Object = DataGridView_Respon.Item("ID", DataGridView_Respon.CurrentRow.Index).Value


        ' IsNumeric filters out empty or DBNull values before the CInt conversion.
        If id IsNot Nothing AndAlso IsNumeric(id) Then

            If Cardid > 0 Then

                ' On success the form closes with OK so the caller can tell that a contact was
                ' linked. On failure it stays open for another choice.
                If Await add_resp(Cardid, CInt(id)) Then

                    MessageBox.Show("Запись добавлена.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    'Помечаем моудель как успешно сохраненный!
                    DialogResult = DialogResult.OK
                    Close()
                End If

            End If

        End If
    End Sub

    Private Async Function LoadDataAsync() As Task(Of DataTable)

        Dim dt As New DataTable

        Try

            Using Con As New SqlConnection(ConString)
                Await Con.OpenAsync

                Using Cmd As New SqlCommand("EXECUTE [dbo].[sp_GET_RESP_BY_PARAM] @SFLAG = @SFLAG,@FLAG = @FLAG ,@PCN = @PCN  ,@PR_PH = @PR_PH", Con)
                    Cmd.Parameters.Add("@SFLAG", SqlDbType.Int).Value = 0
                    Cmd.Parameters.Add("@FLAG", SqlDbType.Int).Value = 0
                    Cmd.Parameters.Add("@PCN", SqlDbType.Int).Value = frmMain.GLOBAL_PCNID
                    Cmd.Parameters.Add("@PR_PH", SqlDbType.VarChar).Value = ""

                    Using Dr As SqlDataReader = Await Cmd.ExecuteReaderAsync
                        ' DataTable.Load builds the columns from the reader's schema, which is
                        ' where the grid's ID, FIO, PREFIX, PHONE and P_PHONE columns come from.
                        dt.Load(Dr)
                    End Using
                End Using
            End Using

        Catch ex As Exception
            'при системной ошибке отклоняем от обработки приложение

            LogMessage($"dbo].[sp_GET_RESP_BY_PARAM]: {ex.Message}")
            MessageBox.Show(Me, $"Произошла ошибка: {ex.Message}", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return dt

    End Function


    ''' <summary>
    ''' Inserts when id_Record is 0, otherwise updates that record. It returns False after reporting
    ''' any error, which tells btnApplay_Click not to reload the grid.
    ''' </summary>
    Private Async Function InsUpdate(ByVal id_Record As Integer) As Task(Of Boolean)


        Dim sql As String

        If id_Record = 0 Then
            ' The text starts with the procedure name, so SQL Server runs it as a call with
            ' positional arguments. The order of the placeholders decides which argument each
            ' value fills, while the parameters below are bound to those placeholders by name.
            sql = "[dbo].[sp_ADD_RESP] @FIO, @PHONE , @ADDRESS, @PCN, @FLAG, @PREFIX"
        Else
            sql = "[dbo].[sp_EDIT_RESP] @ID ,@FIO ,@PHONE ,@ADDRESS, @PREFIX"
        End If

        Try

            Using Con As New SqlConnection(ConString)

                Await Con.OpenAsync

                Using Cmd As New SqlCommand(sql, Con)

                    ' @ID is added only for the edit statement, the only one whose text references
                    ' it.
                    If id_Record > 0 Then   ' Режим редактирования записи

                        Cmd.Parameters.Add("@ID", SqlDbType.Int).Value = id_Record

                    End If

                    Cmd.Parameters.Add("@FIO", SqlDbType.VarChar).Value = txb_fio.Text.Trim
                    Cmd.Parameters.Add("@PHONE", SqlDbType.VarChar).Value = txb_Phone.Text.Trim
                    Cmd.Parameters.Add("@ADDRESS", SqlDbType.VarChar).Value = ""

                    ' @PCN and @FLAG appear only in the insert statement, so they are added only
                    ' for new records.
                    If id_Record = 0 Then

                        Cmd.Parameters.Add("@PCN", SqlDbType.Int).Value = frmMain.GLOBAL_PCNID
                        Cmd.Parameters.Add("@FLAG", SqlDbType.Int).Value = 0

                    End If
                    Cmd.Parameters.Add("@PREFIX", SqlDbType.VarChar).Value = txb_refix.Text.Trim

                    Try
                        Await Cmd.ExecuteNonQueryAsync()
                    Catch ex As SqlException
                        ' SQL Server error 2601 is a duplicate key in a unique index, reported
                        ' here as an existing phone number.
                        If ex.Number = 2601 Then
                            MessageBox.Show(Me, "Такой телефонный номер уже существует!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Else
                            LogMessage($"{sql}: {ex.Message}")
                            MessageBox.Show(Me, $"{ex.Message}!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                        ' Returning inside the inner Catch keeps the outer handler from logging or
                        ' showing the same error a second time.
                        Return False
                    End Try
                End Using
            End Using

        Catch ex As Exception
            LogMessage($"{sql}: {ex.Message}")
            MessageBox.Show(Me, $"{ex.Message}!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
        Return True
    End Function

    Private Async Sub btnApplay_Click(sender As Object, e As EventArgs) Handles btnApplay.Click

        ' Validation runs before anything is sent, so an invalid number leaves the form in edit
        ' mode with its inputs intact.
        If IsValidPhoneNumber(txb_Phone.Text) Then
            'сохраняем
            If Await InsUpdate(_id_Record) Then

                ' The list is reloaded only when the save succeeded.
                Await StartLoadDataWithProgressBarAcceleration()
            End If

            ' Edit mode is left whether or not the save succeeded, so a failed save discards the
            ' typed values.
            EnableInsUpdate(flag:=False)
            txb_fio.Text = ""
            txb_Phone.Text = ""
            GroupBox_Data.Enabled = False
            btnApplay.Enabled = False

        Else

            MessageBox.Show("Некорректный номер телефона.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If
    End Sub

    ''' <summary>
    ''' Starts LoadDataAsync and, in parallel, a thread-pool loop that advances ProgressBar1. It
    ''' binds the loaded table only after both have finished, then resets the bar to 0.
    ''' </summary>
    Private Async Function StartLoadDataWithProgressBarAcceleration() As Task

        Dim multiplier As Integer = 1 ' Начальный множитель скорости

        ProgressBar1.Value = 0
        Dim incrementPeriod As Integer = 100  ' Начальный период задержки в миллисекундах
        Dim dt As DataTable

        Dim isDataLoaded As Boolean = False

        ' Запускаем асинхронный метод LoadDataAsync
        Dim loadDataTask As Task(Of DataTable) = LoadDataAsync()
        ' The loop runs off the UI thread and touches the bar only through Me.Invoke. It stops
        ' when the bar reaches 100 or the form's handle is gone.
        Dim progressTask As Task = Task.Run(
                                    Sub()
                                        While ProgressBar1.Value < 100
                                            ' Sleep reads incrementPeriod before each Invoke
                                            ' changes it, so a shorter period takes effect on the
                                            ' next pass.
                                            Threading.Thread.Sleep(incrementPeriod) ' Задержка для обновления ProgressBar

                                            ' Проверяем, что форма создана и не удалена
                                            If IsHandleCreated AndAlso Not IsDisposed Then

                                                Try
                                                    Me.Invoke(Sub()
                                                                  ' While loading, the bar creeps up by 1 every 100
                                                                  ' ms, so a load slower than about 10 s lets it reach
                                                                  ' 100 and end the loop before the data arrives.
                                                                  If Not isDataLoaded Then
                                                                      ' Цикл, в котором текущее значение ProgressBar1 увеличивается
                                                                      ' этот блок кода не выполнится, если isDataLoaded = true
                                                                      ProgressBar1.Value += 1
                                                                  Else
                                                                      ' After loading, the step grows 1, 3, 5, 7, 9, then
                                                                      ' stays at 10, while the delay drops by 10 ms to a
                                                                      ' floor of 10 ms. From 30, the bar goes 31, 34, 39,
                                                                      ' 46, 55, 65, 75, 85, 95, 100.
                                                                      ProgressBar1.Value = Math.Min(100, ProgressBar1.Value + multiplier)
                                                                      multiplier = Math.Min(10, multiplier + 2)
                                                                      incrementPeriod = Math.Max(10, incrementPeriod - 10)
                                                                  End If
                                                              End Sub)
                                                Catch ex As InvalidOperationException
                                                    ' Форма закрыта между проверкой и вызовом (ObjectDisposedException тоже сюда).
                                                    Exit While
                                                End Try
                                            Else
                                                Exit While
                                            End If
                                        End While
                                    End Sub)


        ' The Await resumes on the UI thread, so the flag is set on the same thread where the
        ' Invoke lambdas read it.
        dt = Await loadDataTask ' Получаем загруженные данные из задачи загрузки данных
        isDataLoaded = True ' Устанавливаем флаг в true, когда данные загружены

        ' Waiting here lets the bar finish its run before the grid is rebound.
        Await progressTask ' Ожидаем выполнения задачи обновления ProgressBar

        ' An empty result, including one from a failed load, leaves the current grid contents in
        ' place. The handle check skips binding when the form closed during the load.
        If dt.Rows.Count > 0 AndAlso IsHandleCreated AndAlso Not IsDisposed Then
            'при успешном обновлении таблицы, обновляем таблицу и item меню
            DataGridView_Respon.DataSource = dt

        End If
        ProgressBar1.Value = 0

    End Function

    Private Async Sub FrmRespons_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The search box gets focus only after the first load completes.
        Await StartLoadDataWithProgressBarAcceleration()
        txb_search.Select()
    End Sub

    ''' <summary>
    ''' Double-clicking any cell links the current row's contact to the card, the same way as the
    ''' Select menu item.
    ''' </summary>
    Private Async Sub DataGridView_Respon_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView_Respon.CellMouseDoubleClick

        ' CurrentRow is Nothing when the grid has no rows.
        If DataGridView_Respon.CurrentRow Is Nothing Then
            Return
        End If

        Dim id As Object = DataGridView_Respon.Item("ID", DataGridView_Respon.CurrentRow.Index).Value


        If id IsNot Nothing AndAlso IsNumeric(id) Then

            If Cardid > 0 Then

                If Await add_resp(Cardid, CInt(id)) Then

                    MessageBox.Show("Запись добавлена.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    'Помечаем моудель как успешно сохраненный!
                    DialogResult = DialogResult.OK
                    Close()
                End If

            End If

        End If

    End Sub
End Class
