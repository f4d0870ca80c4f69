Imports System.Drawing.Drawing2D

''' <summary>
''' Прокручиваемый таймлайн преемственности SIM-карты прибора для
''' карточки объекта. Строка разбита на участки истории, присланной
''' сервером: непрерывная заливка = связь была, штриховка = промежуток
''' между участками, серо-голубой фон = данных нет.
''' Таймлайн только рисует: пересбор истории делает владелец по
''' <see cref="ViewChanged"/> (перетаскивание, колёсико, смена глубины).
''' </summary>
Public Class SimTimeline
    Inherits Control

    Private Const AxisHeight As Integer = 18

    ' Палитра совпадает с ProviderColour из сервера — ряд в админке
    ' читается как продолжение легенды в отчёте.
    Private Shared ReadOnly ClrSim1 As Color = Color.FromArgb(47, 125, 92)
    Private Shared ReadOnly ClrSim2 As Color = Color.FromArgb(47, 107, 168)
    Private Shared ReadOnly ClrWiFi As Color = Color.FromArgb(138, 91, 181)
    Private Shared ReadOnly ClrEth As Color = Color.FromArgb(176, 129, 42)
    Private Shared ReadOnly ClrGap As Color = Color.FromArgb(219, 225, 232)
    Private Shared ReadOnly ClrNoData As Color = Color.FromArgb(237, 240, 243)
    Private Shared ReadOnly ClrLine As Color = Color.FromArgb(205, 212, 221)
    Private Shared ReadOnly ClrText As Color = Color.FromArgb(122, 134, 149)
    Private Shared ReadOnly ClrOp As Color = Color.FromArgb(196, 43, 43)

    Private _sessions As New List(Of SimSession)
    Private _ops As New List(Of SimOperation)
    Private _from As Date
    Private _to As Date
    Private _caption As String = String.Empty

    Public Sub New()
        ' Everything is painted in OnPaint and scales with Width, so resize triggers a full
        ' repaint and double buffering avoids flicker while dragging.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or
                 ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        Height = 96
        BackColor = Color.White
        Cursor = Cursors.Hand
    End Sub

    ''' <summary>Подпись в левом верхнем углу ряда — имя объекта.</summary>
    Public Property Caption As String
        Get
            Return _caption
        End Get
        Set(value As String)
            _caption = If(value, String.Empty)
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Момент последнего опроса: правый край диапазона — «до сейчас», а
    ''' ширина и левая кромка подтягиваются за ЕГО часами. Локального
    ''' «сейчас» в ряду нет: часы присланы сервером, чтобы взгляд не
    ''' видел лакуну, которой не существует — в часовом поясе сервера
    ''' запись свежее минуты назад, а по часам машины с админкой уже
    ''' полчаса тишины.
    ''' </summary>
    Private _serverNow As Date = Date.Now

    Public Sub SetData(sessions As IEnumerable(Of SimSession),
                       ops As IEnumerable(Of SimOperation),
                       serverNow As Date)
        ' Sessions are kept sorted by Starts: the no-data zone, ApplyRange, ZoomAt, ClampWindow
        ' and the gap search in Describe all take element 0 as the earliest and compare
        ' neighbours.
        _sessions = If(sessions Is Nothing,
            New List(Of SimSession), sessions.OrderBy(Function(s) s.Starts).ToList())
        _ops = If(ops Is Nothing, New List(Of SimOperation),
                  ops.ToList())
        _serverNow = serverNow
        ' A window set by zoom or drag survives the reload that follows ViewChanged; it is only
        ' clamped to the new history.
        If _days = Integer.MinValue Then
            ClampWindow()
            HideTip()
            Invalidate()
        Else
            ApplyRange()
        End If
    End Sub

    ''' <summary>
    ''' Глубина диапазона в днях; -1 = вся история прибора. После ручного
    ''' приближения/сдвига его сбрасывает колёсико/захват — счётчик
    ''' «суток назад» уже не соответствует видимому окну.
    ''' </summary>
    Private _days As Integer = 30
    Public Property Days As Integer
        Get
            Return _days
        End Get
        Set(value As Integer)
            _days = value
            ' Глубина в днях отменяет ручное часовое окно.
            _hours = 0
            ApplyRange()
        End Set
    End Property

    ' Ручное часовое окно от сейчас назад (0 = не задано).
    Private _hours As Double = 0

    ''' <summary>
    ''' Окно «последние N часов» от сейчас: точная настройка вместо
    ''' сбора истории до нужной даты. Отменяет выбор в днях.
    ''' </summary>
    Public Sub SetHours(hours As Double)
        _days = -1
        ' The window is never shorter than 0.05 h, i.e. 3 minutes.
        _hours = Math.Max(0.05, hours)
        ApplyRange()
    End Sub

    ''' <summary>
    ''' Пересчитывает видимое окно: правый край — момент последнего опроса,
    ''' левый — по часам, по дням или от начала истории прибора.
    ''' </summary>
    Private Sub ApplyRange()
        _to = _serverNow ' замороженный «сейчас» последнего опроса
        ' Ручное часовое окно от замороженного сейчас.
        If _days = -1 AndAlso _hours > 0 Then
            _from = _serverNow.AddHours(-_hours)
        ElseIf _days > 0 Then
            _from = _serverNow.AddDays(-_days)
        ElseIf _sessions.Count > 0 Then
            _from = _sessions(0).Starts
        Else
            _from = _serverNow.AddDays(-1)
        End If
        ' The cached tooltip cell belongs to the old window, so it is reset and the tip hidden.
        _tipAt = -1
        _tip.Hide(Me)
        Invalidate()
    End Sub

    Public Sub Clear()
        ' With no server clock to hand, the local clock stands in as the right edge.
        SetData(Nothing, Nothing, Date.Now)
        _caption = String.Empty
        Invalidate()
    End Sub

    ' Полоса операций (ротации сервиса): тонкая красная линия сверху
    ' ряда, над цветными сегментами. Если операций нет, полосы над
    ' рядом нет.
    Private Const OpsBand As Integer = 16

    Private ReadOnly Property OpsHeight As Integer
        Get
            Return If(_ops.Count = 0, 0, OpsBand)
        End Get
    End Property

    ' Высота строки как доля виджета: таймлайн тянется за окном.
    Private ReadOnly Property BandTop As Integer
        Get
            ' The 2 px keep the row off the operations band or the top edge.
            Return OpsHeight + 2
        End Get
    End Property

    Private ReadOnly Property BandHeight As Integer
        Get
            ' Example: Height 96 without operations leaves 96 - 18 - 20 - 6 = 52 px for the row,
            ' 36 px with them; the row never drops below 18 px.
            Return Math.Max(AxisHeight, Me.Height - OpsHeight _
                - AxisHeight - LegendHeight - 6)
        End Get
    End Property

    ''' <summary>Подпись каналов в легенде, как на стене сервера.</summary>
    Public Shared Function ChannelName(channel As Integer) As String
        Select Case channel
            Case 0 : Return "SIM1"
            Case 1 : Return "SIM2"
            Case 3 : Return "ETH"
            Case 4 : Return "WiFi"
            Case Else : Return "канал"
        End Select
    End Function

    ''' <summary>Полоса легенды под осью: мини-мазки каналов и
    ''' пояснения к штриховке и к фону без данных.</summary>
    Private Sub DrawLegend(g As Graphics, y As Integer)
        ' The legend is skipped when it would overrun the bottom by more than 2 px.
        If y + LegendHeight > Me.Height + 2 Then Return
        Dim pos As Single = 1
        Dim mini As Integer = 10
        Dim boxY As Integer = y + 4
        ' Легенда показывает только каналы, которые встретились в истории
        Dim channels As New List(Of Integer)
        For Each s In _sessions
            If Not channels.Contains(s.Channel) Then channels.Add(s.Channel)
        Next
        ' Sorting keeps the legend order stable regardless of history order.
        channels.Sort()
        Using textBrush As New SolidBrush(ClrText)
            ' Цветные мазки по всем каналам, встретившимся в истории
            For Each ch In channels
                Using b As New SolidBrush(ColourOf(ch))
                    g.FillRectangle(b, pos, boxY, mini, mini)
                End Using
                pos += mini + 4
                Dim label As String = ChannelName(ch)
                g.DrawString(label, Me.Font, textBrush, pos, y + 1)
                pos += g.MeasureString(label, Me.Font).Width + 10
            Next
            ' связь без связи: та же штриховка, что на ряду
            Using h As New HatchBrush(HatchStyle.LightUpwardDiagonal, ClrGap, Me.BackColor)
                g.FillRectangle(h, pos, boxY, mini, mini)
            End Using
            Using p As New Pen(ClrLine)
                g.DrawRectangle(p, pos, boxY, mini, mini)
            End Using
            pos += mini + 4
            Dim gapName As String = "связи не было"
            g.DrawString(gapName, Me.Font, textBrush, pos, y + 1)
            pos += g.MeasureString(gapName, Me.Font).Width + 10
            ' серо-голубой фон: данных нет
            Using fill As New SolidBrush(ClrNoData)
                g.FillRectangle(fill, pos, boxY, mini, mini)
            End Using
            Using p As New Pen(ClrLine)
                g.DrawRectangle(p, pos, boxY, mini, mini)
            End Using
            pos += mini + 4
            Dim noDataName As String = "данных нет"
            g.DrawString(noDataName, Me.Font, textBrush, pos, y + 1)
            pos += g.MeasureString(noDataName, Me.Font).Width + 10
            ' Красная рамка — знак ротации службы, если ротации есть
            If _ops.Count > 0 Then
                Using p As New Pen(ClrOp, 2)
                    g.DrawRectangle(p, pos + 1, boxY + 1, mini - 2, mini - 2)
                End Using
                pos += mini + 4
                g.DrawString("ротация службы", Me.Font, textBrush, pos, y + 1)
            End If
        End Using
    End Sub

    Private Shared Function ColourOf(channel As Integer) As Color
        Select Case channel
            Case 0 : Return ClrSim1
            Case 1 : Return ClrSim2
            Case 3 : Return ClrEth
            Case 4 : Return ClrWiFi
            Case Else : Return ClrText
        End Select
    End Function

    ''' <summary>Чистый прочерк — у таймлайна нет истории; подпись —
    ''' имя прибора, если оно пришло раньше данных.</summary>
    Private Sub DrawEmpty(g As Graphics)
        Dim message As String = If(_caption.Length > 0, _caption, "Выберите прибор")
        Using b As New SolidBrush(ClrText)
            Using sf As New StringFormat() With {.Alignment = StringAlignment.Center,
                                                  .LineAlignment = StringAlignment.Center}
                g.DrawString(message, Me.Font, b, New RectangleF(0, 0, Width, Height), sf)
            End Using
        End Using
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim g = e.Graphics
        g.SmoothingMode = SmoothingMode.None
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        g.Clear(Me.BackColor)
        Dim rowTop As Integer = BandTop
        Dim rowHeight As Integer = BandHeight
        If _sessions.Count = 0 Then
            DrawEmpty(g)
            Return
        End If
        ' Фон под участками — штриховка: промежутки без связи.
        Using bg As New HatchBrush(HatchStyle.LightUpwardDiagonal, ClrGap, Me.BackColor)
            g.FillRectangle(bg, 0, rowTop, Width, rowHeight)
        End Using
        ' До первого участка истории данных нет — серо-голубой фон.
        Dim noDataEnd As Single = XOf(_sessions.First().Starts)
        If noDataEnd > 0 Then
            Using fill As New SolidBrush(ClrNoData)
                g.FillRectangle(fill, 0, rowTop, noDataEnd, rowHeight)
            End Using
        End If
        For Each s In _sessions
            Dim x1 As Single = XOf(s.Starts)
            Dim x2 As Single = XOf(s.Ends)
            ' Sessions fully outside are skipped and the rest clipped to the control.
            If x2 < 0 OrElse x1 > Width Then Continue For
            x1 = Math.Max(0.0F, x1)
            x2 = Math.Min(CSng(Width), x2)
            ' Зазоры между участками не заливаются: фон и есть зазор.
            ' 1,5 пикселя — нижний порог видимости любого участка.
            Using b As New SolidBrush(ColourOf(s.Channel))
                g.FillRectangle(b, x1, rowTop, Math.Max(1.5F, x2 - x1), rowHeight)
            End Using
        Next
        Using p As New Pen(ClrLine)
            g.DrawRectangle(p, 0, rowTop, Width - 1, rowHeight - 1)
        End Using
        DrawOperations(g, rowTop)
        DrawAxis(g, rowTop + rowHeight)
        DrawLegend(g, rowTop + rowHeight + AxisHeight)
    End Sub

    ''' <summary>
    ''' Ротации службы: красная скобка над рядом на отрезке каждой
    ''' ротации, без подписей.
    ''' </summary>
    Private Sub DrawOperations(g As Graphics, rowTop As Integer)
        If _ops.Count = 0 Then Return
        Using opPen As New Pen(ClrOp, 2)
            For Each op In _ops
                Dim x1 As Single = XOf(op.Starts)
                Dim x2 As Single = XOf(op.Ends)
                If x2 < -20 OrElse x1 > Width + LegendHeight Then Continue For
                ' Short operations still get a 4 px wide bracket.
                Dim w As Single = Math.Max(4, x2 - x1)
                ' The bracket top sits 6 px from the control top, since rowTop is OpsHeight + 2.
                Dim capY As Integer = rowTop - OpsHeight + 4
                g.DrawLine(opPen, x1, rowTop, x1, capY)
                g.DrawLine(opPen, x1, capY, x1 + w, capY)
                g.DrawLine(opPen, x1 + w, capY, x1 + w, rowTop)
            Next
        End Using
    End Sub

    Private Sub DrawAxis(g As Graphics, y As Integer)
        Dim windowSpan As TimeSpan = _to - _from
        If windowSpan.TotalSeconds <= 0 Then Return
        ' Цель шага подписей — не ближе 120 пикселей друг к другу;
        ' сам шаг — ближайший «круглый».
        Dim targetTicks As Integer = Math.Max(2, Width \ 120)
        Dim steps() As TimeSpan = {
            TimeSpan.FromMinutes(5), TimeSpan.FromMinutes(15), TimeSpan.FromMinutes(30),
            TimeSpan.FromHours(1), TimeSpan.FromHours(3), TimeSpan.FromHours(6), TimeSpan.FromHours(12),
            TimeSpan.FromDays(1), TimeSpan.FromDays(2), TimeSpan.FromDays(7), TimeSpan.FromDays(14)}
        ' FirstOrDefault yields TimeSpan.Zero when no step keeps the count within target, hence
        ' the fallback to the largest step; labels may then sit closer than 120 px.
        Dim tickStep As TimeSpan = steps.FirstOrDefault(
            Function(s) windowSpan.TotalSeconds / s.TotalSeconds <= targetTicks)
        If tickStep = TimeSpan.Zero Then tickStep = steps(steps.Length - 1)
        ' From 6 h steps upward the labels show day.month instead of the time.
        Dim showDate As Boolean = tickStep >= TimeSpan.FromHours(6)
        ' Первое деление — ближайшее кратное шагу не раньше левого края.
        Dim t As New DateTime(CLng(Math.Ceiling(_from.Ticks / tickStep.Ticks)) * tickStep.Ticks)
        Using p As New Pen(ClrLine)
            Using b As New SolidBrush(ClrText)
                ' Подписи у краёв ряда прижимаются к боковой кромке,
                ' чтобы не вылезать за виджет
                Using center As New StringFormat() With {.Alignment = StringAlignment.Center},
                      leftEdge As New StringFormat() With {.Alignment = StringAlignment.Near},
                      rightEdge As New StringFormat() With {.Alignment = StringAlignment.Far}
                    While t <= _to
                        Dim x As Single = XOf(t)
                        If x >= 0 AndAlso x <= Width Then
                            g.DrawLine(p, x, y, x, y + 4)
                            Dim label As String = If(showDate,
                                t.ToString("dd.MM"), t.ToString("HH:mm"))
                            Dim format As StringFormat = center
                            ' Labels within 24 px of a side align to that side so they stay inside
                            ' the control.
                            If x < 24 Then
                                format = leftEdge
                            ElseIf x > Width - 24 Then
                                format = rightEdge
                            End If
                            g.DrawString(label, Me.Font, b, x, y + 4, format)
                        End If
                        t = t.Add(tickStep)
                    End While
                End Using
            End Using
        End Using
    End Sub

#Region "Взаимодействие"

    ''' <summary>
    ''' Изменился диапазон просмотра (перетаскивание, колёсико, глубина
    ''' в днях) — владелец собирает историю заново.
    ''' </summary>
    Public Event ViewChanged As EventHandler

    ''' <summary>
    ''' -1 means no drag in progress.
    ''' </summary>
    Private _dragFrom As Integer = -1
    Private _dragStart As Date
    Private _dragEnd As Date

    ' Подсказка к участкам ряда.
    Private ReadOnly _tip As New ToolTip() With {.InitialDelay = 120, .ReshowDelay = 60}
    Private _tipAt As Integer = -1

    ' Колёсико над таймлайном ловится фильтром сообщений и передаётся
    ' в ZoomAt; см. WheelCatcher.
    Private Const WM_MOUSEWHEEL As Integer = &H20A

    Private _catcher As WheelCatcher

    ''' <summary>
    ''' The filter is added per handle and removed in OnHandleDestroyed, so a recreated handle
    ''' registers exactly one filter again.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        _catcher = New WheelCatcher(Me)
        Application.AddMessageFilter(_catcher)
    End Sub

    Protected Overrides Sub OnHandleDestroyed(e As EventArgs)
        If _catcher IsNot Nothing Then
            Application.RemoveMessageFilter(_catcher)
            _catcher = Nothing
        End If
        MyBase.OnHandleDestroyed(e)
    End Sub

    Private Class WheelCatcher
        Implements IMessageFilter

        Private ReadOnly _owner As SimTimeline

        Public Sub New(owner As SimTimeline)
            _owner = owner
        End Sub

        Public Function PreFilterMessage(ByRef m As Message) As Boolean _
            Implements IMessageFilter.PreFilterMessage
            ' The filter sees every message in the application, so anything other than a wheel
            ' message, or a wheel message after the control is gone or while it is hidden (e.g. on
            ' another tab page), passes through untouched.
            If m.Msg <> WM_MOUSEWHEEL OrElse _owner.IsDisposed _
                OrElse Not _owner.IsHandleCreated OrElse Not _owner.Visible Then Return False
            Dim p As Point = _owner.PointToClient(Windows.Forms.Cursor.Position)
            ' The cursor must be over this control, since the filter is not tied to the focused
            ' window; returning True below swallows the wheel so nothing else scrolls too.
            If p.X < 0 OrElse p.Y < 0 OrElse p.X > _owner.Width _
                OrElse p.Y > _owner.Height Then Return False
            ' WParam carries the wheel delta in its high 16 bits as a signed short; sign-extend by
            ' hand, e.g. raw 0xFF88 (65416) becomes -120, one notch toward the user.
            Dim raw As Long = (m.WParam.ToInt64() >> 16) And &HFFFF
            Dim delta As Integer = CInt(If(raw > 32767, raw - 65536, raw))
            _owner.ZoomAt(p.X, delta)
            Return True
        End Function
    End Class

    ''' <summary>Приближение/отдаление под курсором (линейный масштаб).</summary>
    Friend Sub ZoomAt(x As Integer, delta As Integer)
        If _sessions.Count = 0 Then Return
        Dim span As Double = (_to - _from).TotalSeconds
        If span <= 0 Then Return
        ' linear-скейл: курсор фиксирует пропорцию окна
        Dim frac As Double = Math.Min(1.0, Math.Max(0.0, x / Math.Max(1.0, CDbl(Width))))
        Dim pivot As Date = _from.AddSeconds(span * frac)
        ' Wheel toward the user (negative delta) widens the window by 1.3; anything else narrows
        ' it by the same factor.
        Dim factor As Double = If(delta < 0, 1.3, 1 / 1.3)
        Dim newSpan As Double = span * factor
        ' Предел отдаления — вся история прибора, но не меньше часа.
        Dim fullSpan As Double = Math.Max(
            (_serverNow - _sessions(0).Starts).TotalSeconds, 3600)
        newSpan = Math.Max(60, Math.Min(fullSpan, newSpan))
        _from = pivot.AddSeconds(-newSpan * frac)
        _to = pivot.AddSeconds(newSpan * (1 - frac))
        ClampWindow()
        ' Диапазон теперь произвольный: глубина в днях устарела.
        _days = Integer.MinValue
        RaiseEvent ViewChanged(Me, EventArgs.Empty)
        Invalidate()
    End Sub

    ' Окно не уходит левее начала истории прибора дальше чем на 20%
    ' своего размаха и не заходит правее момента последнего опроса;
    ' ширина окна сохраняется.
    Private Sub ClampWindow()
        If _sessions.Count = 0 Then Return
        Dim span As TimeSpan = _to - _from
        Dim floor As Date = _sessions(0).Starts
        Dim slack As TimeSpan = TimeSpan.FromTicks(CLng(span.Ticks * 0.2))
        If _from < floor - slack Then
            _from = floor - slack
            _to = _from + span
        End If
        ' The right-edge check runs last, so the window never passes the last poll even if that
        ' pushes the left edge beyond the 20% slack; e.g. a 10 h window allows 2 h before history.
        If _to > _serverNow Then
            _to = _serverNow
            _from = _to - span
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso _sessions.Count > 0 Then
            _dragFrom = e.X
            _dragStart = _from
            _dragEnd = _to
            Me.Cursor = Cursors.SizeWE
            ' Во время захвата подсказка не нужна.
            HideTip()
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        _dragFrom = -1
        Me.Cursor = Cursors.Hand
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If _sessions.Count = 0 Then Return
        If _dragFrom >= 0 Then
            ' The offset is measured from the window captured at mouse-down, so moves do not
            ' accumulate; dragging 100 px right on an 800 px, 8 h window shifts it 1 h earlier.
            Dim dt As Double = (_dragEnd - _dragStart).TotalSeconds
            Dim sec As Double = (_dragFrom - e.X) / Math.Max(1.0, CDbl(Width)) * dt
            _from = _dragStart.AddSeconds(sec)
            _to = _dragEnd.AddSeconds(sec)
            ClampWindow()
            _days = Integer.MinValue
            RaiseEvent ViewChanged(Me, EventArgs.Empty)
            Invalidate()
        Else
            ' Вне ряда участков — без подсказки.
            If e.Y < BandTop OrElse e.Y > BandTop + BandHeight Then
                HideTip()
                Return
            End If
            ' Подсказка по каждым восьми пикселям ряда: текст
            ' пересчитывается, только когда указатель переходит в другую ячейку.
            Dim cell As Integer = e.X \ 8
            If cell <> _tipAt Then
                _tipAt = cell
                Dim tipText As String = Describe(AtX(e.X))
                If tipText.Length = 0 Then
                    HideTip()
                Else
                    ' Подсказка к ряду — под ним, не к курсору: она не
                    ' закрывает собой ряд.
                    _tip.Show(tipText, Me, e.X + 14, BandTop + BandHeight + 4, 6000)
                End If
            End If
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        HideTip()
    End Sub

    Private Sub HideTip()
        _tipAt = -1
        _tip.Hide(Me)
    End Sub

    ''' <summary>
    ''' Inverse of XOf: pixel x maps to the same fraction of the window.
    ''' </summary>
    Private Function AtX(x As Integer) As Date
        Dim span As Double = (_to - _from).TotalSeconds
        Return _from.AddSeconds(span * x / Math.Max(1, Width))
    End Function

    ''' <summary>
    ''' Текст подсказки в точке: участок истории, промежуток без связи
    ''' (со сроком) или отсутствие данных.
    ''' </summary>
    Private Function Describe(moment As Date) As String
        If _sessions.Count = 0 Then Return String.Empty
        ' До первого участка истории прибора у сервера нет данных.
        If moment < _sessions(0).Starts Then
            Return "Данных нет" & Environment.NewLine &
                "история начинается " & _sessions(0).Starts.ToString("dd.MM HH:mm")
        End If
        For i As Integer = 0 To _sessions.Count - 1
            Dim s = _sessions(i)
            ' Session bounds are inclusive and gap bounds exclusive; overlapping sessions report
            ' the first match, and a moment after the last session yields an empty string, which
            ' hides the tip.
            If moment >= s.Starts AndAlso moment <= s.Ends Then
                Return ChannelName(s.Channel) & Environment.NewLine &
                    s.Starts.ToString("dd.MM HH:mm:ss") & " · " & Human(s.Ends - s.Starts)
            End If
            If i < _sessions.Count - 1 Then
                Dim nxt = _sessions(i + 1)
                If moment > s.Ends AndAlso moment < nxt.Starts Then
                    Return "Связи не было" & Environment.NewLine &
                        "отсутствовал " & Human(nxt.Starts - s.Ends) & Environment.NewLine &
                        "с " & s.Ends.ToString("dd.MM HH:mm") & " до " & nxt.Starts.ToString("dd.MM HH:mm")
                End If
            End If
        Next
        Return String.Empty
    End Function

    Private Const LegendHeight As Integer = 20

    ''' <summary>Длительность человеческим языком: секунды/минуты/часы/сутки.</summary>
    Public Shared Function Human(span As TimeSpan) As String
        If span.TotalSeconds < 60 Then Return CInt(span.TotalSeconds) & " с"
        If span.TotalMinutes < 60 Then Return CInt(Math.Floor(span.TotalMinutes)) & " мин"
        If span.TotalHours < 48 Then
            Dim h As Integer = CInt(Math.Floor(span.TotalHours))
            Dim m As Integer = span.Minutes
            ' Minutes are shown only below 48 h, e.g. 90 min gives "1 ч 30 мин" while 50 h gives
            ' "2 сут 2 ч".
            Return If(m = 0, h & " ч", h & " ч " & m & " мин")
        End If
        Dim d As Integer = CInt(Math.Floor(span.TotalDays))
        Return If(span.Hours = 0, d & " сут", d & " сут " & span.Hours & " ч")
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then _tip.Dispose()
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Координаты"

    Private Function XOf(moment As Date) As Single
        Dim windowSec As Double = (_to - _from).TotalSeconds
        If windowSec <= 0 Then Return 0
        ' The result may be negative or beyond Width; callers clip. An empty or inverted window
        ' maps everything to 0.
        Return CSng((moment - _from).TotalSeconds / windowSec * Width)
    End Function

#End Region

End Class

''' <summary>Участок истории связи для таймлайна: канал, начало и конец.</summary>
Public Structure SimSession
    Public Channel As Integer
    Public Starts As Date
    Public Ends As Date
End Structure

''' <summary>Мета таймлайна: ротация службы тревожного центра, начало и конец.</summary>
Public Structure SimOperation
    Public Starts As Date
    Public Ends As Date
End Structure
