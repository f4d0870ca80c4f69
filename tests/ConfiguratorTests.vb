Imports System.Reflection

' Конфигуратор модуля: чтение, запись зон и ключей, SIM, интерфейс пользователя, постановка и
' снятие раздела, карточка объекта после чтения. Модули из stubs: 1 — Paradox (ADT 1), 2 — с ключами
' (ADT 2, четыре раздела), 3 — OFFLINE.
<Collection("Program")>
Public Class ConfiguratorTests

    ''' <summary>
    ''' The program's main window, cast to its concrete form type so the tests can reach its grids
    ''' and menu items; the cast throws if the main form is of another type.
    ''' </summary>
    Private Shared ReadOnly Property MainWindow As frmMain
        Get
            Return CType(Main, frmMain)
        End Get
    End Property

    ' Делает строку модуля текущей в главном окне (на потоке программы).
    Private Shared Function SelectModul(id As Integer) As DataGridViewCell
        Dim g = MainWindow.DataGridView_Moduls
        ' Looks the row up by its MODULID value; First throws when no module with that id is
        ' listed, so a missing seeded module fails the test at once.
        Dim row = g.Rows.Cast(Of DataGridViewRow)().First(Function(r) CInt(r.Cells("MODULID").Value) = id)
        ' CurrentCell can only be set to a visible cell, so the first visible cell of the row is
        ' taken rather than a fixed column.
        g.CurrentCell = row.Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible)
        Return g.CurrentCell
    End Function

    ' Пункт item контекстного меню списка модулей на строке модуля id.
    Private Shared Sub ModulMenu(id As Integer, item As ToolStripItem)
        ' Selecting, showing the menu and clicking run as one action handed to Post, not OnUi, so
        ' the test thread does not wait on a click that may open a modal window.
        Post(Sub()
                 Dim menu = SelectModul(id).DataGridView.ContextMenuStrip
                 ' The menu is shown at point (5,5) of the grid and closed again, so it passes
                 ' through an open/close cycle as in real use before its item is clicked.
                 menu.Show(MainWindow.DataGridView_Moduls, New Drawing.Point(5, 5))
                 menu.Close()
                 item.PerformClick()
             End Sub)
    End Sub

    Private Shared Function OpenConfigurator(id As Integer) As frmConfigurator
        ' Opens the configurator through the same context-menu item a user would use. It then
        ' waits for the form and for the splash text that ends a full read, so callers get a form
        ' whose data is already loaded.
        ModulMenu(id, MainWindow.Menu_ReadConfig)
        Dim f = WaitFor(Of frmConfigurator)()
        WaitCaption(f, "Все параметры прочитаны!")
        Return f
    End Function

    ' Ждёт на заставке конфигуратора текст text, затем её закрытия.
    Private Shared Sub WaitCaption(f As frmConfigurator, text As String)
        ' seen keeps the last splash text read, so that the failure message shows where the read
        ' stopped.
        Dim seen = ""
        ' Each poll reads the form's private splash field; while it is Nothing the previous text
        ' is kept. The wait limit passed here is 90.
        Assert.True(WaitUntil(Function()
                                  Dim s = Field(Of frmSplashScreen)(f, "splash")
                                  If s IsNot Nothing Then seen = s.lb_status.Text
                                  Return seen = text
                              End Function, 90), $"Заставка: «{seen}», ожидалось «{text}»")
        ' A second wait for the splash field to become Nothing ensures the splash is gone before
        ' the test touches the form again, so a later WaitCaption cannot match a stale text.
        Assert.True(WaitUntil(Function() Field(Of frmSplashScreen)(f, "splash") Is Nothing))
    End Sub

    Private Shared Sub CloseForm(f As Form)
        ' Close is requested on the UI thread, and visibility is then polled, because the form may
        ' not disappear at the moment Close returns.
        OnUi(Sub() f.Close())
        Assert.True(WaitUntil(Function() Not OnUi(Function() f.Visible)))
    End Sub

    Private Shared Function Cell(grid As DataGridView, column As String, row As Integer) As String
        ' FormattedValue is read instead of Value, so assertions compare the text the grid
        ' displays.
        Return OnUi(Function() CStr(grid.Rows(row).Cells(column).FormattedValue))
    End Function

    ' Открывает контекстное меню элемента формы клавишей меню (WM_CONTEXTMENU) и нажимает пункт item.
    Private Shared Sub MenuClick(menu As ContextMenuStrip, source As Control, item As ToolStripItem)
        ' Calls the protected Control.WndProc through reflection with message &H7B
        ' (WM_CONTEXTMENU). An lParam of -1 is the Windows form for a menu opened from the
        ' keyboard, so the control's ContextMenuStrip opens without a mouse position.
        OnUi(Sub()
                 GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).
                     Invoke(source, {Message.Create(source.Handle, &H7B, source.Handle, New IntPtr(-1))})
                 menu.Close()
             End Sub)
        ' The click is posted only after the menu is closed, so a dialog it opens does not block
        ' the test thread.
        Post(Sub() item.PerformClick())
    End Sub

    ''' <summary>
    ''' Selects tab `tab` first because the single save button saves the data of the selected tab (0
    ''' for zones and 1 for users in these tests), then waits for the done text on the splash.
    ''' </summary>
    Private Shared Sub Save(f As frmConfigurator, tab As Integer, done As String)
        OnUi(Sub() f.TabControl.SelectedIndex = tab)
        Post(Sub() f.btn_save_config.PerformClick())
        WaitCaption(f, done)
    End Sub

    <Fact>
    Public Sub ReadConfig_ParadoxModul_ShowsZonesUsersPartitionsAndSim()
        Dim f = OpenConfigurator(1)
        Try
            ' Module 1's shown info, 32 zone rows, and per-zone type and status texts come from
            ' the read configuration; row 5's status is the violated zone used by the arming test.
            Assert.Equal("01001", OnUi(Function() f.lb_Modul_Inf.Text))
            Assert.Equal(32, OnUi(Function() f.DataGridView_Zone.Rows.Count))
            Assert.Equal("Круглосуточная", Cell(f.DataGridView_Zone, "ZONETYPEVIEW", 0))
            Assert.Equal("Обрыв", Cell(f.DataGridView_Zone, "ZONESTATUS", 5))
            ' SECTION_1 is hidden for this module, unlike the key module where partition columns
            ' are visible.
            Assert.False(OnUi(Function() f.DataGridView_Zone.Columns("SECTION_1").Visible))
            Assert.Equal("1234", Cell(f.DataGridView_Users, "PWD", 0))
            Assert.Equal("5678", Cell(f.DataGridView_Users, "PWD_READY", 1))
            Assert.Equal("#1 снят", OnUi(Function() f.lb_section_state_1.Text))
            Assert.Equal("#2 снят", OnUi(Function() f.lb_section_state_2.Text))
            ' SIM 1 must be active with SMS enabled, and the Ethernet/WiFi option disabled for
            ' this module.
            Assert.True(OnUi(Function() f.RadioButton_Activ_SIM1.Checked AndAlso f.CheckBo_SMS_SIM1.Checked))
            Assert.False(OnUi(Function() f.CheckBox_ETH_WIFI.Enabled))
            Assert.True(OnUi(Function() f.Ch_USER_INTERFACE_ENABLE.Checked))
        Finally
            CloseForm(f)
        End Try
    End Sub

    <Fact>
    Public Sub DoubleClick_KeyModul_ShowsKeysPartitionsAndRepeater()
        ' A double-click is simulated by invoking the protected OnCellDoubleClick with the
        ' selected cell's coordinates, which raises CellDoubleClick as a real double-click does;
        ' this is posted because the handler opens the configurator.
        Post(Sub()
                 Dim c = SelectModul(2)
                 GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).
                     Invoke(c.DataGridView, {New DataGridViewCellEventArgs(c.ColumnIndex, c.RowIndex)})
             End Sub)
        Dim f = WaitFor(Of frmConfigurator)()
        Try
            WaitCaption(f, "Все параметры прочитаны!")
            ' For the key module PWD holds a 16-hex-digit key code, and the column is read-only,
            ' so keys change only through the key form.
            Assert.Equal("015A3C110F000091", Cell(f.DataGridView_Users, "PWD", 0))
            Assert.True(OnUi(Function() f.DataGridView_Users.Columns("PWD").ReadOnly))
            ' This module has four partitions: the column for partition 4 is visible and the one
            ' for partition 5 is not.
            Assert.True(OnUi(Function() f.DataGridView_Users.Columns("USER_SECTION_4").Visible))
            Assert.False(OnUi(Function() f.DataGridView_Users.Columns("USER_SECTION_5").Visible))
            ' Partition 3 is read as armed and partition 4 as disarmed.
            Assert.Equal("#3 охр", OnUi(Function() f.lb_section_state_3.Text))
            Assert.Equal("#4 снят", OnUi(Function() f.lb_section_state_4.Text))
            Assert.Equal("3,1(7,Axem - 2)", OnUi(Function() f.lb_brsh_inf.Text))
            ' Zone row 6 is a wireless sensor and row 7 reports a lost sensor.
            Assert.Equal("Беспровод.", Cell(f.DataGridView_Zone, "SENSORTYPE", 6))
            Assert.Equal("Потеря", Cell(f.DataGridView_Zone, "SENSOR_STATUS", 7))
            Assert.Equal("120", OnUi(Function() f.txb_SIREN_ALARM_TIME.Text))
        Finally
            CloseForm(f)
        End Try
    End Sub

    <Theory>
    <InlineData(3, "Выбранный Модуль # 1003  OFFLINE!")>
    <InlineData(4, "Модуль № 1004 сейчас занят службой ротации SIM.")>
    Public Sub ReadConfig_OfflineOrRotatingModul_DoesNotOpen(id As Integer, message As String)
        ' Modules 3 and 4 are refused before any form opens. The message box is answered with OK
        ' and must begin with the expected text, and no configurator may remain among the open
        ' forms.
        ModulMenu(id, MainWindow.Menu_ReadConfig)
        Assert.StartsWith(message, Answer(DialogResult.OK))
        Assert.DoesNotContain(OpenForms(), Function(x) TypeOf x Is frmConfigurator)
    End Sub

    <Fact>
    Public Sub SaveZones_ThenReopen_ShowsChange()
        Dim f = OpenConfigurator(2)
        Try
            ' The seeded value 30 is asserted first, so a change left over from an earlier failed
            ' run shows up instead of being masked.
            Assert.Equal("30", Cell(f.DataGridView_Zone, "EXITTIMEOUT", 0))
            OnUi(Sub() f.DataGridView_Zone.Rows(0).Cells("EXITTIMEOUT").Value = 45)
            Save(f, 0, "Конфигурация зон успешно сохранена!")
            CloseForm(f)
            ' Reopening reads the configuration again, so seeing 45 proves the save reached the
            ' module's stored data and not only the grid.
            f = OpenConfigurator(2)
            Assert.Equal("45", Cell(f.DataGridView_Zone, "EXITTIMEOUT", 0))
            ' Writes 30 back and saves again, so later tests and reruns start from the seeded
            ' value.
            OnUi(Sub() f.DataGridView_Zone.Rows(0).Cells("EXITTIMEOUT").Value = 30)
            Save(f, 0, "Конфигурация зон успешно сохранена!")
        Finally
            ' f refers to whichever configurator is open at this point, the first or the reopened
            ' one.
            CloseForm(f)
        End Try
    End Sub

    ' Ключ набирается в frmKey байтами в обратном порядке (как на таблетке).
    Private Shared Function TypeKey(f As frmConfigurator, row As Integer, typed As String) As frmKey
        ' The current cell decides which user row the key form edits, so it is set before the menu
        ' opens.
        OnUi(Sub() f.DataGridView_Users.CurrentCell = f.DataGridView_Users.Rows(row).Cells("USERNUM"))
        MenuClick(f.ContextMenuStripForKey, f.DataGridView_Users, f.ToolStripMenuItem_KeyAdd)
        Dim k = WaitFor(Of frmKey)()
        OnUi(Sub() k.TextBox_key.Text = typed)
        ' Apply is posted because it may show a message box; the key form is returned so callers
        ' can cancel it after a refusal.
        Post(Sub() k.btnApplay.PerformClick())
        Return k
    End Function

    <Fact>
    Public Sub SaveUsers_NewKey_ThenReopen_ShowsKey()
        Dim f = OpenConfigurator(2)
        Try
            OnUi(Sub() f.TabControl.SelectedIndex = 1)
            ' Row 4 starts without a key. The typed AC 00 00 D4 C3 B2 A1 01, with its byte order
            ' reversed, gives 01 A1 B2 C3 D4 00 00 AC, the value the grid must show.
            TypeKey(f, 4, "AC0000D4C3B2A101")
            ' Polled, because the grid is updated only after the posted apply has run.
            Assert.True(WaitUntil(Function() Cell(f.DataGridView_Users, "PWD", 4) = "01A1B2C3D40000AC"))
            Save(f, 1, "Конфигурация пользователей успешно сохранена!")
            CloseForm(f)
            f = OpenConfigurator(2)
            Assert.Equal("01A1B2C3D40000AC", Cell(f.DataGridView_Users, "PWD", 4))
            ' After the reopen, the new key's user is expected in partition 1, although the test
            ' never set that column.
            Assert.Equal(1, OnUi(Function() CInt(f.DataGridView_Users.Rows(4).Cells("USER_SECTION_1").Value)))
            OnUi(Sub() f.DataGridView_Users.CurrentCell = f.DataGridView_Users.Rows(4).Cells("USERNUM"))
            ' Deletes the key through the same context menu and saves, returning row 4 to its
            ' seeded empty state.
            MenuClick(f.ContextMenuStripForKey, f.DataGridView_Users, f.ToolStripMenuItem_KeyDelet)
            Assert.True(WaitUntil(Function() Cell(f.DataGridView_Users, "PWD", 4) = ""))
            Save(f, 1, "Конфигурация пользователей успешно сохранена!")
        Finally
            CloseForm(f)
        End Try
    End Sub

    ' Модуль Paradox: новый четырёхзначный код уходит кодом, прежние коды остаются.
    <Fact>
    Public Sub SaveUsers_ParadoxCode_ThenReopen_ShowsCodes()
        Dim f = OpenConfigurator(1)
        ' saveCode selects the users tab, edits PWD of row 3 through EditCell and saves; it is
        ' used once to set a code and once to clear it.
        Dim saveCode = Sub(code As String)
                           OnUi(Sub() f.TabControl.SelectedIndex = 1)
                           EditCell(f.DataGridView_Users, 3, "PWD", code)
                           Save(f, 1, "Конфигурация пользователей успешно сохранена!")
                       End Sub
        Try
            saveCode("4321")
            CloseForm(f)
            f = OpenConfigurator(1)
            ' Raw Values of the first four rows are compared: rows 0–2 keep their earlier codes
            ' and row 3 holds the new one.
            Assert.Equal({"1234", "5678", "", "4321"}, Enumerable.Range(0, 4).Select(Function(r) OnUi(Function() CStr(f.DataGridView_Users.Rows(r).Cells("PWD").Value))))
            ' Saving an empty code restores the seeded state of row 3.
            saveCode("")
        Finally
            CloseForm(f)
        End Try
    End Sub

    <Fact>
    Public Sub KeyForm_RefusesBadCrcWrongLengthAndDuplicateKey()
        Dim f = OpenConfigurator(2)
        Try
            OnUi(Sub() f.TabControl.SelectedIndex = 1)
            ' Each pair is a typed key and the refusal it must cause: wrong checksum, then "ABC"
            ' with an odd number of hex digits, then "ABCD", which is even but only 2 bytes
            ' instead of 8.
            For Each c In {({"9100000F113C5A02", "Контрольная сумма CRC8 не совпадает!"}),
                           ({"ABC", "Строка должна содержать чётное количество символов HEX."}),
                           ({"ABCD", "ROM-код iButton должен содержать 8 байт (16 HEX-символов)."})}
                Dim k = TypeKey(f, 4, c(0))
                Assert.Equal(c(1), Answer(DialogResult.OK))
                ' After a refusal the key form stays open; it is cancelled so that the next
                ' TypeKey opens a fresh one.
                OnUi(Sub() k.btnCansel.PerformClick())
            Next
            ' A well-formed key already assigned to another user must be refused, and row 4 must
            ' stay empty.
            TypeKey(f, 4, "0E0000107B249E01")
            Assert.Equal("Такой ключ уже существует!", Answer(DialogResult.OK))
            Assert.Equal("", Cell(f.DataGridView_Users, "PWD", 4))
        Finally
            CloseForm(f)
        End Try
    End Sub

    <Fact>
    Public Sub SaveSim_ReportsSuccess_AndUnchangedIsRefused()
        Dim f = OpenConfigurator(1)
        Try
            ' Saving with no change is refused. Then SMS on SIM 2 is switched on and off again;
            ' each save must succeed, and the order True then False returns the setting to its
            ' seeded value.
            Post(Sub() f.bt_save_sim.PerformClick())
            Assert.Equal("Конфигурация SIM не изменилась!", Answer(DialogResult.OK))
            For Each sms2 In {True, False}
                OnUi(Sub() f.CheckBo_SMS_SIM2.Checked = sms2)
                Post(Sub() f.bt_save_sim.PerformClick())
                WaitCaption(f, "Конфигурация SIM успешно сохранена!")
                Assert.Equal(sms2, OnUi(Function() f.CheckBo_SMS_SIM2.Checked))
            Next
        Finally
            CloseForm(f)
        End Try
    End Sub

    <Fact>
    Public Sub UserInterface_OffThenOn_ReportsSuccessAndLocksCard()
        Dim f = OpenConfigurator(1)
        Try
            ' With nothing changed, the button only reports that the user interface is set; no
            ' save takes place.
            Post(Sub() f.bt_save_ui.PerformClick())
            Assert.Equal("Интерфейс пользователя установлен", Answer(DialogResult.OK))
            OnUi(Sub() f.Ch_USER_INTERFACE_ENABLE.Checked = False)
            Post(Sub() f.bt_save_ui.PerformClick())
            WaitCaption(f, "Конфигурация успешно сохранена!")
            CloseForm(f)
            ' With the interface disabled, opening the object card must be refused with the lock
            ' message, and no card may stay visible.
            ModulMenu(1, MainWindow.Menu_Card)
            Assert.StartsWith("Интерфейс пользователя на этом объекте заблокирован!", Answer(DialogResult.OK))
            ' Polled, because a card form may exist briefly before it is refused.
            Assert.True(WaitUntil(Function() Not OpenForms().OfType(Of frmObjectCard).Any(Function(x) x.Visible)))
            f = OpenConfigurator(1)
            Assert.False(OnUi(Function() f.Ch_USER_INTERFACE_ENABLE.Checked))
            ' Re-enables the interface and saves, restoring the seeded state for other tests.
            OnUi(Sub() f.Ch_USER_INTERFACE_ENABLE.Checked = True)
            Post(Sub() f.bt_save_ui.PerformClick())
            WaitCaption(f, "Конфигурация успешно сохранена!")
        Finally
            CloseForm(f)
        End Try
    End Sub

    <Fact>
    Public Sub ArmPartitionWithViolatedZone_AskedThenArmed_ThenDisarmed()
        Dim f = OpenConfigurator(1)
        Try
            ' Arms partition 2 through its label's context menu. Partition 2 holds zone 6, which
            ' is violated (zone row 5 reads as broken), so the program first asks; answering Yes
            ' arms the partition.
            MenuClick(f.ContextMenuStripArm, f.lb_section_state_2, f.ToolStripMenuItem_Arm)
            Assert.Equal("Раздел №2: нарушены зоны 6  #6. Поставить с нарушенными зонами?", Answer(DialogResult.Yes))
            Assert.Equal("Раздел №2 поставлен на охрану.", Answer(DialogResult.OK))
            Assert.Equal("#2 охр", OnUi(Function() f.lb_section_state_2.Text))
            ' Disarming returns the partition to its seeded disarmed state.
            MenuClick(f.ContextMenuStripArm, f.lb_section_state_2, f.ToolStripMenuItem_Disarm)
            Assert.Equal("Раздел №2 снят с охраны.", Answer(DialogResult.OK))
            Assert.Equal("#2 снят", OnUi(Function() f.lb_section_state_2.Text))
        Finally
            CloseForm(f)
        End Try
    End Sub

    ' Модуль пропал со связи, пока конфигуратор открыт: отказ в команде показывается.
    <Fact>
    Public Sub ArmPartition_ModulOffline_ShowsRefusal()
        Dim f = OpenConfigurator(1)
        Try
            ' The module is marked offline in the database only after the form is open, so the
            ' refusal comes from the arm command itself. The Finally sets it online again even
            ' when an assertion fails, because other tests rely on module 1 being online.
            Sql("UPDATE tbl_MODUL SET ONLINE = 0 WHERE ID = 1")
            MenuClick(f.ContextMenuStripArm, f.lb_section_state_1, f.ToolStripMenuItem_Arm)
            Assert.Equal("Модуль не в коннекте", Answer(DialogResult.OK))
            ' The partition label must stay as it was after the refused command.
            Assert.Equal("#1 снят", OnUi(Function() f.lb_section_state_1.Text))
        Finally
            Sql("UPDATE tbl_MODUL SET ONLINE = 1 WHERE ID = 1")
            CloseForm(f)
        End Try
    End Sub

    ' Сколько подсказок (ToolTip) подписано на наведение мыши на элемент.
    Private Shared Function ToolTipsOn(c As Control) As Integer
        Return OnUi(Function()
                        ' Reads the protected Component.Events list and the private static
                        ' MouseEnterEvent key through reflection, then counts the MouseEnter
                        ' delegates whose target is a ToolTip; with no handler the count is 0.
                        Dim events = CType(GetType(System.ComponentModel.Component).GetProperty("Events", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(c), System.ComponentModel.EventHandlerList)
                        Dim handler = events(GetType(Control).GetField("MouseEnterEvent", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing))
                        Return If(handler Is Nothing, 0, handler.GetInvocationList().Count(Function(d) TypeOf d.Target Is ToolTip))
                    End Function)
    End Function

    <Fact>
    Public Sub ReadConfigAgain_KeepsOneSignalToolTip()
        Dim f = OpenConfigurator(1)
        Try
            Assert.Equal(1, ToolTipsOn(f.Panel_Signal_Livel))
            ' Reading again must not add a second tooltip subscription to the signal panel, so the
            ' count stays at 1.
            Post(Sub() f.btn_ReadConfig.PerformClick())
            WaitCaption(f, "Все параметры прочитаны!")
            Assert.Equal(1, ToolTipsOn(f.Panel_Signal_Livel))
        Finally
            CloseForm(f)
        End Try
    End Sub

    <Fact>
    Public Sub ReadConfig_SyncsObjectCardSectionsAndZones()
        ' Reading module 2's configuration is what fills the object card; the configurator is
        ' closed straight away and the card is opened from the main window's menu.
        CloseForm(OpenConfigurator(2))
        ModulMenu(2, MainWindow.Menu_Card)
        Dim card = WaitFor(Of frmObjectCard)()
        Try
            Dim lines As New List(Of String)
            ' Polled, because the card fills its grid after it opens; the row with partition 3
            ' marks the partitions as present, and the last lines read go into the failure
            ' message.
            Assert.True(WaitUntil(Function()
                                      lines = OnUi(Function() card.DataGridView_Object.Rows.Cast(Of DataGridViewRow)().
                                          Select(Function(r) $"{r.Cells("1").Value}").ToList())
                                      Return lines.Contains("Рездел №3")
                                  End Function), String.Join("; ", lines))
            ' Разделы 1–3 модуля со своими зонами; в разделе 4 зон нет, и в карточке его нет.
            Assert.Empty({"Рездел №1", "Зона №1", "Зона №2", "Зона №3", "Зона №4", "Рездел №2", "Зона №5", "Зона №6",
                          "Рездел №3", "Зона №7", "Зона №8"}.Except(lines))
            ' Partition 4 has no zones, so it must not appear among the card's rows.
            Assert.DoesNotContain("Рездел №4", lines)
        Finally
            CloseForm(card)
        End Try
    End Sub
End Class
