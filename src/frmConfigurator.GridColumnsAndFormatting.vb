' Sets up the user grid's columns and controls how the zone and user grids display and accept
' edits. Which columns appear depends on the module-type checks IsProxy and IsParadox and on
' SectionCount, all shared form state. On the zone grid, CellFormatting turns stored numeric codes
' into labels, and CellPainting blanks and locks cells that don't apply to a row.
' EditingControlShowing attaches handlers to the grid's editing controls and records
' currentColumnIndex, which ComboBox_SelectionChanged reads to write ZONETYPE or CONPARAM back and
' reset the row. UpdateZoneState copies live values from dt_ZONESTATE into status cells, and
' SaveSectionConrolState keeps the SectionState list and the section labels in step.
Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.ServiceProcess
Imports Newtonsoft.Json.Linq

Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the user grid from scratch, so calling it twice does not duplicate columns. The
    ''' order of Add calls sets the on-screen order: number, password, eight section checkboxes, the
    ''' four flag columns, then a hidden copy of the password. All eight section columns are always
    ''' created, so their names exist whatever SectionCount is. For example, SectionCount = 3 hides
    ''' USER_SECTION_4 through USER_SECTION_8.
    ''' </summary>
    Public Sub DataGridView_Users_Columns_Add()
        DataGridView_Users.Columns.Clear()
        Dim CL1 As New DataGridViewTextBoxColumn With {
            .Name = "USERNUM",
            .DataPropertyName = "USERNUM",
            .HeaderText = "№ пользователя",
            .Width = 90,
            .ReadOnly = True
        }
        DataGridView_Users.Columns.Add(CL1)
        Dim CL2 As New DataGridViewTextBoxColumn With {
            .Name = "PWD",
            .DataPropertyName = "PWD",
            .HeaderText = "Пароль",
            .Width = 80,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        }
        ' For proxy modules the password cannot be edited in the grid and gets a wider column.
        If IsProxy(ModulType) Then
            CL2.ReadOnly = True
            CL2.Width = 130
        End If
        DataGridView_Users.Columns.Add(CL2)
        For I As Integer = 1 To 8
            ' The column Name uses the USER_SECTION_ prefix, but binding goes through
            ' DataPropertyName, so the data field is SECTION_n.
            Dim CL_SEC_ITEM As New DataGridViewCheckBoxColumn With {
                .Name = $"USER_SECTION_{I.ToString}",
                .DataPropertyName = $"SECTION_{I.ToString}",
                .HeaderText = $"Раздел {I.ToString}",
                .Width = 60,
                .ReadOnly = False
            }
            If I > SectionCount Then
                CL_SEC_ITEM.Visible = False
            End If
            DataGridView_Users.Columns.Add(CL_SEC_ITEM)
        Next
        Dim CL6 As New DataGridViewCheckBoxColumn With {
            .Name = "DURESS",
            .DataPropertyName = "DURESS",
            .HeaderText = "Код принуждения",
            .Width = 80
        }
        If IsProxy(ModulType) Then
            CL6.Visible = False
        End If
        DataGridView_Users.Columns.Add(CL6)
        Dim CL7 As New DataGridViewCheckBoxColumn With {
            .Name = "FORCE_STAY",
            .DataPropertyName = "FORCE_STAY",
            .HeaderText = "Постановка с наруш зонами",
            .Width = 100
        }
        ' For proxy modules this column shows only in module group 3. For other module types the
        ' column keeps its default visibility.
        If IsProxy(ModulType) Then
            If ModulGroup = 3 Then
                CL7.Visible = True
            Else
                CL7.Visible = False
            End If
        End If
        DataGridView_Users.Columns.Add(CL7)
        Dim CL8 As New DataGridViewCheckBoxColumn With {
            .Name = "KEYFOB_SA",
            .DataPropertyName = "KEYFOB_SA",
            .HeaderText = "Пост./Снаятие Брелком",
            .Width = 120,
            .ReadOnly = True
        }
        If IsProxy(ModulType) Then
            CL8.Visible = False
        End If
        DataGridView_Users.Columns.Add(CL8)
        Dim CL9 As New DataGridViewCheckBoxColumn With {
            .Name = "KEYFOB_ALARM",
            .DataPropertyName = "KEYFOB_ALARM",
            .HeaderText = "Тревожная кнопка на брелке",
            .Width = 120,
            .ReadOnly = True
        }
        If IsProxy(ModulType) Then
            CL9.Visible = False
        End If
        DataGridView_Users.Columns.Add(CL9)
        ' A second hidden column bound to the same PWD field, so each row also carries the
        ' password under the column name PWD_READY.
        Dim CL10 As New DataGridViewTextBoxColumn With {
            .Name = "PWD_READY",
            .DataPropertyName = "PWD",
            .HeaderText = "PWD_READY",
            .Width = 80,
            .Visible = False
            }
        DataGridView_Users.Columns.Add(CL10)
    End Sub

    ''' <summary>
    ''' Removes the item only when the column resolves and still contains it, so repeated calls with
    ''' the same item do nothing further.
    ''' </summary>
    Private Sub RemoveItemFromComboBoxColumn(columnName As String, itemToRemove As String)
        Dim column As DataGridViewComboBoxColumn = DirectCast(DataGridView_Zone.Columns(columnName), DataGridViewComboBoxColumn)

        If column IsNot Nothing AndAlso column.Items.Contains(itemToRemove) Then
            column.Items.Remove(itemToRemove)
        End If
    End Sub

    ''' <summary>
    ''' SectionNum is 1-based and maps to SectionState index SectionNum - 1. When that index is past
    ''' the end, the value is appended, so it lands at SectionNum - 1 only if the list already holds
    ''' SectionNum - 1 entries. For example, Count = 2 with SectionNum = 3 stores it at index 2.
    ''' </summary>
    Private Sub SaveSectionConrolState(SectionNum As Integer, SState As Integer)
        Dim LabelName As String = "lb_section_state_" & SectionNum
        If SectionNum - 1 >= SectionState.Count Then
            SectionState.Add(SState)
        Else
            SectionState.Item(SectionNum - 1) = SState
        End If
        ' Searches nested containers too. For section 3 it looks for a control named
        ' "lb_section_state_3". If no such label exists, only the list is updated.
        Dim isection As Label = DirectCast(Controls.Find(LabelName, True).FirstOrDefault, Label)
        If isection IsNot Nothing Then
            With isection
                .ContextMenuStrip = ContextMenuStripArm
                ' The section number travels in Tag, next to the context menu that all section
                ' labels share.
                .Tag = SectionNum
                ' Any state other than Disarmed or Armed leaves the label's text and color
                ' unchanged.
                Select Case SState
                    Case ZenlaRia.SectionState.Disarmed
                        .Text = $"#{SectionNum} снят"
                        .BackColor = Color.DarkSeaGreen
                    Case ZenlaRia.SectionState.Armed
                        .Text = $"#{SectionNum} охр"
                        .BackColor = Color.LightCoral
                End Select
            End With
        End If
    End Sub

    ''' <summary>
    ''' Item order is significant because CellFormatting and ComboBox_SelectionChanged treat
    ''' ZONETYPE as an index into Items. For Paradox there are two entries, and index 1 is the
    ''' round-the-clock one. For other modules index 1 is the variable type and index 2 is
    ''' round-the-clock.
    ''' </summary>
    Private Sub SetupComboBoxColumn(grid As DataGridView)
        Dim ZONETYPE_CMBX As DataGridViewComboBoxColumn = TryCast(grid.Columns("ZONETYPEVIEW"), DataGridViewComboBoxColumn)

        If ZONETYPE_CMBX IsNot Nothing Then
            ZONETYPE_CMBX.Items.Clear()
            If IsParadox(ModulType) Then
                ZONETYPE_CMBX.Items.Add("Выключена")
                ZONETYPE_CMBX.Items.Add("Круглосуточная")
            Else
                ZONETYPE_CMBX.Items.Add("Выключена")
                ZONETYPE_CMBX.Items.Add("Переменная")
                ZONETYPE_CMBX.Items.Add("Круглосуточная")
            End If
        Else
            MessageBox.Show("Столбец 'ZONETYPEVIEW' не найден в DataGridView!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub DataGridView_Zone_CellFormatting(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridView_Zone.CellFormatting
        Dim MyGrid As DataGridView = CType(Sender, DataGridView)
        ' The display column shows the combo item at position ZONETYPE. For example, on a
        ' non-Paradox module ZONETYPE 2 shows the third item. A value outside the item range
        ' leaves the cell's own value in place.
        If e.ColumnIndex = MyGrid.Columns("ZONETYPEVIEW").Index Then
            Dim ValueKey As Integer = Convert.ToInt32(MyGrid.Rows(e.RowIndex).Cells("ZONETYPE").Value)
            Dim cmbcolumn As DataGridViewComboBoxColumn = CType(MyGrid.Columns("ZONETYPEVIEW"), DataGridViewComboBoxColumn)
            If ValueKey >= 0 AndAlso ValueKey < cmbcolumn.Items.Count Then
                e.Value = cmbcolumn.Items.Item(ValueKey)
            End If
        End If
        ' RTR code "1" shows as yes, while both "0" and "-1" show as no. Any other value is
        ' displayed unchanged.
        If MyGrid.Columns(e.ColumnIndex).Name = "RTR" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            If e.Value IsNot Nothing AndAlso e.Value.ToString() = "1" Then
                e.Value = "ДА"
            ElseIf e.Value IsNot Nothing AndAlso e.Value.ToString() = "-1" Then
                e.Value = "Нет"
            ElseIf e.Value IsNot Nothing AndAlso e.Value.ToString() = "0" Then
                e.Value = "Нет"
            End If
        End If
        If MyGrid.Columns(e.ColumnIndex).Name = "SENSORTYPE" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' A SENSORID above 0 marks a wireless zone; a NULL one counts as wired. A wired label
            ' is shown only for enabled zones, and disabled ones keep the raw value.
            If Not IsDBNull(MyGrid.Rows(e.RowIndex).Cells("SENSORID").Value) AndAlso Convert.ToInt32(MyGrid.Rows(e.RowIndex).Cells("SENSORID").Value) > 0 Then
                e.Value = "Беспровод."
                e.CellStyle.ForeColor = Color.Green
            Else
                ' A wired zone whose ZONETYPE is 0 gets no label, matching the cells CellPainting
                ' blanks for such zones.
                If MyGrid.Rows(e.RowIndex).Cells("ZONETYPE").Value <> 0 Then
                    e.Value = "Проводной"
                    e.CellStyle.ForeColor = Color.Gray
                End If
            End If
        End If
        If New String() {"RESTORETIMEOUT", "ENTRYTIMEOUT", "EXITTIMEOUT"}.Contains(MyGrid.Columns(e.ColumnIndex).Name) Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        ' Only the value "1" gets the enabled label. Every other value, including 0 and -1, is
        ' displayed as an empty string.
        If MyGrid.Columns(e.ColumnIndex).Name = "MON" Then
            If e.Value IsNot Nothing AndAlso e.Value.ToString() = "1" Then
                e.Value = "Включен"
                e.CellStyle.ForeColor = Color.Green
                e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            Else
                e.Value = ""
            End If
        End If
        ' CONPARAM is a 1-based position in the CONPARAMS combo cell's items; CONPARAM 2 selects
        ' Items(1). Zero, negative or too-large values leave the cell alone. This writes the
        ' cell's Value itself rather than only the formatted e.Value.
        If MyGrid.Columns(e.ColumnIndex).Name = "CONPARAMS" Then
            Dim cell As DataGridViewComboBoxCell = DirectCast(MyGrid.Rows(e.RowIndex).Cells("CONPARAMS"), DataGridViewComboBoxCell)
            Dim conparam_num As Integer = Convert.ToInt32(MyGrid.Rows(e.RowIndex).Cells("CONPARAM").Value)
            If conparam_num > 0 AndAlso conparam_num <= cell.Items.Count Then
                cell.Value = cell.Items(conparam_num - 1)
            End If
        End If
    End Sub

    Private Sub UpdateZoneState()
        ' For each live state row, the grid rows are scanned for a matching zone number, compared
        ' as strings.
        For Each row As DataRow In dt_ZONESTATE.Rows
            Dim ZoneNum As String = row("ZONENUM")
            Dim Ssost As Integer = row("ZONE_STATE")
            Dim SLost As Integer = row("ZONE_LOST")
            For Each DR As DataGridViewRow In DataGridView_Zone.Rows
                If DR.Cells("ZONENUM").Value?.ToString() = ZoneNum Then
                    ' Status cells that hold DBNull are never written here.
                    If Not IsDBNull(DR.Cells("SENSOR_STATUS").Value) Then
                        With DR.Cells("SENSOR_STATUS")
                            ' A lost flag of 1 takes priority. Otherwise the connected label
                            ' appears only for a positive SENSORID, and in every other case the
                            ' cell keeps its previous text.
                            If SLost = 1 Then
                                .Value = "Потеря"
                                .Style.ForeColor = Color.Red
                            ElseIf Not IsDBNull(DR.Cells("SENSORID").Value) Then
                                Dim sensorid As Integer = DR.Cells("SENSORID").Value?.ToString()
                                If sensorid > 0 Then
                                    .Value = "На связи"
                                    .Style.ForeColor = Color.Green
                                End If
                            End If
                            .Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        End With
                    End If
                    If Not IsDBNull(DR.Cells("ZONESTATUS").Value) Then
                        With DR.Cells("ZONESTATUS")
                            ' ZONE_STATE -1 clears the text, 1 shows a break in red and 0 shows
                            ' normal in green. Other codes leave the text unchanged but still
                            ' centre it.
                            Select Case Ssost
                                Case -1
                                    .Value = ""
                                Case 1
                                    .Value = "Обрыв"
                                    .Style.ForeColor = Color.Red
                                Case 0
                                    .Value = "Норма"
                                    .Style.ForeColor = Color.Green
                            End Select
                            .Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        End With
                        ' The scan stops at the first matching row, but only when its ZONESTATUS
                        ' was non-null. If it was DBNull, later rows with the same number are
                        ' still checked.
                        Exit For
                    End If
                End If
            Next
        Next
    End Sub

    Private Sub DataGridView_Zone_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DataGridView_Zone.DataBindingComplete
        ' Runs after every rebind, so order and visibility are reapplied each time the data source
        ' changes.
        SetColumnOrder()
    End Sub

    ''' <summary>
    ''' A column's place in ColumnForSort becomes its DisplayIndex, so that array defines the
    ''' left-to-right order. This method only ever hides columns, and it makes the grid visible only
    ''' after arranging it.
    ''' </summary>
    Private Sub SetColumnOrder()
        For I As Integer = 0 To ColumnForSort.Length - 1
            DataGridView_Zone.Columns(ColumnForSort(I)).DisplayIndex = I
            If IsParadox(ModulType) Then
                If HideColumnsForParadox.Contains(ColumnForSort(I)) Then
                    DataGridView_Zone.Columns(ColumnForSort(I)).Visible = False
                End If
            End If
        Next
        For I As Integer = 1 To 8
            Dim ColumnName As String = $"SECTION_{I}"
            If I > SectionCount Then
                ' Section columns past SectionCount are hidden. For example, SectionCount = 4
                ' hides SECTION_5 to SECTION_8.
                DataGridView_Zone.Columns(ColumnName).Visible = False
            End If
        Next
        DataGridView_Zone.Visible = True
    End Sub

    ''' <summary>
    ''' Locking is done at paint time: each repaint sets a cell's ReadOnly from the row's current
    ''' values. Setting e.Handled after painting only the background leaves the cell visually empty.
    ''' </summary>
    Private Sub DataGridView_Zone_CellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DataGridView_Zone.CellPainting
        Dim MyGrid As DataGridView = CType(sender, DataGridView)
        Dim columns_zone As String() = {"RESTORETIMEOUT", "ENTRYTIMEOUT", "EXITTIMEOUT", "ENTRANCE", "BYPASS", "ZONESTATUS", "RTR", "MON", "CONPARAMS", "SENSORTYPE"}
        ' For a zone whose ZONETYPE is 0, these parameter columns are blanked and locked. Any
        ' other zone type unlocks them.
        If e.RowIndex >= 0 AndAlso columns_zone.Contains(MyGrid.Columns(e.ColumnIndex).Name) AndAlso Not IsDBNull(MyGrid.Rows(e.RowIndex).Cells("ZONETYPE").Value) Then
            If MyGrid.Rows(e.RowIndex).Cells("ZONETYPE").Value = 0 Then
                MyGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly = True
                e.PaintBackground(e.ClipBounds, True)
                e.Handled = True
            Else
                MyGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly = False
            End If
        End If
        Dim columns_section As String() = {"SECTION_1", "SECTION_2", "SECTION_3", "SECTION_4", "SECTION_5", "SECTION_6", "SECTION_7", "SECTION_8"}
        If e.RowIndex >= 0 AndAlso columns_section.Contains(MyGrid.Columns(e.ColumnIndex).Name) AndAlso Not IsDBNull(MyGrid.Rows(e.RowIndex).Cells("ZONETYPE").Value) Then
            ' Col_State is zero-based, so SECTION_4 gives 3. With SectionCount = 3, the test 3 >=
            ' 3 locks it. Or evaluates both conditions.
            Dim Col_State As Integer = Array.IndexOf(columns_section, MyGrid.Columns(e.ColumnIndex).Name)
            If MyGrid.Rows(e.RowIndex).Cells("ZONETYPE").Value = 0 Or Col_State >= SectionCount Then
                MyGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly = True
                e.PaintBackground(e.ClipBounds, True)
                e.Handled = True
            Else
                MyGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly = False
            End If
        End If
        ' This block runs after the zone-type block, so a SENSORID of zero or less re-locks and
        ' blanks CONPARAMS even after that block unlocked it. A DBNull SENSORID leaves the earlier
        ' result.
        If e.RowIndex >= 0 AndAlso (e.ColumnIndex = MyGrid.Columns("CONPARAMS").Index) Then
            Dim SensorId As Object = MyGrid.Rows(e.RowIndex).Cells("SENSORID").Value
            If Not IsDBNull(SensorId) Then
                If Convert.ToInt32(SensorId) <= 0 Then
                    MyGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly = True
                    e.PaintBackground(e.ClipBounds, True)
                    e.Handled = True
                End If
            End If
        End If
        ' A MON of -1 is drawn blank, but the cell's ReadOnly flag is left as the earlier block
        ' set it.
        If e.RowIndex >= 0 AndAlso (e.ColumnIndex = MyGrid.Columns("MON").Index) Then
            Dim Mon As Object = MyGrid.Rows(e.RowIndex).Cells("MON").Value
            If Not IsDBNull(Mon) Then
                If Convert.ToInt32(Mon) = -1 Then
                    e.PaintBackground(e.ClipBounds, True)
                    e.Handled = True
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' The grid reuses one combo editing control for every combo column. The target column
    ''' therefore comes from currentColumnIndex, saved in EditingControlShowing, rather than from
    ''' the control.
    ''' </summary>
    Private Sub ComboBox_SelectionChanged(sender As Object, e As EventArgs)
        Dim comboBox As ComboBox = DirectCast(sender, ComboBox)
        Dim selectedItem As Object = comboBox.SelectedItem
        Dim selectedValue As Integer = comboBox.SelectedIndex
        Dim RowIndex As Integer = DataGridView_Zone.CurrentCell.RowIndex
        Dim CurColumnIndex As Integer = currentColumnIndex
        If CurColumnIndex = DataGridView_Zone.Columns("ZONETYPEVIEW").Index Then
            ' ZONETYPE stores SelectedIndex, the same index CellFormatting uses to pick the
            ' displayed item. Resetting sections and repainting the row lets CellPainting re-lock
            ' or unlock its cells at once.
            DataGridView_Zone.Rows(RowIndex).Cells("ZONETYPE").Value = selectedValue
            UpdateSectionState(RowIndex, ModulType, selectedValue)
            DataGridView_Zone.InvalidateRow(RowIndex)
        ElseIf CurColumnIndex = DataGridView_Zone.Columns("CONPARAMS").Index Then
            ' Stored as index + 1, so CONPARAM stays the 1-based value CellFormatting expects.
            DataGridView_Zone.Rows(RowIndex).Cells("CONPARAM").Value = selectedValue + 1
        End If

    End Sub

    ''' <summary>
    ''' A zone type of 0 clears every section checkbox. Any other type checks only section 1. Only
    ''' the first min(SectionCount, 8) sections are touched; SectionCount 3 writes SECTION_1 to
    ''' SECTION_3, and 0 writes none. The timeouts are reset to 10, 0 and 0 whatever the type.
    ''' Out-of-range row indexes change nothing.
    ''' </summary>
    Public Sub UpdateSectionState(rowindex As Integer, modulType As Integer, selval As Integer)
        Dim columns_section As String() = {"SECTION_1", "SECTION_2", "SECTION_3", "SECTION_4", "SECTION_5", "SECTION_6", "SECTION_7", "SECTION_8"}
        If rowindex >= 0 AndAlso rowindex < DataGridView_Zone.Rows.Count Then
            For sectionNum As Integer = 0 To Math.Min(SectionCount - 1, columns_section.Length - 1)
                If selval = 0 Then
                    DataGridView_Zone.Rows(rowindex).Cells(columns_section(sectionNum)).Value = 0
                Else
                    DataGridView_Zone.Rows(rowindex).Cells(columns_section(sectionNum)).Value = If(sectionNum = 0, 1, 0)
                End If
            Next
            With DataGridView_Zone.Rows(rowindex)
                .Cells("RESTORETIMEOUT").Value = 10
                .Cells("ENTRYTIMEOUT").Value = 0
                .Cells("EXITTIMEOUT").Value = 0
            End With
        End If
    End Sub

    Private Sub DataGridView_Zone_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles DataGridView_Zone.EditingControlShowing
        Dim MyGrid As DataGridView = CType(sender, DataGridView)
        ' Records the column now being edited so the shared commit handler knows which field to
        ' write.
        If TypeOf e.Control Is ComboBox AndAlso TypeOf MyGrid.Columns(MyGrid.CurrentCell.ColumnIndex) Is DataGridViewComboBoxColumn Then
            Dim comboBox As ComboBox = DirectCast(e.Control, ComboBox)
            currentColumnIndex = MyGrid.CurrentCell.ColumnIndex
            If Not handlerAttached Then
                ' The timeout editors below clear the flag, so the handler is removed before it is
                ' added again and SelectionChangeCommitted stays subscribed once.
                RemoveHandler comboBox.SelectionChangeCommitted, AddressOf ComboBox_SelectionChanged
                AddHandler comboBox.SelectionChangeCommitted, AddressOf ComboBox_SelectionChanged
                handlerAttached = True
            End If
        End If
        ' Parallel arrays: RESTORETIMEOUT is capped at 180, and ENTRYTIMEOUT and EXITTIMEOUT at
        ' 240. The cap travels in the editor's Tag to TimeoutTextBox_TextChanged.
        Dim ColumnStringsMaxs As String() = {"RESTORETIMEOUT", "ENTRYTIMEOUT", "EXITTIMEOUT"}
        Dim intValues As Integer() = {180, 240, 240}
        Dim index As Integer = Array.IndexOf(ColumnStringsMaxs, MyGrid.Columns(MyGrid.CurrentCell.ColumnIndex).Name)
        If index >= 0 Then
            Dim textBox As TextBox = TryCast(e.Control, TextBox)
            If textBox IsNot Nothing Then
                textBox.Tag = intValues(index)
                handlerAttached = False
                ' Removing before adding keeps exactly one subscription per handler on the reused
                ' editing control.
                RemoveHandler textBox.KeyPress, AddressOf TextBox_KeyPress
                RemoveHandler textBox.TextChanged, AddressOf TimeoutTextBox_TextChanged
                AddHandler textBox.KeyPress, AddressOf TextBox_KeyPress
                AddHandler textBox.TextChanged, AddressOf TimeoutTextBox_TextChanged
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clamps typed values to the cap held in Tag. With a cap of 240, entering "250" replaces the
    ''' text with "240" and moves the caret to the end. The assignment raises TextChanged again, but
    ''' the new value no longer exceeds the cap. Empty or non-numeric text passes through untouched.
    ''' </summary>
    Private Sub TimeoutTextBox_TextChanged(sender As Object, e As EventArgs)
        Dim textBox As TextBox = DirectCast(sender, TextBox)
        If textBox.Tag IsNot Nothing Then
            Dim Maxval As Integer = CInt(textBox.Tag)
            Dim ss As String = textBox.Text
            Dim m As Integer = 0
            If Integer.TryParse(ss, m) Then
                If CInt(textBox.Text) > Maxval Then
                    textBox.Text = Maxval.ToString()
                    textBox.SelectionStart = textBox.Text.Length
                End If
            End If
        End If
    End Sub

    Private Sub DataGridView_Users_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles DataGridView_Users.DataBindingComplete
        Dim MyGrid As DataGridView = CType(sender, DataGridView)
        ' Every user column gets centred headers and cannot be sorted by clicking its header.
        For Each col As DataGridViewColumn In MyGrid.Columns
            col.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            col.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub

    Private Sub DataGridView_Users_CellFormatting(ByVal Sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridView_Users.CellFormatting
        Dim MyGrid As DataGridView = CType(Sender, DataGridView)
        If MyGrid.Columns(e.ColumnIndex).Name = "USERNUM" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        If MyGrid.Columns(e.ColumnIndex).Name = "PWD" Then
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            ' Only the display is masked: four-character passwords appear as asterisks from the
            ' second row on. Row 0 and passwords of other lengths show as stored.
            If e.Value IsNot Nothing AndAlso e.RowIndex >= 1 AndAlso Len(e.Value.ToString()) = 4 Then
                e.Value = "****"
            End If
        End If
    End Sub

    Private Sub DataGridView_Users_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles DataGridView_Users.EditingControlShowing
        Dim MyGrid As DataGridView = CType(sender, DataGridView)
        Dim columns_section As String() = {"PWD"}
        If columns_section.Contains(MyGrid.Columns(MyGrid.CurrentCell.ColumnIndex).Name) Then
            Dim tb As TextBox = TryCast(e.Control, TextBox)
            If tb IsNot Nothing Then
                ' Same remove-then-add pattern as the zone grid, so repeated edits don't stack
                ' handlers on the reused text box.
                RemoveHandler tb.KeyPress, AddressOf TextBox_KeyPress
                RemoveHandler tb.TextChanged, AddressOf TextBox_TextChanged
                AddHandler tb.KeyPress, AddressOf TextBox_KeyPress
                AddHandler tb.TextChanged, AddressOf TextBox_TextChanged
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared by the password and timeout editors. For non-proxy modules only digits and Backspace
    ''' get through, while proxy modules accept any key.
    ''' </summary>
    Private Sub TextBox_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim SSimvol As Char = e.KeyChar
        If Not IsProxy(ModulType) Then
            If Not Char.IsDigit(SSimvol) AndAlso SSimvol <> ControlChars.Back Then e.Handled = True
        End If
    End Sub

End Class
