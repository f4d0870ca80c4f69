Imports System.Threading
Imports MaterialSkin
Imports MaterialSkin.Controls
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text.Json
Imports System.Text.Encoding

Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

    Public Class Request
        Public Property SID As String
        Public Property MODUL As Integer
        Public Property PACKET As Integer
        Public Property NEWPACKET As Integer
        Public Property FIELDNAME As String
        Public Property SUBNAME As String
        Public Property VAL As Integer
    End Class
    ''' <summary>
    ''' ERR_CODE -1 means no result has arrived yet; Action starts with it and with the timeout text
    ''' in DEF.
    ''' </summary>
    Public Class ActionRes
        Public Property EVT As String
        Public Property DONE As Integer
        Public Property ERR_CODE As Integer
        Public Property DEF As String
    End Class


#Region "КОМАНДЫ"
#Region "РАСШИРЕННЫЕ КОНТЕКСТНЫЕ МЕНЮ"
#Region "Контекстное меню постановки на охрануи и снятие с охраны"
    ''' <summary>
    ''' Each section label's Tag holds its 1-based section number, so Tag - 1 indexes both the
    ''' GetSectionsAllResult list and SectionState. If no zone row uses the section, both items are
    ''' disabled. Otherwise exactly one is enabled: Arm when the section is Disarmed, Disarm in any
    ''' other state. For example, Tag 3 reads entry 2, which matches the third SECTION_ column in
    ''' the zone grid's column order.
    ''' </summary>
    Private Sub ContextMenuStripArm_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripArm.Opening

        Dim sourceControl As Label = TryCast(ContextMenuStripArm.SourceControl, Label)
        Dim ZoneResult As List(Of Integer) = GetSectionsAllResult() '-- Выясняем, в каких зонах присутствует раздел
        Dim SectionIndex As Integer = sourceControl.Tag - 1
        If ZoneResult(SectionIndex) = 0 Then
            ToolStripMenuItem_Disarm.Enabled = False
            ToolStripMenuItem_Arm.Enabled = False
        Else
            ToolStripMenuItem_Disarm.Enabled = If(SectionState(SectionIndex) = ZenlaRia.SectionState.Disarmed, False, True)
            ToolStripMenuItem_Arm.Enabled = If(SectionState(SectionIndex) = ZenlaRia.SectionState.Disarmed, True, False)
        End If

    End Sub

    ''' <summary>
    ''' Passes the section's current state and its 1-based Tag to SectionAction, with False as the
    ''' third argument.
    ''' </summary>
    Private Sub ToolStripMenuItem_Arm_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_Arm.Click
        Dim sourceControl As Label = TryCast(ContextMenuStripArm.SourceControl, Label)
        SectionAction(SectionState(sourceControl.Tag - 1), sourceControl.Tag, False)
    End Sub

    ''' <summary>
    ''' Makes the same SectionAction call as the Arm handler, with the current state, the 1-based
    ''' Tag and False.
    ''' </summary>
    Private Sub ToolStripMenuItem_Disarm_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_Disarm.Click
        '-- Снятие с охраны 
        Dim sourceControl As Label = TryCast(ContextMenuStripArm.SourceControl, Label)
        SectionAction(SectionState(sourceControl.Tag - 1), sourceControl.Tag, False)
    End Sub
#End Region

#Region "Контекстное меню добавления/изменения/удаления пароля"

    ''' <summary>
    ''' PWD is read from the current row before the proxy check, so a current row must exist even
    ''' for non-proxy modules. Setting e.Cancel hides the menu for those modules. For proxy modules,
    ''' a row with a key offers Edit and Delete, and an empty key offers only Add.
    ''' </summary>
    Private Sub ContextMenuStripForKey_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStripForKey.Opening

        Dim PWD As String = DataGridView_Users("PWD", DataGridView_Users.CurrentRow.Index).Value
        '-- Проверка что выбран именно модуль прокси щитки (остальные имеют один ключ-пароль и не должны показывать меню)
        If (Not IsProxy(ModulType)) Then
            e.Cancel = True
            Exit Sub '-- Отмена отображения меню
        End If
        If PWD.Length > 0 Then
            ToolStripMenuItem_KeyEdit.Enabled = True
            ToolStripMenuItem_KeyDelet.Enabled = True
            ToolStripMenuItem_KeyAdd.Enabled = False
        Else
            ToolStripMenuItem_KeyEdit.Enabled = False
            ToolStripMenuItem_KeyDelet.Enabled = False
            ToolStripMenuItem_KeyAdd.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The row index is taken before the dialog opens, so the key goes to the row that was current
    ''' when the menu was used.
    ''' </summary>
    Private Sub ToolStripMenuItem_KeyAdd_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_KeyAdd.Click
        Dim rowIndex As Integer = DataGridView_Users.CurrentRow.Index

        Using inputForm As New frmKey("")

            Dim result As DialogResult = inputForm.ShowDialog()

            ' Nothing is written unless the dialog returns OK. A cancelled dialog leaves the row
            ' unchanged.
            If result = DialogResult.OK Then
                Dim newKey As String = inputForm.KeyValue  ' Получаем значение из формы

                ' Проверяем, что такого ключа ещё нет в базе
                ' ( проверяем введённое значение в таблице)
                If CheckKeyInBase(newKey) Then
                    MessageBox.Show("Такой ключ уже существует!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                AddKeyToBase(newKey, rowIndex)

            End If
        End Using
    End Sub

    ''' <summary>
    ''' Scans every non-new row in the users grid and compares each PWD text exactly, so the match
    ''' is case-sensitive. It returns on the first hit. The current row is included, which does not
    ''' matter when adding, because Add is only offered for an empty key.
    ''' </summary>
    Private Function CheckKeyInBase(key As String) As Boolean
        Dim found As Boolean = False

        For Each row As DataGridViewRow In DataGridView_Users.Rows
            If Not row.IsNewRow Then ' Проверка, что строка не новая)))
                If row.Cells("PWD").Value.ToString() = key Then
                    found = True
                    Exit For
                End If
            End If
        Next

        Return found
    End Function

    ''' <summary>
    ''' The emptiness check reads the current row, while the writes go to Index. KeyAdd passes the
    ''' current row's index, so both refer to the same row there. A first key also sets
    ''' USER_SECTION_1 to 1, so a new user starts in section 1. PWD_READY is set to the same value
    ''' as PWD.
    ''' </summary>
    Private Sub AddKeyToBase(newKey As String, Index As Integer)
        Dim PWD As String = DataGridView_Users("PWD", DataGridView_Users.CurrentRow.Index).Value
        If PWD.Length = 0 Then
            DataGridView_Users("PWD", Index).Value = newKey
            DataGridView_Users("PWD_READY", Index).Value = newKey
            DataGridView_Users("USER_SECTION_1", Index).Value = 1 '-- Если это первое добавление ключа,то он считается пользователем:
            'задаем ему 1-й раздел по умолчанию
            DataGridView_Users.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Only PWD is cleared here, and PWD_READY keeps its previous value. An empty PWD makes
    ''' CellPainting hide the section and flag cells of this row, and makes the key menu offer Add
    ''' again.
    ''' </summary>
    Private Sub ToolStripMenuItem_KeyDelet_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_KeyDelet.Click
        '-- Удаление ключа в таблице
        Dim rowIndex As Integer = DataGridView_Users.CurrentRow.Index

        DataGridView_Users("PWD", rowIndex).Value = ""
        DataGridView_Users.Refresh()

    End Sub

    ''' <summary>
    ''' Exiting when the key is unchanged keeps CheckKeyInBase from matching the row's own key and
    ''' reporting it as a duplicate. A changed key is checked against every row, then written to
    ''' both PWD and PWD_READY.
    ''' </summary>
    Private Sub ToolStripMenuItem_KeyEdit_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem_KeyEdit.Click

        Dim rowIndex As Integer = DataGridView_Users.CurrentRow.Index
        Dim CurrentKey As String = DataGridView_Users("PWD", DataGridView_Users.CurrentRow.Index).Value

        Using inputForm As New frmKey(CurrentKey)

            Dim result As DialogResult = inputForm.ShowDialog()

            If result = DialogResult.OK Then
                Dim newKey As String = inputForm.KeyValue  ' Получаем значение из формы
                If CurrentKey = newKey Then Exit Sub
                '-- Проверяем, что такого ключа ещё нет в базе
                If CheckKeyInBase(newKey) Then
                    MessageBox.Show("Такой ключ уже существует!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                '-- Обновляем ключ в таблице
                DataGridView_Users("PWD", rowIndex).Value = newKey
                DataGridView_Users("PWD_READY", rowIndex).Value = newKey
                DataGridView_Users.Refresh()
            End If
        End Using
    End Sub
#End Region
#End Region



#End Region

    ''' <summary>
    ''' No Handles clause is attached. For non-proxy modules the text is cut to 4 characters.
    ''' Setting Text raises TextChanged again, but the second pass sees length 4 and stops. The
    ''' caret is moved to the end so typing continues after the last character.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs)
        Dim textBox As TextBox = CType(sender, TextBox)
        If Not IsProxy(ModulType) AndAlso textBox.Text.Length > 4 Then
            textBox.Text = textBox.Text.Substring(0, 4)
            textBox.SelectionStart = textBox.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' Row 0's ReadOnly flags are set while the row is painted. Proxy modules can edit every cell
    ''' except PWD, and other modules get row 0 read-only. In any row whose PWD is empty, the
    ''' USER_SECTION_1..8 range and the four flag columns are painted as background only, which
    ''' hides their checkboxes. The range test relies on the section columns having consecutive
    ''' indexes.
    ''' </summary>
    Private Sub DataGridView_Users_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridView_Users.CellPainting
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If e.RowIndex = 0 AndAlso e.ColumnIndex >= 0 AndAlso e.ColumnIndex <> dgv.Columns("PWD").Index Then
            If IsProxy(ModulType) Then
                dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly = False
            Else
                dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly = True
            End If
        End If
        If e.RowIndex >= 0 Then
            If (e.ColumnIndex >= dgv.Columns("USER_SECTION_1").Index AndAlso e.ColumnIndex <= dgv.Columns("USER_SECTION_8").Index) OrElse
               e.ColumnIndex = dgv.Columns("FORCE_STAY").Index OrElse
               e.ColumnIndex = dgv.Columns("KEYFOB_SA").Index OrElse
               e.ColumnIndex = dgv.Columns("KEYFOB_ALARM").Index OrElse
               e.ColumnIndex = dgv.Columns("DURESS").Index Then
                If Len(dgv.Rows(e.RowIndex).Cells("PWD").Value.ToString()) = 0 Then
                    e.PaintBackground(e.ClipBounds, True)
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The panel is drawn as four rising bars. Example: width 100 and height 60 give barWidth (100
    ''' - 8) \ 4 = 23 and maxBarHeight 40. Heights are 10, 20, 30 and 40, at x 0, 25, 50 and 75,
    ''' each bottom-aligned 10 px above the edge. Bar i is green when i &lt; signalLevel, so a level
    ''' of 2 lights the first two bars, and 4 or more lights all of them.
    ''' </summary>
    Private Sub Panel_Signal_Livel_Paint(sender As Object, e As PaintEventArgs) Handles Panel_Signal_Livel.Paint
        Dim signalPanel As Panel = CType(sender, Panel)
        Dim panelWidth As Integer = signalPanel.Width
        Dim panelHeight As Integer = signalPanel.Height
        Dim barCount As Integer = 4
        Dim gap As Integer = 2
        Dim barWidth As Integer = (panelWidth - gap * 4) \ barCount
        Dim topMargin As Integer = 10
        Dim bottomMargin As Integer = 10
        Dim maxBarHeight As Integer = panelHeight - topMargin - bottomMargin
        For i As Integer = 0 To barCount - 1
            Dim barHeight As Integer = CInt((i + 1) * (maxBarHeight / barCount))
            Dim barX As Integer = i * (barWidth + gap)
            Dim barY As Integer = panelHeight - barHeight - bottomMargin
            Dim barBrush As Brush = If(i < signalLevel, Brushes.SeaGreen, Brushes.LightGray)
            e.Graphics.FillRectangle(barBrush, barX, barY, barWidth, barHeight)
        Next
    End Sub

#Region "ЗВУК/СВЕТ СИРЕНЫ"
    ''' <summary>
    ''' Blocks every typed key except digits and Backspace. Pasted text does not pass through here,
    ''' so TextChanged still clamps or clears the value.
    ''' </summary>
    Private Sub TextBox_Siren_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txb_SIREN_ALARM_TIME.KeyPress, txb_SIREN_ALARM_TIME_OFF.KeyPress, txb_SIREN_ALARM_TIME_ON.KeyPress
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> ControlChars.Back Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Empty text is allowed while typing. A number above ValLen is replaced by ValLen, so typing
    ''' 400 into the 360 box leaves "360". Text that does not parse is cleared, including a digit
    ''' string too long for Integer. Each replacement raises TextChanged again, and that pass finds
    ''' the value in range.
    ''' </summary>
    Private Sub TextBox_Siren_TextChanged(sender As Object, e As EventArgs, ValLen As Integer)
        Dim textBox As TextBox = CType(sender, TextBox)
        If textBox.Text = "" Then Exit Sub
        Dim number As Integer
        If Integer.TryParse(textBox.Text, number) Then
            If number > ValLen Then
                textBox.Text = ValLen.ToString()
                textBox.SelectionStart = textBox.Text.Length
            End If
        Else
            textBox.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The alarm time box is capped at 360.
    ''' </summary>
    Private Sub txb_SIREN_ALARM_TIME_TextChanged(sender As Object, e As EventArgs) Handles txb_SIREN_ALARM_TIME.TextChanged
        TextBox_Siren_TextChanged(sender, e, 360)
    End Sub

    ''' <summary>
    ''' The off-time box is capped at 240.
    ''' </summary>
    Private Sub txb_SIREN_ALARM_TIME_OFF_TextChanged(sender As Object, e As EventArgs) Handles txb_SIREN_ALARM_TIME_OFF.TextChanged
        TextBox_Siren_TextChanged(sender, e, 240)
    End Sub

    ''' <summary>
    ''' The on-time box is capped at 240.
    ''' </summary>
    Private Sub txb_SIREN_ALARM_TIME_ON_TextChanged(sender As Object, e As EventArgs) Handles txb_SIREN_ALARM_TIME_ON.TextChanged
        TextBox_Siren_TextChanged(sender, e, 240)
    End Sub
#End Region

#Region "СОХРАНЕНИЕ СОСТОЯНИЯ ГРУПОВОГО БОКСА"
    ''' <summary>
    ''' Only direct children of the group box are checked, and only controls that have an entry in
    ''' controlStates. Controls with no entry never count as changed. It returns True if any
    ''' checkbox or radio button differs from its saved state.
    ''' </summary>
    Private Function CompareAndAct(_Panel As GroupBox) As Boolean


        Dim HasDifferences As Boolean = False
        ' Обходим элементы управления в GroupBox
        For Each ctrl As Control In _Panel.Controls
            If TypeOf ctrl Is CheckBox Then
                Dim checkBox As CheckBox = CType(ctrl, CheckBox)
                ' Проверяем, есть ли сохраненное состояние и отличается ли оно от текущего
                If controlStates.ContainsKey(ctrl.Name) AndAlso controlStates(ctrl.Name) <> checkBox.Checked Then
                    HasDifferences = True
                End If
            ElseIf TypeOf ctrl Is RadioButton Then
                Dim radioButton As RadioButton = CType(ctrl, RadioButton)
                ' Проверяем, есть ли сохраненное состояние и отличается ли оно от текущего
                If controlStates.ContainsKey(ctrl.Name) AndAlso controlStates(ctrl.Name) <> radioButton.Checked Then
                    HasDifferences = True
                End If

            End If
        Next

        Return HasDifferences


    End Function

    ''' <summary>
    ''' The dictionary is cleared first, so it holds a snapshot of one group box at a time.
    ''' CompareAndAct on a different box finds no keys and returns False.
    ''' </summary>
    Private Sub SaveControlStates(_Panel As GroupBox)
        controlStates.Clear()
        ' Обходим элементы управления в GroupBox
        For Each ctrl As Control In _Panel.Controls
            If TypeOf ctrl Is CheckBox Then
                Dim checkBox As CheckBox = CType(ctrl, CheckBox)
                ' Сохраняем состояние CheckBox в Dictionary
                controlStates(ctrl.Name) = checkBox.Checked
            ElseIf TypeOf ctrl Is RadioButton Then
                Dim radioButton As RadioButton = CType(ctrl, RadioButton)
                ' Сохраняем состояние RadioButton в Dictionary
                controlStates(ctrl.Name) = radioButton.Checked
            End If
        Next

    End Sub
#End Region

    ''' <summary>
    ''' The sender must be a CheckBox, or the CType conversion throws. Checked gives 1 and unchecked
    ''' gives 0.
    ''' </summary>
    Public Function IsCheckedToInt(sender) As Integer
        Return If(CType(sender, CheckBox).Checked = True, 1, 0)
    End Function

    ''' <summary>
    ''' Copies each argument into the property of the same name on a new Request. Nothing is
    ''' validated.
    ''' </summary>
    Public Function CreateRequest(SID As String, MODUL As Integer, PACKET As Integer, NEWPACKET As Integer, FIELDNAME As String, SUBNAME As String, VAL As Integer) As Request
        Return New Request With {
            .SID = SID,
            .MODUL = MODUL,
            .PACKET = PACKET,
            .NEWPACKET = NEWPACKET,
            .FIELDNAME = FIELDNAME,
            .SUBNAME = SUBNAME,
            .VAL = VAL
        }
    End Function

#Region "TabControl management"
    ''' <summary>
    ''' Tab 0 is the zone tab, and its save button is always enabled. On any other tab the button
    ''' saves user configuration and is enabled only when the users grid has rows.
    ''' </summary>
    Private Sub TabControl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl.SelectedIndexChanged
        If TabControl.SelectedIndex = 0 Then
            btn_save_config.Text = "Сохранить конф. зон."
            btn_save_config.Enabled = True
        Else
            btn_save_config.Text = "Сохранить конф. польз."
            If DataGridView_Users.RowCount > 0 Then
                btn_save_config.Enabled = True
            Else
                btn_save_config.Enabled = False
            End If

        End If
    End Sub
#End Region

    ''' <summary>
    ''' For proxy modules outside group 4, checking a SECTION column clears every other checkbox
    ''' cell in the row, not only the section cells. A user therefore ends with one checked box.
    ''' Setting the other cells to False raises this event again, but their new False value skips
    ''' the clearing loop.
    ''' </summary>
    Private Sub DataGridView_Users_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView_Users.CellValueChanged
        If ModulGroup <> 4 AndAlso IsProxy(ModulType) AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
            Dim dgv As DataGridView = CType(sender, DataGridView)
            If dgv.Columns(e.ColumnIndex).Name.Contains("SECTION") Then
                Dim row As DataGridViewRow = dgv.Rows(e.RowIndex)
                If TypeOf row.Cells(e.ColumnIndex) Is DataGridViewCheckBoxCell Then
                    Dim checkBoxCell As DataGridViewCheckBoxCell = CType(row.Cells(e.ColumnIndex), DataGridViewCheckBoxCell)
                    If Not IsDBNull(checkBoxCell) AndAlso System.Convert.ToBoolean(checkBoxCell.Value) Then
                        For Each cell As DataGridViewCell In row.Cells
                            If TypeOf cell Is DataGridViewCheckBoxCell AndAlso Not cell.Equals(checkBoxCell) Then
                                cell.Value = False
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Committing on the dirty notification makes a checkbox click raise CellValueChanged at once.
    ''' Without it, the value would commit only when the cell loses focus.
    ''' </summary>
    Private Sub DataGridView_Users_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DataGridView_Users.CurrentCellDirtyStateChanged
        If TypeOf DataGridView_Users.CurrentCell Is DataGridViewCheckBoxCell Then
            DataGridView_Users.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Throws for an index outside the zone grid's rows. It returns one entry per SECTION_ column
    ''' in column order: 1 when the cell is numeric and converts to 1, and 0 for empty, text or
    ''' other numbers. A cell holding 2 gives 0.
    ''' </summary>
    Private Function GetSectionsResultForRow(rowIndex As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        If rowIndex < 0 OrElse rowIndex >= DataGridView_Zone.Rows.Count Then
            Throw New ArgumentOutOfRangeException("Некорректный индекс строки")
        End If
        Dim sectionColumns As List(Of DataGridViewColumn) = DataGridView_Zone.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Name.StartsWith("SECTION_")).ToList()
        Dim row As DataGridViewRow = DataGridView_Zone.Rows(rowIndex)
        For Each column As DataGridViewColumn In sectionColumns
            Dim value As Object = row.Cells(column.Name).Value
            If value IsNot Nothing AndAlso IsNumeric(value) AndAlso CInt(value) = 1 Then
                result.Add(1)
            Else
                result.Add(0)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds one entry per SECTION_ column: 1 if any non-new zone row has a numeric value equal to
    ''' 1 there, otherwise 0. Example: with three section columns where only row 5 sets SECTION_2 to
    ''' 1, the result is {0, 1, 0}. The arm menu indexes this list by Tag - 1.
    ''' </summary>
    Private Function GetSectionsAllResult() As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim sectionNames As List(Of String) = DataGridView_Zone.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Name.StartsWith("SECTION_")).Select(Function(c) c.Name).ToList()
        For Each sectionName As String In sectionNames
            Dim found As Boolean = False
            For Each row As DataGridViewRow In DataGridView_Zone.Rows
                If Not row.IsNewRow Then
                    Dim value As Object = row.Cells(sectionName).Value
                    If value IsNot Nothing AndAlso IsNumeric(value) AndAlso CInt(value) = 1 Then
                        result.Add(1)
                        found = True
                        Exit For
                    End If
                End If
            Next
            If Not found Then
                result.Add(0)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Thread.Sleep runs on the UI thread, so the form does not respond for the five seconds the
    ''' splash screen is shown.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ShowSplashScreen("Сохранение конфигурации зон")
        Thread.Sleep(5000)
        CloseSplashScreen()
    End Sub

    ''' <summary>
    ''' Commits checkbox edits at once, as the users grid does, so the new value reaches the grid
    ''' before focus moves.
    ''' </summary>
    Private Sub DataGridView_Zone_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DataGridView_Zone.CurrentCellDirtyStateChanged
        If TypeOf DataGridView_Zone.CurrentCell Is DataGridViewCheckBoxCell Then
            DataGridView_Zone.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only for the three timeout columns and PWD. The match is case-sensitive.
    ''' </summary>
    Public Function GetEditingColumn(columnName As String) As Boolean
        Try
            Return {"RESTORETIMEOUT", "ENTRYTIMEOUT", "EXITTIMEOUT", "PWD"}.Contains(columnName)
        Catch ex As Exception
            LoggerModule.LogMessage(String.Format("Не найден столбец: {0}", ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' _isEditing is shared with the users grid handlers, so it is raised by an edit in either
    ''' grid. It is lowered on whichever CellEndEdit comes next for a listed column.
    ''' </summary>
    Private Sub DataGridView_Zone_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridView_Zone.CellBeginEdit
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If GetEditingColumn(dgv.Columns(e.ColumnIndex).Name) Then
            _isEditing = True
        End If
    End Sub

    Private Sub DataGridView_Zone_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView_Zone.CellEndEdit
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If GetEditingColumn(dgv.Columns(e.ColumnIndex).Name) Then
            _isEditing = False
        End If
    End Sub

    ''' <summary>
    ''' Blank or whitespace input never matches. The row at index is skipped, so a password equal to
    ''' its own row's value is not a duplicate. Any other non-new row with the same PWD text returns
    ''' True.
    ''' </summary>
    Public Function FindMatch(inputString As String, index As Integer) As Boolean
        If String.IsNullOrWhiteSpace(inputString) Then
            Return False
        End If
        For Each row As DataGridViewRow In DataGridView_Users.Rows
            If Not row.IsNewRow AndAlso (row.Cells("PWD").Value.ToString() = inputString And Not row.Index = index) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' An empty PWD is accepted, which lets a key be cleared. Non-empty values shorter than 4
    ''' characters are rejected, and so are values already used in another row. Setting e.Cancel
    ''' keeps the user in the cell until the value passes.
    ''' </summary>
    Private Sub DataGridView_Users_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DataGridView_Users.CellValidating
        If CType(sender, DataGridView).Columns(e.ColumnIndex).Name = "PWD" Then
            Dim value As String = e.FormattedValue?.ToString()
            If value.Length > 0 Then
                If value.Length < 4 Then
                    MessageBox.Show("Пароль должен содержать 4 символа!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.Cancel = True
                    Exit Sub
                End If
                If FindMatch(value, e.RowIndex) Then
                    MessageBox.Show("Пароль уже существует", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' PWD_READY is updated from PWD after every PWD edit, so the two stay equal after grid edits.
    ''' A cleared cell copies Nothing.
    ''' </summary>
    Private Sub DataGridView_Users_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView_Users.CellEndEdit
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If GetEditingColumn(dgv.Columns(e.ColumnIndex).Name) Then
            _isEditing = False
        End If
        If dgv.Columns(e.ColumnIndex).Name = "PWD" Then
            Dim value As String = dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value?.ToString()
            dgv.Rows(e.RowIndex).Cells("PWD_READY").Value = value
            dgv.Refresh()
        End If
    End Sub

    Private Sub DataGridView_Users_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridView_Users.CellBeginEdit
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If GetEditingColumn(dgv.Columns(e.ColumnIndex).Name) Then
            _isEditing = True
        End If
    End Sub

    ''' <summary>
    ''' The three timeout columns cannot be left blank. Cancelling keeps focus in the cell. Only
    ''' emptiness is checked here, not range or format.
    ''' </summary>
    Private Sub DataGridView_Zone_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DataGridView_Zone.CellValidating
        Dim dgv As DataGridView = CType(sender, DataGridView)
        If {"RESTORETIMEOUT", "ENTRYTIMEOUT", "EXITTIMEOUT"}.Contains(dgv.Columns(e.ColumnIndex).Name) Then
            If String.IsNullOrWhiteSpace(e.FormattedValue?.ToString()) Then
                MessageBox.Show("Значение не может быть пустым!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Cancel = True
            End If
        End If
    End Sub
End Class
