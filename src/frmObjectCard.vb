Imports Microsoft.Data.SqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmObjectCard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set once per form instance, before the constructor body runs InitializeComponent.
    ''' </summary>
    Private ConString As String = New ConnectionString().ConnectopnString

    ''' <summary>
    ''' InitializeComponent must run first, because every control field below stays Nothing until it
    ''' creates them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on an explicit Dispose call; a finalizer pass,
            ' where disposing is False, skips them.
            If disposing AndAlso components IsNot Nothing Then
                ' This also disposes the context menu, which was created inside Me.components.
                components.Dispose()
            End If
        Finally
            ' Kept in Finally so the base form releases its handle even when disposing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmObjectCard))
        Me.DataGridView_Object = New System.Windows.Forms.DataGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.DataGridView_Resp = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NUM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FIO = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FULLPHONE = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Z1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Z2 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Z3 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Z4 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Z5 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Z6 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Z7 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Z8 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.OPTIONID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Add_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.Del_ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProgressBar = New MaterialSkin.Controls.MaterialProgressBar()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CheckBox_Mob_App_Alarm_Btn = New System.Windows.Forms.CheckBox()
        CType(Me.DataGridView_Object, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.DataGridView_Resp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView_Object
        '
        Me.DataGridView_Object.AllowUserToAddRows = False
        Me.DataGridView_Object.AllowUserToDeleteRows = False
        Me.DataGridView_Object.AllowUserToResizeColumns = False
        Me.DataGridView_Object.AllowUserToResizeRows = False
        Me.DataGridView_Object.BackgroundColor = System.Drawing.SystemColors.Control
        Me.DataGridView_Object.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView_Object.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_Object.ColumnHeadersVisible = False
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.Color.LightSkyBlue
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView_Object.DefaultCellStyle = DataGridViewCellStyle7
        Me.DataGridView_Object.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_Object.Location = New System.Drawing.Point(10, 26)
        Me.DataGridView_Object.MultiSelect = False
        Me.DataGridView_Object.Name = "DataGridView_Object"
        Me.DataGridView_Object.RowHeadersVisible = False
        Me.DataGridView_Object.RowTemplate.Height = 25
        Me.DataGridView_Object.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridView_Object.ShowCellErrors = False
        Me.DataGridView_Object.ShowCellToolTips = False
        Me.DataGridView_Object.ShowEditingIcon = False
        Me.DataGridView_Object.ShowRowErrors = False
        Me.DataGridView_Object.Size = New System.Drawing.Size(802, 311)
        Me.DataGridView_Object.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DataGridView_Object)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(10)
        Me.GroupBox1.Size = New System.Drawing.Size(822, 347)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Карточка объекта"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.DataGridView_Resp)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox2.Location = New System.Drawing.Point(6, 415)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(10)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(5, 2, 5, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(822, 237)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Пользователи которые имеют доступ к объекту"
        '
        'DataGridView_Resp
        '
        Me.DataGridView_Resp.AllowUserToAddRows = False
        Me.DataGridView_Resp.AllowUserToDeleteRows = False
        Me.DataGridView_Resp.AllowUserToResizeRows = False
        Me.DataGridView_Resp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView_Resp.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView_Resp.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.NUM, Me.FIO, Me.FULLPHONE, Me.Z1, Me.Z2, Me.Z3, Me.Z4, Me.Z5, Me.Z6, Me.Z7, Me.Z8, Me.OPTIONID})
        Me.DataGridView_Resp.ContextMenuStrip = Me.ContextMenuStrip
        Me.DataGridView_Resp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView_Resp.Location = New System.Drawing.Point(5, 18)
        Me.DataGridView_Resp.MultiSelect = False
        Me.DataGridView_Resp.Name = "DataGridView_Resp"
        Me.DataGridView_Resp.RowHeadersWidth = 10
        Me.DataGridView_Resp.RowTemplate.Height = 25
        Me.DataGridView_Resp.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView_Resp.ShowCellToolTips = False
        Me.DataGridView_Resp.Size = New System.Drawing.Size(812, 214)
        Me.DataGridView_Resp.TabIndex = 0
        '
        'ID
        '
        Me.ID.DataPropertyName = "ID"
        Me.ID.HeaderText = "ID"
        Me.ID.Name = "ID"
        Me.ID.Visible = False
        '
        'NUM
        '
        Me.NUM.DataPropertyName = "NUM"
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.NUM.DefaultCellStyle = DataGridViewCellStyle8
        Me.NUM.HeaderText = "#"
        Me.NUM.Name = "NUM"
        Me.NUM.Width = 45
        '
        'FIO
        '
        Me.FIO.DataPropertyName = "FIO"
        Me.FIO.HeaderText = "Ф.И.О."
        Me.FIO.Name = "FIO"
        Me.FIO.ReadOnly = True
        Me.FIO.Width = 200
        '
        'FULLPHONE
        '
        Me.FULLPHONE.DataPropertyName = "FULLPHONE"
        Me.FULLPHONE.HeaderText = "Телефон"
        Me.FULLPHONE.Name = "FULLPHONE"
        Me.FULLPHONE.ReadOnly = True
        '
        'Z1
        '
        Me.Z1.DataPropertyName = "Z1"
        Me.Z1.HeaderText = "Раз.1"
        Me.Z1.Name = "Z1"
        Me.Z1.Width = 50
        '
        'Z2
        '
        Me.Z2.DataPropertyName = "Z2"
        Me.Z2.HeaderText = "Раз.2"
        Me.Z2.Name = "Z2"
        Me.Z2.Width = 50
        '
        'Z3
        '
        Me.Z3.DataPropertyName = "Z3"
        Me.Z3.HeaderText = "Раз.3"
        Me.Z3.Name = "Z3"
        Me.Z3.Width = 50
        '
        'Z4
        '
        Me.Z4.DataPropertyName = "Z4"
        Me.Z4.HeaderText = "Раз.4"
        Me.Z4.Name = "Z4"
        Me.Z4.Width = 50
        '
        'Z5
        '
        Me.Z5.DataPropertyName = "Z5"
        Me.Z5.HeaderText = "Раз.5"
        Me.Z5.Name = "Z5"
        Me.Z5.Width = 50
        '
        'Z6
        '
        Me.Z6.DataPropertyName = "Z6"
        Me.Z6.HeaderText = "Раз.6"
        Me.Z6.Name = "Z6"
        Me.Z6.Width = 50
        '
        'Z7
        '
        Me.Z7.DataPropertyName = "Z7"
        Me.Z7.HeaderText = "Раз.7"
        Me.Z7.Name = "Z7"
        Me.Z7.Width = 50
        '
        'Z8
        '
        Me.Z8.DataPropertyName = "Z8"
        Me.Z8.HeaderText = "Раз.8"
        Me.Z8.Name = "Z8"
        Me.Z8.Width = 50
        '
        'OPTIONID
        '
        Me.OPTIONID.DataPropertyName = "OPTIONID"
        Me.OPTIONID.HeaderText = "OPTIONID"
        Me.OPTIONID.Name = "OPTIONID"
        Me.OPTIONID.Visible = False
        '
        'ContextMenuStrip
        '
        Me.ContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Add_ToolStripMenuItem, Me.ToolStripSeparator1, Me.Del_ToolStripMenuItem})
        Me.ContextMenuStrip.Name = "ContextMenuStrip"
        Me.ContextMenuStrip.Size = New System.Drawing.Size(210, 54)
        '
        'Add_ToolStripMenuItem
        '
        Me.Add_ToolStripMenuItem.Name = "Add_ToolStripMenuItem"
        Me.Add_ToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.Add_ToolStripMenuItem.Text = "Добавить ответсвенного"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(206, 6)
        '
        'Del_ToolStripMenuItem
        '
        Me.Del_ToolStripMenuItem.Name = "Del_ToolStripMenuItem"
        Me.Del_ToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.Del_ToolStripMenuItem.Text = "Удалить"
        '
        'ProgressBar
        '
        Me.ProgressBar.Depth = 0
        Me.ProgressBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar.Location = New System.Drawing.Point(6, 652)
        Me.ProgressBar.MouseState = MaterialSkin.MouseState.HOVER
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(822, 5)
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar.TabIndex = 4
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.CheckBox_Mob_App_Alarm_Btn)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupBox3.Location = New System.Drawing.Point(6, 353)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(822, 62)
        Me.GroupBox3.TabIndex = 5
        Me.GroupBox3.TabStop = False
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.Red
        Me.Label1.Location = New System.Drawing.Point(10, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(326, 33)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Внимание! Для доступа к мобильному приложению, нужно включить тревожную кнопку или " &
    "выбрать раздел!"
        '
        'CheckBox_Mob_App_Alarm_Btn
        '
        Me.CheckBox_Mob_App_Alarm_Btn.Dock = System.Windows.Forms.DockStyle.Right
        Me.CheckBox_Mob_App_Alarm_Btn.Location = New System.Drawing.Point(477, 19)
        Me.CheckBox_Mob_App_Alarm_Btn.Name = "CheckBox_Mob_App_Alarm_Btn"
        Me.CheckBox_Mob_App_Alarm_Btn.Size = New System.Drawing.Size(342, 40)
        Me.CheckBox_Mob_App_Alarm_Btn.TabIndex = 0
        Me.CheckBox_Mob_App_Alarm_Btn.Text = "Включить тревожную кнопку в мобильном прилодении"
        Me.CheckBox_Mob_App_Alarm_Btn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBox_Mob_App_Alarm_Btn.UseVisualStyleBackColor = True
        '
        'frmObjectCard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(834, 663)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.ProgressBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmObjectCard"
        Me.Padding = New System.Windows.Forms.Padding(6)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Карточка объекта"
        CType(Me.DataGridView_Object, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.DataGridView_Resp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' The designer defines no columns and hides the headers, so this grid shows only what its data
    ''' source supplies.
    ''' </summary>
    Friend WithEvents DataGridView_Object As DataGridView
    ''' <summary>
    ''' GroupBox1 fills the space left by the bottom-docked controls. Their order in Me.Controls
    ''' stacks them from the bottom: ProgressBar lowest, then GroupBox2, then GroupBox3.
    ''' </summary>
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    ''' <summary>
    ''' Columns fill from source columns with the same names. FIO and FULLPHONE are read-only, while
    ''' NUM and Z1 to Z8 stay editable.
    ''' </summary>
    Friend WithEvents DataGridView_Resp As DataGridView
    ''' <summary>
    ''' This field shadows the form's ContextMenuStrip property, so Me.ContextMenuStrip here means
    ''' this menu, which opens only over DataGridView_Resp.
    ''' </summary>
    Private WithEvents ContextMenuStrip As ContextMenuStrip
    Friend WithEvents Add_ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Del_ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    ''' <summary>
    ''' Marquee style animates without a Value, so it only marks activity.
    ''' </summary>
    Friend WithEvents ProgressBar As MaterialSkin.Controls.MaterialProgressBar
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents CheckBox_Mob_App_Alarm_Btn As CheckBox
    Friend WithEvents Label1 As Label
    ''' <summary>
    ''' Hidden but still bound, so each row keeps its ID.
    ''' </summary>
    Friend WithEvents ID As DataGridViewTextBoxColumn
    Friend WithEvents NUM As DataGridViewTextBoxColumn
    Friend WithEvents FIO As DataGridViewTextBoxColumn
    Friend WithEvents FULLPHONE As DataGridViewTextBoxColumn
    ''' <summary>
    ''' Z1 to Z8 bind by name to the data columns Z1 to Z8, one check box per partition.
    ''' </summary>
    Friend WithEvents Z1 As DataGridViewCheckBoxColumn
    Friend WithEvents Z2 As DataGridViewCheckBoxColumn
    Friend WithEvents Z3 As DataGridViewCheckBoxColumn
    Friend WithEvents Z4 As DataGridViewCheckBoxColumn
    Friend WithEvents Z5 As DataGridViewCheckBoxColumn
    Friend WithEvents Z6 As DataGridViewCheckBoxColumn
    Friend WithEvents Z7 As DataGridViewCheckBoxColumn
    Friend WithEvents Z8 As DataGridViewCheckBoxColumn
    ''' <summary>
    ''' Hidden and bound like ID, so each row carries its OPTIONID without showing it.
    ''' </summary>
    Friend WithEvents OPTIONID As DataGridViewTextBoxColumn
End Class
