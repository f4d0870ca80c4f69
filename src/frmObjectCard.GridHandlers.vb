' Sets up and guards two grids on the object card form. DataGridView_Object gets fixed column
' visibility and widths and frozen first two rows, and is recoloured cell by cell while it paints.
' DataGridView_Resp accepts only digits in its text cells, limits them to 0–32 and rejects a
' number another row already holds, using FindMatch. Its checkbox changes are committed at once,
' after a prompt when the row's NUM is 0. ConfigureGrid works by column name and row index, so it
' must run after the grid has its columns and rows.
Imports MaterialSkin

Partial Public Class frmObjectCard
    Inherits System.Windows.Forms.Form

    Public Property ModulID As Integer

    ''' <summary>
    ''' Every column's visibility is reset on each call: listed names are hidden and all others are
    ''' made visible, so calling it again after a rebind gives the same layout.
    ''' </summary>
    Private Sub ConfigureGrid(grid As DataGridView)
        Dim ColsToHide As String() = {"CARDID", "SECTIONID", "ZONEID", "3", "4"}
        For Each col As DataGridViewColumn In grid.Columns
            If ColsToHide.Contains(col.Name) Then
                col.Visible = False
            Else
                col.Visible = True
            End If
        Next
        Dim columnsWidth As New Dictionary(Of String, Integer) From {{"2", 270}, {"1", 270}}

        ' Freezing needs a second row to exist; with zero or one row nothing is frozen, so Rows(1)
        ' is never indexed on a shorter grid.
        If grid.Rows.Count > 1 Then
            grid.Rows(0).Frozen = True
            grid.Rows(1).Frozen = True
        End If

        ' Widths go only to columns that exist, so a source without column "1" or "2" keeps its
        ' default widths instead of throwing.
        For Each pair In columnsWidth
            If grid.Columns.Contains(pair.Key) Then
                grid.Columns(pair.Key).Width = pair.Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs for each cell as it is formatted, yet styles cells "1" and "2" of the whole row, so
    ''' those styles are set again many times. It assumes the grid has columns "1", "2", ZONEID and
    ''' SECTIONID.
    ''' </summary>
    Private Sub DataGridView1_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DataGridView_Object.CellFormatting
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        If e.RowIndex = 0 Then
            With dgv.Rows(e.RowIndex).Cells("1")
                .ReadOnly = True
                .Style.ForeColor = Color.DarkGreen
                .Style.BackColor = SystemColors.Control
                .Style.SelectionBackColor = SystemColors.Control
                .Style.SelectionForeColor = Color.DarkGreen
            End With
            With dgv.Rows(e.RowIndex).Cells("2")
                .ReadOnly = True
                .Style.ForeColor = Color.DarkGreen
                .Style.BackColor = SystemColors.Control
                .Style.SelectionBackColor = SystemColors.Control
                .Style.SelectionForeColor = Color.DarkGreen
            End With
        End If
        If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
            ' The row counts as a zone row only if ZONEID is non-null, numeric and non-zero. For
            ' example, 5 turns cell "1" maroon and right-aligned, while 0 leaves it unchanged.
            If dgv.Rows(e.RowIndex).Cells("ZONEID").Value IsNot Nothing AndAlso IsNumeric(dgv.Rows(e.RowIndex).Cells("ZONEID").Value) AndAlso CInt(dgv.Rows(e.RowIndex).Cells("ZONEID").Value) <> 0 Then
                With dgv.Rows(e.RowIndex).Cells("1")
                    .ReadOnly = True
                    .Style.ForeColor = Color.Maroon
                    .Style.BackColor = SystemColors.Control
                    .Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    .Style.SelectionBackColor = SystemColors.Control
                    .Style.SelectionForeColor = Color.Maroon
                End With
            End If
            ' Checked after ZONEID, so a row with both IDs non-zero ends up blue, not maroon.
            If dgv.Rows(e.RowIndex).Cells("SECTIONID").Value IsNot Nothing AndAlso IsNumeric(dgv.Rows(e.RowIndex).Cells("SECTIONID").Value) AndAlso CInt(dgv.Rows(e.RowIndex).Cells("SECTIONID").Value) <> 0 Then
                With dgv.Rows(e.RowIndex).Cells("1")
                    .ReadOnly = True
                    .Style.ForeColor = Color.Blue
                    .Style.BackColor = SystemColors.Control
                    .Style.Alignment = DataGridViewContentAlignment.MiddleRight
                    .Style.SelectionBackColor = SystemColors.Control
                    .Style.SelectionForeColor = Color.Blue

                End With
            End If
            ' An empty (Nothing) cell becomes grey and read-only, and the early exit keeps it from
            ' being right-aligned. Every cell that holds a value is right-aligned.
            If DataGridView_Object.Rows(e.RowIndex).Cells(e.ColumnIndex).Value Is Nothing Then
                DataGridView_Object.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.BackColor = SystemColors.Control
                DataGridView_Object.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.SelectionBackColor = SystemColors.Control
                DataGridView_Object.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly = True

                Exit Sub
            Else
                DataGridView_Object.Rows(e.RowIndex).Cells(e.ColumnIndex).Style.Alignment = DataGridViewContentAlignment.MiddleRight
            End If

        End If

    End Sub
    ''' <summary>
    ''' Holds a cell's value as it was just before editing began. It is set in CellBeginEdit.
    ''' </summary>
    Public Property CellValue As Object

    Private Sub DataGridView_Object_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles DataGridView_Object.CellBeginEdit
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        CellValue = dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
    End Sub

    ''' <summary>
    ''' hasRows starts False, so the delete item is disabled whenever DataGridView_Resp has no rows.
    ''' </summary>
    Private Sub ContextMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip.Opening
        Dim dgv As DataGridView = DataGridView_Resp
        Dim hasRows As Boolean
        If dgv.Rows.Count > 0 AndAlso dgv.Columns.Count >= 0 Then
            hasRows = True
        End If

        Del_ToolStripMenuItem.Enabled = hasRows
    End Sub

    Private Sub DataGridView_Resp_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridView_Resp.CellPainting
        Dim dataGridView As DataGridView = DirectCast(sender, DataGridView)
        ' Checkbox cells whose value parses to 2 become read-only, and only their background is
        ' painted. Setting Handled skips default painting, so no box is drawn. Values 0 or 1 paint
        ' normally.
        If e.ColumnIndex >= 0 AndAlso TypeOf dataGridView.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn AndAlso e.RowIndex >= 0 Then
            Dim cellValue As Object = dataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex).Value

            Dim intValue As Integer
            If cellValue IsNot Nothing AndAlso Integer.TryParse(cellValue.ToString(), intValue) AndAlso intValue = 2 Then
                dataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex).ReadOnly = True
                e.PaintBackground(e.ClipBounds, True)
                e.Handled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Committing while the cell is still dirty pushes a checkbox click into the cell value at
    ''' once, rather than when the cell loses focus.
    ''' </summary>
    Private Sub DataGridView_Resp_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles DataGridView_Resp.CurrentCellDirtyStateChanged
        Dim dataGridView As DataGridView = DirectCast(sender, DataGridView)

        If dataGridView.IsCurrentCellDirty Then
            If TypeOf dataGridView.CurrentCell.OwningColumn Is DataGridViewCheckBoxColumn Then
                Dim val As Integer = CInt(dataGridView.Rows(dataGridView.CurrentCell.RowIndex).Cells("NUM").Value)
                If val = 0 Then
                    ' When NUM is 0 the user must confirm. Yes commits the change, and No cancels
                    ' the edit, which returns the box to its earlier state.
                    Dim result = MessageBox.Show("Не назначен номер пользователя!" & vbNewLine &
        "Если продолжить, номер будет создан автоматически.", "Внимание", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

                    If result = DialogResult.Yes Then
                        dataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
                    Else
                        dataGridView.CancelEdit()
                    End If
                Else
                    dataGridView.CommitEdit(DataGridViewDataErrorContexts.Commit)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The editing TextBox can be reused for each edit, so removing the handler before adding it
    ''' keeps exactly one KeyPress handler attached.
    ''' </summary>
    Private Sub DataGridView_Resp_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles DataGridView_Resp.EditingControlShowing
        Dim textBox As TextBox = TryCast(e.Control, TextBox)
        If textBox IsNot Nothing Then
            RemoveHandler textBox.KeyPress, AddressOf TextBox_KeyPress
            AddHandler textBox.KeyPress, AddressOf TextBox_KeyPress
        End If
    End Sub
    ''' <summary>
    ''' Control keys such as Backspace pass through. Any other non-digit, such as a letter or a
    ''' minus sign, is swallowed.
    ''' </summary>
    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If Not Char.IsControl(e.KeyChar) AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Acts only while a text-box column is being edited. A blank entry is stored as 0 and not
    ''' checked further.
    ''' </summary>
    Private Sub DataGridView_Resp_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DataGridView_Resp.CellValidating

        If Not DataGridView_Resp.IsCurrentCellInEditMode OrElse
           Not TypeOf DataGridView_Resp.Columns(e.ColumnIndex) Is DataGridViewTextBoxColumn Then Exit Sub

        Dim newValue = e.FormattedValue
        If newValue Is Nothing OrElse String.IsNullOrWhiteSpace(newValue.ToString()) Then
            DataGridView_Resp.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = 0
        Else
            Dim intValue As Integer
            If Integer.TryParse(newValue.ToString(), intValue) Then
                ' The range is checked before duplicates. For example, 33 is rejected here, while
                ' 7 goes on to FindMatch. Zero skips the duplicate check, so many rows may hold 0.
                ' Setting e.Cancel keeps the user in the cell.
                If intValue < 0 OrElse intValue > 32 Then
                    MessageBox.Show("Введите число от 0 до 32!", "Ошибка ввода", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    e.Cancel = True
                ElseIf intValue > 0 AndAlso FindMatch(CStr(intValue), e.RowIndex) Then
                    MessageBox.Show("Номер уже существует", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    e.Cancel = True
                End If
            Else
                MessageBox.Show("Введите только цифры!", "Ошибка ввода", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                e.Cancel = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Compares inputString with the text of NUM in every row except the new row and the row at
    ''' index. So editing row 3 to "7" is a match only if some other row shows "7". Blank input
    ''' returns False straight away.
    ''' </summary>
    Public Function FindMatch(inputString As String, index As Integer) As Boolean
        If String.IsNullOrWhiteSpace(inputString) Then
            Return False
        End If
        For Each row As DataGridViewRow In DataGridView_Resp.Rows
            If row.IsNewRow Then Continue For
            If row.Cells("NUM").Value.ToString() = inputString And row.Index <> index Then
                Return True
            End If
        Next row
        Return False
    End Function
End Class
