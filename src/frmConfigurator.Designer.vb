Partial Class frmConfigurator
    Inherits System.Windows.Forms.Form


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim DataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmConfigurator))
        Me.DataGridView_Zone = New DataGridView()
        Me.ZONENUM = New DataGridViewTextBoxColumn()
        Me.ZONETYPEVIEW = New DataGridViewComboBoxColumn()
        Me.ZONETYPE = New DataGridViewTextBoxColumn()
        Me.RESTORETIMEOUT = New DataGridViewTextBoxColumn()
        Me.ENTRYTIMEOUT = New DataGridViewTextBoxColumn()
        Me.EXITTIMEOUT = New DataGridViewTextBoxColumn()
        Me.BYPASS = New DataGridViewCheckBoxColumn()
        Me.ENTRANCE = New DataGridViewCheckBoxColumn()
        Me.MON = New DataGridViewTextBoxColumn()
        Me.SECTION_1 = New DataGridViewCheckBoxColumn()
        Me.SECTION_2 = New DataGridViewCheckBoxColumn()
        Me.SECTION_3 = New DataGridViewCheckBoxColumn()
        Me.SECTION_4 = New DataGridViewCheckBoxColumn()
        Me.SECTION_5 = New DataGridViewCheckBoxColumn()
        Me.SECTION_6 = New DataGridViewCheckBoxColumn()
        Me.SECTION_7 = New DataGridViewCheckBoxColumn()
        Me.SECTION_8 = New DataGridViewCheckBoxColumn()
        Me.CONPARAMS = New DataGridViewComboBoxColumn()
        Me.ZONESTATUS = New DataGridViewTextBoxColumn()
        Me.SENSOR_STATUS = New DataGridViewTextBoxColumn()
        Me.SENSORTYPE = New DataGridViewTextBoxColumn()
        Me.RTR = New DataGridViewTextBoxColumn()
        Me.SENSORID = New DataGridViewTextBoxColumn()
        Me.ATZ = New DataGridViewTextBoxColumn()
        Me.CONPARAM = New DataGridViewTextBoxColumn()
        Me.Panel4 = New Panel()
        Me.lb_brsh_inf = New Label()
        Me.lb_brsh = New Label()
        Me.lb_Imei_Inf = New Label()
        Me.lb_IMEI = New Label()
        Me.lb_ModulVer_inf = New Label()
        Me.lb_ModulVers = New Label()
        Me.lb_Modul_Inf = New Label()
        Me.lb_Modul = New Label()
        Me.Panel2 = New Panel()
        Me.Button1 = New Button()
        Me.btn_ReadConfig = New Button()
        Me.btn_save_config = New Button()
        Me.Panel_Signal_Livel = New Panel()
        Me.Panel3 = New Panel()
        Me.Panel5 = New Panel()
        Me.TabControl = New TabControl()
        Me.TabPageZones = New TabPage()
        Me.TabPageUsers = New TabPage()
        Me.DataGridView_Users = New DataGridView()
        Me.ContextMenuStripForKey = New ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem_KeyAdd = New ToolStripMenuItem()
        Me.ToolStripMenuItem_KeyEdit = New ToolStripMenuItem()
        Me.ToolStripSeparator1 = New ToolStripSeparator()
        Me.ToolStripMenuItem_KeyDelet = New ToolStripMenuItem()
        Me.Panel1 = New Panel()
        Me.GroupBox_SIM = New GroupBox()
        Me.RadioButton_Activ_SIM2 = New RadioButton()
        Me.RadioButton_Activ_SIM1 = New RadioButton()
        Me.Label7 = New Label()
        Me.CheckBox_ETH_WIFI = New CheckBox()
        Me.Label6 = New Label()
        Me.Label5 = New Label()
        Me.CheckBo_SMS_SIM2 = New CheckBox()
        Me.CheckBo_SMS_SIM1 = New CheckBox()
        Me.lb_Active_SIM = New Label()
        Me.bt_save_sim = New Button()
        Me.GroupBox3 = New GroupBox()
        Me.lb_section_state_8 = New Label()
        Me.lb_section_state_7 = New Label()
        Me.lb_section_state_6 = New Label()
        Me.lb_section_state_5 = New Label()
        Me.lb_section_state_4 = New Label()
        Me.lb_section_state_3 = New Label()
        Me.lb_section_state_2 = New Label()
        Me.lb_section_state_1 = New Label()
        Me.GroupBox4 = New GroupBox()
        Me.bt_save_ui = New Button()
        Me.Ch_USER_INTERFACE_ENABLE = New CheckBox()
        Me.GroupBox2 = New GroupBox()
        Me.Ch_INDELAY = New CheckBox()
        Me.Ch_ATZ = New CheckBox()
        Me.Ch_SIREN_ON_ENTRY = New CheckBox()
        Me.Ch_PARALLEL = New CheckBox()
        Me.Ch_DISABLE_LOST_STAY = New CheckBox()
        Me.Ch_ENABLE_SIREN_ALARM_BUTTON = New CheckBox()
        Me.GroupBox1 = New GroupBox()
        Me.txb_SIREN_ALARM_TIME_ON = New TextBox()
        Me.Label3 = New Label()
        Me.txb_SIREN_ALARM_TIME_OFF = New TextBox()
        Me.Label2 = New Label()
        Me.txb_SIREN_ALARM_TIME = New TextBox()
        Me.Label1 = New Label()
        Me.ContextMenuStripArm = New ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem_Arm = New ToolStripMenuItem()
        Me.ToolStripMenuItem_Disarm = New ToolStripMenuItem()
        Me.USERNUM = New DataGridViewTextBoxColumn()
        Me.PWD = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New DataGridViewTextBoxColumn()
        CType(Me.DataGridView_Zone, ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPageZones.SuspendLayout()
        Me.TabPageUsers.SuspendLayout()
        CType(Me.DataGridView_Users, ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStripForKey.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox_SIM.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenuStripArm.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView_Zone
        '
        Me.DataGridView_Zone.AllowUserToAddRows = False
        Me.DataGridView_Zone.AllowUserToDeleteRows = False
        Me.DataGridView_Zone.AllowUserToResizeColumns = False
        Me.DataGridView_Zone.AllowUserToResizeRows = False
        Me.DataGridView_Zone.BorderStyle = BorderStyle.None
        Me.DataGridView_Zone.CausesValidation = False
        DataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.TopCenter
        DataGridViewCellStyle1.BackColor = SystemColors.Control
        DataGridViewCellStyle1.Font = New Font("Segoe UI", 9.75F, FontStyle.Regular, GraphicsUnit.Point)
        DataGridViewCellStyle1.ForeColor = SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = SystemColors.Window
        DataGridViewCellStyle1.WrapMode = DataGridViewTriState.True
        Me.DataGridView_Zone.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView_Zone.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_Zone.Columns.AddRange(New DataGridViewColumn() {Me.ZONENUM, Me.ZONETYPEVIEW, Me.ZONETYPE, Me.RESTORETIMEOUT, Me.ENTRYTIMEOUT, Me.EXITTIMEOUT, Me.BYPASS, Me.ENTRANCE, Me.MON, Me.SECTION_1, Me.SECTION_2, Me.SECTION_3, Me.SECTION_4, Me.SECTION_5, Me.SECTION_6, Me.SECTION_7, Me.SECTION_8, Me.CONPARAMS, Me.ZONESTATUS, Me.SENSOR_STATUS, Me.SENSORTYPE, Me.RTR, Me.SENSORID, Me.ATZ, Me.CONPARAM})
        DataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = SystemColors.Window
        DataGridViewCellStyle2.Font = New Font("Segoe UI", 9.0!, FontStyle.Regular, GraphicsUnit.Point)
        DataGridViewCellStyle2.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = Color.FromArgb(CByte(188), CByte(220), CByte(244))
        DataGridViewCellStyle2.SelectionForeColor = SystemColors.ControlText
        DataGridViewCellStyle2.WrapMode = DataGridViewTriState.False
        Me.DataGridView_Zone.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView_Zone.Dock = DockStyle.Fill
        Me.DataGridView_Zone.EditMode = DataGridViewEditMode.EditOnKeystroke
        Me.DataGridView_Zone.Location = New Point(0, 0)
        Me.DataGridView_Zone.MultiSelect = False
        Me.DataGridView_Zone.Name = "DataGridView_Zone"
        Me.DataGridView_Zone.RowHeadersVisible = False
        Me.DataGridView_Zone.RowHeadersWidth = 50
        Me.DataGridView_Zone.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        DataGridViewCellStyle3.Font = New Font("Segoe UI", 9.75F, FontStyle.Regular, GraphicsUnit.Point)
        DataGridViewCellStyle3.Padding = New Padding(2)
        Me.DataGridView_Zone.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView_Zone.RowTemplate.Height = 29
        Me.DataGridView_Zone.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_Zone.ShowCellErrors = False
        Me.DataGridView_Zone.ShowCellToolTips = False
        Me.DataGridView_Zone.ShowEditingIcon = False
        Me.DataGridView_Zone.ShowRowErrors = False
        Me.DataGridView_Zone.Size = New Size(1591, 500)
        Me.DataGridView_Zone.TabIndex = 2
        Me.DataGridView_Zone.Visible = False
        '
        'ZONENUM
        '
        Me.ZONENUM.DataPropertyName = "ZONENUM"
        DataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.TopCenter
        Me.ZONENUM.DefaultCellStyle = DataGridViewCellStyle4
        Me.ZONENUM.HeaderText = "№ Зоны"
        Me.ZONENUM.MinimumWidth = 6
        Me.ZONENUM.Name = "ZONENUM"
        Me.ZONENUM.ReadOnly = True
        Me.ZONENUM.Width = 50
        '
        'ZONETYPEVIEW
        '
        Me.ZONETYPEVIEW.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        Me.ZONETYPEVIEW.HeaderText = "Вид Зоны"
        Me.ZONETYPEVIEW.MinimumWidth = 6
        Me.ZONETYPEVIEW.Name = "ZONETYPEVIEW"
        Me.ZONETYPEVIEW.Width = 150
        '
        'ZONETYPE
        '
        Me.ZONETYPE.DataPropertyName = "ZONETYPE"
        Me.ZONETYPE.HeaderText = "ZONETYPE"
        Me.ZONETYPE.MinimumWidth = 6
        Me.ZONETYPE.Name = "ZONETYPE"
        Me.ZONETYPE.Resizable = DataGridViewTriState.False
        Me.ZONETYPE.Visible = False
        Me.ZONETYPE.Width = 125
        '
        'RESTORETIMEOUT
        '
        Me.RESTORETIMEOUT.DataPropertyName = "RESTORETIMEOUT"
        Me.RESTORETIMEOUT.HeaderText = "Время востановление"
        Me.RESTORETIMEOUT.MinimumWidth = 6
        Me.RESTORETIMEOUT.Name = "RESTORETIMEOUT"
        '
        'ENTRYTIMEOUT
        '
        Me.ENTRYTIMEOUT.DataPropertyName = "ENTRYTIMEOUT"
        Me.ENTRYTIMEOUT.HeaderText = "Задержка на вход"
        Me.ENTRYTIMEOUT.MinimumWidth = 6
        Me.ENTRYTIMEOUT.Name = "ENTRYTIMEOUT"
        Me.ENTRYTIMEOUT.Width = 70
        '
        'EXITTIMEOUT
        '
        Me.EXITTIMEOUT.DataPropertyName = "EXITTIMEOUT"
        Me.EXITTIMEOUT.HeaderText = "Задержка на выход"
        Me.EXITTIMEOUT.MinimumWidth = 6
        Me.EXITTIMEOUT.Name = "EXITTIMEOUT"
        Me.EXITTIMEOUT.Width = 70
        '
        'BYPASS
        '
        Me.BYPASS.DataPropertyName = "BYPASS"
        Me.BYPASS.HeaderText = "Игнорировать зону"
        Me.BYPASS.MinimumWidth = 6
        Me.BYPASS.Name = "BYPASS"
        Me.BYPASS.Resizable = DataGridViewTriState.True
        '
        'ENTRANCE
        '
        Me.ENTRANCE.DataPropertyName = "ENTRANCE"
        Me.ENTRANCE.HeaderText = "Проходная зона"
        Me.ENTRANCE.MinimumWidth = 6
        Me.ENTRANCE.Name = "ENTRANCE"
        Me.ENTRANCE.Resizable = DataGridViewTriState.True
        Me.ENTRANCE.Width = 80
        '
        'MON
        '
        Me.MON.DataPropertyName = "MON"
        Me.MON.HeaderText = "Режим мониторинга"
        Me.MON.MinimumWidth = 6
        Me.MON.Name = "MON"
        Me.MON.Resizable = DataGridViewTriState.True
        Me.MON.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.MON.Width = 85
        '
        'SECTION_1
        '
        Me.SECTION_1.DataPropertyName = "SECTION_1"
        Me.SECTION_1.HeaderText = "Раздел 1"
        Me.SECTION_1.MinimumWidth = 6
        Me.SECTION_1.Name = "SECTION_1"
        Me.SECTION_1.Resizable = DataGridViewTriState.False
        Me.SECTION_1.Width = 50
        '
        'SECTION_2
        '
        Me.SECTION_2.DataPropertyName = "SECTION_2"
        Me.SECTION_2.HeaderText = "Раздел 2"
        Me.SECTION_2.MinimumWidth = 6
        Me.SECTION_2.Name = "SECTION_2"
        Me.SECTION_2.Resizable = DataGridViewTriState.False
        Me.SECTION_2.Width = 50
        '
        'SECTION_3
        '
        Me.SECTION_3.DataPropertyName = "SECTION_3"
        Me.SECTION_3.HeaderText = "Раздел 3"
        Me.SECTION_3.MinimumWidth = 6
        Me.SECTION_3.Name = "SECTION_3"
        Me.SECTION_3.Resizable = DataGridViewTriState.False
        Me.SECTION_3.Width = 50
        '
        'SECTION_4
        '
        Me.SECTION_4.DataPropertyName = "SECTION_4"
        Me.SECTION_4.HeaderText = "Раздел 4"
        Me.SECTION_4.MinimumWidth = 6
        Me.SECTION_4.Name = "SECTION_4"
        Me.SECTION_4.Resizable = DataGridViewTriState.False
        Me.SECTION_4.Width = 50
        '
        'SECTION_5
        '
        Me.SECTION_5.DataPropertyName = "SECTION_5"
        Me.SECTION_5.HeaderText = "Раздел 5"
        Me.SECTION_5.MinimumWidth = 6
        Me.SECTION_5.Name = "SECTION_5"
        Me.SECTION_5.Resizable = DataGridViewTriState.False
        Me.SECTION_5.Width = 50
        '
        'SECTION_6
        '
        Me.SECTION_6.DataPropertyName = "SECTION_6"
        Me.SECTION_6.HeaderText = "Раздел 6"
        Me.SECTION_6.MinimumWidth = 6
        Me.SECTION_6.Name = "SECTION_6"
        Me.SECTION_6.Resizable = DataGridViewTriState.False
        Me.SECTION_6.Width = 50
        '
        'SECTION_7
        '
        Me.SECTION_7.DataPropertyName = "SECTION_7"
        Me.SECTION_7.HeaderText = "Раздел 7"
        Me.SECTION_7.MinimumWidth = 6
        Me.SECTION_7.Name = "SECTION_7"
        Me.SECTION_7.Resizable = DataGridViewTriState.False
        Me.SECTION_7.Width = 50
        '
        'SECTION_8
        '
        Me.SECTION_8.DataPropertyName = "SECTION_8"
        Me.SECTION_8.HeaderText = "Раздел 8"
        Me.SECTION_8.MinimumWidth = 6
        Me.SECTION_8.Name = "SECTION_8"
        Me.SECTION_8.Resizable = DataGridViewTriState.False
        Me.SECTION_8.Width = 50
        '
        'CONPARAMS
        '
        Me.CONPARAMS.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox
        Me.CONPARAMS.HeaderText = "Параметры связи"
        Me.CONPARAMS.Items.AddRange(New Object() {"10 сек.", "15 сек.", "30 сек.", "1 мин.", "5 мин.", "10 мин.", "2 мин."})
        Me.CONPARAMS.MinimumWidth = 6
        Me.CONPARAMS.Name = "CONPARAMS"
        Me.CONPARAMS.Resizable = DataGridViewTriState.True
        Me.CONPARAMS.Width = 125
        '
        'ZONESTATUS
        '
        Me.ZONESTATUS.HeaderText = "Состояние зоны"
        Me.ZONESTATUS.MinimumWidth = 6
        Me.ZONESTATUS.Name = "ZONESTATUS"
        Me.ZONESTATUS.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.ZONESTATUS.Width = 125
        '
        'SENSOR_STATUS
        '
        Me.SENSOR_STATUS.HeaderText = "Состояние канала"
        Me.SENSOR_STATUS.MinimumWidth = 6
        Me.SENSOR_STATUS.Name = "SENSOR_STATUS"
        Me.SENSOR_STATUS.Resizable = DataGridViewTriState.False
        Me.SENSOR_STATUS.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.SENSOR_STATUS.Width = 125
        '
        'SENSORTYPE
        '
        Me.SENSORTYPE.HeaderText = "Тип сенсора"
        Me.SENSORTYPE.MinimumWidth = 6
        Me.SENSORTYPE.Name = "SENSORTYPE"
        Me.SENSORTYPE.Width = 125
        '
        'RTR
        '
        Me.RTR.DataPropertyName = "RTR"
        Me.RTR.FillWeight = 50.0F
        Me.RTR.HeaderText = "РТР"
        Me.RTR.MinimumWidth = 6
        Me.RTR.Name = "RTR"
        Me.RTR.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.RTR.Width = 45
        '
        'SENSORID
        '
        Me.SENSORID.DataPropertyName = "SENSORID"
        Me.SENSORID.HeaderText = "SENSORID"
        Me.SENSORID.MinimumWidth = 6
        Me.SENSORID.Name = "SENSORID"
        Me.SENSORID.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.SENSORID.Visible = False
        Me.SENSORID.Width = 125
        '
        'ATZ
        '
        Me.ATZ.DataPropertyName = "ATZ"
        Me.ATZ.HeaderText = "ATZ"
        Me.ATZ.MinimumWidth = 6
        Me.ATZ.Name = "ATZ"
        Me.ATZ.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.ATZ.Visible = False
        Me.ATZ.Width = 125
        '
        'CONPARAM
        '
        Me.CONPARAM.DataPropertyName = "CONPARAM"
        Me.CONPARAM.HeaderText = "CONPARAM"
        Me.CONPARAM.MinimumWidth = 6
        Me.CONPARAM.Name = "CONPARAM"
        Me.CONPARAM.Visible = False
        Me.CONPARAM.Width = 125
        '
        'Panel4
        '
        Me.Panel4.AutoSize = True
        Me.Panel4.Controls.Add(Me.lb_brsh_inf)
        Me.Panel4.Controls.Add(Me.lb_brsh)
        Me.Panel4.Controls.Add(Me.lb_Imei_Inf)
        Me.Panel4.Controls.Add(Me.lb_IMEI)
        Me.Panel4.Controls.Add(Me.lb_ModulVer_inf)
        Me.Panel4.Controls.Add(Me.lb_ModulVers)
        Me.Panel4.Controls.Add(Me.lb_Modul_Inf)
        Me.Panel4.Controls.Add(Me.lb_Modul)
        Me.Panel4.Dock = DockStyle.Right
        Me.Panel4.Location = New Point(1073, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Padding = New Padding(10)
        Me.Panel4.Size = New Size(465, 40)
        Me.Panel4.TabIndex = 2
        '
        'lb_brsh_inf
        '
        Me.lb_brsh_inf.AutoSize = True
        Me.lb_brsh_inf.Dock = DockStyle.Left
        Me.lb_brsh_inf.Font = New Font("Segoe UI", 12.0!, FontStyle.Regular, GraphicsUnit.Point)
        Me.lb_brsh_inf.ForeColor = SystemColors.ControlText
        Me.lb_brsh_inf.Location = New Point(402, 10)
        Me.lb_brsh_inf.Name = "lb_brsh_inf"
        Me.lb_brsh_inf.Size = New Size(53, 21)
        Me.lb_brsh_inf.TabIndex = 9
        Me.lb_brsh_inf.Text = "БРШС"
        Me.lb_brsh_inf.Visible = False
        '
        'lb_brsh
        '
        Me.lb_brsh.AutoSize = True
        Me.lb_brsh.Dock = DockStyle.Left
        Me.lb_brsh.Font = New Font("Segoe UI", 12.0!, FontStyle.Regular, GraphicsUnit.Point)
        Me.lb_brsh.ForeColor = Color.DodgerBlue
        Me.lb_brsh.Location = New Point(346, 10)
        Me.lb_brsh.Name = "lb_brsh"
        Me.lb_brsh.Size = New Size(56, 21)
        Me.lb_brsh.TabIndex = 8
        Me.lb_brsh.Text = "БРШС:"
        Me.lb_brsh.Visible = False
        '
        'lb_Imei_Inf
        '
        Me.lb_Imei_Inf.AutoSize = True
        Me.lb_Imei_Inf.Dock = DockStyle.Left
        Me.lb_Imei_Inf.Font = New Font("Segoe UI", 12.0!, FontStyle.Regular, GraphicsUnit.Point)
        Me.lb_Imei_Inf.ForeColor = SystemColors.ControlText
        Me.lb_Imei_Inf.Location = New Point(303, 10)
        Me.lb_Imei_Inf.Name = "lb_Imei_Inf"
        Me.lb_Imei_Inf.Size = New Size(43, 21)
        Me.lb_Imei_Inf.TabIndex = 7
        Me.lb_Imei_Inf.Text = "IMEI:"
        '
        'lb_IMEI
        '
        Me.lb_IMEI.AutoSize = True
        Me.lb_IMEI.Dock = DockStyle.Left
        Me.lb_IMEI.Font = New Font("Segoe UI", 12.0!, FontStyle.Regular, GraphicsUnit.Point)
        Me.lb_IMEI.ForeColor = Color.DodgerBlue
        Me.lb_IMEI.Location = New Point(260, 10)
        Me.lb_IMEI.Name = "lb_IMEI"
        Me.lb_IMEI.Size = New Size(43, 21)
        Me.lb_IMEI.TabIndex = 6
        Me.lb_IMEI.Text = "IMEI:"
        '
        'lb_ModulVer_inf
        '
        Me.lb_ModulVer_inf.AutoSize = True
        Me.lb_ModulVer_inf.Dock = DockStyle.Left
        Me.lb_ModulVer_inf.Font = New Font("Segoe UI", 12.0!, FontStyle.Regular, GraphicsUnit.Point)
        Me.lb_ModulVer_inf.ForeColor = SystemColors.ControlText
        Me.lb_ModulVer_inf.Location = New Point(197, 10)
        Me.lb_ModulVer_inf.Name = "lb_ModulVer_inf"
        Me.lb_ModulVer_inf.Size = New Size(63, 21)
        Me.lb_ModulVer_inf.TabIndex = 5
        Me.lb_ModulVer_inf.Text = "Версия:"
        '
        'lb_ModulVers
        '
        Me.lb_ModulVers.AutoSize = True
        Me.lb_ModulVers.Dock = DockStyle.Left
        Me.lb_ModulVers.Font = New Font("Segoe UI", 12.0!, FontStyle.Regular, GraphicsUnit.Point)
        Me.lb_ModulVers.ForeColor = Color.DodgerBlue
        Me.lb_ModulVers.Location = New Point(134, 10)
        Me.lb_ModulVers.Name = "lb_ModulVers"
        Me.lb_ModulVers.Size = New Size(63, 21)
        Me.lb_ModulVers.TabIndex = 4
        Me.lb_ModulVers.Text = "Версия:"
        '
        'lb_Modul_Inf
        '
        Me.lb_Modul_Inf.AutoSize = True
        Me.lb_Modul_Inf.Dock = DockStyle.Left
        Me.lb_Modul_Inf.Font = New Font("Segoe UI", 12.0!, FontStyle.Regular, GraphicsUnit.Point)
        Me.lb_Modul_Inf.ForeColor = SystemColors.ControlText
        Me.lb_Modul_Inf.Location = New Point(79, 10)
        Me.lb_Modul_Inf.Name = "lb_Modul_Inf"
        Me.lb_Modul_Inf.Size = New Size(55, 21)
        Me.lb_Modul_Inf.TabIndex = 3
        Me.lb_Modul_Inf.Text = "00000"
        '
        'lb_Modul
        '
        Me.lb_Modul.AutoSize = True
        Me.lb_Modul.Dock = DockStyle.Left
        Me.lb_Modul.Font = New Font("Segoe UI", 12.0!, FontStyle.Regular, GraphicsUnit.Point)
        Me.lb_Modul.ForeColor = Color.DodgerBlue
        Me.lb_Modul.Location = New Point(10, 10)
        Me.lb_Modul.Name = "lb_Modul"
        Me.lb_Modul.Size = New Size(69, 21)
        Me.lb_Modul.TabIndex = 2
        Me.lb_Modul.Text = "Модуль:"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Button1)
        Me.Panel2.Controls.Add(Me.btn_ReadConfig)
        Me.Panel2.Controls.Add(Me.btn_save_config)
        Me.Panel2.Controls.Add(Me.Panel4)
        Me.Panel2.Controls.Add(Me.Panel_Signal_Livel)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Dock = DockStyle.Top
        Me.Panel2.Location = New Point(0, 0)
        Me.Panel2.Margin = New Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New Size(1599, 40)
        Me.Panel2.TabIndex = 6
        '
        'Button1
        '
        Me.Button1.Location = New Point(380, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New Size(172, 23)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "Создать карточку"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'btn_ReadConfig
        '
        Me.btn_ReadConfig.Location = New Point(187, 8)
        Me.btn_ReadConfig.Name = "btn_ReadConfig"
        Me.btn_ReadConfig.Size = New Size(187, 23)
        Me.btn_ReadConfig.TabIndex = 5
        Me.btn_ReadConfig.Text = "Прочитать конфигурацию "
        Me.btn_ReadConfig.UseVisualStyleBackColor = True
        '
        'btn_save_config
        '
        Me.btn_save_config.Enabled = False
        Me.btn_save_config.Location = New Point(12, 8)
        Me.btn_save_config.Name = "btn_save_config"
        Me.btn_save_config.Size = New Size(169, 23)
        Me.btn_save_config.TabIndex = 3
        Me.btn_save_config.Text = "Сохранить конф. зон."
        Me.btn_save_config.UseVisualStyleBackColor = True
        '
        'Panel_Signal_Livel
        '
        Me.Panel_Signal_Livel.Dock = DockStyle.Right
        Me.Panel_Signal_Livel.Location = New Point(1538, 0)
        Me.Panel_Signal_Livel.Margin = New Padding(8)
        Me.Panel_Signal_Livel.Name = "Panel_Signal_Livel"
        Me.Panel_Signal_Livel.Padding = New Padding(10)
        Me.Panel_Signal_Livel.Size = New Size(33, 40)
        Me.Panel_Signal_Livel.TabIndex = 1
        '
        'Panel3
        '
        Me.Panel3.Dock = DockStyle.Right
        Me.Panel3.Location = New Point(1571, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New Size(28, 40)
        Me.Panel3.TabIndex = 6
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.TabControl)
        Me.Panel5.Controls.Add(Me.Panel1)
        Me.Panel5.Dock = DockStyle.Fill
        Me.Panel5.Location = New Point(0, 40)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New Size(1599, 698)
        Me.Panel5.TabIndex = 7
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPageZones)
        Me.TabControl.Controls.Add(Me.TabPageUsers)
        Me.TabControl.Dock = DockStyle.Fill
        Me.TabControl.Location = New Point(0, 0)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New Size(1599, 528)
        Me.TabControl.TabIndex = 3
        '
        'TabPageZones
        '
        Me.TabPageZones.BackColor = SystemColors.ControlDark
        Me.TabPageZones.Controls.Add(Me.DataGridView_Zone)
        Me.TabPageZones.Location = New Point(4, 24)
        Me.TabPageZones.Name = "TabPageZones"
        Me.TabPageZones.Size = New Size(1591, 500)
        Me.TabPageZones.TabIndex = 0
        Me.TabPageZones.Text = "Параметры зон"
        '
        'TabPageUsers
        '
        Me.TabPageUsers.Controls.Add(Me.DataGridView_Users)
        Me.TabPageUsers.Location = New Point(4, 24)
        Me.TabPageUsers.Name = "TabPageUsers"
        Me.TabPageUsers.Size = New Size(1591, 500)
        Me.TabPageUsers.TabIndex = 1
        Me.TabPageUsers.Text = "Пользователи"
        Me.TabPageUsers.UseVisualStyleBackColor = True
        '
        'DataGridView_Users
        '
        Me.DataGridView_Users.AllowUserToAddRows = False
        Me.DataGridView_Users.AllowUserToDeleteRows = False
        Me.DataGridView_Users.AllowUserToResizeColumns = False
        Me.DataGridView_Users.AllowUserToResizeRows = False
        Me.DataGridView_Users.BorderStyle = BorderStyle.None
        Me.DataGridView_Users.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_Users.ContextMenuStrip = Me.ContextMenuStripForKey
        DataGridViewCellStyle5.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = SystemColors.Window
        DataGridViewCellStyle5.Font = New Font("Segoe UI", 9.0!, FontStyle.Regular, GraphicsUnit.Point)
        DataGridViewCellStyle5.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = Color.FromArgb(CByte(188), CByte(220), CByte(244))
        DataGridViewCellStyle5.SelectionForeColor = SystemColors.ControlText
        DataGridViewCellStyle5.WrapMode = DataGridViewTriState.False
        Me.DataGridView_Users.DefaultCellStyle = DataGridViewCellStyle5
        Me.DataGridView_Users.Dock = DockStyle.Fill
        Me.DataGridView_Users.EditMode = DataGridViewEditMode.EditOnEnter
        Me.DataGridView_Users.Location = New Point(0, 0)
        Me.DataGridView_Users.MultiSelect = False
        Me.DataGridView_Users.Name = "DataGridView_Users"
        Me.DataGridView_Users.RowHeadersVisible = False
        Me.DataGridView_Users.RowHeadersWidth = 51
        Me.DataGridView_Users.RowTemplate.Height = 25
        Me.DataGridView_Users.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_Users.ShowCellToolTips = False
        Me.DataGridView_Users.ShowEditingIcon = False
        Me.DataGridView_Users.Size = New Size(1591, 500)
        Me.DataGridView_Users.TabIndex = 0
        '
        'ContextMenuStripForKey
        '
        Me.ContextMenuStripForKey.Items.AddRange(New ToolStripItem() {Me.ToolStripMenuItem_KeyAdd, Me.ToolStripMenuItem_KeyEdit, Me.ToolStripSeparator1, Me.ToolStripMenuItem_KeyDelet})
        Me.ContextMenuStripForKey.Name = "ContextMenuStripForKey"
        Me.ContextMenuStripForKey.Size = New Size(188, 76)
        '
        'ToolStripMenuItem_KeyAdd
        '
        Me.ToolStripMenuItem_KeyAdd.Name = "ToolStripMenuItem_KeyAdd"
        Me.ToolStripMenuItem_KeyAdd.Size = New Size(187, 22)
        Me.ToolStripMenuItem_KeyAdd.Text = "Добавить ключ"
        '
        'ToolStripMenuItem_KeyEdit
        '
        Me.ToolStripMenuItem_KeyEdit.Name = "ToolStripMenuItem_KeyEdit"
        Me.ToolStripMenuItem_KeyEdit.Size = New Size(187, 22)
        Me.ToolStripMenuItem_KeyEdit.Text = "Редактировать ключ"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New Size(184, 6)
        '
        'ToolStripMenuItem_KeyDelet
        '
        Me.ToolStripMenuItem_KeyDelet.Name = "ToolStripMenuItem_KeyDelet"
        Me.ToolStripMenuItem_KeyDelet.Size = New Size(187, 22)
        Me.ToolStripMenuItem_KeyDelet.Text = "Удалить ключ"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox_SIM)
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Controls.Add(Me.GroupBox4)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Dock = DockStyle.Bottom
        Me.Panel1.Location = New Point(0, 528)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New Size(1599, 170)
        Me.Panel1.TabIndex = 8
        '
        'GroupBox_SIM
        '
        Me.GroupBox_SIM.Controls.Add(Me.RadioButton_Activ_SIM2)
        Me.GroupBox_SIM.Controls.Add(Me.RadioButton_Activ_SIM1)
        Me.GroupBox_SIM.Controls.Add(Me.Label7)
        Me.GroupBox_SIM.Controls.Add(Me.CheckBox_ETH_WIFI)
        Me.GroupBox_SIM.Controls.Add(Me.Label6)
        Me.GroupBox_SIM.Controls.Add(Me.Label5)
        Me.GroupBox_SIM.Controls.Add(Me.CheckBo_SMS_SIM2)
        Me.GroupBox_SIM.Controls.Add(Me.CheckBo_SMS_SIM1)
        Me.GroupBox_SIM.Controls.Add(Me.lb_Active_SIM)
        Me.GroupBox_SIM.Controls.Add(Me.bt_save_sim)
        Me.GroupBox_SIM.Location = New Point(789, 16)
        Me.GroupBox_SIM.Name = "GroupBox_SIM"
        Me.GroupBox_SIM.Size = New Size(803, 68)
        Me.GroupBox_SIM.TabIndex = 16
        Me.GroupBox_SIM.TabStop = False
        Me.GroupBox_SIM.Text = "Параметры SIM"
        '
        'RadioButton_Activ_SIM2
        '
        Me.RadioButton_Activ_SIM2.AutoSize = True
        Me.RadioButton_Activ_SIM2.Enabled = False
        Me.RadioButton_Activ_SIM2.Location = New Point(266, 32)
        Me.RadioButton_Activ_SIM2.Name = "RadioButton_Activ_SIM2"
        Me.RadioButton_Activ_SIM2.Size = New Size(56, 19)
        Me.RadioButton_Activ_SIM2.TabIndex = 27
        Me.RadioButton_Activ_SIM2.TabStop = True
        Me.RadioButton_Activ_SIM2.Text = "SIM-2"
        Me.RadioButton_Activ_SIM2.UseVisualStyleBackColor = True
        '
        'RadioButton_Activ_SIM1
        '
        Me.RadioButton_Activ_SIM1.AutoSize = True
        Me.RadioButton_Activ_SIM1.Enabled = False
        Me.RadioButton_Activ_SIM1.Location = New Point(210, 32)
        Me.RadioButton_Activ_SIM1.Name = "RadioButton_Activ_SIM1"
        Me.RadioButton_Activ_SIM1.Size = New Size(56, 19)
        Me.RadioButton_Activ_SIM1.TabIndex = 26
        Me.RadioButton_Activ_SIM1.TabStop = True
        Me.RadioButton_Activ_SIM1.Text = "SIM-1"
        Me.RadioButton_Activ_SIM1.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New Point(127, 34)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New Size(77, 15)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Главная SIM:"
        '
        'CheckBox_ETH_WIFI
        '
        Me.CheckBox_ETH_WIFI.AutoSize = True
        Me.CheckBox_ETH_WIFI.Enabled = False
        Me.CheckBox_ETH_WIFI.Location = New Point(605, 33)
        Me.CheckBox_ETH_WIFI.Name = "CheckBox_ETH_WIFI"
        Me.CheckBox_ETH_WIFI.Size = New Size(75, 19)
        Me.CheckBox_ETH_WIFI.TabIndex = 24
        Me.CheckBox_ETH_WIFI.Text = "ETH/WiFi"
        Me.CheckBox_ETH_WIFI.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New Point(340, 34)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New Size(96, 15)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "Разрешить SMS:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New Point(12, 34)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New Size(84, 15)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "Активная SIM:"
        '
        'CheckBo_SMS_SIM2
        '
        Me.CheckBo_SMS_SIM2.AutoSize = True
        Me.CheckBo_SMS_SIM2.Enabled = False
        Me.CheckBo_SMS_SIM2.Location = New Point(511, 33)
        Me.CheckBo_SMS_SIM2.Name = "CheckBo_SMS_SIM2"
        Me.CheckBo_SMS_SIM2.Size = New Size(79, 19)
        Me.CheckBo_SMS_SIM2.TabIndex = 21
        Me.CheckBo_SMS_SIM2.Text = "для SIM-2"
        Me.CheckBo_SMS_SIM2.UseVisualStyleBackColor = True
        '
        'CheckBo_SMS_SIM1
        '
        Me.CheckBo_SMS_SIM1.AutoSize = True
        Me.CheckBo_SMS_SIM1.Enabled = False
        Me.CheckBo_SMS_SIM1.Location = New Point(436, 33)
        Me.CheckBo_SMS_SIM1.Name = "CheckBo_SMS_SIM1"
        Me.CheckBo_SMS_SIM1.Size = New Size(79, 19)
        Me.CheckBo_SMS_SIM1.TabIndex = 20
        Me.CheckBo_SMS_SIM1.Text = "для SIM-1"
        Me.CheckBo_SMS_SIM1.UseVisualStyleBackColor = True
        '
        'lb_Active_SIM
        '
        Me.lb_Active_SIM.AutoSize = True
        Me.lb_Active_SIM.Font = New Font("Segoe UI", 9.0!, FontStyle.Bold, GraphicsUnit.Point)
        Me.lb_Active_SIM.ForeColor = Color.CornflowerBlue
        Me.lb_Active_SIM.Location = New Point(93, 34)
        Me.lb_Active_SIM.Name = "lb_Active_SIM"
        Me.lb_Active_SIM.Size = New Size(28, 15)
        Me.lb_Active_SIM.TabIndex = 19
        Me.lb_Active_SIM.Text = "№2"
        '
        'bt_save_sim
        '
        Me.bt_save_sim.Enabled = False
        Me.bt_save_sim.ImageAlign = ContentAlignment.MiddleLeft
        Me.bt_save_sim.Location = New Point(691, 27)
        Me.bt_save_sim.Name = "bt_save_sim"
        Me.bt_save_sim.Size = New Size(101, 23)
        Me.bt_save_sim.TabIndex = 18
        Me.bt_save_sim.Text = "Применить"
        Me.bt_save_sim.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lb_section_state_8)
        Me.GroupBox3.Controls.Add(Me.lb_section_state_7)
        Me.GroupBox3.Controls.Add(Me.lb_section_state_6)
        Me.GroupBox3.Controls.Add(Me.lb_section_state_5)
        Me.GroupBox3.Controls.Add(Me.lb_section_state_4)
        Me.GroupBox3.Controls.Add(Me.lb_section_state_3)
        Me.GroupBox3.Controls.Add(Me.lb_section_state_2)
        Me.GroupBox3.Controls.Add(Me.lb_section_state_1)
        Me.GroupBox3.Location = New Point(789, 90)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New Padding(0, 5, 5, 0)
        Me.GroupBox3.Size = New Size(599, 68)
        Me.GroupBox3.TabIndex = 14
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Состояние разделов"
        '
        'lb_section_state_8
        '
        Me.lb_section_state_8.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.lb_section_state_8.BackColor = Color.LightGray
        Me.lb_section_state_8.Location = New Point(517, 26)
        Me.lb_section_state_8.Name = "lb_section_state_8"
        Me.lb_section_state_8.Padding = New Padding(10, 5, 10, 0)
        Me.lb_section_state_8.Size = New Size(67, 25)
        Me.lb_section_state_8.TabIndex = 7
        Me.lb_section_state_8.Text = "-"
        Me.lb_section_state_8.TextAlign = ContentAlignment.TopCenter
        '
        'lb_section_state_7
        '
        Me.lb_section_state_7.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.lb_section_state_7.BackColor = Color.LightGray
        Me.lb_section_state_7.Location = New Point(445, 26)
        Me.lb_section_state_7.Name = "lb_section_state_7"
        Me.lb_section_state_7.Padding = New Padding(10, 5, 10, 0)
        Me.lb_section_state_7.Size = New Size(67, 25)
        Me.lb_section_state_7.TabIndex = 6
        Me.lb_section_state_7.Text = "-"
        Me.lb_section_state_7.TextAlign = ContentAlignment.TopCenter
        '
        'lb_section_state_6
        '
        Me.lb_section_state_6.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.lb_section_state_6.BackColor = Color.LightGray
        Me.lb_section_state_6.Location = New Point(373, 26)
        Me.lb_section_state_6.Name = "lb_section_state_6"
        Me.lb_section_state_6.Padding = New Padding(10, 5, 10, 0)
        Me.lb_section_state_6.Size = New Size(67, 25)
        Me.lb_section_state_6.TabIndex = 5
        Me.lb_section_state_6.Text = "-"
        Me.lb_section_state_6.TextAlign = ContentAlignment.TopCenter
        '
        'lb_section_state_5
        '
        Me.lb_section_state_5.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.lb_section_state_5.BackColor = Color.LightGray
        Me.lb_section_state_5.Location = New Point(301, 26)
        Me.lb_section_state_5.Name = "lb_section_state_5"
        Me.lb_section_state_5.Padding = New Padding(10, 5, 10, 0)
        Me.lb_section_state_5.Size = New Size(67, 25)
        Me.lb_section_state_5.TabIndex = 4
        Me.lb_section_state_5.Text = "-"
        Me.lb_section_state_5.TextAlign = ContentAlignment.TopCenter
        '
        'lb_section_state_4
        '
        Me.lb_section_state_4.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.lb_section_state_4.BackColor = Color.LightGray
        Me.lb_section_state_4.Location = New Point(229, 26)
        Me.lb_section_state_4.Name = "lb_section_state_4"
        Me.lb_section_state_4.Padding = New Padding(10, 5, 10, 0)
        Me.lb_section_state_4.Size = New Size(67, 25)
        Me.lb_section_state_4.TabIndex = 3
        Me.lb_section_state_4.Text = "-"
        Me.lb_section_state_4.TextAlign = ContentAlignment.TopCenter
        '
        'lb_section_state_3
        '
        Me.lb_section_state_3.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.lb_section_state_3.BackColor = Color.LightGray
        Me.lb_section_state_3.Location = New Point(157, 26)
        Me.lb_section_state_3.Name = "lb_section_state_3"
        Me.lb_section_state_3.Padding = New Padding(10, 5, 10, 0)
        Me.lb_section_state_3.Size = New Size(67, 25)
        Me.lb_section_state_3.TabIndex = 2
        Me.lb_section_state_3.Text = "-"
        Me.lb_section_state_3.TextAlign = ContentAlignment.TopCenter
        '
        'lb_section_state_2
        '
        Me.lb_section_state_2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.lb_section_state_2.BackColor = Color.LightGray
        Me.lb_section_state_2.Location = New Point(85, 26)
        Me.lb_section_state_2.Name = "lb_section_state_2"
        Me.lb_section_state_2.Padding = New Padding(10, 5, 10, 0)
        Me.lb_section_state_2.Size = New Size(67, 25)
        Me.lb_section_state_2.TabIndex = 1
        Me.lb_section_state_2.Text = "-"
        Me.lb_section_state_2.TextAlign = ContentAlignment.TopCenter
        '
        'lb_section_state_1
        '
        Me.lb_section_state_1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.lb_section_state_1.BackColor = Color.LightGray
        Me.lb_section_state_1.Location = New Point(12, 26)
        Me.lb_section_state_1.Name = "lb_section_state_1"
        Me.lb_section_state_1.Padding = New Padding(10, 5, 10, 0)
        Me.lb_section_state_1.Size = New Size(67, 25)
        Me.lb_section_state_1.TabIndex = 0
        Me.lb_section_state_1.Text = "-"
        Me.lb_section_state_1.TextAlign = ContentAlignment.TopCenter
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.bt_save_ui)
        Me.GroupBox4.Controls.Add(Me.Ch_USER_INTERFACE_ENABLE)
        Me.GroupBox4.Location = New Point(1394, 90)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New Size(198, 68)
        Me.GroupBox4.TabIndex = 15
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Интерфейс пользователя "
        '
        'bt_save_ui
        '
        Me.bt_save_ui.Enabled = False
        Me.bt_save_ui.ImageAlign = ContentAlignment.MiddleLeft
        Me.bt_save_ui.Location = New Point(86, 30)
        Me.bt_save_ui.Name = "bt_save_ui"
        Me.bt_save_ui.Size = New Size(101, 23)
        Me.bt_save_ui.TabIndex = 17
        Me.bt_save_ui.Text = "Применить "
        Me.bt_save_ui.UseVisualStyleBackColor = True
        '
        'Ch_USER_INTERFACE_ENABLE
        '
        Me.Ch_USER_INTERFACE_ENABLE.AutoSize = True
        Me.Ch_USER_INTERFACE_ENABLE.Enabled = False
        Me.Ch_USER_INTERFACE_ENABLE.FlatAppearance.BorderColor = Color.Blue
        Me.Ch_USER_INTERFACE_ENABLE.FlatStyle = FlatStyle.System
        Me.Ch_USER_INTERFACE_ENABLE.Location = New Point(6, 32)
        Me.Ch_USER_INTERFACE_ENABLE.Name = "Ch_USER_INTERFACE_ENABLE"
        Me.Ch_USER_INTERFACE_ENABLE.Size = New Size(82, 20)
        Me.Ch_USER_INTERFACE_ENABLE.TabIndex = 16
        Me.Ch_USER_INTERFACE_ENABLE.Text = "Включен"
        Me.Ch_USER_INTERFACE_ENABLE.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Ch_INDELAY)
        Me.GroupBox2.Controls.Add(Me.Ch_ATZ)
        Me.GroupBox2.Controls.Add(Me.Ch_SIREN_ON_ENTRY)
        Me.GroupBox2.Controls.Add(Me.Ch_PARALLEL)
        Me.GroupBox2.Controls.Add(Me.Ch_DISABLE_LOST_STAY)
        Me.GroupBox2.Controls.Add(Me.Ch_ENABLE_SIREN_ALARM_BUTTON)
        Me.GroupBox2.Location = New Point(12, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New Size(771, 68)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Дополнительные параметры"
        '
        'Ch_INDELAY
        '
        Me.Ch_INDELAY.Enabled = False
        Me.Ch_INDELAY.Location = New Point(66, 22)
        Me.Ch_INDELAY.Name = "Ch_INDELAY"
        Me.Ch_INDELAY.Size = New Size(145, 41)
        Me.Ch_INDELAY.TabIndex = 7
        Me.Ch_INDELAY.Text = "Установть задержку в приборе"
        Me.Ch_INDELAY.UseVisualStyleBackColor = True
        '
        'Ch_ATZ
        '
        Me.Ch_ATZ.AutoSize = True
        Me.Ch_ATZ.Enabled = False
        Me.Ch_ATZ.Location = New Point(10, 33)
        Me.Ch_ATZ.Name = "Ch_ATZ"
        Me.Ch_ATZ.Size = New Size(46, 19)
        Me.Ch_ATZ.TabIndex = 6
        Me.Ch_ATZ.Text = "ATZ"
        Me.Ch_ATZ.UseVisualStyleBackColor = True
        '
        'Ch_SIREN_ON_ENTRY
        '
        Me.Ch_SIREN_ON_ENTRY.Enabled = False
        Me.Ch_SIREN_ON_ENTRY.FlatAppearance.BorderColor = Color.Blue
        Me.Ch_SIREN_ON_ENTRY.FlatStyle = FlatStyle.System
        Me.Ch_SIREN_ON_ENTRY.Location = New Point(652, 19)
        Me.Ch_SIREN_ON_ENTRY.Name = "Ch_SIREN_ON_ENTRY"
        Me.Ch_SIREN_ON_ENTRY.Size = New Size(113, 47)
        Me.Ch_SIREN_ON_ENTRY.TabIndex = 11
        Me.Ch_SIREN_ON_ENTRY.Text = "Короткие сигналы сирены"
        Me.Ch_SIREN_ON_ENTRY.UseVisualStyleBackColor = True
        '
        'Ch_PARALLEL
        '
        Me.Ch_PARALLEL.Enabled = False
        Me.Ch_PARALLEL.Location = New Point(217, 22)
        Me.Ch_PARALLEL.Name = "Ch_PARALLEL"
        Me.Ch_PARALLEL.Size = New Size(145, 41)
        Me.Ch_PARALLEL.TabIndex = 8
        Me.Ch_PARALLEL.Text = "Параллельное включение датчиков"
        Me.Ch_PARALLEL.UseVisualStyleBackColor = True
        '
        'Ch_DISABLE_LOST_STAY
        '
        Me.Ch_DISABLE_LOST_STAY.AutoCheck = False
        Me.Ch_DISABLE_LOST_STAY.Enabled = False
        Me.Ch_DISABLE_LOST_STAY.Location = New Point(493, 19)
        Me.Ch_DISABLE_LOST_STAY.Name = "Ch_DISABLE_LOST_STAY"
        Me.Ch_DISABLE_LOST_STAY.Size = New Size(177, 46)
        Me.Ch_DISABLE_LOST_STAY.TabIndex = 10
        Me.Ch_DISABLE_LOST_STAY.Text = "Запрет постановки при потерянных зонах"
        Me.Ch_DISABLE_LOST_STAY.UseVisualStyleBackColor = True
        '
        'Ch_ENABLE_SIREN_ALARM_BUTTON
        '
        Me.Ch_ENABLE_SIREN_ALARM_BUTTON.Enabled = False
        Me.Ch_ENABLE_SIREN_ALARM_BUTTON.Location = New Point(368, 22)
        Me.Ch_ENABLE_SIREN_ALARM_BUTTON.Name = "Ch_ENABLE_SIREN_ALARM_BUTTON"
        Me.Ch_ENABLE_SIREN_ALARM_BUTTON.Size = New Size(119, 41)
        Me.Ch_ENABLE_SIREN_ALARM_BUTTON.TabIndex = 9
        Me.Ch_ENABLE_SIREN_ALARM_BUTTON.Text = "Громкая тревога тр. кнопки"
        Me.Ch_ENABLE_SIREN_ALARM_BUTTON.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.Controls.Add(Me.txb_SIREN_ALARM_TIME_ON)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.txb_SIREN_ALARM_TIME_OFF)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txb_SIREN_ALARM_TIME)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New Point(12, 90)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New Padding(10, 12, 10, 10)
        Me.GroupBox1.Size = New Size(771, 68)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Параметры сирены"
        '
        'txb_SIREN_ALARM_TIME_ON
        '
        Me.txb_SIREN_ALARM_TIME_ON.Dock = DockStyle.Left
        Me.txb_SIREN_ALARM_TIME_ON.Enabled = False
        Me.txb_SIREN_ALARM_TIME_ON.Location = New Point(665, 28)
        Me.txb_SIREN_ALARM_TIME_ON.Name = "txb_SIREN_ALARM_TIME_ON"
        Me.txb_SIREN_ALARM_TIME_ON.Size = New Size(55, 23)
        Me.txb_SIREN_ALARM_TIME_ON.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = DockStyle.Left
        Me.Label3.Location = New Point(471, 28)
        Me.Label3.Margin = New Padding(3, 0, 15, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New Padding(10, 3, 5, 0)
        Me.Label3.Size = New Size(194, 18)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Время состояния 'ВКЛЮЧЕНА':"
        '
        'txb_SIREN_ALARM_TIME_OFF
        '
        Me.txb_SIREN_ALARM_TIME_OFF.Dock = DockStyle.Left
        Me.txb_SIREN_ALARM_TIME_OFF.Enabled = False
        Me.txb_SIREN_ALARM_TIME_OFF.Location = New Point(414, 28)
        Me.txb_SIREN_ALARM_TIME_OFF.Name = "txb_SIREN_ALARM_TIME_OFF"
        Me.txb_SIREN_ALARM_TIME_OFF.Size = New Size(57, 23)
        Me.txb_SIREN_ALARM_TIME_OFF.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = DockStyle.Left
        Me.Label2.Location = New Point(211, 28)
        Me.Label2.Margin = New Padding(3, 0, 15, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New Padding(10, 3, 5, 0)
        Me.Label2.Size = New Size(203, 18)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Время состояния 'ВЫКЛЮЧЕНА':"
        '
        'txb_SIREN_ALARM_TIME
        '
        Me.txb_SIREN_ALARM_TIME.Dock = DockStyle.Left
        Me.txb_SIREN_ALARM_TIME.Enabled = False
        Me.txb_SIREN_ALARM_TIME.Location = New Point(161, 28)
        Me.txb_SIREN_ALARM_TIME.Name = "txb_SIREN_ALARM_TIME"
        Me.txb_SIREN_ALARM_TIME.Size = New Size(50, 23)
        Me.txb_SIREN_ALARM_TIME.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Dock = DockStyle.Left
        Me.Label1.Location = New Point(10, 28)
        Me.Label1.Margin = New Padding(3, 0, 15, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New Padding(10, 3, 5, 0)
        Me.Label1.Size = New Size(151, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Время работы сирены:"
        '
        'ContextMenuStripArm
        '
        Me.ContextMenuStripArm.Items.AddRange(New ToolStripItem() {Me.ToolStripMenuItem_Arm, Me.ToolStripMenuItem_Disarm})
        Me.ContextMenuStripArm.Name = "ContextMenuStripArm"
        Me.ContextMenuStripArm.Size = New Size(190, 48)
        '
        'ToolStripMenuItem_Arm
        '
        Me.ToolStripMenuItem_Arm.Enabled = False
        Me.ToolStripMenuItem_Arm.Name = "ToolStripMenuItem_Arm"
        Me.ToolStripMenuItem_Arm.Size = New Size(189, 22)
        Me.ToolStripMenuItem_Arm.Text = "Поставить на охрану"
        '
        'ToolStripMenuItem_Disarm
        '
        Me.ToolStripMenuItem_Disarm.Enabled = False
        Me.ToolStripMenuItem_Disarm.Name = "ToolStripMenuItem_Disarm"
        Me.ToolStripMenuItem_Disarm.Size = New Size(189, 22)
        Me.ToolStripMenuItem_Disarm.Text = "Снять с охраны"
        '
        'USERNUM
        '
        Me.USERNUM.DataPropertyName = "USERNUM"
        Me.USERNUM.FillWeight = 70.0F
        Me.USERNUM.HeaderText = "№ пользователя "
        Me.USERNUM.MinimumWidth = 6
        Me.USERNUM.Name = "USERNUM"
        Me.USERNUM.ReadOnly = True
        Me.USERNUM.Width = 125
        '
        'PWD
        '
        Me.PWD.DataPropertyName = "PWD"
        Me.PWD.HeaderText = "Пароль"
        Me.PWD.MinimumWidth = 6
        Me.PWD.Name = "PWD"
        Me.PWD.Width = 125
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Пароль"
        Me.DataGridViewTextBoxColumn1.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 125
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "USERNUM"
        Me.DataGridViewTextBoxColumn2.FillWeight = 50.0F
        Me.DataGridViewTextBoxColumn2.HeaderText = "№ польз."
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Width = 125
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.DataPropertyName = "PWD"
        Me.DataGridViewTextBoxColumn3.HeaderText = "Пароль"
        Me.DataGridViewTextBoxColumn3.MinimumWidth = 6
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.Width = 125
        '
        'frmConfigurator
        '
        Me.AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.AutoValidate = AutoValidate.Disable
        Me.ClientSize = New Size(1599, 738)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Me.MinimumSize = New Size(1615, 775)
        Me.Name = "frmConfigurator"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Конфигуратор"
        CType(Me.DataGridView_Zone, ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.TabPageZones.ResumeLayout(False)
        Me.TabPageUsers.ResumeLayout(False)
        CType(Me.DataGridView_Users, ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStripForKey.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox_SIM.ResumeLayout(False)
        Me.GroupBox_SIM.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ContextMenuStripArm.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
