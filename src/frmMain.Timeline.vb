' Adds an events timeline strip to the bottom of the modules area, plus splash-screen helpers and
' persistence of grid column order. Timeline_Build runs on Load and creates everything the other
' timeline members use: the SimTimeline band, the range buttons, the header labels, the
' context-menu item and a 300 ms debounce timer. Selecting a module row goes through
' Timeline_Request, which stores _timelineRow and restarts the timer, so a burst of row changes
' lets it elapse only once. The timeline and the events panel are never visible together;
' Timeline_Show and Timeline_EventsShown enforce this, and each visibility change is saved to
' My.Settings.ShowTimeline.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Events Timeline"

    Private WithEvents Menu_ShowTimeline As ToolStripMenuItem
    Private WithEvents Timer_Timeline As Timer

    ' panel creation + menu item + control management
    Private Sub Timeline_Build(sender As Object, e As EventArgs) Handles MyBase.Load
        Timeline_Band = New SimTimeline With {.Dock = DockStyle.Fill, .BackColor = Color.White}

        ' right-side range buttons
        Dim btnPanel As New FlowLayoutPanel With {.Dock = DockStyle.Right, .FlowDirection = FlowDirection.RightToLeft, .WrapContents = False, .BackColor = Color.White, .Size = New Size(470, 27)}
        ' Each tuple pairs a button caption with its range code: 0 for the whole range, -1 for one
        ' hour, and any other value as a number of days. The code becomes the button's Tag and is
        ' read back on click.
        For Each Time In {("всё", 0), ("час", -1), ("сутки", 1), ("7 суток", 7), ("30 суток", 30)}
            Dim b As New Button With {
                .Text = Time.Item1, .Tag = Time.Item2, .AutoSize = False, .Size = New Size(84, 27),
                .Margin = New Padding(5, 0, 0, 0), .FlatStyle = FlatStyle.Flat, .BackColor = Color.White,
                .TabStop = False, .TextAlign = ContentAlignment.MiddleCenter}
            b.FlatAppearance.BorderColor = Color.FromArgb(205, 212, 221)
            AddHandler b.Click, AddressOf Timeline_Range_Click
            _timelineRanges.Add(b)
            btnPanel.Controls.Add(b)
        Next

        ' header with chart title and chart subject
        Timeline_Title = New Label With {.Dock = DockStyle.Left, .AutoSize = False, .Width = 76, .TextAlign = ContentAlignment.MiddleLeft, .Font = New Drawing.Font("Segoe UI", 9.75!, FontStyle.Bold), .ForeColor = Color.FromArgb(60, 70, 82), .Text = "Timeline"}
        Timeline_Subject = New Label With {.Dock = DockStyle.Left, .AutoSize = False, .Width = 320, .TextAlign = ContentAlignment.MiddleLeft, .Font = New Drawing.Font("Segoe UI", 9.0!), .ForeColor = Color.FromArgb(122, 134, 149), .Text = String.Empty}

        Dim pnlHeader As New Panel With {.Dock = DockStyle.Top, .Height = 29, .BackColor = Color.White}
        pnlHeader.Controls.Add(btnPanel)
        ' Title and subject both dock Left, and the one added last docks first, so the title sits
        ' at the far left with the subject to its right.
        pnlHeader.Controls.Add(Timeline_Subject)
        pnlHeader.Controls.Add(Timeline_Title)

        ' Setting MinimumSize and MaximumSize to the same height fixes the strip at
        ' TimelineHeight. It starts hidden, and only Timeline_Show makes it visible.
        Panel_Timeline = New Panel With {.Name = "Panel_Timeline", .Dock = DockStyle.Bottom, .Height = TimelineHeight, .MinimumSize = New Size(0, TimelineHeight), .MaximumSize = New Size(0, TimelineHeight), .BackColor = Color.White, .Padding = New Padding(10, 4, 10, 4), .Visible = False}
        ' The header is added after the band, so it docks to the top first and the Fill band takes
        ' the rest of the panel.
        Panel_Timeline.Controls.Add(Timeline_Band)
        Panel_Timeline.Controls.Add(pnlHeader)
        Panel_Moduls.Controls.Add(Panel_Timeline)
        ' Sending the panel to the back of the z-order makes it dock first, so it claims the
        ' bottom strip of Panel_Moduls before the other docked children are laid out.
        Panel_Timeline.SendToBack()

        ' context-menu insertion
        Menu_ShowTimeline = New ToolStripMenuItem With {.Name = "Menu_ShowTimeline", .Text = "Показать Timeline"}
        Dim idx As Integer = ContextMenuStrip.Items.IndexOf(Menu_ShowEvents)
        ' When Menu_ShowEvents is missing, the item is appended at the end; on an empty menu idx
        ' becomes -1 and the insert goes at position 0.
        If idx < 0 Then idx = ContextMenuStrip.Items.Count - 1
        ContextMenuStrip.Items.Insert(idx + 1, Menu_ShowTimeline)

        ' debounce
        Timer_Timeline = New Timer With {.Interval = 300}

        ' init, load on startup
        Timeline_HighlightRange(30)
        ' The 30-day button is highlighted first, then the saved visibility is applied. This
        ' writes the setting back and may request data for the current row.
        Timeline_Show(My.Settings.ShowTimeline)
    End Sub

    Private Sub Menu_ShowTimeline_Click(sender As Object, e As EventArgs) Handles Menu_ShowTimeline.Click
        ' The menu's check mark holds the current state, so each click flips it.
        Timeline_Show(Not Menu_ShowTimeline.Checked)
    End Sub

    ' showing/hiding, start/stop the deboucne timer
    Private Sub Timeline_Show(show As Boolean)
        Menu_ShowTimeline.Checked = show
        My.Settings.ShowTimeline = show
        My.Settings.Save()

        ' Showing the timeline hides a visible events panel first, passing the module number of
        ' the current row.
        If show AndAlso Panel_Evants.Visible Then
            Panel_Evants_Show(False, Timeline_CurrentNum())
        End If

        ' The timeline still stays hidden if the events panel is visible at this point.
        Panel_Timeline.Visible = show AndAlso Not Panel_Evants.Visible
        If Panel_Timeline.Visible Then
            ' refresh after show, reset cache to re-request data
            _timelineModul = -1
            ' With no current row, ?.Index gives Nothing, and Timeline_Request ignores it.
            Timeline_Request(DataGridView_Moduls.CurrentRow?.Index)
        Else
            Timer_Timeline.Stop()
        End If
    End Sub

    ' Events panel and Timeline are mutually exclusive
    Friend Sub Timeline_EventsShown(eventsVisible As Boolean)
        ' The panel is created on Load, so calls that arrive before then do nothing.
        If Panel_Timeline Is Nothing Then Return
        ' Hiding here goes through Timeline_Show, so opening the events panel also saves
        ' ShowTimeline as False.
        If eventsVisible AndAlso Menu_ShowTimeline.Checked Then
            Timeline_Show(False)
        End If
    End Sub

    ' current module for timeline range buttons
    Private Function Timeline_CurrentNum() As Integer
        Dim row = DataGridView_Moduls.CurrentRow
        ' Returns 0 when no row is current or when the MODULNUM cell is Nothing or DBNull.
        If row Is Nothing Then Return 0

        Dim value = row.Cells("MODULNUM").Value
        If value Is Nothing OrElse IsDBNull(value) Then Return 0

        Return CInt(value)
    End Function

    ' range button click
    Private Sub Timeline_Range_Click(sender As Object, e As EventArgs)
        ' Tag holds the Integer code from the button list, for example -1 for the hour button.
        Dim days As Integer = CInt(DirectCast(sender, Button).Tag)
        Timeline_Band.Days = days
        ' The hour range is set through SetHours(1) after Days is set to -1.
        If days = -1 Then Timeline_Band.SetHours(1)
        Timeline_HighlightRange(days)
    End Sub

    ' update the range buttons selected color
    Private Sub Timeline_HighlightRange(days As Integer)
        ' The regular and bold fonts are made once, not on every call.
        If _timelineRangeFonts Is Nothing Then _timelineRangeFonts = {New Drawing.Font(_timelineRanges(0).Font, FontStyle.Regular), New Drawing.Font(_timelineRanges(0).Font, FontStyle.Bold)}
        For Each b In _timelineRanges
            ' Tags are distinct, so at most one button is active. An unknown code leaves all
            ' buttons regular and white.
            Dim isActive = CInt(b.Tag) = days
            b.BackColor = If(isActive, Color.FromArgb(230, 238, 246), Color.White)
            b.Font = _timelineRangeFonts(If(isActive, 1, 0))
        Next
    End Sub

    ' modules datagrid row staff
    Private Sub Timeline_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView_Moduls.RowEnter
        Timeline_Request(e.RowIndex)
    End Sub

    ' debounce timer trigger
    Private Sub Timeline_Request(row As Integer?)
        If Panel_Timeline Is Nothing OrElse Not Panel_Timeline.Visible Then Return
        ' Negative row indices and a missing row are ignored.
        If Not row.HasValue OrElse row.Value < 0 Then Return
        _timelineRow = row.Value
        ' Stop then Start restarts the interval. For example, rows entered at 0, 100 and 200 ms
        ' cause a single elapse at 500 ms, with _timelineRow holding the last row.
        Timer_Timeline.Stop()
        Timer_Timeline.Start()
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        ' DoubleBuffered is not public on DataGridView, so it is set through reflection to reduce
        ' redraw flicker in both grids once the form's handle exists.
        Dim pDoubleBuffer = GetType(DataGridView).GetProperty("DoubleBuffered", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        pDoubleBuffer.SetValue(DataGridView_Events, True, Nothing)
        pDoubleBuffer.SetValue(DataGridView_Moduls, True, Nothing)
    End Sub

#End Region


#Region "CONTROLS / BEHAVIOR"

    Private Sub ShowSplashScreen(message As String)
        ' The splash is shown without a modal loop on the form's own thread, so it exists before
        ' the caller goes on and a close always finds it.
        ShowSplashScreenInternal(message)
    End Sub

    Private Sub ShowSplashScreenInternal(message As String)
        splash = New frmSplashScreen()
        splash.SetCaption(message)
        splash.TopMost = True
        splash.StartPosition = FormStartPosition.CenterScreen
        ' The splash is shown modeless and owned by this form, and it stays on top. Each call
        ' creates a new instance in the splash field.
        splash.Show(Me)
    End Sub

    ''' <summary>
    ''' The parameter hides the splash field; a caller passes the instance explicitly. The caption
    ''' is marshalled onto the splash's thread when needed.
    ''' </summary>
    Public Sub UpdateSplashCaption(splash As frmSplashScreen, caption As String)
        If splash IsNot Nothing Then
            If splash.InvokeRequired Then
                splash.Invoke(New Action(Sub() splash.SetCaption(caption)))
            Else
                splash.SetCaption(caption)
            End If
        End If
    End Sub

    Private Sub CloseSplashScreen()
        If splash IsNot Nothing Then
            Try
                If splash.InvokeRequired Then
                    ' The close is run on the splash's thread, and the disposed and handle checks
                    ' skip forms that are already gone.
                    splash.Invoke(
                    New Action(
                    Sub()
                        If Not splash.IsDisposed AndAlso splash.IsHandleCreated Then
                            splash.Close()
                        End If
                    End Sub))
                Else
                    If Not splash.IsDisposed AndAlso splash.IsHandleCreated Then
                        splash.Close()
                    End If
                End If
            Catch ex As InvalidOperationException
                ' An InvalidOperationException from Invoke or Close is logged rather than
                ' rethrown.
                LogMessage($"Ошибка при закрытии сплэш-скрина: {ex.Message}")
            End Try
            ' The field is cleared in every case, so a later close call does nothing.
            splash = Nothing
        End If
    End Sub


    ' Сохранение порядка колонок
    Private Sub SaveColumnOrder(dataGrid As DataGridView)
        Dim columnOrder As New List(Of String)

        For Each col As DataGridViewColumn In dataGrid.Columns
            ' Each entry is "Name,DisplayIndex", and entries are joined with ";", for example
            ' "A,1;B,0".
            columnOrder.Add($"{col.Name},{col.DisplayIndex}")
        Next

        ' The settings key is built from the grid's Name, so each grid needs its own matching
        ' setting.
        Dim columnOrderKey = $"{dataGrid.Name}_ColumnOrder"
        My.Settings.Item(columnOrderKey) = String.Join(";", columnOrder)
        My.Settings.Save()
    End Sub

    ' Загрузка порядка колонок
    Private Sub LoadColumnOrder(dataGrid As DataGridView)
        Dim columnOrderKey As String = $"{dataGrid.Name}_ColumnOrder"

        If Not String.IsNullOrEmpty(CStr(My.Settings.Item(columnOrderKey))) Then
            Dim columnOrder As String() = My.Settings.Item(columnOrderKey).Split(";"c)
            Dim parsedOrder As New Dictionary(Of String, Integer)

            For Each item In columnOrder
                Dim parts = item.Split(","c)
                ' Entries that do not split into exactly a name and a number are skipped.
                If parts.Length = 2 AndAlso Not String.IsNullOrEmpty(parts(0)) AndAlso IsNumeric(parts(1)) Then
                    Dim columnName As String = parts(0)
                    Dim displayIndex As Integer = CInt(parts(1))

                    ' Indices outside 0 to Columns.Count-1 are dropped. If a name repeats, its
                    ' last entry wins.
                    If displayIndex >= 0 AndAlso displayIndex < dataGrid.Columns.Count Then
                        parsedOrder(columnName) = displayIndex
                    End If
                End If
            Next

            For Each col As DataGridViewColumn In dataGrid.Columns
                If parsedOrder.ContainsKey(col.Name) Then
                    Try
                        ' An index the grid rejects is ignored, so the remaining columns are still
                        ' applied.
                        col.DisplayIndex = parsedOrder(col.Name)
                    Catch ex As ArgumentException
                    End Try
                End If
            Next
        End If
    End Sub

#End Region

End Class
