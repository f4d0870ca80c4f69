Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
        Dim ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.DataGridView_Moduls = New System.Windows.Forms.DataGridView()
        Me.MODULN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MODULNUM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.INTERNET = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ADTNAME = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.STATUS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LTE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.WSIM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SIM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PROVIDER = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SMS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ORG = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MODULID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CON = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IMEI = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Menu_Filter = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Filter_All = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Filter_Online = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Filter_Offline = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_ReadConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_ShowEvents = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_AddModul = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_EditModul = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_DeletModul = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_ResetModul = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_Card = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_RefresModuls = New System.Windows.Forms.ToolStripMenuItem()
        Me.Menu_SearchModul = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.Menu_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainMenuStrip = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem_Directory = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Respon = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_Evants = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Admin = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_DraroVexConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_MobileAppConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_SimRotationConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem_Journals = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuItem_SimRotation = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel_SurgarStatus_lb = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabel_SurgarStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabel_Filter_lb = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusLabel_Filter = New System.Windows.Forms.ToolStripStatusLabel()
        Me.DataGridView_Events = New System.Windows.Forms.DataGridView()
        Me.N = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MODUL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SECTION = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ZONE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.USER = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EVENTCODE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EVENTDEF = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EVENTTYPE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CHANNEL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.EVENTTYPEID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Splitter = New System.Windows.Forms.Splitter()
        Me.Timer_Update_Event = New System.Windows.Forms.Timer(Me.components)
        Me.Panel_Evants = New System.Windows.Forms.Panel()
        Me.ProgressBar_Load_Event = New MaterialSkin.Controls.MaterialProgressBar()
        Me.Panel_Moduls = New System.Windows.Forms.Panel()
        Me.ProgressBar_load_moduls = New MaterialSkin.Controls.MaterialProgressBar()
        Me.Timer_Update_SH_Status = New System.Windows.Forms.Timer(Me.components)
        ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        CType(Me.DataGridView_Moduls, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip.SuspendLayout()
        Me.MainMenuStrip.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.DataGridView_Events, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_Evants.SuspendLayout()
        Me.Panel_Moduls.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripSeparator4
        '
        ToolStripSeparator4.Name = "ToolStripSeparator4"
        ToolStripSeparator4.Size = New System.Drawing.Size(242, 6)
        '
        'ToolStripSeparator1
        '
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New System.Drawing.Size(242, 6)
        '
        'ToolStripSeparator3
        '
        ToolStripSeparator3.Name = "ToolStripSeparator3"
        ToolStripSeparator3.Size = New System.Drawing.Size(242, 6)
        '
        'ToolStripSeparator2
        '
        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New System.Drawing.Size(242, 6)
        '
        'ToolStripSeparator5
        '
        ToolStripSeparator5.Name = "ToolStripSeparator5"
        ToolStripSeparator5.Size = New System.Drawing.Size(242, 6)
        '
        'DataGridView_Moduls
        '
        Me.DataGridView_Moduls.AllowUserToAddRows = False
        Me.DataGridView_Moduls.AllowUserToDeleteRows = False
        Me.DataGridView_Moduls.AllowUserToOrderColumns = True
        Me.DataGridView_Moduls.AllowUserToResizeColumns = False
        Me.DataGridView_Moduls.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.DataGridView_Moduls.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView_Moduls.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView_Moduls.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_Moduls.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.MODULN, Me.MODULNUM, Me.INTERNET, Me.ADTNAME, Me.STATUS, Me.LTE, Me.WSIM, Me.SIM, Me.DT, Me.PROVIDER, Me.SMS, Me.ORG, Me.MODULID, Me.CON, Me.IMEI})
        Me.DataGridView_Moduls.ContextMenuStrip = Me.ContextMenuStrip
        Me.DataGridView_Moduls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_Moduls.Location = New System.Drawing.Point(5, 5)
        Me.DataGridView_Moduls.MultiSelect = False
        Me.DataGridView_Moduls.Name = "DataGridView_Moduls"
        Me.DataGridView_Moduls.ReadOnly = True
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.Padding = New System.Windows.Forms.Padding(3)
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(188, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(244, Byte), Integer))
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.WindowText
        Me.DataGridView_Moduls.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView_Moduls.RowTemplate.Height = 25
        Me.DataGridView_Moduls.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_Moduls.ShowCellToolTips = False
        Me.DataGridView_Moduls.ShowEditingIcon = False
        Me.DataGridView_Moduls.Size = New System.Drawing.Size(1589, 317)
        Me.DataGridView_Moduls.TabIndex = 4
        '
        'MODULN
        '
        Me.MODULN.HeaderText = "№ ПП"
        Me.MODULN.Name = "MODULN"
        Me.MODULN.ReadOnly = True
        Me.MODULN.Width = 70
        '
        'MODULNUM
        '
        Me.MODULNUM.DataPropertyName = "MODULNUM"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopCenter
        Me.MODULNUM.DefaultCellStyle = DataGridViewCellStyle3
        Me.MODULNUM.HeaderText = "№ Модуля"
        Me.MODULNUM.Name = "MODULNUM"
        Me.MODULNUM.ReadOnly = True
        '
        'INTERNET
        '
        Me.INTERNET.DataPropertyName = "INTERNET"
        Me.INTERNET.HeaderText = "INTERNET"
        Me.INTERNET.Name = "INTERNET"
        Me.INTERNET.ReadOnly = True
        Me.INTERNET.Visible = False
        '
        'ADTNAME
        '
        Me.ADTNAME.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.ADTNAME.DataPropertyName = "ADTNAME"
        Me.ADTNAME.HeaderText = "Тип модуля"
        Me.ADTNAME.Name = "ADTNAME"
        Me.ADTNAME.ReadOnly = True
        Me.ADTNAME.Width = 250
        '
        'STATUS
        '
        Me.STATUS.DataPropertyName = "STATUS"
        Me.STATUS.HeaderText = "Статус"
        Me.STATUS.Name = "STATUS"
        Me.STATUS.ReadOnly = True
        Me.STATUS.Width = 80
        '
        'LTE
        '
        Me.LTE.DataPropertyName = "LTE"
        Me.LTE.HeaderText = "Канал"
        Me.LTE.Name = "LTE"
        Me.LTE.ReadOnly = True
        '
        'WSIM
        '
        Me.WSIM.DataPropertyName = "WSIM"
        Me.WSIM.HeaderText = "Установ. SIM"
        Me.WSIM.Name = "WSIM"
        Me.WSIM.ReadOnly = True
        Me.WSIM.Width = 120
        '
        'SIM
        '
        Me.SIM.DataPropertyName = "SIM"
        Me.SIM.HeaderText = "Активная SIM"
        Me.SIM.Name = "SIM"
        Me.SIM.ReadOnly = True
        Me.SIM.Width = 120
        '
        'DT
        '
        Me.DT.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DT.DataPropertyName = "DT"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.Format = "G"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.DT.DefaultCellStyle = DataGridViewCellStyle4
        Me.DT.HeaderText = "Дата/Время"
        Me.DT.Name = "DT"
        Me.DT.ReadOnly = True
        Me.DT.Width = 160
        '
        'PROVIDER
        '
        Me.PROVIDER.DataPropertyName = "PROVIDER"
        Me.PROVIDER.HeaderText = "Сот. Оператор"
        Me.PROVIDER.Name = "PROVIDER"
        Me.PROVIDER.ReadOnly = True
        Me.PROVIDER.Width = 120
        '
        'SMS
        '
        Me.SMS.DataPropertyName = "SMS"
        Me.SMS.HeaderText = "Переданных SMS"
        Me.SMS.Name = "SMS"
        Me.SMS.ReadOnly = True
        Me.SMS.Width = 140
        '
        'ORG
        '
        Me.ORG.DataPropertyName = "ORG"
        Me.ORG.HeaderText = "ORG"
        Me.ORG.Name = "ORG"
        Me.ORG.ReadOnly = True
        Me.ORG.Visible = False
        '
        'MODULID
        '
        Me.MODULID.DataPropertyName = "MODULID"
        Me.MODULID.HeaderText = "MODULID"
        Me.MODULID.Name = "MODULID"
        Me.MODULID.ReadOnly = True
        Me.MODULID.Visible = False
        '
        'CON
        '
        Me.CON.DataPropertyName = "CON"
        Me.CON.HeaderText = "CON"
        Me.CON.Name = "CON"
        Me.CON.ReadOnly = True
        Me.CON.Visible = False
        '
        'IMEI
        '
        Me.IMEI.DataPropertyName = "IMEI"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point)
        Me.IMEI.DefaultCellStyle = DataGridViewCellStyle5
        Me.IMEI.HeaderText = "IMEI"
        Me.IMEI.Name = "IMEI"
        Me.IMEI.ReadOnly = True
        Me.IMEI.Width = 150
        '
        'ContextMenuStrip
        '
        Me.ContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Filter, Me.ToolStripSeparator6, Me.Menu_ReadConfig, ToolStripSeparator4, Me.Menu_ShowEvents, ToolStripSeparator1, Me.Menu_AddModul, Me.Menu_EditModul, Me.Menu_DeletModul, ToolStripSeparator3, Me.Menu_ResetModul, ToolStripSeparator2, Me.Menu_Card, Me.ToolStripSeparator7, Me.Menu_RefresModuls, ToolStripSeparator5, Me.Menu_SearchModul, Me.ToolStripSeparator8, Me.Menu_Copy})
        Me.ContextMenuStrip.Name = "ContextMenuStrip"
        Me.ContextMenuStrip.Size = New System.Drawing.Size(246, 294)
        '
        'Menu_Filter
        '
        Me.Menu_Filter.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Menu_Filter_All, Me.Menu_Filter_Online, Me.Menu_Filter_Offline})
        Me.Menu_Filter.Name = "Menu_Filter"
        Me.Menu_Filter.Size = New System.Drawing.Size(245, 22)
        Me.Menu_Filter.Text = "Фильтр"
        '
        'Menu_Filter_All
        '
        Me.Menu_Filter_All.ForeColor = System.Drawing.Color.RoyalBlue
        Me.Menu_Filter_All.Name = "Menu_Filter_All"
        Me.Menu_Filter_All.Size = New System.Drawing.Size(146, 22)
        Me.Menu_Filter_All.Tag = "4"
        Me.Menu_Filter_All.Text = "Показать Все"
        '
        'Menu_Filter_Online
        '
        Me.Menu_Filter_Online.ForeColor = System.Drawing.Color.Green
        Me.Menu_Filter_Online.Name = "Menu_Filter_Online"
        Me.Menu_Filter_Online.Size = New System.Drawing.Size(146, 22)
        Me.Menu_Filter_Online.Tag = "2"
        Me.Menu_Filter_Online.Text = "Online"
        '
        'Menu_Filter_Offline
        '
        Me.Menu_Filter_Offline.ForeColor = System.Drawing.Color.Red
        Me.Menu_Filter_Offline.Name = "Menu_Filter_Offline"
        Me.Menu_Filter_Offline.Size = New System.Drawing.Size(146, 22)
        Me.Menu_Filter_Offline.Tag = "3"
        Me.Menu_Filter_Offline.Text = "Offline"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(242, 6)
        '
        'Menu_ReadConfig
        '
        Me.Menu_ReadConfig.Name = "Menu_ReadConfig"
        Me.Menu_ReadConfig.ShortcutKeys = System.Windows.Forms.Keys.F10
        Me.Menu_ReadConfig.Size = New System.Drawing.Size(245, 22)
        Me.Menu_ReadConfig.Text = "Прочитать конфигурацию"
        '
        'Menu_ShowEvents
        '
        Me.Menu_ShowEvents.Name = "Menu_ShowEvents"
        Me.Menu_ShowEvents.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.Menu_ShowEvents.Size = New System.Drawing.Size(245, 22)
        Me.Menu_ShowEvents.Text = "Показать события"
        '
        'Menu_AddModul
        '
        Me.Menu_AddModul.Name = "Menu_AddModul"
        Me.Menu_AddModul.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.Menu_AddModul.Size = New System.Drawing.Size(245, 22)
        Me.Menu_AddModul.Text = "Добавить модуль"
        '
        'Menu_EditModul
        '
        Me.Menu_EditModul.Name = "Menu_EditModul"
        Me.Menu_EditModul.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.Menu_EditModul.Size = New System.Drawing.Size(245, 22)
        Me.Menu_EditModul.Text = "Редактировать модуль"
        '
        'Menu_DeletModul
        '
        Me.Menu_DeletModul.Name = "Menu_DeletModul"
        Me.Menu_DeletModul.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.Menu_DeletModul.Size = New System.Drawing.Size(245, 22)
        Me.Menu_DeletModul.Text = "Удалить модуль"
        '
        'Menu_ResetModul
        '
        Me.Menu_ResetModul.Name = "Menu_ResetModul"
        Me.Menu_ResetModul.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.Menu_ResetModul.Size = New System.Drawing.Size(245, 22)
        Me.Menu_ResetModul.Text = "Сбросить модуль"
        '
        'Menu_Card
        '
        Me.Menu_Card.Name = "Menu_Card"
        Me.Menu_Card.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.K), System.Windows.Forms.Keys)
        Me.Menu_Card.Size = New System.Drawing.Size(245, 22)
        Me.Menu_Card.Text = "Карточка объекта"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(242, 6)
        '
        'Menu_RefresModuls
        '
        Me.Menu_RefresModuls.Name = "Menu_RefresModuls"
        Me.Menu_RefresModuls.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.Menu_RefresModuls.Size = New System.Drawing.Size(245, 22)
        Me.Menu_RefresModuls.Text = "Обновить"
        '
        'Menu_SearchModul
        '
        Me.Menu_SearchModul.Name = "Menu_SearchModul"
        Me.Menu_SearchModul.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.Menu_SearchModul.Size = New System.Drawing.Size(245, 22)
        Me.Menu_SearchModul.Text = "Поиск"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(242, 6)
        '
        'Menu_Copy
        '
        Me.Menu_Copy.Name = "Menu_Copy"
        Me.Menu_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.Menu_Copy.Size = New System.Drawing.Size(245, 22)
        Me.Menu_Copy.Text = "Скопировать в буфер"
        '
        'MainMenuStrip
        '
        Me.MainMenuStrip.BackColor = System.Drawing.SystemColors.ControlLight
        Me.MainMenuStrip.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Me.MainMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem_Directory, Me.ToolStripMenuItem_Admin, Me.ToolStripMenuItem_Journals, Me.ToolStripMenuItem1})
        Me.MainMenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainMenuStrip.Name = "MainMenuStrip"
        Me.MainMenuStrip.Size = New System.Drawing.Size(1599, 24)
        Me.MainMenuStrip.TabIndex = 1
        Me.MainMenuStrip.Text = "MenuStrip1"
        '
        'ToolStripMenuItem_Directory
        '
        Me.ToolStripMenuItem_Directory.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_Respon, Me.MenuItem_Evants})
        Me.ToolStripMenuItem_Directory.Name = "ToolStripMenuItem_Directory"
        Me.ToolStripMenuItem_Directory.Size = New System.Drawing.Size(87, 20)
        Me.ToolStripMenuItem_Directory.Text = "Справочник"
        '
        'MenuItem_Respon
        '
        Me.MenuItem_Respon.Name = "MenuItem_Respon"
        Me.MenuItem_Respon.Size = New System.Drawing.Size(166, 22)
        Me.MenuItem_Respon.Text = "Абоненты"
        '
        'MenuItem_Evants
        '
        Me.MenuItem_Evants.Name = "MenuItem_Evants"
        Me.MenuItem_Evants.Size = New System.Drawing.Size(166, 22)
        Me.MenuItem_Evants.Text = "Список событий"
        '
        'ToolStripMenuItem_Admin
        '
        Me.ToolStripMenuItem_Admin.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_DraroVexConfig, Me.MenuItem_MobileAppConfig, Me.MenuItem_SimRotationConfig})
        Me.ToolStripMenuItem_Admin.Name = "ToolStripMenuItem_Admin"
        Me.ToolStripMenuItem_Admin.Size = New System.Drawing.Size(134, 20)
        Me.ToolStripMenuItem_Admin.Text = "Администрирование"
        '
        'MenuItem_DraroVexConfig
        '
        Me.MenuItem_DraroVexConfig.Name = "MenuItem_DraroVexConfig"
        Me.MenuItem_DraroVexConfig.Size = New System.Drawing.Size(278, 22)
        Me.MenuItem_DraroVexConfig.Text = "Настройка клиента DraroVex "
        '
        'MenuItem_MobileAppConfig
        '
        Me.MenuItem_MobileAppConfig.Name = "MenuItem_MobileAppConfig"
        Me.MenuItem_MobileAppConfig.Size = New System.Drawing.Size(278, 22)
        Me.MenuItem_MobileAppConfig.Text = "Настройка мобильного приложения"
        '
        'MenuItem_SimRotationConfig
        '
        Me.MenuItem_SimRotationConfig.Name = "MenuItem_SimRotationConfig"
        Me.MenuItem_SimRotationConfig.Size = New System.Drawing.Size(278, 22)
        Me.MenuItem_SimRotationConfig.Text = "Настройка ротации SIM"
        '
        'ToolStripMenuItem_Journals
        '
        Me.ToolStripMenuItem_Journals.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_SimRotation})
        Me.ToolStripMenuItem_Journals.Name = "ToolStripMenuItem_Journals"
        Me.ToolStripMenuItem_Journals.Size = New System.Drawing.Size(66, 20)
        Me.ToolStripMenuItem_Journals.Text = "Журналы"
        '
        'MenuItem_SimRotation
        '
        Me.MenuItem_SimRotation.Name = "MenuItem_SimRotation"
        Me.MenuItem_SimRotation.Size = New System.Drawing.Size(180, 22)
        Me.MenuItem_SimRotation.Text = "Ротация SIM"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(24, 20)
        Me.ToolStripMenuItem1.Text = "?"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel_SurgarStatus_lb, Me.StatusLabel_SurgarStatus, Me.StatusLabel_Filter_lb, Me.StatusLabel_Filter})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 716)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1599, 22)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'StatusLabel_SurgarStatus_lb
        '
        Me.StatusLabel_SurgarStatus_lb.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.StatusLabel_SurgarStatus_lb.Name = "StatusLabel_SurgarStatus_lb"
        Me.StatusLabel_SurgarStatus_lb.Size = New System.Drawing.Size(170, 17)
        Me.StatusLabel_SurgarStatus_lb.Text = "Обмен данными с сервером:"
        '
        'StatusLabel_SurgarStatus
        '
        Me.StatusLabel_SurgarStatus.Name = "StatusLabel_SurgarStatus"
        Me.StatusLabel_SurgarStatus.Size = New System.Drawing.Size(122, 17)
        Me.StatusLabel_SurgarStatus.Text = "-----------------------"
        '
        'StatusLabel_Filter_lb
        '
        Me.StatusLabel_Filter_lb.Font = New System.Drawing.Font("Segoe UI Semibold", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)
        Me.StatusLabel_Filter_lb.Name = "StatusLabel_Filter_lb"
        Me.StatusLabel_Filter_lb.Size = New System.Drawing.Size(51, 17)
        Me.StatusLabel_Filter_lb.Text = "Фильтр:"
        '
        'StatusLabel_Filter
        '
        Me.StatusLabel_Filter.Name = "StatusLabel_Filter"
        Me.StatusLabel_Filter.Size = New System.Drawing.Size(22, 17)
        Me.StatusLabel_Filter.Text = "---"
        '
        'DataGridView_Events
        '
        Me.DataGridView_Events.AllowUserToAddRows = False
        Me.DataGridView_Events.AllowUserToDeleteRows = False
        Me.DataGridView_Events.AllowUserToOrderColumns = True
        Me.DataGridView_Events.AllowUserToResizeColumns = False
        Me.DataGridView_Events.AllowUserToResizeRows = False
        Me.DataGridView_Events.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView_Events.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.ControlDark
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.Color.SpringGreen
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView_Events.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.DataGridView_Events.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView_Events.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.N, Me.ID, Me.MODUL, Me.SECTION, Me.ZONE, Me.USER, Me.DataGridViewTextBoxColumn1, Me.EVENTCODE, Me.EVENTDEF, Me.EVENTTYPE, Me.CHANNEL, Me.EVENTTYPEID})
        Me.DataGridView_Events.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_Events.Location = New System.Drawing.Point(5, 5)
        Me.DataGridView_Events.MultiSelect = False
        Me.DataGridView_Events.Name = "DataGridView_Events"
        Me.DataGridView_Events.ReadOnly = True
        Me.DataGridView_Events.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView_Events.RowHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridView_Events.RowHeadersVisible = False
        Me.DataGridView_Events.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.ControlDark
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.ControlDark
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        Me.DataGridView_Events.RowsDefaultCellStyle = DataGridViewCellStyle8
        Me.DataGridView_Events.RowTemplate.Height = 25
        Me.DataGridView_Events.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_Events.ShowCellErrors = False
        Me.DataGridView_Events.ShowCellToolTips = False
        Me.DataGridView_Events.ShowEditingIcon = False
        Me.DataGridView_Events.ShowRowErrors = False
        Me.DataGridView_Events.Size = New System.Drawing.Size(1589, 345)
        Me.DataGridView_Events.TabIndex = 5
        '
        'N
        '
        Me.N.DataPropertyName = "N"
        Me.N.HeaderText = "№ ПП"
        Me.N.Name = "N"
        Me.N.ReadOnly = True
        Me.N.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.N.Width = 60
        '
        'ID
        '
        Me.ID.DataPropertyName = "ID"
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.ReadOnly = True
        Me.ID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ID.Visible = False
        '
        'MODUL
        '
        Me.MODUL.DataPropertyName = "MODUL"
        Me.MODUL.HeaderText = "MODUL"
        Me.MODUL.Name = "MODUL"
        Me.MODUL.ReadOnly = True
        Me.MODUL.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.MODUL.Visible = False
        '
        'SECTION
        '
        Me.SECTION.DataPropertyName = "SECTION"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.SECTION.DefaultCellStyle = DataGridViewCellStyle9
        Me.SECTION.HeaderText = "Раздел"
        Me.SECTION.Name = "SECTION"
        Me.SECTION.ReadOnly = True
        Me.SECTION.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.SECTION.Width = 60
        '
        'ZONE
        '
        Me.ZONE.DataPropertyName = "ZONE"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.ZONE.DefaultCellStyle = DataGridViewCellStyle10
        Me.ZONE.HeaderText = "Зона"
        Me.ZONE.Name = "ZONE"
        Me.ZONE.ReadOnly = True
        Me.ZONE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ZONE.Width = 60
        '
        'USER
        '
        Me.USER.DataPropertyName = "USER"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.USER.DefaultCellStyle = DataGridViewCellStyle11
        Me.USER.HeaderText = "Пользователь"
        Me.USER.Name = "USER"
        Me.USER.ReadOnly = True
        Me.USER.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "DT"
        Me.DataGridViewTextBoxColumn1.HeaderText = "Дата / Время "
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn1.Width = 140
        '
        'EVENTCODE
        '
        Me.EVENTCODE.DataPropertyName = "EVENTCOD"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.EVENTCODE.DefaultCellStyle = DataGridViewCellStyle12
        Me.EVENTCODE.HeaderText = "Код события"
        Me.EVENTCODE.Name = "EVENTCODE"
        Me.EVENTCODE.ReadOnly = True
        Me.EVENTCODE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'EVENTDEF
        '
        Me.EVENTDEF.DataPropertyName = "EVENTDEF"
        Me.EVENTDEF.HeaderText = "Событие"
        Me.EVENTDEF.Name = "EVENTDEF"
        Me.EVENTDEF.ReadOnly = True
        Me.EVENTDEF.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.EVENTDEF.Width = 350
        '
        'EVENTTYPE
        '
        Me.EVENTTYPE.DataPropertyName = "EVENTTYPE"
        Me.EVENTTYPE.HeaderText = "Тип события"
        Me.EVENTTYPE.Name = "EVENTTYPE"
        Me.EVENTTYPE.ReadOnly = True
        Me.EVENTTYPE.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.EVENTTYPE.Width = 200
        '
        'CHANNEL
        '
        Me.CHANNEL.DataPropertyName = "CHANNEL"
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.CHANNEL.DefaultCellStyle = DataGridViewCellStyle13
        Me.CHANNEL.HeaderText = "Канал"
        Me.CHANNEL.Name = "CHANNEL"
        Me.CHANNEL.ReadOnly = True
        Me.CHANNEL.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'EVENTTYPEID
        '
        Me.EVENTTYPEID.DataPropertyName = "EVENTTYPEID"
        Me.EVENTTYPEID.HeaderText = "EVENTTYPEID"
        Me.EVENTTYPEID.Name = "EVENTTYPEID"
        Me.EVENTTYPEID.ReadOnly = True
        Me.EVENTTYPEID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.EVENTTYPEID.Visible = False
        '
        'Splitter
        '
        Me.Splitter.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.Splitter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter.Location = New System.Drawing.Point(0, 351)
        Me.Splitter.MinSize = 10
        Me.Splitter.Name = "Splitter"
        Me.Splitter.Size = New System.Drawing.Size(1599, 5)
        Me.Splitter.TabIndex = 1
        Me.Splitter.TabStop = False
        Me.Splitter.Visible = False
        '
        'Timer_Update_Event
        '
        Me.Timer_Update_Event.Enabled = True
        Me.Timer_Update_Event.Interval = 1000
        '
        'Panel_Evants
        '
        Me.Panel_Evants.Controls.Add(Me.DataGridView_Events)
        Me.Panel_Evants.Controls.Add(Me.ProgressBar_Load_Event)
        Me.Panel_Evants.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel_Evants.Location = New System.Drawing.Point(0, 356)
        Me.Panel_Evants.Name = "Panel_Evants"
        Me.Panel_Evants.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel_Evants.Size = New System.Drawing.Size(1599, 360)
        Me.Panel_Evants.TabIndex = 7
        Me.Panel_Evants.Visible = False
        '
        'ProgressBar_Load_Event
        '
        Me.ProgressBar_Load_Event.Depth = 0
        Me.ProgressBar_Load_Event.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar_Load_Event.Location = New System.Drawing.Point(5, 350)
        Me.ProgressBar_Load_Event.MouseState = MaterialSkin.MouseState.HOVER
        Me.ProgressBar_Load_Event.Name = "ProgressBar_Load_Event"
        Me.ProgressBar_Load_Event.Size = New System.Drawing.Size(1589, 5)
        Me.ProgressBar_Load_Event.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar_Load_Event.TabIndex = 6
        '
        'Panel_Moduls
        '
        Me.Panel_Moduls.Controls.Add(Me.ProgressBar_load_moduls)
        Me.Panel_Moduls.Controls.Add(Me.DataGridView_Moduls)
        Me.Panel_Moduls.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Moduls.Location = New System.Drawing.Point(0, 24)
        Me.Panel_Moduls.Name = "Panel_Moduls"
        Me.Panel_Moduls.Padding = New System.Windows.Forms.Padding(5)
        Me.Panel_Moduls.Size = New System.Drawing.Size(1599, 327)
        Me.Panel_Moduls.TabIndex = 8
        '
        'ProgressBar_load_moduls
        '
        Me.ProgressBar_load_moduls.Depth = 0
        Me.ProgressBar_load_moduls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar_load_moduls.Location = New System.Drawing.Point(5, 317)
        Me.ProgressBar_load_moduls.MouseState = MaterialSkin.MouseState.HOVER
        Me.ProgressBar_load_moduls.Name = "ProgressBar_load_moduls"
        Me.ProgressBar_load_moduls.Size = New System.Drawing.Size(1589, 5)
        Me.ProgressBar_load_moduls.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar_load_moduls.TabIndex = 5
        '
        'Timer_Update_SH_Status
        '
        Me.Timer_Update_SH_Status.Enabled = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1599, 738)
        Me.Controls.Add(Me.Panel_Moduls)
        Me.Controls.Add(Me.Splitter)
        Me.Controls.Add(Me.Panel_Evants)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MainMenuStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(1615, 777)
        Me.Name = "frmMain"
        Me.Opacity = 0.1R
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ZenlaRia"
        CType(Me.DataGridView_Moduls, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip.ResumeLayout(False)
        Me.MainMenuStrip.ResumeLayout(False)
        Me.MainMenuStrip.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.DataGridView_Events, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_Evants.ResumeLayout(False)
        Me.Panel_Moduls.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
