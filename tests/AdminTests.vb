Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Reflection
Imports ClosedXML.Excel
Imports Microsoft.Data.SqlClient
Imports ZenlaRia.DraroVex_Admin

' Администрирование и журналы: настройка клиента DraroVex, мобильного приложения, ротации SIM и журнал ротации.
<Collection("Program")>
Public Class AdminTests
    ''' <summary>
    ''' Reaches protected or private members of WinForms controls and of the program's forms, such
    ''' as OnClick, FileDialog's inner controls and the timeline's private fields.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
    ''' <summary>
    ''' Read only for the web server URL's port and the SQL data source's port, which the DraroVex
    ''' test enters as ports that are really listening.
    ''' </summary>
    Private Shared ReadOnly Cs As New ZenlaRia.ConnectionString()
    ''' <summary>
    ''' The program's running main form; all menu actions in these tests go through its menu items.
    ''' </summary>
    Private ReadOnly main As frmMain

    ''' <summary>
    ''' Tests in one xUnit collection do not run in parallel, and these tests change shared database
    ''' rows and open windows on the one UI, so the "Program" collection keeps them from
    ''' overlapping.
    ''' </summary>
    Public Sub New(fixture As ProgramFixture)
        main = CType(Ui.Main, frmMain)
    End Sub

    ' Щелчок мышью по флажку: переключение и событие Click, как у пользователя.
    Private Shared Sub Click(box As CheckBox)
        ' Calling the protected OnClick toggles the box and raises Click as a user click would,
        ' which setting Checked would not. It is posted because the handler may open a message box
        ' that the test then closes with Answer.
        Post(Sub() GetType(CheckBox).GetMethod("OnClick", Flags).Invoke(box, {EventArgs.Empty}))
    End Sub

    ' Выбор файла в открытом диалоге Mono (Open/Save): имя файла в поле и кнопка диалога.
    Private Shared Sub ChooseFile(path As String)
        Dim box As Form = Nothing
        Assert.True(WaitUntil(Function()
                                  ' The dialog window is matched by its type name and must be
                                  ' visible, so a hidden dialog left from an earlier use is not
                                  ' taken.
                                  box = OpenForms().FirstOrDefault(Function(f) f.GetType().Name = "DialogForm" AndAlso f.Visible)
                                  Return box IsNot Nothing
                              End Function), "Диалог выбора файла не открылся")
        ' The dialog window's private owner field holds the FileDialog whose private name box and
        ' button are then driven.
        Dim dlg = box.GetType().GetField("owner", Flags).GetValue(box)
        OnUi(Sub()
                 CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(dlg), ComboBox).Text = path
                 ' Clicking the dialog's own button lets the dialog accept the typed name exactly
                 ' as for a user, so the form under test receives the path through its normal
                 ' flow.
                 CType(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(dlg), Button).PerformClick()
             End Sub)
    End Sub

    ' Закрывает окна, оставшиеся открытыми после упавшего теста.
    Private Sub CloseDialogs()
        OnUi(Sub()
                 ' The main form is excluded so the program stays usable for the next test in the
                 ' collection.
                 For Each f In OpenForms().Where(Function(x) x IsNot main AndAlso x.Visible)
                     f.Close()
                 Next
             End Sub)
    End Sub

#Region "Настройка клиента DraroVex"

    ' Открывает окно из меню; новая строка журнала соединений (порт marker) показывает, что окно прочитало базу заново.
    Private Function OpenDraroVex(marker As Integer) As frmConfigDraroVex
        ' STATUS 1 is the row that the wait below expects as "Подключен". Each test uses its own
        ' port between 20000 and 20099, so the cleanup in Finally removes every marker row with
        ' one DELETE.
        Sql("INSERT INTO tbl_SH_LOG (PCN, IP, PORT, STATUS) VALUES (1, '127.0.0.1', @p0, 1)", marker)
        Post(Sub() main.MenuItem_DraroVexConfig.PerformClick())
        Dim f = WaitFor(Of frmConfigDraroVex)()
        ' WaitFor only yields the form. Waiting for this row guards against reading fields before
        ' the form has loaded the database again.
        Assert.True(WaitUntil(Function() OnUi(Function() f.RichTextBox_Log.Text.Contains($"Port:{marker} Подключен"))))
        Return f
    End Function

    Private Shared Function Forwarding() As Integer
        ' Reads the forwarding flag of PCN row 1 straight from the database, so tests see what the
        ' checkbox saved and not only what the form shows.
        Return CInt(Sql("SELECT DRAROVEXENA FROM tbl_PCN WHERE ID = 1")(0))
    End Function

    <Fact>
    Public Sub DraroVex_CheckedServersAreSavedShownAgainAndLogRefreshes()
        Dim web = New Uri(Cs.httpServerName).Port.ToString()
        ' Assumes a data source in "host,port" form. Without a comma, index 1 throws before the
        ' test starts.
        Dim tds = New SqlConnectionStringBuilder(Cs.ConnectopnString).DataSource.Split(","c)(1)
        Try
            Dim f = OpenDraroVex(20001)
            ' These are the seeded values that the cleanup in Finally puts back: ports 10001 and
            ' 10002, with forwarding off.
            Assert.Equal({"127.0.0.1", "10001", "127.0.0.1", "10002"}, OnUi(Function() {f.txb_IP1.Text, f.txb_Port1.Text, f.txb_IP2.Text, f.txb_Port2.Text}))
            Assert.False(OnUi(Function() f.CheckBox_EnableDraroVex.Checked))
            OnUi(Sub()
                     f.txb_Port1.Text = web
                     f.txb_Port2.Text = tds
                     ' ValidateChildren runs the fields' validation handlers so the form takes the
                     ' typed ports before the test buttons use them.
                     f.ValidateChildren()
                 End Sub)
            Post(Sub() f.btnTestIP1.PerformClick())
            Assert.StartsWith("Проверка завершена: сервер доступен", Answer(DialogResult.OK))
            Post(Sub() f.btnTestIP2.PerformClick())
            Assert.StartsWith("Проверка завершена: сервер доступен", Answer(DialogResult.OK))

            ' Enabling is accepted here only because both servers were checked first; the next
            ' test shows the refusal without the checks.
            Click(f.CheckBox_EnableDraroVex)
            Assert.True(WaitUntil(Function() Forwarding() = 1))
            ' While forwarding is on, the connection fields are locked and the log timer runs. The
            ' reopened form below must restore the same state from the database.
            Assert.True(WaitUntil(Function() OnUi(Function() Not f.Panel_Connect_Params.Enabled AndAlso f.Timer_Update_Log.Enabled)))
            ' Пока передача включена, журнал перечитывается по таймеру (полный круг полосы — около 50 с).
            Sql("INSERT INTO tbl_SH_LOG (PCN, IP, PORT, STATUS) VALUES (1, '127.0.0.1', 20002, 0)")
            ' Setting the private counter skips most of the full circle, so the re-read that shows
            ' the new STATUS 0 row comes within the wait.
            OnUi(Sub() GetType(frmConfigDraroVex).GetField("timer_Update_Count", Flags).SetValue(f, 98))
            Assert.True(WaitUntil(Function() OnUi(Function() f.RichTextBox_Log.Text.Contains("Port:20002 Ошибка подключения"))))
            OnUi(Sub() f.btnClose.PerformClick())

            f = OpenDraroVex(20003)
            ' Reopening shows the ports that were saved when forwarding was enabled, not the
            ' seeded 10001 and 10002.
            Assert.Equal({web, tds}, OnUi(Function() {f.txb_Port1.Text, f.txb_Port2.Text}))
            Assert.True(OnUi(Function() f.CheckBox_EnableDraroVex.Checked AndAlso Not f.Panel_Connect_Params.Enabled))
            Click(f.CheckBox_EnableDraroVex)
            Assert.True(WaitUntil(Function() Forwarding() = 0))
            Assert.True(WaitUntil(Function() OnUi(Function() f.Panel_Connect_Params.Enabled AndAlso Not f.Timer_Update_Log.Enabled)))
            OnUi(Sub() f.btnClose.PerformClick())
        Finally
            CloseDialogs()
            ' Restores the seed so that later tests, and this test on a rerun, start from
            ' forwarding off and ports 10001 and 10002.
            Sql("DELETE FROM tbl_SH_LOG WHERE PORT BETWEEN 20000 AND 20099")
            Sql("UPDATE tbl_PCN SET DRAROVEXENA = 0, PORT = 10001, PORT1 = 10002 WHERE ID = 1")
        End Try
    End Sub

    <Fact>
    Public Sub DraroVex_RefusesUncheckedOrUnreachableServersAndWarnsOnceOnBadAddress()
        Try
            Dim f = OpenDraroVex(20011)
            Click(f.CheckBox_EnableDraroVex)
            ' The first click is refused because no server has been checked yet.
            Assert.StartsWith("Перед сохранением параметров нужно проверить", Answer(DialogResult.OK))
            Assert.False(OnUi(Function() f.CheckBox_EnableDraroVex.Checked))
            Post(Sub() f.btnTestIP1.PerformClick())
            ' Nothing listens on the seeded port 10001, so the check fails, and a failed check
            ' still leaves enabling refused.
            Assert.StartsWith("Сервер недоступен", Answer(DialogResult.OK))
            Click(f.CheckBox_EnableDraroVex)
            Assert.StartsWith("Перед сохранением параметров нужно проверить", Answer(DialogResult.OK))
            ' After both refusals the database flag is still 0.
            Assert.Equal(0, Forwarding())
            OnUi(Sub() f.btnClose.PerformClick())

            ' Окно открывается заново тем же экземпляром: проверка адреса срабатывает один раз.
            f = OpenDraroVex(20012)
            OnUi(Sub() f.txb_IP1.Text = "10.0.0.256")
            ' Posted because validation opens a message box, which must be answered before the UI
            ' thread can go on.
            Post(Sub() f.ValidateChildren())
            Assert.Equal("Части IP-адреса должны быть от 0 до 255.", Answer(DialogResult.OK))
            ' This short wait must run out with no further message box, which would appear if the
            ' handler were attached again when the form reopens.
            Assert.False(WaitUntil(Function() ShownMessageBox() IsNot Nothing, 2))
            OnUi(Sub() f.txb_IP1.Text = "127.0.0.1")
            ' Очищенный адрес, прочитанный из базы, больше не считается заполненным.
            OnUi(Sub()
                     ' The field was filled from the database when the form opened. Clearing it
                     ' and validating must count it as empty.
                     f.txb_IP2.Text = ""
                     f.ValidateChildren()
                 End Sub)
            Click(f.CheckBox_EnableDraroVex)
            Assert.StartsWith("Перед включением, нужно заполнить все поля!", Answer(DialogResult.OK))
            OnUi(Sub() f.btnClose.PerformClick())
        Finally
            CloseDialogs()
            Sql("DELETE FROM tbl_SH_LOG WHERE PORT BETWEEN 20000 AND 20099")
        End Try
    End Sub

#End Region

#Region "Настройка мобильного приложения"

    Private Function OpenMobileApp() As frmMobileApp
        Post(Sub() main.MenuItem_MobileAppConfig.PerformClick())
        Dim m = WaitFor(Of frmMobileApp)()
        ' An enabled settings panel is taken as the sign that loading finished. When loading
        ' fails, the form does not stay visible, as the PCNENA test shows.
        Assert.True(WaitUntil(Function() OnUi(Function() m.PanelSettings.Enabled)))
        Return m
    End Function

    <Fact>
    Public Sub MobileApp_LogoFromFileNameAndContactsAreSavedAndShownAgain()
        ' A single colour means the centre pixel stays orange after scaling, whatever filtering
        ' the resize uses.
        Dim png = IO.Path.Combine(IO.Path.GetTempPath(), "zr-admin-logo.png")
        Using bmp As New Bitmap(400, 200), g = Graphics.FromImage(bmp)
            g.Clear(Color.Orange)
            bmp.Save(png, ImageFormat.Png)
        End Using
        ' The organisation's name, phones and image are kept so that Finally can write them back
        ' through sp_EDIT_ORG.
        Dim seed = Sql("SELECT NAME, PHONES, IMG FROM fn_get_org() WHERE ID = 1")
        Try
            Dim m = OpenMobileApp()
            Assert.Equal({"Зенлария Охрана", "Дежурная часть", "+74950000001", "E-mail", "info@zenlaria.local"},
                         OnUi(Function() {m.TextBox_Org_Name.Text, m.TextBox_type_1.Text, m.TextBox_value_1.Text, m.TextBox_type_4.Text, m.TextBox_value_4.Text}))
            ' The seeded logo is 48×32 before any file is loaded.
            Assert.Equal(New Size(48, 32), OnUi(Function() m.PictureBox_logo.Image.Size))

            Post(Sub() m.btnLoadImage.PerformClick())
            ChooseFile(png)
            ' Картинка уменьшается под рамку логотипа с сохранением пропорций.
            Dim box = OnUi(Function() m.PictureBox_logo.Size)
            ' For example, a 100×80 box gives ratio Min(0.25, 0.4) = 0.25, so the expected image
            ' is 100×50. The 2:1 shape is kept and the longer side fits the box.
            Dim ratio = Math.Min(box.Width / 400, box.Height / 200)
            Dim scaled As New Size(CInt(400 * ratio), CInt(200 * ratio))
            ' The image is loaded after the file dialog closes, so the test waits for the size
            ' instead of reading it at once.
            Assert.True(WaitUntil(Function() OnUi(Function() m.PictureBox_logo.Image.Size) = scaled))
            OnUi(Sub()
                     m.TextBox_Org_Name.Text = "Зенлария Плюс"
                     m.TextBox_value_2.Text = "+74951112233"
                 End Sub)
            Post(Sub() m.btnOk.PerformClick())
            Assert.Equal("Данные мобильного приложения успешно обновлены.", Answer(DialogResult.OK))
            ' A successful save closes the form, and the next opening reads everything back from
            ' the database.
            Assert.True(WaitUntil(Function() Not OnUi(Function() m.Visible)))

            m = OpenMobileApp()
            ' The second contact type is not edited, so it must still hold its seeded value next
            ' to the new phone.
            Assert.Equal({"Зенлария Плюс", "Инженер", "+74951112233"},
                         OnUi(Function() {m.TextBox_Org_Name.Text, m.TextBox_type_2.Text, m.TextBox_value_2.Text}))
            Dim logo = OnUi(Function() CType(m.PictureBox_logo.Image, Bitmap).GetPixel(scaled.Width \ 2, scaled.Height \ 2))
            Assert.Equal(scaled, OnUi(Function() m.PictureBox_logo.Image.Size))
            ' ToArgb is compared because Color.Equals also compares the colour's name, and a pixel
            ' read with GetPixel has no name even when its ARGB matches Color.Orange.
            Assert.Equal(Color.Orange.ToArgb(), logo.ToArgb())
            OnUi(Sub() m.btnClose.PerformClick())
        Finally
            CloseDialogs()
            Sql("EXECUTE sp_EDIT_ORG 1, 1, 1, @p0, @p1, @p2, 1, '.png'", seed(0), seed(1), seed(2))
        End Try
    End Sub

    <Fact>
    Public Sub MobileApp_RefusesEmptyFieldAndDisabledOrganisation()
        Try
            Dim m = OpenMobileApp()
            ' A value of only a space counts as empty, and the refused save leaves the form open
            ' and editable.
            OnUi(Sub() m.TextBox_value_3.Text = " ")
            Post(Sub() m.btnOk.PerformClick())
            Assert.Equal("Пожалуйста, заполните все поля.", Answer(DialogResult.OK))
            Assert.True(OnUi(Function() m.Visible AndAlso m.PanelSettings.Enabled))
            OnUi(Sub() m.btnClose.PerformClick())

            ' With the organisation's PCNENA at 0, loading fails. The menu shows an error and no
            ' form stays visible.
            Sql("UPDATE tbl_MOB_ORG SET PCNENA = 0 WHERE ID = 1")
            Post(Sub() main.MenuItem_MobileAppConfig.PerformClick())
            Assert.Equal("Ошибка загрузки данных!", Answer(DialogResult.OK))
            Assert.True(WaitUntil(Function() Not OpenForms().OfType(Of frmMobileApp).Any(Function(x) x.Visible)))
        Finally
            CloseDialogs()
            Sql("UPDATE tbl_MOB_ORG SET PCNENA = 1 WHERE ID = 1")
        End Try
    End Sub

#End Region

#Region "Настройка ротации SIM"

    Private Function OpenRotationConfig() As frmSimRotationConfig
        Post(Sub() main.MenuItem_SimRotationConfig.PerformClick())
        ' Unlike the other openers, this one does not wait for data, because the first assertions
        ' read fields that are set when the form appears.
        Return WaitFor(Of frmSimRotationConfig)()
    End Function

    ''' <summary>
    ''' One batch of two statements puts back the seeded row: enabled, every 7 days, MODE 2 and a
    ''' last change 20 days ago. The seeded MODE 2 is what the reopened form shows as combo index 1.
    ''' </summary>
    Private Const RestoreCfg As String =
        "DELETE FROM tbl_SIM_ROTATE_CFG WHERE PCN = 1;" &
        "INSERT INTO tbl_SIM_ROTATE_CFG (PCN, ENABLED, PERIOD_DAYS, MODE, DT_CHANGE) VALUES (1, 1, 7, 2, DATEADD(day, -20, GETDATE()))"

    <Fact>
    Public Sub RotationConfig_SavedSettingsAreShownOnReopening()
        Try
            Dim c = OpenRotationConfig()
            ' The values are turned into strings so that one array assertion covers the checkbox,
            ' the period and the mode together.
            Assert.Equal({"True", "7", "1"}, OnUi(Function() {c.chkEnabled.Checked.ToString(), c.numPeriod.Value.ToString(), c.cmbMode.SelectedIndex.ToString()}))
            OnUi(Sub()
                     c.numPeriod.Value = 14
                     c.cmbMode.SelectedIndex = 0
                 End Sub)
            Post(Sub() c.btnSave.PerformClick())
            Assert.StartsWith("Настройки сохранены", Answer(DialogResult.OK))
            Assert.True(WaitUntil(Function() Not OnUi(Function() c.Visible)))

            c = OpenRotationConfig()
            Assert.Equal({"True", "14", "0"}, OnUi(Function() {c.chkEnabled.Checked.ToString(), c.numPeriod.Value.ToString(), c.cmbMode.SelectedIndex.ToString()}))
            ' The hint under the mode box follows the selected mode, and index 0 gives the
            ' no-reboot text.
            Assert.StartsWith("Прибор не перезагружается", OnUi(Function() c.lblModeHint.Text))
            OnUi(Sub() c.btnCancel.PerformClick())
        Finally
            CloseDialogs()
            Sql(RestoreCfg)
        End Try
    End Sub

    <Fact>
    Public Sub RotationConfig_FirstEnablingAsksAndCreatesTheRow()
        Try
            ' With no settings row, the form starts unchecked and the period box disabled, and
            ' checking the box enables the period.
            Sql("DELETE FROM tbl_SIM_ROTATE_CFG WHERE PCN = 1")
            Dim c = OpenRotationConfig()
            Assert.False(OnUi(Function() c.chkEnabled.Checked OrElse c.numPeriod.Enabled))
            OnUi(Sub() c.chkEnabled.Checked = True)
            Assert.True(OnUi(Function() c.numPeriod.Enabled))
            Post(Sub() c.btnSave.PerformClick())
            Assert.Contains("Включить ротацию?", Answer(DialogResult.No))
            ' Answering No keeps the form open and must not create the row.
            Assert.True(OnUi(Function() c.Visible))
            Assert.Null(Sql("SELECT ENABLED FROM tbl_SIM_ROTATE_CFG WHERE PCN = 1"))
            Post(Sub() c.btnSave.PerformClick())
            Answer(DialogResult.Yes)
            Assert.StartsWith("Настройки сохранены", Answer(DialogResult.OK))
            ' Only the checkbox was changed, so the new row holds the form's defaults: 30 days and
            ' MODE 1.
            Assert.Equal({1, 30, 1}, Sql("SELECT ENABLED, PERIOD_DAYS, MODE FROM tbl_SIM_ROTATE_CFG WHERE PCN = 1").Cast(Of Integer))

            ' Ротация уже включена: повторное сохранение без вопроса.
            c = OpenRotationConfig()
            Post(Sub() c.btnSave.PerformClick())
            Assert.StartsWith("Настройки сохранены", Answer(DialogResult.OK))
        Finally
            CloseDialogs()
            Sql(RestoreCfg)
        End Try
    End Sub

#End Region

#Region "Журнал ротации SIM"

    Private Function OpenJournal() As frmSimRotation
        Post(Sub() main.MenuItem_SimRotation.PerformClick())
        Dim f = WaitFor(Of frmSimRotation)()
        ' The grid is filled after the form appears, so the journal counts as opened only once
        ' rows exist.
        Assert.True(WaitUntil(Function() OnUi(Function() f.dgv.Rows.Count) > 0))
        Return f
    End Function

    Private Shared Function Shown(f As frmSimRotation, column As String) As String()
        ' FormattedValue is read so the texts match what the grid displays, such as "—" or "нет",
        ' rather than the stored values.
        Return OnUi(Function() f.dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(column).FormattedValue.ToString()).ToArray())
    End Function

    Private Shared Function Counters(f As frmSimRotation) As String()
        ' Each counter is a child panel whose first control holds its number, listed in the
        ' panel's control order.
        Return OnUi(Function() f.pnlCounters.Controls.Cast(Of Control).Select(Function(p) p.Controls(0).Text).ToArray())
    End Function

    Private Shared Sub SelectModule(f As frmSimRotation, num As String)
        OnUi(Sub() f.dgv.CurrentCell = f.dgv.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells("MODULNUM").FormattedValue.ToString() = num).Cells(0))
        ' The timeline label starts with the module number once that module's history has loaded,
        ' so later reads see the new module.
        Assert.True(WaitUntil(Function() OnUi(Function() f.lblTimeline.Text).StartsWith($"№ {num}")))
    End Sub

    Private Shared Function Detail(f As frmSimRotation) As String
        ' The heading and every cell of the detail table are joined with "|", so one string or
        ' regex checks both order and content.
        Return OnUi(Function() f.lblRotHead.Text & "|" & String.Join("|", f.tlpRotDetail.Controls.Cast(Of Control).Select(Function(c) c.Text)))
    End Function

    <Fact>
    Public Sub RotationJournal_CountersFiltersAndModuleHistory()
        Dim f = OpenJournal()
        Try
            ' With 8 seeded modules the first counter is 8. The fifth counter, 3, matches the
            ' three rows left after it is clicked.
            Assert.Equal({"8", "2", "1", "2", "3"}, Counters(f))
            Assert.Equal({"1001", "1002", "1003", "1004", "1005", "1006", "1007", "1008"}, Shown(f, "MODULNUM"))
            Assert.Equal({"работает", "—", "нет", "работает", "работает", "работает", "не работает", "—"}, Shown(f, "SIM1_TEXT"))
            Assert.Equal({"работает", "нет", "—", "работает", "нестабильна", "не работает", "нет", "—"}, Shown(f, "SIM2_TEXT"))
            Assert.Equal({"ETH работает", "—", "нет канала", "ETH работает", "WiFi нестабилен", "нет канала", "нет канала", "нет канала"}, Shown(f, "RES_TEXT"))

            OnUi(Sub() f.cmbState.SelectedIndex = 1)
            ' The state filter at index 1 keeps 1006 and 1007, the only rows with a SIM shown as
            ' "не работает".
            Assert.Equal({"1006", "1007"}, Shown(f, "MODULNUM"))
            ' A counter panel has no PerformClick, so Control's protected OnClick is invoked to
            ' raise its Click.
            OnUi(Sub() GetType(Control).GetMethod("OnClick", Flags).Invoke(f.pnlCounters.Controls(4), {EventArgs.Empty}))
            Assert.Equal({"1002", "1003", "1008"}, Shown(f, "MODULNUM"))
            OnUi(Sub()
                     f.cmbState.SelectedIndex = 0
                     f.cmbPeriod.SelectedIndex = 2
                 End Sub)
            Assert.DoesNotContain("1006", Shown(f, "MODULNUM"))
            ' The period filter also changes the counters: without 1006 the total drops from 8 to
            ' 7 and the second counter from 2 to 1.
            Assert.Equal({"7", "1", "1", "2", "3"}, Counters(f))
            OnUi(Sub() f.cmbPeriod.SelectedIndex = 0)

            ' Модуль 1006: две ротации, SIM2 перестала работать во второй; истории подключений нет.
            SelectModule(f, "1006")
            Assert.Equal("№ 1006 — история подключений пуста", OnUi(Function() f.lblTimeline.Text))
            Assert.True(WaitUntil(Function() OnUi(Function() f.dgvRotations.Rows.Count) = 2))
            Assert.Matches("^SIM2: работал ещё \d\d\.\d\d \d\d:\d\d, перестал к ", OnUi(Function() f.lblVerdict.Text))
            ' "|" is escaped in the pattern because Detail uses it as a separator, and "$" pins
            ' the SIM1 part to the end.
            Assert.Matches("без перезагрузки\|Цель SIM2\|не появился\|Разрывов\|5\|Молчал перед появлением\|5 мин\|Исходная SIM1\|работала 168 ч$", Detail(f))

            ' Модуль 1001: лента за 10 суток с двумя ротациями службы, последняя ротация — с перезагрузкой.
            SelectModule(f, "1001")
            Assert.StartsWith("№ 1001   история за 10 сут", OnUi(Function() f.lblTimeline.Text))
            ' The counts come from the timeline's private lists: 6 sessions and 2 operations for
            ' module 1001 over the 10-day history.
            Assert.Equal(6, Field(Of List(Of SimSession))(f.timeline, "_sessions").Count)
            Assert.Equal(2, Field(Of List(Of SimOperation))(f.timeline, "_ops").Count)
            ' The latest rotation's details fill in after the module is selected, so the test
            ' waits for them instead of reading them at once.
            Assert.True(WaitUntil(Function() Detail(f).Contains("с перезагрузкой|Цель SIM1|перешёл, сессия 15 мин|Разрывов|2|Молчал перед появлением|45 с|Переподключений|1")))
            Assert.Equal("Все проверенные каналы работают.", OnUi(Function() f.lblVerdict.Text))
        Finally
            CloseDialogs()
        End Try
    End Sub

    ' Лента прибора: окно, приближенное колёсиком, остаётся при повторной загрузке истории; глубина -1 после часового окна — вся история.
    <Fact>
    Public Sub RotationJournal_TimelineKeepsZoomedWindowOnReload()
        Dim f = OpenJournal()
        ' Reads the timeline's private _from and _to so the visible window can be compared before
        ' and after a reload.
        Dim window = Function() OnUi(Function() {Field(Of Date)(f.timeline, "_from"), Field(Of Date)(f.timeline, "_to")})
        ' Clicks a range button, found by its caption in the form's private _rangeButtons list.
        Dim range = Sub(text As String) OnUi(Sub() Field(Of List(Of Button))(f, "_rangeButtons").First(Function(b) b.Text = text).PerformClick())
        Try
            SelectModule(f, "1001")
            range("сутки")
            ' Zooms at the horizontal centre of the timeline, so the window narrows around the
            ' middle of the day.
            OnUi(Sub() f.timeline.ZoomAt(f.timeline.Width \ 2, 120))
            Dim zoomed = window()
            SelectModule(f, "1006")
            SelectModule(f, "1001")
            ' Selecting another module and then 1001 again reloads its history, and the zoomed
            ' window must come back unchanged.
            Assert.Equal(zoomed, window())

            range("час")
            OnUi(Sub() f.timeline.Days = -1)
            ' Depth -1 after the hour range must widen the window to the whole history, so its
            ' start equals the first session's start.
            Assert.Equal(Field(Of List(Of SimSession))(f.timeline, "_sessions")(0).Starts, window()(0))
        Finally
            CloseDialogs()
        End Try
    End Sub

    ' Состояние службы ротации по настройке ПЦН и отметке службы в таблице аренды (-1 — настройки нет).
    <Theory>
    <InlineData(-1, 10, "Ротация не настроена")>
    <InlineData(0, 10, "Ротация выключена")>
    <InlineData(1, 10, "Служба работает (zr-rotate@srv-01)")>
    <InlineData(1, 600, "Служба не отвечает")>
    Public Sub RotationJournal_ShowsServiceState(enabled As Integer, beatAgo As Integer, expected As String)
        ' The heartbeat time is saved so that Finally puts it back for the other cases of this
        ' theory and for later tests.
        Dim beat = Sql("SELECT DT_BEAT FROM tbl_SIM_ROTATE_LEASE WHERE PCN = 1")(0)
        Try
            ' The heartbeat is set beatAgo seconds in the past. With rotation enabled, 10 seconds
            ' shows a working service and 600 seconds shows no answer.
            Sql("UPDATE tbl_SIM_ROTATE_LEASE SET DT_BEAT = DATEADD(second, -@p0, GETDATE()) WHERE PCN = 1", beatAgo)
            ' -1 stands for no settings row at all, and 0 or 1 set ENABLED on the seeded row.
            If enabled < 0 Then Sql("DELETE FROM tbl_SIM_ROTATE_CFG WHERE PCN = 1") Else Sql("UPDATE tbl_SIM_ROTATE_CFG SET ENABLED = @p0 WHERE PCN = 1", enabled)
            Dim f = OpenJournal()
            Assert.Equal(expected, OnUi(Function() f.lblService.Text))
        Finally
            CloseDialogs()
            Sql(RestoreCfg)
            Sql("UPDATE tbl_SIM_ROTATE_LEASE SET DT_BEAT = @p0 WHERE PCN = 1", beat)
        End Try
    End Sub

    <Fact>
    Public Sub RotationJournal_ExportOfTheFilteredGrid()
        ' A fresh GUID in the file name keeps the export from colliding with an earlier file.
        Dim xlsx = IO.Path.Combine(IO.Path.GetTempPath(), $"zr-rotation-{Guid.NewGuid():N}.xlsx")
        Dim f = OpenJournal()
        Try
            ' The state filter leaves 1006 and 1007 in the grid, so the export checks that only
            ' the filtered rows are written.
            OnUi(Sub() f.cmbState.SelectedIndex = 1)
            Post(Sub() f.btnExcel.PerformClick())
            ChooseFile(xlsx)
            Assert.Equal("Файл сохранён. Открыть его?", Answer(DialogResult.No))
            Using book As New XLWorkbook(xlsx)
                Dim sheet = book.Worksheet("Ротация SIM")
                Assert.Equal({"№ Модуля", "Тип модуля", "IMEI", "Ротация", "SIM1", "SIM2", "ETH / WiFi"},
                             Enumerable.Range(1, 7).Select(Function(c) sheet.Cell(1, c).GetText()))
                ' One header row plus the two filtered modules gives 3 as the last used row.
                Assert.Equal(3, sheet.LastRowUsed().RowNumber())
                ' The module number is stored as a number, not text, so it is read with GetDouble.
                ' The next row reads it back as "1007" through its formatted string.
                Assert.Equal(1006.0, sheet.Cell(2, 1).GetDouble())
                Assert.Equal({"ZR-P (Paradox)", "356938035643806", "работает", "не работает", "нет канала"},
                             {2, 3, 5, 6, 7}.Select(Function(c) sheet.Cell(2, c).GetText()))
                Assert.Equal({"1007", "не работает", "нет"}, {1, 5, 6}.Select(Function(c) sheet.Cell(3, c).GetFormattedString()))
            End Using
        Finally
            CloseDialogs()
            ' Deleted in Finally so a failed assertion does not leave the temp file behind.
            IO.File.Delete(xlsx)
        End Try
    End Sub

#End Region
End Class
