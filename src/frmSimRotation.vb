' Lists the latest known SIM-rotation state of each module for the current PCN, filters the list
' by worst channel state and by period, and shows connection history and a per-device rotation log
' for the chosen row. At load the form builds the grid columns, counter panels, range buttons and
' the rotation grid. LoadData then reads vw_SIM_ROTATE_LAST, and BuildDisplayTable turns it into
' display text plus hidden state columns held in _table. ApplyFilter binds a filtered DataView to
' the grid while the counters keep counting the whole _table. A row change restarts tmrTimeline;
' on its tick LoadTimeline fills the history strip and LoadDevicePanel folds the module's rotation
' log into one row per rotation, and both grids' CellFormatting handlers colour channel text from
' the hidden state columns.
Imports Microsoft.Data.SqlClient

Public Class frmSimRotation

    ''' <summary>
    ''' Read once per form instance; every query below opens its own short-lived connection with
    ''' this string and closes it through Using.
    ''' </summary>
    Private ReadOnly ConString As String = New ConnectionString().ConnectopnString

    ' Состояние канала SIM. Совпадает с кодами в таблице tbl_SIM_ROTATE_LOG
    ' и с константами службы.
    Private Const StAlive As Integer = 1
    Private Const StUnstable As Integer = 2
    Private Const StDead As Integer = 3
    ''' <summary>
    ''' Unreachable is handled exactly like dead throughout this form: same text, same colour, bold
    ''' in the main grid, and counted and filtered together with dead.
    ''' </summary>
    Private Const StUnreachable As Integer = 4

    ''' <summary>
    ''' ClrNone also serves for an absent SIM, a missing state, never-rotated modules and the
    ''' service label when rotation is off or unconfigured.
    ''' </summary>
    Private Shared ReadOnly ClrAlive As Color = Color.FromArgb(27, 127, 27)
    Private Shared ReadOnly ClrUnstable As Color = Color.FromArgb(178, 106, 0)
    Private Shared ReadOnly ClrDead As Color = Color.FromArgb(196, 43, 43)
    Private Shared ReadOnly ClrNone As Color = Color.FromArgb(122, 135, 148)

    ' Сырые данные таблицы — последнее известное состояние
    ' каждого модуля. Фильтр по состоянию накладывается на представление,
    ' а сырая таблица нужна счётчикам.
    Private _table As DataTable
    ''' <summary>
    ''' Panels in the order BuildCounters adds them; SetCounter addresses them by index, so 0 all, 1
    ''' dead, 2 unstable, 3 alive, 4 unchecked must match the calls in ApplyFilter.
    ''' </summary>
    Private ReadOnly _counters As New List(Of Panel)

    ' Служба отмечается в таблице аренды по расписанию.
    '    Отметка старше этого интервала — со службой что-то не так.
    Private Const ServiceStaleSeconds As Integer = 120

    ' Лента истории показывает окно в TimelineDays суток. Выбранный модуль
    ' хранит, за какой прибор подтянута история, чтобы повторный выбор
    ' той же строки сетки перерисовку не затевал.
    Private Const TimelineDays As Integer = 30
    ''' <summary>
    ''' -1 means no history is loaded; SelectedModul returns 0 for no selection, so -1 never equals
    ''' a selection and the next real module always triggers a load.
    ''' </summary>
    Private _timelineModul As Integer = -1
    ''' <summary>
    ''' Each button's Tag holds its day value, which HighlightRange compares against.
    ''' </summary>
    Private ReadOnly _rangeButtons As New List(Of Button)
    ' Обычный и жирный шрифт кнопок окна: создаются один раз, а не при каждой подсветке.
    Private _rangeFonts As Font()
    ' Жирный шрифт выделенных состояний в сетке, один на все ячейки.
    Private _boldFont As Font

    ' Коды событий журнала ротации (колонка EVENT).
    Private Const EvStart As Integer = 1
    Private Const EvSwitched As Integer = 2
    Private Const EvFailed As Integer = 3
    Private Const EvReserve As Integer = 4
    Private Const EvReset As Integer = 5
    Private Const EvNotHeld As Integer = 6
    ''' <summary>
    ''' Events 2, 3 and 7 close a rotation's target check; the timeline query in LoadTimeline writes
    ''' the same codes as literals in IN (2,3,7), so changing a code means changing both places.
    ''' </summary>
    Private Const EvAborted As Integer = 7

    ''' <summary>
    ''' Folded rotation log of the selected device, set by LoadDevicePanel and dropped by
    ''' ClearDevicePanel.
    ''' </summary>
    Private _rotations As DataTable

    ''' <summary>
    ''' The builders must run before the combo boxes get a SelectedIndex, because that assignment
    ''' raises their SelectedIndexChanged handlers; cmbState's handler runs ApplyFilter, which
    ''' returns at once while _table is still Nothing.
    ''' </summary>
    Private Sub frmSimRotation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BuildColumns()
        BuildCounters()
        BuildRanges()
        BuildRotationColumns()

        ' Item positions are the indexes ApplyFilter and Counter_Click work with: 0 all, 1 dead, 2
        ' unstable, 3 alive, 4 never rotated.
        cmbState.Items.AddRange({"Все", "Не работает", "Нестабильна", "Жива", "Не проверялись"})
        cmbState.SelectedIndex = 0

        ' PeriodDays decodes these positions into a day count; index 0 gives 0, which the query
        ' reads as no period limit.
        cmbPeriod.Items.AddRange({"Все", "За 7 дней", "За 30 дней", "За 90 дней"})
        cmbPeriod.SelectedIndex = 0

        LoadData()
    End Sub

#Region "Таблица"

    ''' <summary>
    ''' Only the text columns become grid columns; with AutoGenerateColumns off, the numeric state
    ''' columns of the display table stay hidden but remain reachable through each row's
    ''' DataRowView.
    ''' </summary>
    Private Sub BuildColumns()
        dgv.AutoGenerateColumns = False
        dgv.Columns.Clear()

        ' Each column's Name is also its DataPropertyName, so these names must match display table
        ' columns, and dgv_CellFormatting switches on the same names.
        dgv.Columns.Add(TextColumn("MODULNUM", "№ Модуля", 8))
        dgv.Columns.Add(TextColumn("DEVNAME", "Тип модуля", 24))
        dgv.Columns.Add(TextColumn("IMEI", "IMEI", 16))
        dgv.Columns.Add(TextColumn("ROT_TEXT", "Ротация", 13))
        dgv.Columns.Add(TextColumn("SIM1_TEXT", "SIM1", 13))
        dgv.Columns.Add(TextColumn("SIM2_TEXT", "SIM2", 13))
        dgv.Columns.Add(TextColumn("RES_TEXT", "ETH / WiFi", 13))

        dgv.Columns("MODULNUM").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
    End Sub

    ''' <summary>
    ''' FillWeight is relative: with fill sizing, 8 against 24 makes the module number column a
    ''' third as wide as the device type column.
    ''' </summary>
    Private Shared Function TextColumn(name As String, header As String, fill As Integer) As DataGridViewTextBoxColumn
        Dim column As New DataGridViewTextBoxColumn()
        column.Name = name
        column.DataPropertyName = name
        column.HeaderText = header
        column.FillWeight = fill
        column.SortMode = DataGridViewColumnSortMode.Automatic
        Return column
    End Function

    ''' <summary>
    ''' Both collections are cleared first so a repeated call neither duplicates panels nor shifts
    ''' the indexes SetCounter uses.
    ''' </summary>
    Private Sub BuildCounters()
        pnlCounters.Controls.Clear()
        _counters.Clear()

        ' The last argument becomes the Tag of the panel and its labels: -1 for all, a state code,
        ' or 0 for modules never rotated; Counter_Click maps it back to a cmbState index.
        AddCounter("всего", SystemColors.ControlText, -1)
        AddCounter("не работает", ClrDead, StDead)
        AddCounter("нестабильна", ClrUnstable, StUnstable)
        AddCounter("работает", ClrAlive, StAlive)
        AddCounter("не проверялись", ClrNone, 0)
    End Sub

    ''' <summary>
    ''' The count label is added first, so it is Controls(0) of the panel, which SetCounter relies
    ''' on to update the number.
    ''' </summary>
    Private Sub AddCounter(caption As String, colour As Color, stateFilter As Integer)
        Dim panel As New Panel() With {
            .Width = 150,
            .Height = 44,
            .Margin = New Padding(0, 0, 1, 0),
            .Cursor = Cursors.Hand,
            .Tag = stateFilter,
            .BackColor = Color.White
        }

        Dim lblCount As New Label() With {
            .Text = "0",
            .Font = New Font("Consolas", 15, FontStyle.Bold),
            .ForeColor = colour,
            .Location = New Point(10, 2),
            .AutoSize = True,
            .Tag = stateFilter
        }

        Dim lblTitle As New Label() With {
            .Text = caption,
            .ForeColor = Color.FromArgb(95, 107, 120),
            .Font = New Font("Segoe UI", 8),
            .Location = New Point(12, 26),
            .AutoSize = True,
            .Tag = stateFilter
        }

        panel.Controls.Add(lblCount)
        panel.Controls.Add(lblTitle)
        pnlCounters.Controls.Add(panel)
        _counters.Add(panel)

        ' All three controls share one handler and one Tag, so a click on the number, the caption
        ' or the bare panel area acts the same.
        AddHandler panel.Click, AddressOf Counter_Click
        AddHandler lblCount.Click, AddressOf Counter_Click
        AddHandler lblTitle.Click, AddressOf Counter_Click
    End Sub

    ' Щелчок по счётчику включает его фильтр в полоске состояний,
    ' чтобы не заводить второй механизм фильтрации.
    Private Sub Counter_Click(sender As Object, e As EventArgs)
        ' Clicking "не работает" carries Tag 3 and selects index 1, whose SelectedIndexChanged
        ' then runs ApplyFilter; a Tag outside the five cases leaves the selection alone.
        Select Case CInt(CType(sender, Control).Tag)
            Case -1 : cmbState.SelectedIndex = 0
            Case StDead : cmbState.SelectedIndex = 1
            Case StUnstable : cmbState.SelectedIndex = 2
            Case StAlive : cmbState.SelectedIndex = 3
            Case 0 : cmbState.SelectedIndex = 4
        End Select
    End Sub

    ''' <summary>
    ''' Bounds are checked, so calls before BuildCounters or with a wrong index change nothing.
    ''' </summary>
    Private Sub SetCounter(index As Integer, value As Integer)
        If index >= 0 AndAlso index < _counters.Count Then
            CType(_counters(index).Controls(0), Label).Text = value.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the whole list for the global PCN: query, display rebuild, filter, service state and
    ''' the update time; if reading fails, the previous _table and grid binding stay untouched.
    ''' </summary>
    Private Sub LoadData()
        ' Without a PCN nothing is queried and the grid keeps whatever it already showed.
        If frmMain.GLOBAL_PCNID <= 0 Then
            MessageBox.Show(Me, "ПЦН не определён. Войдите в программу заново.",
                            "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' @DAYS = 0 disables the period test, and modules never rotated (ROTATED_AT NULL) pass any
        ' period so they still show as unchecked. With @DAYS 7, a module last rotated eight days
        ' ago by the server clock drops out.
        Dim sql As String =
            "SELECT MODUL, MODULNUM, IMEI, DEVNAME, ROTATED_AT," &
            "       SIM1_PRESENT, SIM2_PRESENT, SIM1_STATE, SIM2_STATE," &
            "       RESERVE_STATE, RESERVE_CHANNEL, HAS_RESERVE, WORST_SIM_STATE " &
            " FROM dbo.vw_SIM_ROTATE_LAST" &
            " WHERE PCN = @PCN" &
            "   AND (@DAYS = 0 OR ROTATED_AT IS NULL" &
            "        OR ROTATED_AT >= DATEADD(day, -@DAYS, GETDATE()))" &
            " ORDER BY MODULNUM"

        Dim raw As DataTable

        Try
            raw = New DataTable()
            Using cn As New SqlConnection(ConString)
                cn.Open()
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.Add("@PCN", SqlDbType.Int).Value = frmMain.GLOBAL_PCNID
                    ' PeriodDays reads cmbPeriod at the moment of the call, so the query always
                    ' follows the current combo choice.
                    cmd.Parameters.Add("@DAYS", SqlDbType.Int).Value = PeriodDays()
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        raw.Load(reader)
                    End Using
                End Using
            End Using

            ' _table is replaced only after the read completed, so the counters and filter work on
            ' a complete set.
            _table = BuildDisplayTable(raw)

            ApplyFilter()
            ShowServiceState()
            lblUpdated.Text = $"Обновлено {Date.Now:dd.MM.yyyy HH:mm}"
        Catch ex As Exception
            LogMessage($"vw_SIM_ROTATE_LAST: {ex.Message}")
            MessageBox.Show(Me, $"Не удалось прочитать данные: {ex.Message}",
                            "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Количество дней для фильтра периода из свойства SelectedIndex
    ' Всё -> 0
    Private Function PeriodDays() As Integer
        ' Index 2 reuses TimelineDays, so changing that constant also changes the period behind
        ' the "За 30 дней" item while its caption stays.
        Select Case cmbPeriod.SelectedIndex
            Case 1 : Return 7
            Case 2 : Return TimelineDays
            Case 3 : Return 90
            Case Else : Return 0
        End Select
    End Function

    ' Превращаем каждую строку в готовую таблицу для dgv
    Private Function BuildDisplayTable(raw As DataTable) As DataTable
        ' Keeps display text for the grid next to numeric columns used for colouring (SIM1_STATE,
        ' SIM2_STATE, RES_STATE) and for filtering and counting (WORST, ROTATED).
        Dim display As New DataTable()

        display.Columns.Add("MODUL", GetType(Integer))
        display.Columns.Add("MODULNUM", GetType(Integer))
        display.Columns.Add("IMEI", GetType(String))
        display.Columns.Add("DEVNAME", GetType(String))
        display.Columns.Add("ROT_TEXT", GetType(String))
        display.Columns.Add("SIM1_TEXT", GetType(String))
        display.Columns.Add("SIM2_TEXT", GetType(String))
        display.Columns.Add("RES_TEXT", GetType(String))
        display.Columns.Add("SIM1_STATE", GetType(Integer))
        display.Columns.Add("SIM2_STATE", GetType(Integer))
        display.Columns.Add("RES_STATE", GetType(Integer))
        display.Columns.Add("WORST", GetType(Integer))
        display.Columns.Add("ROTATED", GetType(Boolean))
        display.Columns.Add("SIM1_PRESENT", GetType(Integer))
        display.Columns.Add("SIM2_PRESENT", GetType(Integer))
        display.Columns.Add("HAS_RESERVE", GetType(Integer))

        For Each raw_row As DataRow In raw.Rows
            Dim row As DataRow = display.NewRow()

            row("MODUL") = raw_row("MODUL")
            row("MODULNUM") = raw_row("MODULNUM")
            ' NULL IMEI or device name become empty strings; non-null values are trimmed.
            row("IMEI") = If(IsDBNull(raw_row("IMEI")), "", raw_row("IMEI").ToString().Trim())
            row("DEVNAME") = If(IsDBNull(raw_row("DEVNAME")), "", raw_row("DEVNAME").ToString().Trim())

            ' ROTATED drives the "не проверялись" filter and counter; ROT_TEXT shows the last
            ' rotation time or "не было".
            Dim rotated As Boolean = Not IsDBNull(raw_row("ROTATED_AT"))
            row("ROTATED") = rotated
            row("ROT_TEXT") = If(rotated, CDate(raw_row("ROTATED_AT")).ToString("dd.MM.yy HH:mm"), "не было")

            row("SIM1_TEXT") = SimText(raw_row("SIM1_PRESENT"), raw_row("SIM1_STATE"))
            row("SIM2_TEXT") = SimText(raw_row("SIM2_PRESENT"), raw_row("SIM2_STATE"))
            row("RES_TEXT") = ReserveText(raw_row("HAS_RESERVE"), raw_row("RESERVE_STATE"), raw_row("RESERVE_CHANNEL"))

            ' When the SIM is absent the stored state is DBNull even if the view reports one, so
            ' the cell gets ClrNone instead of a state colour.
            row("SIM1_STATE") = StateOrNull(raw_row("SIM1_PRESENT"), raw_row("SIM1_STATE"))
            row("SIM2_STATE") = StateOrNull(raw_row("SIM2_PRESENT"), raw_row("SIM2_STATE"))
            row("RES_STATE") = raw_row("RESERVE_STATE")
            ' WORST is copied as the view gives it; the filters compare it with state codes, so a
            ' row with NULL WORST appears only under "Все", in the total and, if never rotated, in
            ' the unchecked counter.
            row("WORST") = raw_row("WORST_SIM_STATE")
            ' NULL presence or reserve flags become 0, which the text helpers read as absent.
            row("SIM1_PRESENT") = If(IsDBNull(raw_row("SIM1_PRESENT")) = False, raw_row("SIM1_PRESENT"), 0)
            row("SIM2_PRESENT") = If(IsDBNull(raw_row("SIM2_PRESENT")) = False, raw_row("SIM2_PRESENT"), 0)
            row("HAS_RESERVE") = If(IsDBNull(raw_row("HAS_RESERVE")) = False, raw_row("HAS_RESERVE"), 0)

            display.Rows.Add(row)
        Next

        Return display
    End Function

    ' Человеческая расшифровка состояния канала с учётом того, вставлена ли SIM.
    Private Shared Function SimText(present As Object, state As Object) As String
        ' Absent or unknown presence gives "нет"; a present SIM without a state gives a dash;
        ' present with state 4 gives "не работает", the same as dead.
        If IsDBNull(present) OrElse CInt(present) = 0 Then Return "нет"
        If IsDBNull(state) Then Return "—"

        Select Case CInt(state)
            Case StAlive : Return "работает"
            Case StUnstable : Return "нестабильна"
            Case StDead : Return "не работает"
            Case StUnreachable : Return "не работает"
        End Select
        Return "—"
    End Function

    Private Shared Function ReserveText(hasReserve As Object, state As Object, channel As Object) As String
        ' Channel 3 is named ETH, any other non-null channel WiFi, and a NULL channel keeps the
        ' generic "резерв"; has 1, state 2, channel 3 yields "ETH нестабилен".
        If IsDBNull(hasReserve) OrElse CInt(hasReserve) = 0 Then Return "нет канала"
        If IsDBNull(state) Then Return "—"

        Dim name As String = "резерв"
        If Not IsDBNull(channel) Then
            name = If(CInt(channel) = 3, "ETH", "WiFi")
        End If

        Select Case CInt(state)
            Case StAlive : Return $"{name} работает"
            Case StUnstable : Return $"{name} нестабилен"
            Case StDead, StUnreachable : Return $"{name} не работает"
        End Select

        Return "—"
    End Function

    ' Состояние, которое идёт в цвет ячейки. Если SIM нет, состояния нет,
    ' и в сетке такая ячейка остаётся серой.
    Private Shared Function StateOrNull(present As Object, state As Object) As Object
        If IsDBNull(present) OrElse CInt(present) = 0 Then Return System.DBNull.Value
        Return state
    End Function

    ' Фильтр по состоянию накладывается на представление, счётчики считаются по всей таблице.
    ' Возвращаемся к выбранному модулю после фильтрации
    Private Sub ApplyFilter()
        ' Before the first successful LoadData there is nothing to bind or count.
        If _table Is Nothing Then Return

        ' Module and on-screen offset are captured before rebinding, because assigning a new
        ' DataSource resets the current row.
        Dim modulId As Integer = SelectedModul()
        Dim rowOffset As Integer = RowOffsetOnScreen()
        Dim view As New DataView(_table)

        ' Index 0 leaves RowFilter empty and shows every row; index 1 matches dead and unreachable
        ' together, mirroring counter 1.
        Select Case cmbState.SelectedIndex
            Case 1 : view.RowFilter = $"WORST IN ({StDead}, {StUnreachable})"
            Case 2 : view.RowFilter = $"WORST = {StUnstable}"
            Case 3 : view.RowFilter = $"WORST = {StAlive}"
            Case 4 : view.RowFilter = "ROTATED = false"
        End Select

        dgv.DataSource = view
        RestoreSelection(modulId, rowOffset)

        ' Counters read _table, not the view: with 40 modules of which 5 are dead, "не работает"
        ' shows 5 whatever state filter is chosen.
        SetCounter(0, _table.Rows.Count)
        SetCounter(1, CountBy(StDead) + CountBy(StUnreachable))
        SetCounter(2, CountBy(StUnstable))
        SetCounter(3, CountBy(StAlive))
        SetCounter(4, _table.Select("ROTATED = false").Length)

        ' view.Count is the number of rows left after RowFilter.
        lblShown.Text = $"Показано {view.Count} из {_table.Rows.Count}"
    End Sub

    ' Считаем по всей таблице, а не по представлению: фильтр сетки на счётчики не влияет.
    Private Function CountBy(state As Integer) As Integer
        ' DataTable.Select ignores the grid's view; dead and unreachable are summed by two
        ' separate calls at counter 1.
        Return _table.Select($"WORST = {state}").Length
    End Function

    ' Если служба мертва, то и ротация в пролёте.
    Private Sub ShowServiceState()
        Try
            Using cn As New SqlConnection(ConString)
                cn.Open()
                ' Both ends of the heartbeat age come from the server clock, so the client's clock
                ' cannot shift the result; the LEFT JOIN keeps the config row when no lease
                ' exists, giving NULL BEAT.
                Using cmd As New SqlCommand(
                    "SELECT C.ENABLED, L.[OWNER]," &
                    "       CASE WHEN L.DT_BEAT IS NULL THEN NULL" &
                    "            ELSE DATEDIFF(second, L.DT_BEAT, GETDATE()) END AS BEAT " &
                    " FROM dbo.tbl_SIM_ROTATE_CFG C " &
                    " LEFT JOIN dbo.tbl_SIM_ROTATE_LEASE L ON L.PCN = C.PCN" &
                    " WHERE C.PCN = @PCN", cn)
                    cmd.Parameters.Add("@PCN", SqlDbType.Int).Value = frmMain.GLOBAL_PCNID

                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        If Not reader.Read() Then
                            SetService("Ротация не настроена", ClrNone)
                        ElseIf reader.GetInt32(0) = 0 Then
                            SetService("Ротация выключена", ClrNone)
                        ElseIf reader.IsDBNull(2) OrElse reader.GetInt32(2) > ServiceStaleSeconds Then
                            SetService("Служба не отвечает", ClrDead)
                        Else
                            SetService($"Служба работает ({reader.GetString(1).Trim()})", ClrAlive)
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"Состояние службы ротации: {ex.Message}")
            ' Any failure blanks the label instead of leaving an older status on screen.
            SetService(String.Empty, ClrNone)
        End Try
    End Sub

    Private Sub SetService(text As String, colour As Color)
        lblService.Text = text
        lblService.ForeColor = colour
    End Sub

#End Region

#Region "Выбор модуля"

    ''' <summary>
    ''' 0 stands for no current row or no bound DataRowView; LoadTimeline and RestoreSelection treat
    ''' it as nothing selected.
    ''' </summary>
    Private Function SelectedModul() As Integer
        Dim drv As DataRowView = TryCast(dgv.CurrentRow?.DataBoundItem, DataRowView)
        Return If(drv Is Nothing, 0, CInt(drv("MODUL")))
    End Function

    ' Смещение нужно для того, чтобы при обновлении сетки выбранный прибор не прыгал вниз.
    Private Function RowOffsetOnScreen() As Integer
        ' Rows the current row sits below the first visible one: current 25 with first visible 20
        ' gives 5; no current row or no visible rows gives 0.
        If dgv.CurrentRow Is Nothing OrElse dgv.FirstDisplayedScrollingRowIndex < 0 Then Return 0
        Return dgv.CurrentRow.Index - dgv.FirstDisplayedScrollingRowIndex
    End Function

    ' Возвращаем выбор на прежний прибор; если фильтр его скрыл, выбор остаётся по умолчанию.
    Private Sub RestoreSelection(modulId As Integer, offset As Integer)
        ' Nothing to restore when nothing was selected or the filter emptied the grid.
        If modulId = 0 OrElse dgv.Rows.Count = 0 Then Return

        For Each row As DataGridViewRow In dgv.Rows
            Dim drv As DataRowView = TryCast(row.DataBoundItem, DataRowView)
            If drv IsNot Nothing AndAlso CInt(drv("MODUL")) = modulId Then
                ' Setting CurrentCell moves the selection and raises SelectionChanged, which
                ' restarts the timeline timer; LoadTimeline then sees the same module and skips
                ' reloading.
                dgv.CurrentCell = row.Cells(FirstVisibleColumn())

                ' Scrolls so the row keeps its old offset: now at index 12 with offset 5, row 7
                ' goes to the top; the value is clamped to the grid's row range.
                Dim top As Integer = row.Index - Math.Max(0, offset)
                If top < 0 Then top = 0
                If top > dgv.Rows.Count - 1 Then top = dgv.Rows.Count - 1
                dgv.FirstDisplayedScrollingRowIndex = top
                Return
            End If
        Next
    End Sub

    ' Первая видимая колонка - №Модуля тип.устройства и т.д.
    Private Function FirstVisibleColumn() As Integer
        ' CurrentCell must be a visible cell, so the first visible column is searched instead of
        ' assuming column 0.
        For Each column As DataGridViewColumn In dgv.Columns
            If column.Visible Then Return column.Index
        Next
        Return 0
    End Function

#End Region

#Region "Лента истории: окно и прокрутка"

    ' Кнопки выбора окна ленты: всё, час, сутки, 7 и 30 суток.
    Private Sub BuildRanges()
        ' Two fonts made once from the panel font: index 0 regular, index 1 bold; HighlightRange
        ' only chooses between them.
        _rangeFonts = {New Font(flowRanges.Font, FontStyle.Regular), New Font(flowRanges.Font, FontStyle.Bold)}
        ' Days goes into each button's Tag: 0 for all, -1 for one hour (Range_Click then calls
        ' SetHours), otherwise a day count; the last one uses TimelineDays, the window
        ' LoadTimeline queries.
        Dim ranges() As (Caption As String, Days As Integer) = {
            ("всё", 0),
            ("час", -1),
            ("сутки", 1),
            ("7 суток", 7),
            ("30 суток", TimelineDays)
        }

        For Each item In ranges
            Dim btn As New Button()
            btn.Text = item.Caption
            btn.Tag = item.Days
            btn.AutoSize = False
            btn.Size = New Size(84, 27)
            btn.Margin = New Padding(5, 0, 0, 0)
            btn.FlatStyle = FlatStyle.Flat
            btn.BackColor = Color.White
            btn.TabStop = False
            btn.TextAlign = ContentAlignment.MiddleCenter
            btn.FlatAppearance.BorderColor = Color.FromArgb(205, 212, 221)
            AddHandler btn.Click, AddressOf Range_Click
            _rangeButtons.Add(btn)
            flowRanges.Controls.Add(btn)
        Next

        ' Любое движение ленты (прокрутка, перетаскивание) сбрасывает
        ' подсветку выбранного диапазона, потому что окно уже не совпадает
        ' ни с одной готовой кнопкой.
        AddHandler timeline.ViewChanged, Sub() HighlightRange(Int32.MinValue)
        ' The initial highlight marks the TimelineDays button, matching the window the history
        ' query uses.
        HighlightRange(TimelineDays)
    End Sub

    Private Sub Range_Click(sender As Object, e As EventArgs)
        Dim days As Integer = CInt(CType(sender, Button).Tag)
        ' Tag -1 is passed to Days as is and followed by SetHours(1) for the one-hour window.
        timeline.Days = days
        If days = -1 Then timeline.SetHours(1)
        ' The highlight is applied after the timeline is changed, so it is set last even if that
        ' change raises ViewChanged and clears all buttons.
        HighlightRange(days)
    End Sub

    Private Sub HighlightRange(days As Integer)
        For Each btn As Button In _rangeButtons
            Dim active As Boolean = CInt(btn.Tag) = days
            btn.BackColor = If(active, Color.FromArgb(230, 238, 246), Color.White)
            btn.Font = If(active, _rangeFonts(1), _rangeFonts(0))
        Next
    End Sub

    ' Смена строки перезапускает таймер: ленту и панель прибора читаем из БД
    ' только тогда, когда выбор перестал меняться.
    Private Sub dgv_SelectionChanged(sender As Object, e As EventArgs) Handles dgv.SelectionChanged
        ' Stop then Start restarts the interval, so a run of quick row changes leads to one load
        ' after the last change.
        tmrTimeline.Stop()
        tmrTimeline.Start()
    End Sub

    Private Sub tmrTimeline_Tick(sender As Object, e As EventArgs) Handles tmrTimeline.Tick
        ' Stopped first so each selection change produces a single load.
        tmrTimeline.Stop()
        LoadTimeline()
    End Sub

    ' Подгрузка истории подключений и операций ротации для выбранной строки сетки.
    Private Sub LoadTimeline()
        Dim modulId As Integer = SelectedModul()

        ' No selection clears the timeline and device panel and resets _timelineModul, so the next
        ' real selection loads again.
        If modulId = 0 Then
            _timelineModul = -1
            timeline.Clear()
            ClearDevicePanel()
            Return
        End If

        ' Строка попала на перерисовку сетки, а модуль тот же - истории
        ' подгружать не нужно.
        If modulId = _timelineModul Then Return
        ' Set before the query, so a failed load is not retried for the same module, and a
        ' LoadData refresh does not reload history while that module stays selected.
        _timelineModul = modulId

        Dim drv As DataRowView = TryCast(dgv.CurrentRow?.DataBoundItem, DataRowView)
        ' The device panel reads the log over its own connection and handles its own errors, so a
        ' failure there does not stop the timeline load.
        If drv IsNot Nothing Then LoadDevicePanel(modulId, drv)

        Dim sessions As New List(Of SimSession)
        Dim operations As New List(Of SimOperation)
        ' Client time is only the fallback; the first result set replaces it with server time.
        Dim serverNow As Date = Now

        Try
            Using cn As New SqlConnection(ConString)
                cn.Open()
                ' One batch, three result sets: server time, connection sessions ordered by start,
                ' and rotation operations. Each start event (1) is paired with the next later log
                ' entry of the module that is 2, 3 or 7; without one, ENDS equals STARTS.
                ' Operations are limited to @DAYS days, sessions are not.
                Using cmd As New SqlCommand(
                    "SELECT GETDATE() AS NOW_;" &
                    "SELECT S.CHANNEL, S.STARTS, S.ENDS " &
                    " FROM dbo.vw_SIM_MODUL_SESSIONS S" &
                    " WHERE S.MODUL = @MODUL ORDER BY S.STARTS;" &
                    "SELECT S.DT AS STARTS, ISNULL(E.DT, S.DT) AS ENDS " &
                    " FROM dbo.tbl_SIM_ROTATE_LOG S" &
                    " OUTER APPLY (SELECT TOP(1) X.DT FROM dbo.tbl_SIM_ROTATE_LOG X" &
                    "               WHERE X.MODUL = S.MODUL AND X.ID > S.ID AND X.[EVENT] IN (2,3,7)" &
                    "               ORDER BY X.ID) E" &
                    " WHERE S.MODUL = @MODUL AND S.[EVENT] = 1" &
                    "   AND S.DT > DATEADD(day, -@DAYS, GETDATE());", cn)
                    cmd.Parameters.Add("@MODUL", SqlDbType.Int).Value = modulId
                    cmd.Parameters.Add("@DAYS", SqlDbType.Int).Value = TimelineDays

                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        ' Open sessions with NULL ENDS are treated as lasting until server time.
                        If reader.Read() Then serverNow = reader.GetDateTime(0)

                        ' NextResult must come before each following set; reading without it would
                        ' apply the wrong column layout.
                        reader.NextResult()
                        While reader.Read()
                            sessions.Add(New SimSession() With {
                                .Channel = reader.GetInt32(0),
                                .Starts = reader.GetDateTime(1),
                                .Ends = If(reader.IsDBNull(2), serverNow, reader.GetDateTime(2))})
                        End While

                        reader.NextResult()
                        While reader.Read()
                            operations.Add(New SimOperation() With {
                                .Starts = reader.GetDateTime(0),
                                .Ends = reader.GetDateTime(1)})
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"Лента каналов модуля {modulId}: {ex.Message}")
            ' A missing sessions view is recognised by its name in the message and gets a specific
            ' hint; any other error gets the generic text.
            Dim text As String = If(ex.Message.Contains("vw_SIM_MODUL_SESSIONS"),
                                    "нет представления vw_SIM_MODUL_SESSIONS",
                                    "история подключений недоступна")
            lblTimeline.Text = text
            timeline.Caption = text
            timeline.SetData(Nothing, Nothing, Date.Now)
            Return
        End Try

        lblTimeline.Text = TimelineCaption(sessions, serverNow)
        ' The strip's own caption is empty when sessions exist, since lblTimeline already carries
        ' the summary.
        timeline.Caption = If(sessions.Count = 0, "История подключений пуста", String.Empty)
        timeline.SetData(sessions, operations, serverNow)
    End Sub

    ' Надпись над лентой: номер прибора и со скольких дней история.
    Private Function TimelineCaption(sessions As List(Of SimSession), serverNow As Date) As String
        ' A NULL or missing module number leaves an empty prefix, and TrimStart then removes the
        ' leading space of the caption.
        Dim drv As DataRowView = TryCast(dgv.CurrentRow?.DataBoundItem, DataRowView)
        Dim moduleNumber As String =
            If(drv Is Nothing OrElse IsDBNull(drv("MODULNUM")), "", $"№ {drv("MODULNUM")}")

        If sessions.Count = 0 Then
            Return $"{moduleNumber} — история подключений пуста".TrimStart()
        End If

        ' Sessions come ordered by STARTS, so item 0 is the earliest; a first connection 30 days
        ' before server time gives a 30-day span formatted by SimTimeline.Human.
        Dim firstConnection As Date = sessions(0).Starts
        Dim age As TimeSpan = serverNow - firstConnection

        Return $"{moduleNumber}   история за {SimTimeline.Human(age)}, с {firstConnection:dd.MM HH:mm}".TrimStart()
    End Function

#End Region

#Region "События элементов"

    ' Полоска состояний работает как фильтры к счётчикам
    Private Sub cmbState_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbState.SelectedIndexChanged
        ' Filtering by state works on the loaded table only and does not query the database.
        ApplyFilter()
    End Sub

    Private Sub cmbPeriod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPeriod.SelectedIndexChanged
        ' The period is part of the SQL, so changing it reloads from the database.
        LoadData()
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        LoadData()
    End Sub

    ' Цвет ячейки канала берём из скрытой колонки его состояния
    Private Sub dgv_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgv.CellFormatting
        ' Negative row index is the header row, which is left alone.
        If e.RowIndex < 0 Then Return

        Dim stateColumn As String
        ' Only the three channel columns are coloured; all others keep the default style.
        Select Case dgv.Columns(e.ColumnIndex).Name
            Case "SIM1_TEXT" : stateColumn = "SIM1_STATE"
            Case "SIM2_TEXT" : stateColumn = "SIM2_STATE"
            Case "RES_TEXT" : stateColumn = "RES_STATE"
            Case Else : Return
        End Select

        Dim drv As DataRowView = TryCast(dgv.Rows(e.RowIndex).DataBoundItem, DataRowView)
        If drv Is Nothing Then Return

        Dim state = drv(stateColumn)
        If IsDBNull(state) Then
            ' A DBNull state, from an absent SIM or a missing reading, gets ClrNone.
            Colourise(e, ClrNone, False)
            Return
        End If

        Select Case CInt(state)
            Case StAlive : Colourise(e, ClrAlive, False)
            Case StUnstable : Colourise(e, ClrUnstable, False)
            ' Dead and unreachable also get the bold font, so failures stand out.
            Case StDead, StUnreachable : Colourise(e, ClrDead, True)
            Case Else : Colourise(e, ClrNone, False)
        End Select
    End Sub

    ''' <summary>
    ''' SelectionForeColor is set as well, so the state colour stays on the selected row; the bold
    ''' font is created once from the grid font on first need and shared by all cells.
    ''' </summary>
    Private Sub Colourise(e As DataGridViewCellFormattingEventArgs, colour As Color, bold As Boolean)
        e.CellStyle.ForeColor = colour
        e.CellStyle.SelectionForeColor = colour
        If bold Then
            If _boldFont Is Nothing Then _boldFont = New Font(dgv.Font, FontStyle.Bold)
            e.CellStyle.Font = _boldFont
        End If
    End Sub

#End Region

#Region "Сетка журнала ротации"

    ''' <summary>
    ''' Clears the verdict, the log grid and the detail panel, and drops _rotations.
    ''' </summary>
    Private Sub ClearDevicePanel()
        lblVerdict.Text = String.Empty
        dgvRotations.DataSource = Nothing
        _rotations = Nothing
        ClearRotDetail()
    End Sub

    Private Sub BuildRotationColumns()
        dgvRotations.BringToFront()
        dgvRotations.AutoGenerateColumns = False
        dgvRotations.Columns.Clear()

        dgvRotations.Columns.Add(RotColumn("ROT_TEXT", "когда", 34))
        dgvRotations.Columns.Add(RotColumn("SIM1_TEXT", "SIM1", 33))
        dgvRotations.Columns.Add(RotColumn("SIM2_TEXT", "SIM2", 33))
    End Sub

    Private Shared Function RotColumn(name As String, header As String, fill As Integer) As DataGridViewTextBoxColumn
        Dim column As New DataGridViewTextBoxColumn()
        column.Name = name
        column.DataPropertyName = name
        column.HeaderText = header
        column.FillWeight = fill
        ' Not sortable: the view is already sorted newest first by ROT_DT, and ROT_TEXT holds
        ' day.month text that would not sort by time.
        column.SortMode = DataGridViewColumnSortMode.NotSortable
        Return column
    End Function

    ' Журнал ротаций одного прибора. Колонки RECONNECTS
    ' в старых версиях таблицы может не быть.
    Private Sub LoadDevicePanel(modulId As Integer, row As DataRowView)
        ClearRotDetail()

        ' ROT_DT keeps the real time for sorting while ROT_TEXT is for display; SRC_* describe the
        ' channel rotated away from, TGT_* the target check, RES_* the reserve, and the state
        ' columns the last state seen per channel.
        Dim rawTable As New DataTable()
        rawTable.Columns.Add("ROT_DT", GetType(Date))
        rawTable.Columns.Add("ROT_TEXT", GetType(String))
        rawTable.Columns.Add("SIM1_TEXT", GetType(String))
        rawTable.Columns.Add("SIM2_TEXT", GetType(String))
        rawTable.Columns.Add("SIM1_STATE", GetType(Integer))
        rawTable.Columns.Add("SIM2_STATE", GetType(Integer))
        rawTable.Columns.Add("RES_STATE", GetType(Integer))
        rawTable.Columns.Add("HAS_RESET", GetType(Boolean))
        rawTable.Columns.Add("SRC_NAME", GetType(String))
        rawTable.Columns.Add("SRC_HOLD", GetType(Integer))
        rawTable.Columns.Add("TGT_NAME", GetType(String))
        rawTable.Columns.Add("TGT_EVENT", GetType(Integer))
        rawTable.Columns.Add("TGT_STATE", GetType(Integer))
        rawTable.Columns.Add("ATTEMPTS", GetType(Integer))
        rawTable.Columns.Add("ATTACH", GetType(Integer))
        rawTable.Columns.Add("HOLD", GetType(Integer))
        rawTable.Columns.Add("RECONNECTS", GetType(Integer))
        rawTable.Columns.Add("RES_NAME", GetType(String))
        rawTable.Columns.Add("RES_ATT", GetType(Integer))

        Dim hasReconnects As Boolean
        Dim sql As String
        Dim log As DataTable
        Dim current As DataRow = Nothing

        Try
            ' Checked with its own connection on each call; if the check fails, False is returned
            ' and the query selects a NULL RECONNECTS instead.
            hasReconnects = LogColumnExists("RECONNECTS")

            ' Ordered by ID so events arrive in the order they were written; the fold below and
            ' BreakPoint depend on that order.
            sql = "SELECT [EVENT], SIM, [STATE], DT, ATTEMPTS, HOLD_SEC, ATTACH_SEC" &
                  If(hasReconnects, ", RECONNECTS", ", CAST(NULL AS int) AS RECONNECTS") &
                  "  FROM dbo.tbl_SIM_ROTATE_LOG WHERE MODUL = @MODUL ORDER BY ID"

            log = New DataTable()
            Using cn As New SqlConnection(ConString)
                cn.Open()
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.Add("@MODUL", SqlDbType.Int).Value = modulId
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        log.Load(reader)
                    End Using
                End Using
            End Using

            ' Журнал — поток событий. Событие начала открывает строку ротации,
            ' последующие события дописывают в неё цель, резерв и состояния каналов.
            For Each logRow As DataRow In log.Rows
                Dim rawEvent As Integer = CInt(logRow("EVENT"))
                Dim rawSim As Integer = CInt(logRow("SIM"))
                Dim rawState = logRow("STATE")

                ' A start event opens a new rotation row; its time, source channel and source hold
                ' time come from the start event itself, and HAS_RESET starts False.
                If rawEvent = EvStart Then
                    current = rawTable.NewRow()
                    Dim rotDt As Date = CDate(logRow("DT"))
                    current("ROT_DT") = rotDt
                    current("ROT_TEXT") = rotDt.ToString("dd.MM HH:mm")
                    current("SRC_NAME") = SimTimeline.ChannelName(rawSim)
                    current("HAS_RESET") = False
                    CopyValue(logRow, "HOLD_SEC", current, "SRC_HOLD")
                    rawTable.Rows.Add(current)
                End If

                ' Events before the first start have no rotation to attach to and are skipped.
                If current Is Nothing Then Continue For

                Select Case rawEvent
                    ' A later switch, fail or abort in the same rotation overwrites an earlier
                    ' one, so the last target result wins; the start event matches no case here
                    ' and goes straight to the state update.
                    Case EvSwitched, EvFailed, EvAborted
                        current("TGT_NAME") = SimTimeline.ChannelName(rawSim)
                        current("TGT_EVENT") = rawEvent
                        CopyValue(logRow, "ATTEMPTS", current, "ATTEMPTS")
                        CopyValue(logRow, "ATTACH_SEC", current, "ATTACH")
                        CopyValue(logRow, "HOLD_SEC", current, "HOLD")
                        CopyValue(logRow, "RECONNECTS", current, "RECONNECTS")
                        If Not IsDBNull(rawState) Then current("TGT_STATE") = rawState
                    Case EvNotHeld
                        ' Учитываем, только если событие относится к цели этой ротации.
                        If IsDBNull(current("TGT_NAME")) OrElse
                           Not current("TGT_NAME").ToString() = SimTimeline.ChannelName(rawSim) Then Continue For
                        CopyValue(logRow, "HOLD_SEC", current, "HOLD")
                        If Not IsDBNull(rawState) Then current("TGT_STATE") = rawState
                    Case EvReserve
                        current("RES_NAME") = SimTimeline.ChannelName(rawSim)
                        CopyValue(logRow, "ATTEMPTS", current, "RES_ATT")
                    Case EvReset
                        current("HAS_RESET") = True
                End Select

                ' Any event carrying a state, including the start, updates the per-channel
                ' columns, so each rotation keeps the last state seen for SIM1, SIM2 and the
                ' reserve.
                If IsDBNull(rawState) Then Continue For

                ' SIM code 0 is SIM1, 1 is SIM2, and 3 and 4 feed RES_STATE, which has no text
                ' column in this grid; other codes change no state column.
                Select Case rawSim
                    Case 0
                        current("SIM1_STATE") = rawState
                        current("SIM1_TEXT") = ChannelStateText(rawState)
                    Case 1
                        current("SIM2_STATE") = rawState
                        current("SIM2_TEXT") = ChannelStateText(rawState)
                    Case 3, 4
                        current("RES_STATE") = rawState
                End Select
            Next
        Catch ex As Exception
            LogMessage($"Панель прибора {modulId}: {ex.Message}")
            lblVerdict.Text = "Не удалось прочитать журнал прибора"
            dgvRotations.DataSource = Nothing
            ClearRotDetail()
            Return
        End Try

        ' Канал в этой ротации не проверялся — прочерк.
        For Each rawRow As DataRow In rawTable.Rows
            For Each column As String In {"SIM1_TEXT", "SIM2_TEXT"}
                If IsDBNull(rawRow(column)) Then rawRow(column) = "—"
            Next
        Next

        _rotations = rawTable
        ' Only the view is sorted newest first; rawTable itself stays in log order, which
        ' DeviceVerdict and BreakPoint walk from oldest to newest.
        dgvRotations.DataSource = New DataView(rawTable) With {.Sort = "ROT_DT DESC"}
        lblVerdict.Text = DeviceVerdict(rawTable)

        If dgvRotations.Rows.Count > 0 Then
            ' Selecting the newest rotation raises SelectionChanged, which fills the detail panel.
            dgvRotations.CurrentCell = dgvRotations.Rows(0).Cells(0)
        Else
            ClearRotDetail()
        End If
    End Sub

    ''' <summary>
    ''' A missing source column or a NULL value leaves the destination unchanged, so a later event
    ''' with NULL does not erase a value written earlier.
    ''' </summary>
    Private Shared Sub CopyValue(src As DataRow, srcCol As String, dst As DataRow, dstCol As String)
        If src.Table.Columns.Contains(srcCol) AndAlso Not IsDBNull(src(srcCol)) Then
            dst(dstCol) = src(srcCol)
        End If
    End Sub

    ''' <summary>
    ''' COL_LENGTH returns NULL when the column or table is absent; any error also counts as absent.
    ''' </summary>
    Private Function LogColumnExists(name As String) As Boolean
        Try
            Using cn As New SqlConnection(ConString)
                cn.Open()
                Using cmd As New SqlCommand("SELECT COL_LENGTH('dbo.tbl_SIM_ROTATE_LOG', @NAME)", cn)
                    cmd.Parameters.Add("@NAME", SqlDbType.NVarChar, 128).Value = name
                    Return Not IsDBNull(cmd.ExecuteScalar())
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Callers pass only non-null states, since CInt on DBNull would throw.
    ''' </summary>
    Private Shared Function ChannelStateText(state As Object) As String
        Select Case CInt(state)
            Case StAlive : Return "работает"
            Case StUnstable : Return "нестабильна"
            Case StDead, StUnreachable : Return "не работает"
            Case Else : Return "—"
        End Select
    End Function

    ' Итог по прибору: когда каждый канал перестал работать
    Private Shared Function DeviceVerdict(table As DataTable) As String
        ' Three outcomes: no rotations at all, rotations without any channel reading, or a
        ' per-channel break report.
        If table.Rows.Count = 0 Then Return "Ротаций по этому прибору ещё не было."

        Dim checked As Boolean = False
        For Each row As DataRow In table.Rows
            For Each column As String In {"SIM1_STATE", "SIM2_STATE", "RES_STATE"}
                If Not IsDBNull(row(column)) Then checked = True
            Next
        Next

        If Not checked Then Return "Ни одна из этих ротаций не дошла до проверки каналов."

        Dim problems As New List(Of String)
        ' A channel is reported only when BreakPoint finds failures lasting until its latest
        ' reading.
        For Each item In {("SIM1", "SIM1_STATE"), ("SIM2", "SIM2_STATE"), ("резерв", "RES_STATE")}
            Dim stopped As String = BreakPoint(table, item.Item2)
            If stopped IsNot Nothing Then problems.Add($"{item.Item1}: {stopped}")
        Next

        If problems.Count = 0 Then Return "Все проверенные каналы работают."

        Return String.Join(Environment.NewLine, problems) &
               Environment.NewLine & "Если прибор и место не менялись, дело на стороне оператора."
    End Function

    ''' <summary>
    ''' Walks rotations oldest to newest. An alive reading clears firstDead, so only a failure run
    ''' reaching the end counts; unstable readings neither start nor end a run. Alive at A, dead at
    ''' B and C gives "работал ещё A, перестал к B"; alive again after B gives Nothing.
    ''' </summary>
    Private Shared Function BreakPoint(table As DataTable, col As String) As String
        Dim lastAlive As String = Nothing
        Dim firstDead As String = Nothing

        For Each row As DataRow In table.Rows
            If IsDBNull(row(col)) Then Continue For
            Dim state As Integer = CInt(row(col))
            Dim moment As String = row("ROT_TEXT").ToString()

            If state = StAlive Then
                lastAlive = moment
                firstDead = Nothing
            ElseIf state = StDead OrElse state = StUnreachable Then
                If firstDead Is Nothing Then firstDead = moment
            End If
        Next

        If firstDead Is Nothing Then Return Nothing
        ' Failures with no alive reading anywhere before them.
        If lastAlive Is Nothing Then Return $"не работает начиная с {firstDead}"
        Return $"работал ещё {lastAlive}, перестал к {firstDead}"
    End Function

    Private Sub dgvRotations_SelectionChanged(sender As Object, e As EventArgs) Handles dgvRotations.SelectionChanged
        ' Also fires when the grid is unbound, and the detail is then cleared.
        Dim drv As DataRowView = TryCast(dgvRotations.CurrentRow?.DataBoundItem, DataRowView)
        If drv Is Nothing Then
            ClearRotDetail()
            Return
        End If

        ShowRotDetail(drv)
    End Sub

    Private Sub ClearRotDetail()
        lblRotHead.Text = String.Empty

        ' Removing from the end keeps the indexes valid; the labels are disposed because each
        ' display creates new ones.
        For i As Integer = tlpRotDetail.Controls.Count - 1 To 0 Step -1
            Dim control As Control = tlpRotDetail.Controls(i)
            tlpRotDetail.Controls.RemoveAt(i)
            control.Dispose()
        Next

        ' Row styles and count are reset so AddDetail starts again at row 0.
        tlpRotDetail.RowStyles.Clear()
        tlpRotDetail.RowCount = 0
    End Sub

    ' Подробности выбранной строки журнала ротации:
    ' пары «подпись — значение» в TableLayoutPanel
    Private Sub ShowRotDetail(row As DataRowView)
        ' Layout is suspended while rows are rebuilt, so the panel lays out once at ResumeLayout.
        tlpRotDetail.SuspendLayout()
        ClearRotDetail()

        Dim mode As String = If(Flag(row, "HAS_RESET"), "с перезагрузкой", "без перезагрузки")
        lblRotHead.Text = $"Ротация {Txt(row, "ROT_TEXT")} · {mode}"

        Dim target As String = Txt(row, "TGT_NAME")
        ' Shown only when a target event was recorded; its colour follows the target's last state
        ' through TargetColour.
        If target.Length > 0 Then AddDetail($"Цель {target}", TargetText(row), TargetColour(row))

        Dim attempts = Num(row, "ATTEMPTS")
        If attempts.HasValue Then AddDetail("Разрывов", attempts.Value.ToString(), Nothing)

        Dim attach = Num(row, "ATTACH")
        ' ATTACH is in seconds and is formatted by Human.
        If attach.HasValue Then AddDetail("Молчал перед появлением", Human(attach.Value), Nothing)

        Dim reconnects = Num(row, "RECONNECTS")
        ' Zero reconnects are not shown, only a positive count.
        If reconnects.HasValue AndAlso reconnects.Value > 0 Then
            AddDetail("Переподключений", reconnects.Value.ToString(), Nothing)
        End If

        Dim srcName As String = Txt(row, "SRC_NAME")
        Dim srcHold = Num(row, "SRC_HOLD")
        ' Needs both the source name and its hold time; either missing hides the line.
        If srcName.Length > 0 AndAlso srcHold.HasValue Then
            AddDetail($"Исходная {srcName}", $"работала {Human(srcHold.Value)}", Nothing)
        End If

        Dim resName As String = Txt(row, "RES_NAME")
        If resName.Length > 0 Then
            Dim resAtt = Num(row, "RES_ATT")
            ' RES_ATT counts from zero for display: 0 attempts shows "на 1-й попытке"; without a
            ' value the reserve is only reported as raised.
            AddDetail($"Резерв {resName}", If(resAtt.HasValue, $"на {resAtt.Value + 1}-й попытке", "поднимался"), Nothing)
        End If

        ' When no line was added, the rotation stopped before anything was measured.
        If tlpRotDetail.Controls.Count = 0 Then
            AddDetail("Итог", "оборвалась в начале, замеров нет", Nothing)
        End If

        tlpRotDetail.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Each call appends one row, caption in column 0 and value in column 1; RowCount grows first
    ''' so the new row index is RowCount - 1, and a colour of Nothing keeps the default.
    ''' </summary>
    Private Sub AddDetail(caption As String, value As String, colour As Color?)
        Dim label As New Label() With {
            .AutoSize = True,
            .Text = caption,
            .ForeColor = ClrNone,
            .Margin = New Padding(0, 2, 14, 2)
        }

        Dim data As New Label() With {
            .AutoSize = True,
            .Text = value,
            .Margin = New Padding(0, 2, 0, 2)
        }

        If colour.HasValue Then data.ForeColor = colour.Value

        tlpRotDetail.RowCount += 1
        tlpRotDetail.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        tlpRotDetail.Controls.Add(label, 0, tlpRotDetail.RowCount - 1)
        tlpRotDetail.Controls.Add(data, 1, tlpRotDetail.RowCount - 1)
    End Sub

    ''' <summary>
    ''' Missing TGT_EVENT becomes 0 and falls to "проверка не завершена"; an abort with a target
    ''' state means the device went offline, without one that the service was stopped.
    ''' </summary>
    Private Shared Function TargetText(row As DataRowView) As String
        Dim hold = Num(row, "HOLD")
        Select Case Num(row, "TGT_EVENT").GetValueOrDefault()
            Case EvSwitched
                Return If(hold.HasValue, $"перешёл, сессия {Human(hold.Value)}", "перешёл, держался")
            Case EvFailed
                Return "не появился"
            Case EvAborted
                Return If(Num(row, "TGT_STATE").HasValue, "прибор ушёл со связи", "не завершена — останавливали службу")
            Case Else
                Return "проверка не завершена"
        End Select
    End Function

    ''' <summary>
    ''' Nothing lets AddDetail keep the default value colour.
    ''' </summary>
    Private Shared Function TargetColour(row As DataRowView) As Color?
        Select Case Num(row, "TGT_STATE").GetValueOrDefault()
            Case StAlive : Return ClrAlive
            Case StUnstable : Return ClrUnstable
            Case StDead, StUnreachable : Return ClrDead
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Same colouring as the main grid, but without bold and without a reserve column.
    ''' </summary>
    Private Sub dgvRotations_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvRotations.CellFormatting
        If e.RowIndex < 0 Then Return

        Dim stateColumn As String
        Select Case dgvRotations.Columns(e.ColumnIndex).Name
            Case "SIM1_TEXT" : stateColumn = "SIM1_STATE"
            Case "SIM2_TEXT" : stateColumn = "SIM2_STATE"
            Case Else : Return
        End Select

        Dim drv As DataRowView = TryCast(dgvRotations.Rows(e.RowIndex).DataBoundItem, DataRowView)
        If drv Is Nothing OrElse IsDBNull(drv(stateColumn)) Then
            e.CellStyle.ForeColor = ClrNone
            e.CellStyle.SelectionForeColor = ClrNone
            Return
        End If

        Select Case CInt(drv(stateColumn))
            Case StAlive : e.CellStyle.ForeColor = ClrAlive
            Case StUnstable : e.CellStyle.ForeColor = ClrUnstable
            Case StDead, StUnreachable : e.CellStyle.ForeColor = ClrDead
            Case Else : e.CellStyle.ForeColor = ClrNone
        End Select
        ' The selected row keeps whichever state colour was chosen.
        e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
    End Sub

    ''' <summary>
    ''' DBNull becomes an empty string, so callers test Length instead of checking for null.
    ''' </summary>
    Private Shared Function Txt(row As DataRowView, col As String) As String
        If IsDBNull(row(col)) Then Return String.Empty
        Return row(col).ToString()
    End Function

    ''' <summary>
    ''' DBNull becomes an empty Integer?, letting callers tell a missing value from zero.
    ''' </summary>
    Private Shared Function Num(row As DataRowView, col As String) As Integer?
        If IsDBNull(row(col)) Then Return Nothing
        Return CInt(row(col))
    End Function

    ''' <summary>
    ''' DBNull counts as False.
    ''' </summary>
    Private Shared Function Flag(row As DataRowView, col As String) As Boolean
        If IsDBNull(row(col)) Then Return False
        Return CBool(row(col))
    End Function

    ' Длительности в человеческий вид
    Private Shared Function Human(seconds As Integer) As String
        ' Under a minute shows seconds; under ten minutes adds seconds to minutes; under an hour
        ' whole minutes with seconds dropped; otherwise hours and minutes. 75 gives "1 мин 15 с",
        ' 754 gives "12 мин", 3720 gives "1 ч 2 мин"; a negative value stays in seconds.
        If seconds < 60 Then Return $"{seconds} с"

        Dim minutes As Integer = seconds \ 60
        If minutes < 10 Then
            Dim restSeconds As Integer = seconds Mod 60
            Return If(restSeconds = 0, $"{minutes} мин", $"{minutes} мин {restSeconds} с")
        End If

        If minutes < 60 Then Return $"{minutes} мин"

        Dim hours As Integer = minutes \ 60
        Dim restMinutes As Integer = minutes Mod 60
        Return If(restMinutes = 0, $"{hours} ч", $"{hours} ч {restMinutes} мин")
    End Function

#End Region

#Region "Поиск и выгрузка"

    Private Sub Menu_Search_Click(sender As Object, e As EventArgs) Handles Menu_Search.Click
        ' Without a current cell the search opens with empty column caption and name; otherwise it
        ' gets the header and name of the current column.
        If dgv.CurrentCell Is Nothing Then
            Using search As New frmSearchModul(1, String.Empty, String.Empty, dgv)
                search.ShowDialog(Me)
            End Using
            Return
        End If

        Dim columnName As String = dgv.CurrentCell.OwningColumn.HeaderText
        Dim columnIndex As String = dgv.CurrentCell.OwningColumn.Name

        Using search As New frmSearchModul(1, columnName, columnIndex, dgv)
            search.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnExcel_Click(sender As Object, e As EventArgs) Handles btnExcel.Click
        ' Rows.Count counts rows of the filtered view, so a filter that leaves nothing also blocks
        ' the export.
        If dgv.Rows.Count = 0 Then
            MessageBox.Show(Me, "Нечего выгружать.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using save As New SaveFileDialog()
            save.Filter = "Книга Excel|*.xlsx"
            save.DefaultExt = "xlsx"
            save.FileName = $"Ротация SIM {Date.Now:yyyy-MM-dd}.xlsx"
            If save.ShowDialog(Me) <> DialogResult.OK Then Return

            Try
                ExcelExport.SaveGrid(dgv, save.FileName, "Ротация SIM")
            Catch ex As Exception
                LogMessage($"Выгрузка ротации: {ex.Message}")
                MessageBox.Show(Me, $"Не удалось сохранить файл: {ex.Message}",
                                "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End Try

            If MessageBox.Show(Me, "Файл сохранён. Открыть его?", "Готово", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                Try
                    ' UseShellExecute lets the file open with its associated program; a failure
                    ' here is only logged, since the file is already saved.
                    Process.Start(New ProcessStartInfo(save.FileName) With {.UseShellExecute = True})
                Catch ex As Exception
                    LogMessage($"Открытие выгрузки: {ex.Message}")
                End Try
            End If
        End Using
    End Sub

#End Region

End Class
