' Handles the main form's grid, menu and status-bar events: it formats the module and event grids
' cell by cell, opens the module dialogs and keeps context-menu items in step with the selected
' row. The module grid's formatting reads the row's STATUS cell for every cell, and that online
' flag decides whether the LTE, WSIM and PROVIDER cells show decoded text or stay blank. A
' right-click first makes the clicked cell current, so the context menu's Opening handler and its
' commands all act on that row. Column order is restored on Load and saved on Closing. The form
' fields _cellFontBold and _cellFontRegular cache fonts across paints, and _MODUL_ID is set just
' before the configurator opens.
Imports System.ComponentModel

Partial Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' Checks menu items like radio buttons: only an item whose Tag converts to tagValue is
    ''' checked, and its text and colour are copied to the filter status label. Items with no Tag
    ''' are always unchecked. If no item matches, all are unchecked and the label keeps its old
    ''' text. If several match, the label shows the last one.
    ''' </summary>
    Private Sub SetCheckedMenuItem(parentMenu As ToolStripMenuItem, tagValue As Integer)
        For Each menuItem As ToolStripMenuItem In parentMenu.DropDownItems
            If menuItem.Tag IsNot Nothing AndAlso CInt(menuItem.Tag) = tagValue Then
                menuItem.Checked = True
                StatusLabel_Filter.Text = menuItem.Text
                StatusLabel_Filter.ForeColor = menuItem.ForeColor
            Else
                menuItem.Checked = False
            End If
        Next
    End Sub

    'Настройка клиента drarovex
    Private Sub НастройкаКлиентаDraroVexToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MenuItem_DraroVexConfig.Click
        ' Uses the form's default instance and sets the title each time before the modal show.
        frmConfigDraroVex.Text = "Настройка клиента DraroVex"
        frmConfigDraroVex.ShowDialog()
    End Sub

    ''' <summary>
    ''' Runs for each cell every time it is painted, so the work here stays light. The row's STATUS
    ''' cell is read even when another column is being formatted, because LTE, WSIM and PROVIDER are
    ''' shown only for online rows.
    ''' </summary>
    Private Sub DataGridView_Moduls_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) _
        Handles DataGridView_Moduls.CellFormatting
        Dim dataGridView As DataGridView = CType(sender, DataGridView)
        Dim gridcell = DataGridView_Moduls.Rows(e.RowIndex).Cells(e.ColumnIndex)

        ' A missing status leaves IsOnline False. This test compares the raw text, while the
        ' STATUS colouring below trims it first, so " ONLINE " turns green but still counts as
        ' offline for the other columns.
        Dim statusValue = dataGridView.Rows(e.RowIndex).Cells("STATUS").Value
        Dim IsOnline = False
        If statusValue IsNot Nothing Then
            If statusValue.ToString = "ONLINE" Then
                IsOnline = True
            Else
                IsOnline = False
            End If
        End If

        If dataGridView.Columns(e.ColumnIndex).Name = "STATUS" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            If e.Value IsNot Nothing AndAlso e.Value.ToString.Trim = "ONLINE" Then

                ' A selected cell is drawn with SelectionForeColor, so the status colour is put
                ' there to stay visible under the highlight.
                If gridcell.Selected Then
                    e.CellStyle.SelectionForeColor = ColorTranslator.FromHtml("#32CD32")
                Else
                    e.CellStyle.ForeColor = ColorTranslator.FromHtml("#32CD32")
                End If
            ElseIf e.Value IsNot Nothing AndAlso e.Value.ToString = "OFFLINE" Then

                If gridcell.Selected Then
                    e.CellStyle.SelectionForeColor = ColorTranslator.FromHtml("#f50a0a")
                Else
                    e.CellStyle.ForeColor = ColorTranslator.FromHtml("#f50a0a")
                End If
            End If
        End If

        ' The module number shown is the row's position in the grid, plus one, not the stored
        ' value. Row index 0 displays 1, and after a sort the numbers follow the visible order.
        If dataGridView.Columns(e.ColumnIndex).Name = "MODULN" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            If e.RowIndex >= 0 Then
                e.Value = e.RowIndex + 1
            End If
        End If

        ' Every cell is centred here, after the per-column settings above. A column that needs
        ' another alignment must be set after this line.
        e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' A Nothing LTE value returns early. That only skips branches for other columns, so
        ' nothing else is lost for this cell.
        If dataGridView.Columns(e.ColumnIndex).Name = "LTE" Then
            If e.Value Is Nothing Then
                Return
            End If

            If IsOnline Then
                ' Code 0 shows "2G", 1 shows "No GSM", 4 shows "ETH" and 5 shows "Wi-Fi". Codes 2
                ' and 3 both read "4G" and differ only by colour. Any other code keeps its raw
                ' text but still gets the bold font below.
                Select Case e.Value.ToString
                    Case "0"
                        e.Value = "2G"
                        e.CellStyle.ForeColor = ColorTranslator.FromHtml("#fd6161")
                        e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor


                    Case "1"
                        e.Value = "No GSM"
                        e.CellStyle.ForeColor = ColorTranslator.FromHtml("#000000")
                        e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor


                    Case "2"
                        e.Value = "4G"
                        e.CellStyle.ForeColor = ColorTranslator.FromHtml("#cfcfcf")
                        e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor


                    Case "3"
                        e.Value = "4G"
                        e.CellStyle.ForeColor = ColorTranslator.FromHtml("#32CD32")
                        e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor


                    Case "4"
                        e.Value = "ETH"
                        e.CellStyle.ForeColor = ColorTranslator.FromHtml("#ff00f7")
                        e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor


                    Case "5"
                        e.Value = "Wi-Fi"
                        e.CellStyle.ForeColor = ColorTranslator.FromHtml("#5e5bfb")
                        e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor


                End Select

                ' The bold font is built once from the grid's font and reused on every paint
                ' instead of being made per cell. A later change to the grid font is not picked
                ' up.
                If _cellFontBold Is Nothing Then
                    _cellFontBold = New Font(Me.DataGridView_Moduls.Font, FontStyle.Bold)
                End If

                e.CellStyle.Font = _cellFontBold

            Else

                ' Offline rows hide the connection type whatever code is stored.
                e.Value = ""

            End If

        End If


        If dataGridView.Columns(e.ColumnIndex).Name = "SIM" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter


        End If

        If dataGridView.Columns(e.ColumnIndex).Name = "WSIM" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            If IsOnline Then

                If e.Value IsNot Nothing Then

                    ' Value 1 or 2 shows "Одна" (one), 3 shows "Две" (two) and 0 shows "Нет"
                    ' (none). Any other value is displayed unchanged.
                    Select Case e.Value
                        Case = 1, 2
                            e.Value = "Одна"
                            e.CellStyle.ForeColor = ColorTranslator.FromHtml("#959d95")
                            e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor

                        Case = 3
                            e.Value = "Две"
                            e.CellStyle.ForeColor = ColorTranslator.FromHtml("#32CD32")
                            e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor

                        Case = 0
                            e.Value = "Нет"
                            e.CellStyle.ForeColor = ColorTranslator.FromHtml("#f50a0a")
                            e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor

                    End Select

                End If

            Else

                e.Value = ""

            End If

        End If

        If dataGridView.Columns(e.ColumnIndex).Name = "PROVIDER" Then

            If IsOnline Then
                ' An online row with a blank provider shows "не определен" (not determined). A
                ' Nothing value stays blank.
                If e.Value IsNot Nothing AndAlso e.Value.ToString.Trim = "" Then
                    e.Value = "не определен"
                End If
            Else

                e.Value = ""
            End If

        End If

    End Sub

    ''' <summary>
    ''' Header alignment is applied again after each binding, so columns created by the binding are
    ''' centred too.
    ''' </summary>
    Private Sub DataGridView_Moduls_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) _
        Handles DataGridView_Moduls.DataBindingComplete
        For Each column As DataGridViewColumn In DataGridView_Moduls.Columns
            column.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        Next

    End Sub

    'Menu_ReadConfig
    Private Sub Menu_ReadConfig_Click(sender As Object, e As EventArgs) Handles Menu_ReadConfig.Click
        ' Reads id, status, number and active SIM from the current row. The configurator opens
        ' only for an ONLINE module with an id above zero; otherwise the user is told the module
        ' is offline. The double-click handler below repeats this logic, so a change here must be
        ' made there as well.
        If DataGridView_Moduls.CurrentRow Is Nothing Then
            MessageBox.Show("Выберите строку!.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim modulID As String = DataGridView_Moduls("MODULID", DataGridView_Moduls.CurrentRow.Index).Value
        Dim Status As String = DataGridView_Moduls("STATUS", DataGridView_Moduls.CurrentRow.Index).Value
        Dim num_mod As String = DataGridView_Moduls("MODULNUM", DataGridView_Moduls.CurrentRow.Index).Value
        Dim ActiveSim As String = DataGridView_Moduls.CurrentRow.Cells("SIM").Value?.ToString()
        If Status = "ONLINE" AndAlso modulID > 0 Then

            ' Runs before _MODUL_ID is assigned, so a blocked attempt leaves the shared id as it
            ' was.
            If SimRotationGuard.BlockIfBusy(Me, modulID, num_mod) Then Exit Sub

            ' Set before the dialog is created, so any code reading _MODUL_ID while the dialog is
            ' open sees this row's id.
            _MODUL_ID = modulID
            Using dlg As New frmConfigurator
                dlg.lb_Active_SIM.Text = ActiveSim.ToString()
                dlg.MODULNUM = num_mod
                dlg.ShowDialog()
            End Using
        Else
            MessageBox.Show($"Выбранный Модуль # {num_mod}  OFFLINE!")
        End If
    End Sub

    'Menu_Respon
    Private Sub MenuItem_Respon_Click(sender As Object, e As EventArgs) Handles MenuItem_Respon.Click
        Using dlg As New frmRespons
            dlg.StartPosition = FormStartPosition.CenterParent
            dlg.ShowDialog(Me)
        End Using
    End Sub
    ''' <summary>
    ''' Adds rows from newTable that are not yet in existingTable; rows that already exist are not
    ''' updated. For example, existing keys {1,2} and new keys {2,3} add only row 3. Find uses
    ''' existingTable's own primary key, so both tables need the same key columns in the same order.
    ''' If newTable has no key, every row is imported and duplicates can appear.
    ''' </summary>
    Private Sub MergeDataTables(existingTable As DataTable, newTable As DataTable)

        For Each row As DataRow In newTable.Rows
            Dim keyColumns = newTable.PrimaryKey
            If keyColumns.Length > 0 Then
                Dim existingRow = existingTable.Rows.Find(
                keyColumns.Select(Function(c) row(c)).ToArray()
            )
                If existingRow Is Nothing Then
                    ' If the row doesn't exist, import it
                    existingTable.ImportRow(row)
                End If
            Else
                existingTable.ImportRow(row)
            End If
        Next
    End Sub

    'Menu_ShowEvents
    Private Sub Menu_ShowEvents_Click(sender As Object, e As EventArgs) Handles Menu_ShowEvents.Click

        ' Unlike the configurator check, this one tests the CON column and not STATUS. CON must
        ' equal 1 and the module number must be positive.
        If DataGridView_Moduls.CurrentRow Is Nothing Then
            MessageBox.Show("Выберите строку!.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Dim Num_Mod As String = DataGridView_Moduls("MODULNUM", DataGridView_Moduls.CurrentRow.Index).Value
        Dim STATUS As String = DataGridView_Moduls("CON", DataGridView_Moduls.CurrentRow.Index).Value

        If STATUS = 1 AndAlso Num_Mod > 0 Then
            ' Passes the opposite of the menu item's current checked state.
            Panel_Evants_Show(Not Menu_ShowEvents.Checked, Num_Mod)
        End If
    End Sub

    ''' <summary>
    ''' Renumbers the N column by row position, the same way as the module grid. It then colours
    ''' whole event rows by their EVENTTYPEID.
    ''' </summary>
    Private Sub DataGridView_Events_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) _
        Handles DataGridView_Events.CellFormatting
        Dim dataGridView As DataGridView = CType(sender, DataGridView)

        ' The number is replaced only when the cell has a value, so an empty N cell stays empty.
        If dataGridView.Columns(e.ColumnIndex).Name = "N" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            If e.Value IsNot Nothing Then
                If e.RowIndex >= 0 Then
                    e.Value = e.RowIndex + 1
                End If
            End If
        End If

        If dataGridView.Columns(e.ColumnIndex).Name = "EVENTTYPE" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            If e.Value IsNot Nothing Then
                Dim gridcell As DataGridViewCell = dataGridView.Rows(e.RowIndex).Cells("EVENTTYPEID")

                If gridcell.Value IsNot Nothing Then
                    Dim str = gridcell.Value.ToString
                    Select Case str
                        Case "0"
                            ' The colour goes on the row's DefaultCellStyle, so every cell in the
                            ' row takes it, not just EVENTTYPE. An id outside 0–4 leaves the
                            ' colour the row already had.
                            dataGridView.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Color.Silver

                        Case "1"
                            dataGridView.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Color.Crimson

                        Case "2"
                            dataGridView.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Color.Green

                        Case "3"
                            dataGridView.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Color.DarkBlue
                        Case "4"
                            dataGridView.Rows(e.RowIndex).DefaultCellStyle.ForeColor = Color.Black


                    End Select
                    ' Overrides the centring set above, but only when the row has an event type
                    ' id.
                    e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    If _cellFontRegular Is Nothing Then
                        _cellFontRegular = New Font(dataGridView.Font, FontStyle.Regular)
                    End If
                    e.CellStyle.Font = _cellFontRegular
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Keeps the events panel in step with row navigation. It passes False and the row being
    ''' entered, and does nothing while the grid has no current row.
    ''' </summary>
    Private Sub DataGridView_Moduls_RowEnter(sender As Object, e As DataGridViewCellEventArgs) _
        Handles DataGridView_Moduls.RowEnter
        Dim grid As DataGridView = CType(sender, DataGridView)
        If grid.CurrentRow IsNot Nothing Then


            ' CurrentRow is still the row being left while RowEnter runs.
            Dim num_mod = grid.Rows(e.RowIndex).Cells("MODULNUM").Value?.ToString()   ' Retrieve module number

            ' Update the events panel based on the current row selection
            Panel_Evants_Show(False, num_mod)
        End If
    End Sub

    ''' <summary>
    ''' Enables the context-menu items for the current row just before the menu shows. A non-zero
    ''' CON value enables the row commands, and Nothing or DBNull counts as zero. Copy, Edit and
    ''' Delete need only a non-empty grid. An empty grid disables everything set here.
    ''' </summary>
    Private Sub ContextMenuStrip_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStrip.Opening
        Dim grid As DataGridView = DataGridView_Moduls

        Dim Result = False
        If grid.Rows.Count > 0 AndAlso grid.Columns.Count >= 0 Then

            Dim soc = grid.Rows(grid.CurrentRow.Index).Cells("CON").Value
            If soc IsNot Nothing AndAlso Not IsDBNull(soc) Then
                Result = soc <> 0
            End If

            Menu_ReadConfig.Enabled = Result
            Menu_ShowEvents.Enabled = Result
            Menu_ResetModul.Enabled = Result
            Menu_Copy.Enabled = True
            Menu_Card.Enabled = Result

            Menu_EditModul.Enabled = True
            Menu_DeletModul.Enabled = True


        Else
            Menu_ReadConfig.Enabled = Result
            Menu_Card.Enabled = Result
            Menu_Copy.Enabled = False

            Menu_ShowEvents.Enabled = Result
            Menu_ResetModul.Enabled = Result
            Menu_EditModul.Enabled = False
            Menu_DeletModul.Enabled = False

        End If


    End Sub
    ''' <summary>
    ''' The three filter items share Filter, which receives the clicked item as sender.
    ''' </summary>
    Private Sub Menu_Filter_All_Click(sender As Object, e As EventArgs) Handles Menu_Filter_All.Click
        Filter(sender, e)
    End Sub

    Private Sub Menu_Filter_Online_Click(sender As Object, e As EventArgs) Handles Menu_Filter_Online.Click
        Filter(sender, e)
    End Sub

    Private Sub Menu_Filter_Offline_Click(sender As Object, e As EventArgs) Handles Menu_Filter_Offline.Click
        Filter(sender, e)
    End Sub

    Private Sub Menu_AddModul_Click(sender As Object, e As EventArgs) Handles Menu_AddModul.Click
        ' An empty IMEI and zero ids are passed for a new module; edit passes the current row's
        ' values instead.
        Add_Edit_modul("", 0, 0)
    End Sub

    ''' <summary>
    ''' Has no current-row check of its own. The context menu disables Edit when the grid has no
    ''' rows.
    ''' </summary>
    Private Sub Menu_EditModul_Click(sender As Object, e As EventArgs) Handles Menu_EditModul.Click

        ' Retrieve values from cells of the current row
        Dim modulId As Integer = DataGridView_Moduls("MODULID", DataGridView_Moduls.CurrentRow.Index).Value
        Dim IMEI As String = DataGridView_Moduls("IMEI", DataGridView_Moduls.CurrentRow.Index).Value
        Dim MODULNUM As String = DataGridView_Moduls("MODULNUM", DataGridView_Moduls.CurrentRow.Index).Value

        ' Call the Add_Edit_modul method with the retrieved values
        Add_Edit_modul(IMEI, modulId, MODULNUM)
    End Sub

    ''' <summary>
    ''' These three overloads forward their arguments to the matching frmSearchModul constructor and
    ''' show it modally.
    ''' </summary>
    Public Sub Search_Modul(search_type As Integer)
        Using dlg As New frmSearchModul(search_type)
            dlg.ShowDialog()
        End Using
    End Sub

    Public Sub Search_Modul(search_type As Integer, columnName As String)
        Using dlg As New frmSearchModul(search_type, columnName)
            dlg.ShowDialog()
        End Using
    End Sub

    Public Sub Search_Modul(search_type As Integer, columnHeaderText As String, columnName As String)
        Using dlg As New frmSearchModul(search_type, columnHeaderText, columnName)
            dlg.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Passes the current cell's column so the search dialog gets that column's header and name.
    ''' With no current cell it falls back to the overload without a column.
    ''' </summary>
    Private Sub Menu_SearchModul_Click(sender As Object, e As EventArgs) Handles Menu_SearchModul.Click
        Dim dataGridView As DataGridView = DataGridView_Moduls

        If dataGridView.CurrentCell IsNot Nothing Then
            Dim columnHeaderText As String = dataGridView.CurrentCell.OwningColumn.HeaderText
            Dim columnName As String = dataGridView.CurrentCell.OwningColumn.Name
            Search_Modul(1, columnHeaderText, columnName)
        Else
            Search_Modul(1)
        End If

    End Sub

    Private Sub ToolStripMenuItem_About_Click(sender As Object, e As EventArgs)
        frmLogin.ShowDialog()
    End Sub

    ''' <summary>
    ''' Restores the saved column order of both grids, then checks the filter menu item that matches
    ''' filter_param and shows it in the status bar.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadColumnOrder(DataGridView_Moduls)
        LoadColumnOrder(DataGridView_Events)

        SetCheckedMenuItem(Menu_Filter, filter_param)

    End Sub

    ''' <summary>
    ''' Has three states. Nothing shows "Параметры не заданы" in maroon. A True STATUS shows
    ''' "Активный:" with the IP, port, date and time in green. Otherwise the same details follow
    ''' "Ошибка подключения:" in red.
    ''' </summary>
    Private Sub UpdateStatusLabel(result As Sh_Status)
        If result IsNot Nothing Then
            If result.STATUS Then

                StatusLabel_SurgarStatus.Text =
                                               $"Активный: {result.IP} Port: {result.PORT} {result.DT.ToShortDateString()} {result.DT.ToShortTimeString()}"
                StatusLabel_SurgarStatus.ForeColor = Color.Green
            Else

                StatusLabel_SurgarStatus.Text =
                                               $"Ошибка подключения: {result.IP} Port: {result.PORT} {result.DT.ToShortDateString()} {result.DT.ToShortTimeString()}"
                StatusLabel_SurgarStatus.ForeColor = Color.Red
            End If
        Else

            StatusLabel_SurgarStatus.Text = $"Параметры не заданы"
            StatusLabel_SurgarStatus.ForeColor = Color.Maroon
        End If
    End Sub

    ''' <summary>
    ''' Opens the object card for the current row's MODULID through the ModulID property.
    ''' </summary>
    Private Sub Menu_Card_Click(sender As Object, e As EventArgs) Handles Menu_Card.Click
        If DataGridView_Moduls.CurrentRow Is Nothing Then
            MessageBox.Show("Выберите строку!.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        Dim modulId As String = DataGridView_Moduls("MODULID", DataGridView_Moduls.CurrentRow.Index).Value

        Dim Form_card = New frmObjectCard With {.ModulID = modulId}
        Form_card.ShowDialog()
    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        Using dlg As New frmAbout
            dlg.ShowDialog()
        End Using
    End Sub

    Private Sub MenuItem_SimRotationConfig_Click(sender As Object, e As EventArgs) Handles MenuItem_SimRotationConfig.Click
        ' A GLOBAL_PCNID of zero or less is treated as not set, and both SIM rotation dialogs
        ' refuse to open without it.
        If GLOBAL_PCNID <= 0 Then
            MessageBox.Show(Me, "ПЦН не определён. Войдите в программу заново.", "Внимание!",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Using dlg As New frmSimRotationConfig()
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub MenuItem_SimRotation_Click(sender As Object, e As EventArgs) Handles MenuItem_SimRotation.Click
        If GLOBAL_PCNID <= 0 Then
            MessageBox.Show(Me, "ПЦН не определён. Войдите в программу заново.", "Внимание!",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Using dlg As New frmSimRotation()
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub MenuItem_MobileAppConfig_Click(sender As Object, e As EventArgs) Handles MenuItem_MobileAppConfig.Click
        Using dlg As New DraroVex_Admin.frmMobileApp()
            dlg.ShowDialog()
        End Using
    End Sub

    Private Sub frmMain_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Перед закрытием формы сохраняем порядок столбцов
        SaveColumnOrder(DataGridView_Events)
        ' Both grids are saved here and restored in frmMain_Load, so a grid added to one list must
        ' be added to the other.
        SaveColumnOrder(DataGridView_Moduls)
    End Sub

    Private Sub MainMenuStrip_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles MainMenuStrip.ItemClicked

    End Sub

    Private Sub MenuItem_Evants_Click(sender As Object, e As EventArgs) Handles MenuItem_Evants.Click
        Using dlg As New frmEvent
            dlg.ShowDialog()
        End Using
    End Sub

    ' Function to copy the currently selected cell in the DataGridView
    Private Sub CopyCellUnderCursorToClipboard(grid As DataGridView)
        ' If there's a current cell selected, copy its value to the clipboard
        If grid.CurrentCell IsNot Nothing AndAlso grid.CurrentCell.Value IsNot Nothing AndAlso Not String.IsNullOrEmpty(grid.CurrentCell.Value.ToString()) Then
            ' Empty or null values are skipped. Clipboard.SetText rejects an empty string, so
            ' copying it would throw.
            Clipboard.SetText(grid.CurrentCell.Value.ToString())
        End If
    End Sub
    Private Sub Menu_Copy_Click(sender As Object, e As EventArgs) Handles Menu_Copy.Click
        CopyCellUnderCursorToClipboard(DataGridView_Moduls)
    End Sub

    ' Event handler to select the cell the user right-clicks on
    Private Sub DataGridView_Moduls_MouseDown(sender As Object, e As MouseEventArgs) Handles DataGridView_Moduls.MouseDown
        ' A right-click makes the clicked cell current before the context menu opens. This way
        ' Opening, Copy and the other row commands act on the clicked row, not the previously
        ' selected one. Clicks outside any row leave the selection alone.
        Dim grid As DataGridView = CType(sender, DataGridView)
        ' Check if the right mouse button was pressed
        If e.Button = MouseButtons.Right Then
            ' Get the DataGridView cell under the current mouse position
            Dim hitTestInfo As DataGridView.HitTestInfo = grid.HitTest(e.X, e.Y)
            If hitTestInfo.RowIndex >= 0 Then
                ' Select the cell that the user right-clicked on
                grid.Rows(hitTestInfo.RowIndex).Selected = True
                ' A click on the row header (column -1) makes the row's first shown cell current.
                Dim column As Integer = If(hitTestInfo.ColumnIndex >= 0, hitTestInfo.ColumnIndex, grid.FirstDisplayedScrollingColumnIndex)
                grid.Columns(column).Selected = True
                grid.CurrentCell = grid.Rows(hitTestInfo.RowIndex).Cells(column)
            End If
        End If
    End Sub

    Private Sub DataGridView_Moduls_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles _
        DataGridView_Moduls.CellDoubleClick
        ' Double-clicks on headers, where an index is negative, are ignored.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
            Dim grid As DataGridView = CType(sender, DataGridView)

            If grid.CurrentRow Is Nothing Then
                MessageBox.Show("Выберите строку!.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Follows the same steps as Menu_ReadConfig_Click: the ONLINE and positive-id check,
            ' the SimRotationGuard check, setting _MODUL_ID, then the modal configurator.
            Dim modulID As String = grid("MODULID", grid.CurrentRow.Index).Value
            Dim Status As String = grid("STATUS", grid.CurrentRow.Index).Value
            Dim num_mod As String = grid("MODULNUM", grid.CurrentRow.Index).Value
            Dim ActiveSim As String = grid.CurrentRow.Cells("SIM").Value?.ToString()

            If Status = "ONLINE" AndAlso modulID > 0 Then

                If SimRotationGuard.BlockIfBusy(Me, modulID, num_mod) Then Exit Sub

                _MODUL_ID = modulID
                Using dlg As New frmConfigurator
                    dlg.lb_Active_SIM.Text = ActiveSim.ToString()
                    dlg.MODULNUM = num_mod
                    dlg.ShowDialog()
                End Using
            Else
                MessageBox.Show($"Выбранный Модуль # {num_mod}  OFFLINE!")
            End If

        End If


    End Sub

End Class
