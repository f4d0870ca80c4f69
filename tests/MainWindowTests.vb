Imports System.ComponentModel
Imports System.Reflection

' Работа главного окна: события, Timeline, модули (добавление, правка, удаление, сброс), поиск,
' копирование, порядок колонок, «О программе». Всё через меню и кнопки самой программы.
<Collection("Program")>
Public Class MainWindowTests
    ''' <summary>
    ''' The main window, cast to its concrete form type for access to its grids, menus and fields.
    ''' </summary>
    Private Shared ReadOnly Property M As frmMain
        Get
            Return CType(Ui.Main, frmMain)
        End Get
    End Property

    Private Shared Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        ' Looks up a non-public instance method by name on the runtime type, then invokes it on
        ' the UI thread. Its result is returned, which is Nothing for a Sub; an unknown name
        ' leaves method as Nothing and the call fails.
        Dim method = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic)
        Return OnUi(Function() method.Invoke(target, args))
    End Function

    ' Делает текущей ячейку column в строке модуля modulId.
    Private Shared Sub SelectModul(modulId As Integer, Optional column As String = "MODULNUM")
        OnUi(Sub()
                 Dim grid = M.DataGridView_Moduls
                 ' First throws if the module is not listed; the column parameter lets Search and
                 ' Copy work on a chosen column.
                 grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells("MODULID").Value) = modulId).Cells(column)
             End Sub)
    End Sub

    Private Shared Function GridImeis() As List(Of String)
        Return OnUi(Function() M.DataGridView_Moduls.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("IMEI").Value)).ToList())
    End Function

    Private Shared Function SplashText() As String
        ' The splash may be Nothing or already closed; either way Invoke throws, and the Catch
        ' returns Nothing so that polling goes on.
        Dim splash = Field(Of frmSplashScreen)(M, "splash")
        Try
            Return CStr(splash.Invoke(Function() splash.lb_status.Text))
        Catch
            Return Nothing
        End Try
    End Function

    <Fact>
    Public Sub ShowEvents_ListsEveryEventTypeAndAddsNewEventsByItself()
        SelectModul(1)
        Dim events = OnUi(Function() M.DataGridView_Events)
        ' The expected row count is taken straight from the database for module 1.
        Dim count = CInt(Sql("SELECT count(*) FROM tbl_EVENT WHERE MODUL = 1")(0))
        OnUi(Sub() M.Menu_ShowEvents.PerformClick())
        Try
            Assert.True(WaitUntil(Function() OnUi(Function() events.Rows.Count) = count), "События модуля не показаны")
            Assert.True(OnUi(Function() M.Panel_Evants.Visible))
            ' The distinct event types, sorted, must be exactly 0 to 4, so every type in the seed
            ' is shown.
            Dim types = OnUi(Function() events.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("EVENTTYPEID").Value)).Distinct().OrderBy(Function(t) t).ToList())
            Assert.Equal({"0", "1", "2", "3", "4"}, types)

            Sql("INSERT INTO tbl_EVENT (MODUL, EVENTCOD, SECTION, ZONE, CHANNEL) VALUES (1, 'E120', 1, 4, 0)")
            ' Панель перечитывает события раз в 31 тик таймера: счётчик ставится так, чтобы перечитать на следующем.
            OnUi(Sub() GetType(frmMain).GetField("timer_Update_Count", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(M, 100))
            Assert.True(WaitUntil(Function() OnUi(Function() events.Rows.Count) = count + 1, 10), "Новое событие не появилось")
            ' The new event must be at row 0, so the newest events come first; the distinct ID
            ' count of count + 1 rules out rows added twice on the re-read.
            Assert.Equal("E120", OnUi(Function() CStr(events.Rows(0).Cells("EVENTCODE").Value)))
            Assert.Equal(count + 1, OnUi(Function() events.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("ID").Value).Distinct().Count()))
        Finally
            ' The panel is toggled off and the inserted event removed even when an assertion
            ' fails; the panel's hidden state is checked after cleanup.
            OnUi(Sub() M.Menu_ShowEvents.PerformClick())
            Sql("DELETE FROM tbl_EVENT WHERE MODUL = 1 AND EVENTCOD = 'E120'")
        End Try
        Assert.False(OnUi(Function() M.Panel_Evants.Visible))
    End Sub

    <Fact>
    Public Sub ShowTimeline_DrawsSessionsKeepsRangeAndIsRememberedAfterRestart()
        ' The menu item and the band are read from private fields. If the timeline was already
        ' shown it is switched off first, so the test always starts by switching it on.
        Dim menu = Field(Of ToolStripMenuItem)(M, "_Menu_ShowTimeline")
        Dim band = Field(Of SimTimeline)(M, "Timeline_Band")
        Dim wasShown = OnUi(Function() menu.Checked)
        SelectModul(1)
        If wasShown Then OnUi(Sub() menu.PerformClick())
        Try
            OnUi(Sub() menu.PerformClick())
            Assert.True(OnUi(Function() Field(Of Panel)(M, "Panel_Timeline").Visible))
            ' A fresh settings instance reads what was saved, proving that the menu stored the
            ' choice.
            Assert.True(New ZenlaRia.My.MySettings().ShowTimeline, "ShowTimeline не сохранён")
            ' _timelineModul becomes 1 once the band has loaded the selected module.
            Assert.True(WaitUntil(Function() Field(Of Integer)(M, "_timelineModul") = 1), "Лента не загрузилась")
            Dim sessions = Field(Of List(Of SimSession))(band, "_sessions")
            ' The seeded sessions use channels 0, 1, 3 and 4.
            Assert.Equal({0, 1, 3, 4}, sessions.Select(Function(s) s.Channel).Distinct().OrderBy(Function(c) c).ToArray())
            Dim now = Field(Of Date)(band, "_serverNow")
            Assert.Equal(now, sessions.Last().Ends) ' открытая сессия рисуется до «сейчас»

            Dim ranges = Field(Of List(Of Button))(M, "_timelineRanges")
            ' range clicks the button with the given caption and returns the band's new start.
            ' Each start is server "now" minus the span, e.g. the one-day button gives now − 1
            ' day; the "all" button gives the first session's start, and 30 days is checked last
            ' so a range is applied after "all" too.
            Dim range = Function(text As String) As Date
                            OnUi(Sub() ranges.First(Function(b) b.Text = text).PerformClick())
                            Return Field(Of Date)(band, "_from")
                        End Function
            Assert.Equal(now.AddHours(-1), range("час"))
            Assert.Equal(now.AddDays(-1), range("сутки"))
            Assert.Equal(now.AddDays(-7), range("7 суток"))
            Assert.Equal(sessions(0).Starts, range("всё"))
            Assert.Equal(now.AddDays(-30), range("30 суток"))

            ' Колёсико над лентой её масштабирует; над местом скрытой ленты (её сменила панель событий) ленте не достаётся.
            Dim centre = OnUi(Function() band.PointToScreen(New Drawing.Point(band.Width \ 2, band.Height \ 2)))
            ' Builds WM_MOUSEWHEEL (&H20A) with a delta of 120 (one notch) in the high word of
            ' wParam, puts the cursor over the band and hands the message to the band's private
            ' message filter; the result tells whether the filter took it.
            Dim wheel = Function() OnUi(Function()
                                            Cursor.Position = centre
                                            Dim msg = Message.Create(M.Handle, &H20A, New IntPtr(120 << 16), IntPtr.Zero)
                                            Return CType(Field(Of Object)(band, "_catcher"), IMessageFilter).PreFilterMessage(msg)
                                        End Function)
            Assert.True(wheel())
            ' Showing events hides the timeline panel, so the same point no longer belongs to the
            ' band: the filter must decline and _from must not change.
            OnUi(Sub() M.Menu_ShowEvents.PerformClick())
            Assert.False(OnUi(Function() Field(Of Panel)(M, "Panel_Timeline").Visible))
            Dim before = Field(Of Date)(band, "_from")
            Assert.False(wheel())
            Assert.Equal(before, Field(Of Date)(band, "_from"))
        Finally
            ' Cleanup closes the events panel and restores the menu to its earlier state, so the
            ' stored setting matches it again afterwards.
            If OnUi(Function() M.Panel_Evants.Visible) Then OnUi(Sub() M.Menu_ShowEvents.PerformClick())
            If OnUi(Function() menu.Checked) <> wasShown Then OnUi(Sub() menu.PerformClick())
        End Try
        Assert.Equal(wasShown, New ZenlaRia.My.MySettings().ShowTimeline)
    End Sub

    ' Добавление, правка, сброс и удаление своего модуля; в таблице он стоит первым (сортировка по номеру).
    <Fact>
    Public Sub AddEditDeleteModul_ChangesTheListAndTheObjectCard()
        Const imei = "356938035649901"
        Post(Sub() M.Menu_AddModul.PerformClick())
        Dim dlg = WaitFor(Of frmModul)()
        OnUi(Sub()
                 dlg.TextBox_IMEI.Text = imei
                 dlg.btnApply.PerformClick()
             End Sub)
        ' Creating the module also creates its card, named after the new module id.
        Assert.Equal("Модуль создан.", Answer(DialogResult.OK))
        Assert.True(WaitUntil(Function() GridImeis().Contains(imei)), "Модуль не появился в списке")
        ' Only a row with DT_DELETE unset counts; the deletion at the end of this test must leave
        ' no such row.
        Dim id = CInt(Sql("SELECT ID FROM tbl_MODUL WHERE IMEI = @p0 AND DT_DELETE IS NULL", imei)(0))
        Assert.Equal($"Объект № {id}", CStr(Sql("SELECT NAME FROM tbl_CARD WHERE MODUL = @p0", id)(0)))

        SelectModul(id)
        Post(Sub() M.Menu_EditModul.PerformClick())
        dlg = WaitFor(Of frmModul)()
        OnUi(Sub()
                 Assert.Equal(imei, dlg.TextBox_IMEI.Text)
                 dlg.TextBox_ModulNum.Text = "7001"
                 dlg.btnApply.PerformClick()
             End Sub)
        Assert.Equal("Данные изменены.", Answer(DialogResult.OK))
        ' Polled, because the list refreshes after the dialog closes; the database must hold the
        ' same number.
        Assert.True(WaitUntil(Function() OnUi(Function() CStr(M.DataGridView_Moduls.Rows(0).Cells("MODULNUM").Value)) = "7001"))
        Assert.Equal(7001, CInt(Sql("SELECT NUM FROM tbl_MODUL WHERE ID = @p0", id)(0)))

        ' Пустой номер и Enter (кнопка по умолчанию) оставляют прежний номер; без связи с сервером — сообщение, окно открыто.
        SelectModul(id)
        Post(Sub() M.Menu_EditModul.PerformClick())
        dlg = WaitFor(Of frmModul)()
        OnUi(Sub()
                 ' Replaces the dialog's private ConString with one to local port 1, so applying
                 ' cannot reach the server.
                 dlg.GetType().GetField("ConString", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(dlg, "Data Source=127.0.0.1,1;User ID=x;Password=x;Encrypt=False;Connect Timeout=3")
                 dlg.TextBox_ModulNum.Text = ""
             End Sub)
        ' AcceptButton is pressed as Enter would press it; posted because it shows a message box.
        Post(Sub() dlg.AcceptButton.PerformClick())
        Assert.NotEmpty(Answer(DialogResult.OK))
        Assert.True(OnUi(Function() dlg.Visible AndAlso dlg.TextBox_ModulNum.Text = "7001"))
        OnUi(Sub() dlg.btnCancel.PerformClick())

        ' Новый модуль ещё не выходил на связь (CON 0): сброс ему не посылается.
        SelectModul(id)
        Post(Sub() M.Menu_ResetModul.PerformClick())
        Assert.Equal("Выбранный Модуль # 7001  OFFLINE!", Answer(DialogResult.OK))

        ' The other IMEIs, in order, are taken before the delete; afterwards the list must equal
        ' them exactly.
        Dim others = GridImeis().Where(Function(i) i <> imei).ToList()
        SelectModul(id)
        Post(Sub() M.Menu_DeletModul.PerformClick())
        Assert.Equal("Номер модуля будет удалён и его нельзя будет использовать дальше. Продолжить?", Answer(DialogResult.Yes))
        Assert.Equal("Модуль 7001 успешно удалён.", Answer(DialogResult.OK))
        Assert.Equal(others, GridImeis())
        ' The delete removes the card row and leaves no undeleted module row for this id.
        Assert.Null(Sql("SELECT ID FROM tbl_CARD WHERE MODUL = @p0", id))
        Assert.Null(Sql("SELECT ID FROM tbl_MODUL WHERE ID = @p0 AND DT_DELETE IS NULL", id))
    End Sub

    <Theory>
    <InlineData("356938035643801", "Модуль с таким IMEI уже существует.")>
    <InlineData("35693803564380", "Длинна IMEI должна быть 15 символов.")>
    Public Sub AddModul_RefusesDuplicateOrShortImei(imei As String, message As String)
        ' All modules, deleted ones included, are counted, so any insert at all would change the
        ' count.
        Dim before = CInt(Sql("SELECT count(*) FROM tbl_MODUL")(0))
        Post(Sub() M.Menu_AddModul.PerformClick())
        Dim dlg = WaitFor(Of frmModul)()
        OnUi(Sub() dlg.TextBox_IMEI.Text = imei)
        Post(Sub() dlg.btnApply.PerformClick())
        Assert.Equal(message, Answer(DialogResult.OK))
        Assert.True(OnUi(Function() dlg.Visible))
        OnUi(Sub() dlg.btnCancel.PerformClick())
        Assert.Equal(before, CInt(Sql("SELECT count(*) FROM tbl_MODUL")(0)))
    End Sub

    <Fact>
    Public Sub QrButton_OpensScannerThatSaysThereIsNoCamera()
        Post(Sub() M.Menu_AddModul.PerformClick())
        Dim dlg = WaitFor(Of frmModul)()
        ' Without a camera the scanner reports this on its status label; cancelling it must leave
        ' the IMEI field empty.
        Post(Sub() dlg.btnScanQr.PerformClick())
        Dim scanner = WaitFor(Of frmQrScanner)()
        Dim status = Field(Of Label)(scanner, "lblStatus")
        Assert.Equal("Камера не найдена.", OnUi(Function() status.Text))
        OnUi(Sub() Field(Of Button)(scanner, "_btnCancelScan").PerformClick())
        Assert.True(WaitUntil(Function() Not OnUi(Function() scanner.Visible)))
        Assert.Equal("", OnUi(Function() dlg.TextBox_IMEI.Text))
        OnUi(Sub() dlg.btnCancel.PerformClick())
    End Sub

    <Theory>
    <InlineData("SN:7;imei=3569380356438019", "356938035643801")>
    <InlineData("https://example.local/m?id=356938035643802&v=2", "356938035643802")>
    <InlineData("0356938035643802", "")>
    <InlineData("", "")>
    Public Sub QrScanner_TakesImeiFromDecodedText(text As String, imei As String)
        ' Calls the private ExtractImei directly. A 16-digit run after an imei= key gives its
        ' first 15 digits, a 15-digit query value is taken as it stands, and a bare 16-digit
        ' string or an empty text gives an empty result.
        Assert.Equal(imei, OnUi(Function()
                                    Using scanner As New frmQrScanner()
                                        Return CStr(GetType(frmQrScanner).GetMethod("ExtractImei", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(scanner, {text}))
                                    End Using
                                End Function))
    End Sub

    <Theory>
    <InlineData(1, "Модуль сброшен!")>
    <InlineData(3, "Произошла ошибка сброса модуля.")>
    Public Sub ResetModul_OnlineModuleConfirmsOfflineNever(modulId As Integer, result As String)
        SelectModul(modulId)
        ' Module 1 is online and must end with success, module 3 offline and must end with the
        ' error; every splash text seen is recorded, with a wait limit of 45.
        OnUi(Sub() M.Menu_ResetModul.PerformClick())
        Dim seen As New List(Of String)
        Assert.True(WaitUntil(Function()
                                  seen.Add(SplashText())
                                  Return seen.Last() = result
                              End Function, 45), $"Нет «{result}»: {String.Join(" | ", seen.Distinct())}")
        ' The other outcome must never appear among the recorded texts.
        Assert.DoesNotContain(If(modulId = 1, "Произошла ошибка сброса модуля.", "Модуль сброшен!"), seen)
        Assert.True(WaitUntil(Function() Field(Of frmSplashScreen)(M, "splash") Is Nothing, 10))
    End Sub

    <Fact>
    Public Sub Search_FindsTextInCurrentColumnThenSaysNoMore()
        ' The current column decides where the search looks, as the group box caption shows.
        SelectModul(1, "IMEI")
        Post(Sub() M.Menu_SearchModul.PerformClick())
        Dim dlg = WaitFor(Of frmSearchModul)()
        Assert.Equal("Поиск по тексту - IMEI", OnUi(Function() dlg.GroupBox1.Text))
        OnUi(Sub()
                 ' "43805" matches only module 5's IMEI; searching again must report that there
                 ' are no more matches.
                 dlg.txbSearch.Text = "43805"
                 dlg.btnSearch.PerformClick()
             End Sub)
        Assert.True(OnUi(Function() M.DataGridView_Moduls.Rows.Cast(Of DataGridViewRow).Single(Function(r) CInt(r.Cells("MODULID").Value) = 5).Selected))
        Post(Sub() dlg.btnSearch.PerformClick())
        Assert.Equal("Поиск завершен. Больше совпадений не найдено.", Answer(DialogResult.OK))
        OnUi(Sub() dlg.btnCancel.PerformClick())
    End Sub

    <Fact>
    Public Sub Copy_PutsCurrentCellOnClipboard()
        SelectModul(2, "IMEI")
        ' Copy puts the text of the current cell, here module 2's IMEI, on the clipboard.
        OnUi(Sub() M.Menu_Copy.PerformClick())
        Assert.Equal("356938035643802", OnUi(Function() Clipboard.GetText()))

        ' Правый щелчок по заголовку строки (колонка -1) делает текущей эту строку.
        SelectModul(1)
        OnUi(Sub()
                 Dim grid = M.DataGridView_Moduls
                 Dim row = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells("MODULID").Value) = 2)
                 Dim box = grid.GetRowDisplayRectangle(row.Index, True)
                 ' A right-button press is built at the middle of the row header, halfway across
                 ' its width and halfway down the row's rectangle, and passed to the protected
                 ' OnMouseDown; module 2's row must become current although module 1 was selected.
                 Dim e As New MouseEventArgs(MouseButtons.Right, 1, grid.RowHeadersWidth \ 2, box.Top + box.Height \ 2, 0)
                 GetType(DataGridView).GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid, {e})
             End Sub)
        Assert.Equal(2, OnUi(Function() CInt(M.DataGridView_Moduls.CurrentRow.Cells("MODULID").Value)))
    End Sub

    ' Mono не даёт перетаскивать колонки и переставляет их через DisplayIndex со сдвигом; порядок
    ' «как после перетаскивания» здесь задаёт сам тест, а программа сохраняет и применяет его.
    <Fact>
    Public Sub ColumnOrder_IsSavedOnCloseAndAppliedOnNextStart()
        Dim grids = {M.DataGridView_Moduls, M.DataGridView_Events}
        ' order joins "name,displayIndex" of each column with ";", so two layouts compare as
        ' strings.
        Dim order = Function(grid As DataGridView) OnUi(Function() String.Join(";", grid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) $"{c.Name},{c.DisplayIndex}")))
        ' closing calls the private frmMain_Closing, which stores the column order; frmMain_Load
        ' below applies the stored order.
        Dim closing = Sub() CallPrivate(M, "frmMain_Closing", M, New CancelEventArgs())
        ' natural resets every column's DisplayIndex to its Index.
        Dim natural = Sub() OnUi(Sub()
                                     For Each c As DataGridViewColumn In grids.SelectMany(Function(g) g.Columns.Cast(Of DataGridViewColumn))
                                         c.DisplayIndex = c.Index
                                     Next
                                 End Sub)
        Dim move = Sub() OnUi(Sub()
                                  grids(0).Columns("IMEI").DisplayIndex = 1
                                  grids(1).Columns("EVENTDEF").DisplayIndex = 1
                              End Sub)
        ' The natural order is stored, two columns are moved, and loading must bring the stored
        ' order back; the moved order is then stored and must show up in the settings.
        natural()
        Dim saved = grids.Select(order).ToList()
        closing()
        Try
            move()
            Assert.NotEqual(saved, grids.Select(order))
            CallPrivate(M, "frmMain_Load", M, EventArgs.Empty)
            Assert.Equal(saved, grids.Select(order))

            move()
            Dim moved = grids.Select(order).ToList()
            closing()
            Dim settings As New ZenlaRia.My.MySettings()
            Assert.Equal(moved, {settings.DataGridView_Moduls_ColumnOrder, settings.DataGridView_Events_ColumnOrder})
        Finally
            ' Restores and stores the natural order, so later runs start from it.
            natural()
            closing()
        End Try
    End Sub

    <Fact>
    Public Sub About_ShowsNameAndVersion()
        Post(Sub() M.ToolStripMenuItem1.PerformClick())
        Dim about = WaitFor(Of frmAbout)()
        ' The About form must have exactly one label, and its text must begin with the name,
        ' version and description lines separated by CRLF.
        Dim text = OnUi(Function() about.Controls.OfType(Of Label).Single().Text)
        Assert.StartsWith("ZenlaRia" & vbCrLf & "Версия: 1.0.0.0" & vbCrLf & "Клиент станции мониторинга", text)
        ' Its accept button closes the form.
        OnUi(Sub() CType(about.AcceptButton, Button).PerformClick())
        Assert.True(WaitUntil(Function() Not OnUi(Function() about.Visible)))
    End Sub
End Class
