' Loads the module grid through the stored procedure sp_GET_GSM2MODUL, using a filter picked from
' a menu. For the grid row held in _timelineRow, it also draws a channel timeline from
' vw_SIM_MODUL_SESSIONS. The timer tick hands a module to Timeline_LoadAsync, which updates
' Timeline_Subject and Timeline_Band. _timelineModul holds the last module loaded successfully, so
' repeated ticks for it are skipped. Filter records filter_param, then StartLoadData binds
' whatever table StartLoadDataWithProgressBarAcceleration returns.
Imports Microsoft.Data.SqlClient

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Holds an address, port, up/down flag and timestamp, all set together by the constructor.
    ''' </summary>
    Public Class Sh_Status
        Public Property IP As String
        Public Property PORT As String
        Public Property STATUS As Boolean
        Public Property DT As DateTime
        Public Sub New(ByVal IP As String, ByVal PORT As String, ByVal STATUS As Boolean, ByVal DT As DateTime)
            Me.IP = IP
            Me.PORT = PORT
            Me.STATUS = STATUS
            Me.DT = DT
        End Sub
    End Class

    ''' <summary>По строке грида «Прибор» — рисуем ленту каналов из [vw_SIM_MODUL_SESSIONS].</summary>
    Private Async Sub Timer_Timeline_Tick(sender As Object, e As EventArgs) Handles Timer_Timeline.Tick
        ' Stopping first makes each start of the timer yield at most one load, so the timer works
        ' as a one-shot delay.
        Timer_Timeline.Stop()
        ' _timelineRow may point past the rows after the grid is rebound, so it is range-checked
        ' before indexing.
        If _timelineRow < 0 OrElse _timelineRow >= DataGridView_Moduls.Rows.Count Then Return
        Dim row As DataGridViewRow = DataGridView_Moduls.Rows(_timelineRow)
        Dim vModul As Object = row.Cells("MODULID").Value
        If vModul Is Nothing OrElse IsDBNull(vModul) Then Return
        Dim modulId As Integer = CInt(vModul)
        ' _timelineModul is set only after a successful load and reset to -1 on failure, so a
        ' failed module is retried on the next tick.
        If modulId <= 0 OrElse modulId = _timelineModul Then Return
        Dim numVal As String = row.Cells("MODULNUM").Value?.ToString()
        Await Timeline_LoadAsync(modulId, numVal)
    End Sub

    Private Async Function Timeline_LoadAsync(modulId As Integer, num As String) As Task
        Dim sessions As New List(Of SimSession)
        ' Used only if the first result set returns no row.
        Dim nowServer As DateTime = DateTime.Now
        Try
            Using sqlConnection As New SqlConnection(ConString)
                Await sqlConnection.OpenAsync()
                ' Server time and sessions come from one batch, so open sessions end at the
                ' database clock, not the client's. Example: a session started at 10:00 with NULL
                ' ENDS, and a server time of 10:15, is drawn from 10:00 to 10:15.
                Using sqlb As New SqlCommand(
                    "SELECT GETDATE() AS NOW_;" &
                    "SELECT S.CHANNEL, S.STARTS, S.ENDS " &
                    " FROM dbo.vw_SIM_MODUL_SESSIONS S" &
                    " WHERE S.MODUL = @MODUL ORDER BY S.STARTS;", sqlConnection)
                    sqlb.Parameters.Add("@MODUL", SqlDbType.Int).Value = modulId
                    Using reader = Await sqlb.ExecuteReaderAsync()
                        If reader.Read() Then nowServer = reader.GetDateTime(0)
                        ' Moves from the GETDATE() result to the session rows; without it the loop
                        ' would read the wrong set.
                        reader.NextResult()
                        While reader.Read()
                            sessions.Add(New SimSession With {
                                .Channel = reader.GetInt32(0),
                                .Starts = reader.GetDateTime(1),
                                .Ends = If(reader.IsDBNull(2), nowServer, reader.GetDateTime(2))
                            })
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LoggerModule.LogMessage($"Лента каналов модуля {modulId}: {ex.Message}")
            _timelineModul = -1
            Timeline_Subject.Text = String.Empty
            ' The caption depends on whether the error text names the view.
            Timeline_Band.Caption =
                If(ex.Message.Contains("vw_SIM_MODUL_SESSIONS"),
                    "Нет представления vw_SIM_MODUL_SESSIONS", "История подключений недоступна")
            ' Empty data with the local time clears the band.
            Timeline_Band.SetData(Nothing, Nothing, DateTime.Now)
            Return
        End Try

        _timelineModul = modulId
        Timeline_Subject.Text =
            If(sessions.Count = 0,
                $"прибор № {num} — история подключений пуста", $"прибор № {num}")
        Timeline_Band.Caption = String.Empty
        Timeline_Band.SetData(sessions, Nothing, nowServer)
    End Function

    Private Async Sub Filter(sender As Object, e As EventArgs)
        Dim clickedItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        Dim Parent As ToolStripMenuItem = DirectCast(clickedItem.OwnerItem, ToolStripMenuItem)

        ' Only the clicked item stays checked among its siblings, like a radio group.
        For Each menuItem As ToolStripMenuItem In Parent.DropDownItems
            menuItem.Checked = menuItem Is clickedItem
        Next

        Dim vFILTER_PID As Object = clickedItem.Tag

        If vFILTER_PID IsNot Nothing Then
            ' Choosing the filter already active does nothing. Tag must hold a number.
            If filter_param = CDbl(vFILTER_PID.ToString()) Then
            Else
                filter_param = CInt(vFILTER_PID.ToString())
                StatusLabel_Filter.Text = clickedItem.Text
                StatusLabel_Filter.ForeColor = clickedItem.ForeColor
                If Not Await StartLoadData(CInt(vFILTER_PID.ToString())) Then
                    MessageBox.Show("Ошибка  подключения!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    LoggerModule.LogMessage("Ошибка подключения!")
                End If
            End If
        Else
            MessageBox.Show("Tag не установлен.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Both catch blocks only log, so on any failure the caller gets an empty table and can't tell
    ''' it from a result with no rows.
    ''' </summary>
    Private Async Function LoadDataAsync(ByVal FilterParam As Integer, ByVal MmodulNum As Integer) As Task(Of DataTable)
        Dim dt As New DataTable()

        Try
            Using sqlConnection As New SqlConnection(ConString)
                Try
                    Await sqlConnection.OpenAsync()

                    LoggerModule.LogMessage("Подключение успешно!")

                    Dim sql As String = "EXECUTE [dbo].[sp_GET_GSM2MODUL]   @PCN, @NUM, @PARAM "

                    Using sqlCommand As New SqlCommand(sql, sqlConnection)
                        ' GLOBAL_PCNID, the module number and the filter go to the procedure as
                        ' integer parameters.
                        sqlCommand.Parameters.Add("@PCN", SqlDbType.Int).Value = GLOBAL_PCNID
                        sqlCommand.Parameters.Add("@NUM", SqlDbType.Int).Value = MmodulNum
                        sqlCommand.Parameters.Add("@PARAM", SqlDbType.Int).Value = FilterParam

                        dt.Load(Await sqlCommand.ExecuteReaderAsync())
                    End Using
                Catch ex As Exception
                    LoggerModule.LogMessage($"Ошибка подключения:  {ex.Message}")
                End Try
            End Using
        Catch ex As Exception
            LoggerModule.LogMessage($"Ошибка подключения:  {ex.Message}")
        End Try
        Return dt
    End Function

    Private Async Function StartLoadData(filter As Integer) As Task(Of Boolean)
        Dim success As Boolean = False

        ' Only a Nothing result shows the error box here; an empty table still binds.
        Dim dataTable As DataTable = Await StartLoadDataWithProgressBarAcceleration(filter)

        If dataTable IsNot Nothing Then
            ' The row-count test accepts zero rows, so binding depends only on the form still
            ' having a live handle.
            If Me.IsHandleCreated AndAlso Not Me.IsDisposed AndAlso dataTable.Rows.Count >= 0 Then
                DataGridView_Moduls.DataSource = dataTable
                success = True
            End If
        Else
            MessageBox.Show("Ошибка загрузки данных!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        Return success

    End Function
End Class
