Imports System.Reflection

' Карточка объекта (Ctrl+K), справочник абонентов и список событий, открытые из меню главного окна.
<Collection("Program")>
Public Class ObjectCardTests

    ' Выбирает модуль в списке главного окна и открывает его карточку через контекстное меню.
    Private Shared Function OpenCard(modulId As Integer, Optional waitLoaded As Boolean = True) As frmObjectCard
        ' The card is reached the way a user would get there: make the module's row current in the
        ' main grid, then pick the card command from the grid's context menu.
        Dim main = CType(Ui.Main, frmMain)
        Post(Sub()
                 Dim grid = main.DataGridView_Moduls
                 ' First throws if no row has this MODULID, so the module must already be listed
                 ' in the main window's grid.
                 Dim row = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells("MODULID").Value) = modulId)
                 ' Making this row current is what picks the module the card command acts on, so
                 ' it has to happen before the menu item is clicked.
                 grid.CurrentCell = row.Cells("MODULNUM")
                 ' The context menu is a private member, so it is read through the Field helper
                 ' under its backing name "_ContextMenuStrip".
                 Dim menu = Field(Of ContextMenuStrip)(main, "_ContextMenuStrip")
                 ' The menu is shown over the grid before the click and closed right after, so the
                 ' item runs as it would from an open menu and no menu is left on screen.
                 menu.Show(grid, New System.Drawing.Point(20, 20))
                 main.Menu_Card.PerformClick()
                 menu.Close()
             End Sub)
        ' Post only queues the work, so the caller waits here until the card form appears.
        Dim card = WaitFor(Of frmObjectCard)()
        If waitLoaded Then
            ' "Loaded" means the object tree has more than one row and the contacts grid has at
            ' least one. A card that refuses to open never reaches this, so callers like that pass
            ' waitLoaded False.
            Assert.True(WaitUntil(Function() OnUi(Function() card.DataGridView_Object.Rows.Count > 1 AndAlso card.DataGridView_Resp.Rows.Count > 0)), "Карточка не загрузилась")
        End If
        Return card
    End Function

    Private Shared Function Cell(grid As DataGridView, row As Integer, col As String) As String
        ' Reads the cell on the UI thread. A Value of Nothing would make ToString throw, so this
        ' only suits cells that always hold a value.
        Return OnUi(Function() grid.Rows(row).Cells(col).Value.ToString())
    End Function

    Private Shared Function Rows(grid As DataGridView, col As String) As List(Of String)
        ' Takes a snapshot of one column in the grid's current display order, so IndexOf on the
        ' result gives a row index that Cell and the grid accept.
        Return OnUi(Function() grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(col).Value.ToString()).ToList())
    End Function

    ' Дерево объекта: строка карточки, разделы и их зоны (зона 3 в обоих разделах); правка и возврат пустого значения.
    <Theory>
    <InlineData("Магазин «Продукты у дома»", "1", "Магазин «Продукты у дома»")>
    <InlineData("Магазин «Продукты у дома»", "2", "г. Москва, ул. Лесная, д. 12")>
    <InlineData("Рездел №1", "2", "Торговый зал")>
    <InlineData("Зона №1", "2", "Входная дверь")>
    Public Sub Card_TreeShownAndRenamed_BlankRestores(label As String, col As String, seeded As String)
        Dim card = OpenCard(1)
        Dim g = card.DataGridView_Object
        Dim labels = Rows(g, "1")
        ' The first four rows come in a fixed order. Column "1" holds the labels and column "2"
        ' the values, which the InlineData cases use as col.
        Assert.Equal({"Наименование объекта", "Магазин «Продукты у дома»", "Рездел №1", "Зона №1"}, labels.Take(4))
        Assert.Equal("Склад", Cell(g, labels.IndexOf("Рездел №2"), "2"))
        ' "Зона №3" appears twice, so it can't be found by IndexOf. Only labels that appear once
        ' are used as theory inputs.
        Assert.Equal(2, labels.Where(Function(l) l = "Зона №3").Count())
        Dim row = labels.IndexOf(label)
        Assert.Equal(seeded, Cell(g, row, col))
        ' Two spaces count as empty, so the blank check works on trimmed text. After the refusal
        ' the cell must show the seeded value again.
        EditCell(g, row, col, "  ")
        Assert.Contains("Значение ячейки не должно быть пустым!", Answer(DialogResult.OK))
        Assert.True(WaitUntil(Function() Cell(g, row, col) = seeded))

        ' The first pass saves a new name and the second writes the seeded value back, which
        ' leaves the data as it was for later tests. Each pass reopens the card to prove the value
        ' was stored and not only displayed.
        For Each value In {"Новое имя «Тест»", seeded}
            EditCell(g, row, col, value)
            ' The save reloads the tree. The wait needs the grid enabled again and the row present
            ' before it reads the cell, or Cell could index a row that isn't there yet.
            Assert.True(WaitUntil(Function() OnUi(Function() g.Enabled AndAlso g.Rows.Count > row) AndAlso Cell(g, row, col) = value), $"Не сохранено: {value}")
            OnUi(Sub() card.Close())
            card = OpenCard(1)
            g = card.DataGridView_Object
            ' The same row index is reused after reopening, which depends on the tree loading in
            ' the same order every time.
            Assert.Equal(value, Cell(g, row, col))
        Next
        OnUi(Sub() card.Close())
    End Sub

    ' Тревожная кнопка мобильного приложения: щелчок сохраняет флаг карточки, повторное открытие его показывает.
    <Fact>
    Public Sub Card_AlarmButton_SavedAndReadBack()
        ' With expected False the box starts checked (Not False) and the click should store False.
        ' The second pass starts unchecked and restores True, so the flag ends where it began.
        For Each expected In {False, True}
            Dim card = OpenCard(1)
            Assert.Equal(Not expected, OnUi(Function() card.CheckBox_Mob_App_Alarm_Btn.Checked))
            ' OnClick is protected, so it is called through reflection. On a CheckBox it toggles
            ' Checked like a real click and raises the handler that saves the flag.
            OnUi(Sub() GetType(CheckBox).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(card.CheckBox_Mob_App_Alarm_Btn, {EventArgs.Empty}))
            Assert.Contains("Изменения сохранены!", Answer(DialogResult.OK))
            OnUi(Sub() card.Close())
            card = OpenCard(1)
            Assert.Equal(expected, OnUi(Function() card.CheckBox_Mob_App_Alarm_Btn.Checked))
            OnUi(Sub() card.Close())
        Next
    End Sub

    ' Карточка с выключенным интерфейсом пользователя (байт 0 флага = 0) не открывается.
    <Fact>
    Public Sub Card_UserInterfaceOff_RefusesAndCloses()
        ' Module 8 is seeded with the interface switched off, so the card never fills its grids
        ' and must not wait for loading.
        Dim card = OpenCard(8, False)
        Assert.Contains("Интерфейс пользователя на этом объекте заблокирован!", Answer(DialogResult.OK))
        ' After the message is answered, the card closes on its own.
        Assert.True(WaitUntil(Function() Not OnUi(Function() card.Visible)))
    End Sub

    ' Открывает справочник из меню "Добавить ответсвенного" карточки и выбирает в нём абонента.
    Private Shared Function ChooseContact(card As frmObjectCard, fio As String) As frmRespons
        ' The click is posted instead of run with OnUi because selecting a contact ends in a
        ' message box that the caller must answer.
        Post(Sub() card.Add_ToolStripMenuItem.PerformClick())
        Dim dlg = WaitFor(Of frmRespons)()
        ' The list fills asynchronously, so the wait is for the wanted name to appear before the
        ' row is looked up.
        Assert.True(WaitUntil(Function() Rows(dlg.DataGridView_Respon, "FIO").Contains(fio)))
        Post(Sub()
                 Dim grid = dlg.DataGridView_Respon
                 grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells("FIO").Value.ToString() = fio).Cells("FIO")
                 dlg.ContextMenuStrip1.Show(grid, New System.Drawing.Point(20, 20))
                 dlg.ToolStripMenuItem_Select.PerformClick()
                 dlg.ContextMenuStrip1.Close()
             End Sub)
        ' The dialog is returned so a caller whose selection is refused can check that it stayed
        ' open and close it.
        Return dlg
    End Function

    ' Абоненты карточки: разделы Z1..Z8 и номер пользователя, добавление из справочника, разделы, номер, удаление.
    <Fact>
    Public Sub Card_Contacts_AddSetPartitionAndNumber_Delete()
        Dim card = OpenCard(1)
        Dim r = card.DataGridView_Resp
        Assert.Equal({"Иванов Иван Иванович", "Петрова Анна Сергеевна", "Сидоров Пётр Алексеевич"}, Rows(r, "FIO"))
        ' The third contact has no user number, shown as 0.
        Assert.Equal({"1", "2", "0"}, Rows(r, "NUM"))
        Assert.Equal("+79161234567", Cell(r, 0, "FULLPHONE"))
        Assert.Equal({"1", "1", "2", "2"}, {Cell(r, 0, "Z1"), Cell(r, 0, "Z2"), Cell(r, 0, "Z3"), Cell(r, 0, "Z8")})
        Assert.Equal({"1", "0"}, {Cell(r, 1, "Z1"), Cell(r, 1, "Z2")})

        Dim dlg = ChooseContact(card, "Кузнецова Мария Олеговна")
        Assert.Contains("Запись добавлена.", Answer(DialogResult.OK))
        Assert.True(WaitUntil(Function() Rows(r, "FIO").Contains("Кузнецова Мария Олеговна")))
        Dim added = Rows(r, "FIO").IndexOf("Кузнецова Мария Олеговна")
        ' A newly linked contact starts with number 0 and Z1 and Z2 clear, while Z3 reads "2"
        ' straight away.
        Assert.Equal({"0", "0", "0", "2"}, {Cell(r, added, "NUM"), Cell(r, added, "Z1"), Cell(r, added, "Z2"), Cell(r, added, "Z3")})

        ' Раздел 2: флажок сохраняется, незаданный номер пользователя назначается сам (первый свободный, 3).
        ' Значение ставится так, как сетка фиксирует щелчок по флажку (под Mono это происходит при уходе из ячейки).
        OnUi(Sub()
                 ' The cell is made current before its value is set, so the grid treats the change
                 ' as an edit of the current cell.
                 r.CurrentCell = r.Rows(added).Cells("Z2")
                 r.Rows(added).Cells("Z2").Value = 1
             End Sub)
        ' Numbers 1 and 2 are taken and 0 means unset, so the first free number assigned with the
        ' partition is 3.
        Assert.True(WaitUntil(Function() OnUi(Function() r.Enabled) AndAlso Cell(r, added, "NUM") = "3" AndAlso Cell(r, added, "Z2") = "1"))

        ' Номер пользователя: 7 сохраняется.
        EditCell(r, added, "NUM", "7")
        ' The card is closed only after the grid is enabled again and out of edit mode, so the
        ' number 7 has been saved.
        Assert.True(WaitUntil(Function() OnUi(Function() r.Enabled AndAlso Not r.IsCurrentCellInEditMode)))
        OnUi(Sub() card.Close())
        card = OpenCard(1)
        r = card.DataGridView_Resp
        added = Rows(r, "FIO").IndexOf("Кузнецова Мария Олеговна")
        Assert.Equal({"7", "1"}, {Cell(r, added, "NUM"), Cell(r, added, "Z2")})

        Post(Sub()
                 r.CurrentCell = r.Rows(added).Cells("FIO")
                 ' Delete acts on the current row, so that row is set inside the same posted
                 ' block. The confirmation that follows is why Post is used.
                 card.Del_ToolStripMenuItem.PerformClick()
             End Sub)
        Assert.Contains("Записей будут удалена. Продолжить?", Answer(DialogResult.Yes))
        ' Deletion reloads the list. Going back to three rows shows that only the added contact
        ' was removed.
        Assert.True(WaitUntil(Function() Rows(r, "FIO").Count = 3))
        OnUi(Sub() card.Close())
    End Sub

    ' Отказы в абонентах карточки: повторная привязка (ошибка 2601), номер вне 0..32, занятый номер.
    <Fact>
    Public Sub Card_Contacts_Refusals()
        Dim card = OpenCard(1)
        Dim r = card.DataGridView_Resp
        ' Ivanov is already linked to this card, so adding him again is refused.
        Dim dlg = ChooseContact(card, "Иванов Иван Иванович")
        Assert.Contains("Контактное лицо с таким номером уже было добавлено ранее.", Answer(DialogResult.OK))
        ' After the refusal the directory stays open so another contact can be picked. The test
        ' cancels it itself.
        Assert.True(OnUi(Function() dlg.Visible))
        OnUi(Sub() dlg.btnCancel.PerformClick())
        Assert.True(WaitUntil(Function() Not OnUi(Function() dlg.Visible)))

        ' Each pair is the number typed and the expected message: 40 lies outside 0..32, and 2 is
        ' already held by the second contact.
        For Each pair In {({"40", "Введите число от 0 до 32!"}), ({"2", "Номер уже существует"})}
            EditCell(r, 0, "NUM", pair(0))
            Assert.Contains(pair(1), Answer(DialogResult.OK))
            OnUi(Sub()
                     ' CancelEdit drops the typed text and EndEdit leaves edit mode, so the next
                     ' pair starts from a clean cell.
                     r.CancelEdit()
                     r.EndEdit()
                 End Sub)
            Assert.True(WaitUntil(Function() OnUi(Function() r.Enabled AndAlso Not r.IsCurrentCellInEditMode)))
        Next
        ' None of the refused numbers got through.
        Assert.Equal({"1", "2", "0"}, Rows(r, "NUM"))
        OnUi(Sub() card.Close())
    End Sub

    ' Разделы абонента: значение, зафиксированное при перезагрузке списка после сохранения (так Mono заканчивает
    ' правку флажка при замене DataSource), тоже сохраняется; неудачное сохранение (связь удалена) даёт одно
    ' сообщение, и сброс флажка второго сохранения не начинает.
    <Fact>
    Public Sub Card_ContactPartition_SavedWhenCommittedOnReload_FailedSaveWarnsOnce()
        ' Seeds an extra link, contact 5 with number 9, plus its option row. The Finally block
        ' removes both whatever the outcome.
        Sql("INSERT INTO tbl_CARD_RESP (CARD, RESP, NUM) VALUES (1, 5, 9)")
        Sql("INSERT INTO tbl_CARD_RESP_OPT (CARD_RESP, OPT, Z1) SELECT ID, 2, 0 FROM tbl_CARD_RESP WHERE CARD = 1 AND RESP = 5")
        Try
            Dim card = OpenCard(1)
            Dim r = card.DataGridView_Resp
            Dim committed As Object = Nothing
            OnUi(Sub()
                     ' The handler is declared as Nothing first so the lambda can refer to itself
                     ' and unsubscribe, which makes it run on the first reload only.
                     Dim commit As DataGridViewBindingCompleteEventHandler = Nothing
                     commit = Sub()
                                  RemoveHandler r.DataBindingComplete, commit
                                  ' The DataSource bound by the first reload is kept so the wait
                                  ' below can tell when a second reload has replaced it.
                                  committed = r.DataSource
                                  ' Writing 0 while the reload binds plays the late commit. It
                                  ' must start a second save that overrides the first one's 1.
                                  r.Rows(0).Cells("Z2").Value = 0
                              End Sub
                     AddHandler r.DataBindingComplete, commit
                     r.CurrentCell = r.Rows(0).Cells("Z2")
                     ' Setting Z2 to 1 on the current cell starts the first save, whose reload
                     ' fires the handler.
                     r.Rows(0).Cells("Z2").Value = 1
                 End Sub)
            ' Второе сохранение перечитывает список в новую таблицу.
            Assert.True(WaitUntil(Function() OnUi(Function() r.Enabled AndAlso committed IsNot Nothing AndAlso r.DataSource IsNot committed)))
            ' The stored maximum being 0 shows the value written during the reload reached the
            ' database, not just the earlier 1.
            Assert.Equal(0, CInt(Sql("SELECT max(Z2) FROM tbl_CARD_RESP_OPT WHERE CARD_RESP = 1")(0)))

            Dim orlov = Rows(r, "FIO").IndexOf("Орлов Дмитрий Павлович")
            ' The link is deleted behind the open card, so the next partition save for Orlov
            ' fails.
            Sql("DELETE FROM tbl_CARD_RESP WHERE CARD = 1 AND RESP = 5")
            Post(Sub() r.Rows(orlov).Cells("Z1").Value = 1)
            Assert.Contains("Внимание! Произошла ошибка.", Answer(DialogResult.OK))
            ' The 3 passed to WaitUntil gives a short window in which no second message box may
            ' appear. The failed save must warn only once.
            Assert.False(WaitUntil(Function() ShownMessageBox() IsNot Nothing, 3))
            ' After the failure the list is reloaded from the database, where Orlov's link no
            ' longer exists.
            Assert.True(WaitUntil(Function() OnUi(Function() r.Enabled) AndAlso Not Rows(r, "FIO").Contains("Орлов Дмитрий Павлович")))
            OnUi(Sub() card.Close())
        Finally
            ' The cleanup repeats the delete because the test may have failed before it, then
            ' removes option rows left without a link.
            Sql("DELETE FROM tbl_CARD_RESP WHERE CARD = 1 AND RESP = 5")
            Sql("DELETE FROM tbl_CARD_RESP_OPT WHERE CARD_RESP NOT IN (SELECT ID FROM tbl_CARD_RESP)")
            ' Restores Z2 on link 1, which this test set to 0.
            Sql("UPDATE tbl_CARD_RESP_OPT SET Z2 = 1 WHERE CARD_RESP = 1")
        End Try
    End Sub

    ' Справочник "Абоненты": поиск, добавление, правка, удаление из списка, отсортированного по телефону.
    <Fact>
    Public Sub Respons_SearchAddEditDelete()
        Post(Sub() CType(Ui.Main, frmMain).MenuItem_Respon.PerformClick())
        Dim dlg = WaitFor(Of frmRespons)()
        Dim g = dlg.DataGridView_Respon
        Assert.True(WaitUntil(Function() Rows(g, "FIO").Contains("Орлов Дмитрий Павлович")))
        ' Phones are shown with a "+7" prefix, as stored in P_PHONE.
        Assert.Equal("+79037654321", Rows(g, "P_PHONE")(Rows(g, "FIO").IndexOf("Петрова Анна Сергеевна")))

        OnUi(Sub()
                 ' Uppercase "ПЕТРОВ" finds "Петрова", so the search ignores case and matches part
                 ' of the name.
                 dlg.txb_search.Text = "ПЕТРОВ"
                 dlg.btn_search.PerformClick()
             End Sub)
        Assert.Equal("Петрова Анна Сергеевна", OnUi(Function() g.CurrentRow.Cells("FIO").Value.ToString()))
        ' Pressing search again continues from the current match. Since there is no other match,
        ' it reports that.
        Post(Sub() dlg.btn_search.PerformClick())
        Assert.Contains("Больше совпадений не найдено.", Answer(DialogResult.OK))

        OnUi(Sub()
                 dlg.ToolStripMenuItem_Add.PerformClick()
                 dlg.txb_fio.Text = "Тестов Тест Тестович"
                 ' The typed "89990001122" is displayed as "+789990001122", so "+7" is put in
                 ' front of the digits as typed.
                 dlg.txb_Phone.Text = "89990001122"
                 dlg.btnApplay.PerformClick()
             End Sub)
        Assert.True(WaitUntil(Function() Rows(g, "FIO").Contains("Тестов Тест Тестович")))
        Assert.Equal("+789990001122", Rows(g, "P_PHONE")(Rows(g, "FIO").IndexOf("Тестов Тест Тестович")))

        OnUi(Sub()
                 g.CurrentCell = g.Rows(Rows(g, "FIO").IndexOf("Тестов Тест Тестович")).Cells("FIO")
                 ' Edit works on the current row, so the new row is made current first and only
                 ' the name is changed.
                 dlg.ToolStripMenuItem_Edit.PerformClick()
                 dlg.txb_fio.Text = "Тестова Тина"
                 dlg.btnApplay.PerformClick()
             End Sub)
        Assert.True(WaitUntil(Function() Rows(g, "FIO").Contains("Тестова Тина")))
        Assert.DoesNotContain("Тестов Тест Тестович", Rows(g, "FIO"))

        ' The list is sorted by phone before the expected order is captured, so the check after
        ' deletion also proves the sort survives the reload.
        OnUi(Sub() g.Sort(g.Columns("P_PHONE"), System.ComponentModel.ListSortDirection.Ascending))
        Dim others = Rows(g, "FIO").Where(Function(n) n <> "Тестова Тина").ToList()
        Post(Sub()
                 g.CurrentCell = g.Rows(Rows(g, "FIO").IndexOf("Тестова Тина")).Cells("FIO")
                 dlg.ToolStripMenuItem_Delete.PerformClick()
             End Sub)
        Assert.Contains("Вы действительно хотите удалить запись?", Answer(DialogResult.Yes))
        Assert.Contains("Запись удалена.", Answer(DialogResult.OK))
        ' The remaining rows keep the order captured before the delete.
        Assert.Equal(others, Rows(g, "FIO"))
        OnUi(Sub() dlg.btnCancel.PerformClick())
    End Sub

    ' Отказы справочника: телефон не по правилу, занятый телефон (2601), удаление привязанного абонента.
    <Fact>
    Public Sub Respons_Refusals()
        Post(Sub() CType(Ui.Main, frmMain).MenuItem_Respon.PerformClick())
        Dim dlg = WaitFor(Of frmRespons)()
        Dim g = dlg.DataGridView_Respon
        Assert.True(WaitUntil(Function() Rows(g, "FIO").Contains("Иванов Иван Иванович")))
        ' The first number fails the format check, and the second matches an existing
        ' "+79161234567" once the prefix is added.
        For Each pair In {({"79990001122", "Некорректный номер телефона."}), ({"9161234567", "Такой телефонный номер уже существует!"})}
            Post(Sub()
                     dlg.ToolStripMenuItem_Add.PerformClick()
                     dlg.txb_fio.Text = "Дубль"
                     dlg.txb_Phone.Text = pair(0)
                     dlg.btnApplay.PerformClick()
                 End Sub)
            Assert.Contains(pair(1), Answer(DialogResult.OK))
        Next
        ' Прочая ошибка базы (ФИО длиннее 150 знаков) тоже показывается.
        Post(Sub()
                 dlg.ToolStripMenuItem_Add.PerformClick()
                 ' 151 characters is one past the 150-character limit, so the database rejects the
                 ' row and its error text, which contains "(150)", is shown.
                 dlg.txb_fio.Text = New String("Д"c, 151)
                 dlg.txb_Phone.Text = "9990001123"
                 dlg.btnApplay.PerformClick()
             End Sub)
        Assert.Contains("(150)", Answer(DialogResult.OK))
        Post(Sub()
                 g.CurrentCell = g.Rows(Rows(g, "FIO").IndexOf("Иванов Иван Иванович")).Cells("FIO")
                 dlg.ToolStripMenuItem_Delete.PerformClick()
             End Sub)
        Assert.Contains("Вы действительно хотите удалить запись?", Answer(DialogResult.Yes))
        ' Ivanov is linked to a module, so the delete is refused after the confirmation.
        Assert.Contains("Эту запись нельзя удалить!  Она приписана к модулю #1001", Answer(DialogResult.OK))
        Assert.Contains("Иванов Иван Иванович", Rows(g, "FIO"))
        ' None of the three refused additions were stored.
        Assert.DoesNotContain("Дубль", Rows(g, "FIO"))
        OnUi(Sub() dlg.btnCancel.PerformClick())
    End Sub

    ' Список событий: шаблоны кодов станции по порядку кода; выделенные ячейки копируются в буфер обмена.
    <Fact>
    Public Sub Events_TemplatesListedAndCopied()
        Post(Sub() CType(Ui.Main, frmMain).MenuItem_Evants.PerformClick())
        Dim dlg = WaitFor(Of frmEvent)()
        ' The grid and the copy command are private members of the events form, reached through
        ' Field by their backing names.
        Dim g = Field(Of DataGridView)(dlg, "_DataGridView")
        Assert.True(WaitUntil(Function() OnUi(Function() g.Rows.Count) > 0))
        Dim codes = Rows(g, "ACOD")
        ' The expected order shows the listing order of the seeded templates: R130 comes between
        ' E130 and E133.
        Assert.Equal({"E120", "E130", "R130", "E133", "E154"}, codes.Take(5))
        Dim i = codes.IndexOf("E154")
        Assert.Equal("Протечка воды", Cell(g, i, "E_DISC"))

        ' Three cells across two rows are selected. In the copy, cells in a row are joined by a
        ' tab and rows by a line break, and row i+1 gives only its ACOD.
        Dim copied = OnUi(Function()
                              g.ClearSelection()
                              g.Rows(i).Cells("ACOD").Selected = True
                              g.Rows(i).Cells("E_DISC").Selected = True
                              g.Rows(i + 1).Cells("ACOD").Selected = True
                              Field(Of ToolStripMenuItem)(dlg, "_MenuItem_Copy").PerformClick()
                              ' The clipboard is read inside the UI call, on the same thread that
                              ' wrote it.
                              Return Clipboard.GetText()
                          End Function)
        Assert.Equal("E154" & vbTab & "Протечка воды" & Environment.NewLine & codes(i + 1), copied)
        OnUi(Sub() dlg.Close())
    End Sub

    ' Список событий: одна пустая ячейка (шаблон без описания) копируется как пустой буфер обмена.
    <Fact>
    Public Sub Events_BlankCellCopiedAsEmpty()
        ' Seeds a template whose description is empty. The Finally block deletes it by its code.
        Sql("INSERT INTO tbl_EVENT_TEMPLATE (PCN, ACOD, E_DISC, EVENTTYPEID) VALUES (1, 'E999', '', 0)")
        Try
            Post(Sub() CType(Ui.Main, frmMain).MenuItem_Evants.PerformClick())
            Dim dlg = WaitFor(Of frmEvent)()
            Dim g = Field(Of DataGridView)(dlg, "_DataGridView")
            Assert.True(WaitUntil(Function() Rows(g, "ACOD").Contains("E999")))
            Dim i = Rows(g, "ACOD").IndexOf("E999")
            Dim copied = OnUi(Function()
                                  ' The clipboard is preset to non-empty text, so a copy that left
                                  ' it untouched would fail the empty check.
                                  Clipboard.SetText("E154")
                                  g.ClearSelection()
                                  g.Rows(i).Cells("E_DISC").Selected = True
                                  Field(Of ToolStripMenuItem)(dlg, "_MenuItem_Copy").PerformClick()
                                  Return Clipboard.GetText()
                              End Function)
            Assert.Equal("", copied)
            OnUi(Sub() dlg.Close())
        Finally
            Sql("DELETE FROM tbl_EVENT_TEMPLATE WHERE ACOD = 'E999'")
        End Try
    End Sub
End Class
