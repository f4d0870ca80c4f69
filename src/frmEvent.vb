' Loads rows for the PCN id held in frmMain.GLOBAL_PCNID from a SQL table-valued function, shows
' them in the grid, and lets the user copy selected cells as tab-separated text. On load, the form
' starts LoadDataAsync and passes its task to StartLoadDataWithProgressBarAcceleration. That
' function animates ProgressBar from a background loop until the query finishes, then returns the
' table for binding. Both a cell click and the Copy menu item route to
' CopyDataGridViewToClipboard.
Imports Microsoft.Data.SqlClient
Imports System.Text
Imports System.Threading

Partial Public Class frmEvent

    ''' <summary>
    ''' Built once, when the form instance is constructed, from the ConnectopnString member of
    ''' ConnectionString, and used by every LoadDataAsync call.
    ''' </summary>
    Private ConString As String = New ConnectionString().ConnectopnString

    ' Event handler for CellContentClick
    Private Sub DataGridView_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView.CellContentClick
        ' Copy the selected cells of the DataGridView to the clipboard when a cell is clicked
        CopyDataGridViewToClipboard(CType(sender, System.Windows.Forms.DataGridView))
    End Sub

    ''' <summary>
    ''' SelectedCells comes back in selection order, so cells are sorted by row and then by column
    ''' before joining. Rows end with a line break and cells are separated by tabs, while skipped
    ''' columns close up. For example, (0,0)="a", (0,2)="b" and (1,1)=Nothing give "a", tab, "b", a
    ''' line break, then an empty cell.
    ''' </summary>
    Private Sub CopyDataGridViewToClipboard(grid As System.Windows.Forms.DataGridView)
        ' Получаем выделенные ячейки
        Dim selectedCells = grid.SelectedCells.Cast(Of DataGridViewCell)() _
            .OrderBy(Function(c) c.RowIndex) _
            .ThenBy(Function(c) c.ColumnIndex) _
            .ToList()

        If selectedCells.Count = 0 Then
            MessageBox.Show("Нет выделенных ячеек.")
            Return
        End If

        ' Создаём строку с данными
        Dim sb As New StringBuilder()
        ' -1 matches no real row index, so the first row is not preceded by a line break.
        Dim currentRow As Integer = -1  ' Текущий индекс строки

        Dim isFirstCellInRow As Boolean = True

        For Each cell As DataGridViewCell In selectedCells
            ' Если строка изменилась, добавляем новую строку в буфер
            If cell.RowIndex <> currentRow Then
                If currentRow <> -1 Then
                    sb.AppendLine()  ' Перенос на новую строку
                End If
                currentRow = cell.RowIndex
                isFirstCellInRow = True
            End If

            ' Добавляем ячейку с разделителем табуляции
            If Not isFirstCellInRow Then
                sb.Append(vbTab)  ' Разделяем ячейки табуляцией
            Else
                isFirstCellInRow = False
            End If

            ' Добавляем содержимое ячейки
            sb.Append(If(cell.Value IsNot Nothing, cell.Value.ToString(), ""))
        Next

        ' Копируем данные в буфер обмена; пустую строку SetText не принимает, и пустые ячейки очищают буфер
        If sb.Length > 0 Then
            Clipboard.SetText(sb.ToString())
        Else
            Clipboard.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Always copies from the form's own grid, whatever raised the click.
    ''' </summary>
    Private Sub MenuItem_Copy_Click(sender As Object, e As EventArgs) Handles MenuItem_Copy.Click
        CopyDataGridViewToClipboard(DataGridView)
    End Sub

    ''' <summary>
    ''' Until the task completes, the background loop adds 1 every 100 ms. Once it completes, each
    ''' tick adds step, which grows 1, 3, 5, 7, 9 and then stays at 10, while the delay drops by 10
    ''' ms down to 10. From 40, that runs 41, 44, 49, 56, 65, 75, 85, 95, 100. If the bar reaches
    ''' 100 first, the loop ends early.
    ''' </summary>
    Private Async Function StartLoadDataWithProgressBarAcceleration(_task As Task(Of DataTable)) As Task(Of DataTable)
        ProgressBar.Value = 0
        Dim taskCompleted As Boolean = False
        Dim delay As Integer = 100
        Dim [step] As Integer = 1

        ' Создаем обертку для задачи, чтобы обновлять ProgressBar
        Dim progressTask As Task = Task.Run(Sub()
                                                While ProgressBar.Value < 100
                                                    Thread.Sleep(delay)

                                                    ' Stops the loop once the form is closed, so Invoke
                                                    ' is not attempted on a disposed form.
                                                    If Not Me.IsHandleCreated OrElse Me.IsDisposed Then
                                                        Exit While ' выход из цикла при закрытии формы
                                                    End If

                                                    Try
                                                        ' Every change to the bar, step and delay runs on
                                                        ' the UI thread through Invoke, because the loop
                                                        ' itself runs on a pool thread.
                                                        Me.Invoke(New Action(Sub()
                                                                                 If Not taskCompleted Then
                                                                                     ProgressBar.Value += 1
                                                                                 Else
                                                                                     ProgressBar.Value = Math.Min(100, ProgressBar.Value + [step])
                                                                                     [step] = Math.Min(10, [step] + 2)
                                                                                     delay = Math.Max(10, delay - 10)
                                                                                 End If
                                                                             End Sub))
                                                    Catch ex As InvalidOperationException
                                                        ' The form closed between the check and the call; ObjectDisposedException is one too.
                                                        Exit While
                                                    End Try
                                                End While
                                            End Sub)

        ' Ожидаем выполнения основной задачи
        Dim loadedTable = Await _task
        ' Switches the loop to its accelerating branch; the bar still has to finish filling before
        ' progressTask completes.
        taskCompleted = True

        ' Ожидаем завершения ProgressBar
        Await progressTask

        ' Reset only after both the query and the animation have finished.
        ProgressBar.Value = 0

        Return loadedTable
    End Function

    ''' <summary>
    ''' Errors are logged, not thrown. On failure the result is Nothing.
    ''' </summary>
    Private Async Function LoadDataAsync(pcnid As Integer) As Task(Of DataTable)
        ' The inner Catch handles open and query failures. The outer Catch also covers exceptions
        ' thrown while constructing or disposing the connection.
        Dim DT As New DataTable()
        Try
            Using connection As New SqlConnection(ConString)
                Try
                    Await connection.OpenAsync()
                    LogMessage("Подключение успешно!")
                    ' Sorts by characters 2–4 of ACOD and then by its first character, so "B012"
                    ' comes before "A013".
                    Dim sqlQuery As String = "SELECT ACOD,E_DISC FROM [dbo].[fn_get_event_template] (@PCN) ORDER BY SUBSTRING(ACOD,2,3),SUBSTRING(ACOD,1,1)"
                    Using command As New SqlCommand(sqlQuery, connection)
                        command.Parameters.Add("@PCN", SqlDbType.Int).Value = pcnid
                        DT.Load(Await command.ExecuteReaderAsync())
                    End Using
                Catch ex As Exception
                    LogMessage($"Ошибка подключения:  {ex.Message}")
                    DT = Nothing
                End Try
            End Using
        Catch ex As Exception
            LogMessage($"Ошибка подключения:  {ex.Message}")
            DT = Nothing
        End Try
        Return DT
    End Function

    Private Async Sub frmEvent_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Zero means no PCN has been chosen, so the form closes before any query runs.
        If frmMain.GLOBAL_PCNID = 0 Then
            MessageBox.Show("Не выбрана PCN", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Return
        End If
        Dim resultTable As DataTable = Await StartLoadDataWithProgressBarAcceleration(LoadDataAsync(frmMain.GLOBAL_PCNID))
        ' Nothing here means LoadDataAsync caught and logged an error.
        If IsNothing(resultTable) Then
            MessageBox.Show("Данные не загружены", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End If
        DataGridView.DataSource = resultTable
    End Sub
End Class
