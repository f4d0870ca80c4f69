<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRespons
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim DataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(frmRespons))
        txb_fio = New TextBox()
        lbl_phone_num = New Label()
        lbl_fio = New Label()
        txb_Phone = New TextBox()
        DataGridView_Respon = New DataGridView()
        ID = New DataGridViewTextBoxColumn()
        PREFIX = New DataGridViewTextBoxColumn()
        PHONE = New DataGridViewTextBoxColumn()
        ADDRESS = New DataGridViewTextBoxColumn()
        P_PHONE = New DataGridViewTextBoxColumn()
        FIO = New DataGridViewTextBoxColumn()
        ToolStripMenuItem_Add = New ToolStripMenuItem()
        ToolStripMenuItem_Edit = New ToolStripMenuItem()
        ToolStripSeparator1 = New ToolStripSeparator()
        ToolStripMenuItem_Delete = New ToolStripMenuItem()
        GroupBox1 = New GroupBox()
        GroupBox_Data = New GroupBox()
        txb_refix = New TextBox()
        btn_search = New Button()
        txb_search = New TextBox()
        GroupBox3 = New GroupBox()
        GroupBox4 = New GroupBox()
        btnApplay = New Button()
        btnCancel = New Button()
        Panel1 = New Panel()
        ProgressBar1 = New MaterialSkin.Controls.MaterialProgressBar()
        Panel2 = New Panel()
        ContextMenuStrip1 = New ContextMenuStrip(components)
        ToolStripSeparator_Select = New ToolStripSeparator()
        ToolStripMenuItem_Select = New ToolStripMenuItem()
        CType(DataGridView_Respon, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox1.SuspendLayout()
        GroupBox_Data.SuspendLayout()
        GroupBox3.SuspendLayout()
        GroupBox4.SuspendLayout()
        Panel1.SuspendLayout()
        Panel2.SuspendLayout()
        ContextMenuStrip1.SuspendLayout()
        SuspendLayout()
        ' 
        ' txb_fio
        ' 
        txb_fio.Location = New Point(15, 32)
        txb_fio.Name = "txb_fio"
        txb_fio.Size = New Size(236, 23)
        txb_fio.TabIndex = 4
        ' 
        ' lbl_phone_num
        ' 
        lbl_phone_num.AutoSize = True
        lbl_phone_num.Location = New Point(262, 14)
        lbl_phone_num.Name = "lbl_phone_num"
        lbl_phone_num.Size = New Size(58, 15)
        lbl_phone_num.TabIndex = 3
        lbl_phone_num.Text = "Телефон:"
        ' 
        ' lbl_fio
        ' 
        lbl_fio.AutoSize = True
        lbl_fio.Location = New Point(15, 14)
        lbl_fio.Name = "lbl_fio"
        lbl_fio.Size = New Size(142, 15)
        lbl_fio.TabIndex = 2
        lbl_fio.Text = "Фамилия Имя Отчество:"
        ' 
        ' txb_Phone
        ' 
        txb_Phone.Location = New Point(309, 32)
        txb_Phone.Name = "txb_Phone"
        txb_Phone.Size = New Size(129, 23)
        txb_Phone.TabIndex = 6
        ' 
        ' DataGridView_Respon
        ' 
        DataGridView_Respon.AllowUserToAddRows = False
        DataGridView_Respon.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.BackColor = SystemColors.ControlLight
        DataGridView_Respon.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        DataGridView_Respon.BorderStyle = BorderStyle.None
        DataGridView_Respon.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
        DataGridView_Respon.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridView_Respon.Columns.AddRange(New DataGridViewColumn() {ID, PREFIX, PHONE, ADDRESS, P_PHONE, FIO})
        DataGridView_Respon.Dock = DockStyle.Fill
        DataGridView_Respon.Location = New Point(6, 22)
        DataGridView_Respon.MultiSelect = False
        DataGridView_Respon.Name = "DataGridView_Respon"
        DataGridView_Respon.ReadOnly = True
        DataGridView_Respon.RowHeadersWidth = 20
        DataGridView_Respon.RowTemplate.Height = 25
        DataGridView_Respon.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        DataGridView_Respon.Size = New Size(436, 362)
        DataGridView_Respon.TabIndex = 3
        ' 
        ' ID
        ' 
        ID.DataPropertyName = "ID"
        ID.HeaderText = "ID"
        ID.Name = "ID"
        ID.ReadOnly = True
        ID.Visible = False
        ' 
        ' PREFIX
        ' 
        PREFIX.DataPropertyName = "PREFIX"
        PREFIX.HeaderText = "PREFIX"
        PREFIX.Name = "PREFIX"
        PREFIX.ReadOnly = True
        PREFIX.Visible = False
        ' 
        ' PHONE
        ' 
        PHONE.DataPropertyName = "PHONE"
        PHONE.HeaderText = "PHONE"
        PHONE.Name = "PHONE"
        PHONE.ReadOnly = True
        PHONE.Visible = False
        ' 
        ' ADDRESS
        ' 
        ADDRESS.DataPropertyName = "ADDRESS"
        ADDRESS.HeaderText = "ADDRESS"
        ADDRESS.Name = "ADDRESS"
        ADDRESS.ReadOnly = True
        ADDRESS.Visible = False
        ' 
        ' P_PHONE
        ' 
        P_PHONE.DataPropertyName = "P_PHONE"
        P_PHONE.HeaderText = "Телефон"
        P_PHONE.Name = "P_PHONE"
        P_PHONE.ReadOnly = True
        P_PHONE.Width = 120
        ' 
        ' FIO
        ' 
        FIO.DataPropertyName = "FIO"
        FIO.HeaderText = "Ф.И.О"
        FIO.Name = "FIO"
        FIO.ReadOnly = True
        FIO.Width = 250
        ' 
        ' ToolStripMenuItem_Add
        ' 
        ToolStripMenuItem_Add.Name = "ToolStripMenuItem_Add"
        ToolStripMenuItem_Add.Size = New Size(154, 22)
        ToolStripMenuItem_Add.Text = "Добавить"
        ' 
        ' ToolStripMenuItem_Edit
        ' 
        ToolStripMenuItem_Edit.Name = "ToolStripMenuItem_Edit"
        ToolStripMenuItem_Edit.Size = New Size(154, 22)
        ToolStripMenuItem_Edit.Text = "Редактировать"
        ' 
        ' ToolStripSeparator1
        ' 
        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New Size(151, 6)
        ' 
        ' ToolStripMenuItem_Delete
        ' 
        ToolStripMenuItem_Delete.Name = "ToolStripMenuItem_Delete"
        ToolStripMenuItem_Delete.Size = New Size(154, 22)
        ToolStripMenuItem_Delete.Text = "Удалить"
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(DataGridView_Respon)
        GroupBox1.Dock = DockStyle.Fill
        GroupBox1.Location = New Point(10, 56)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Padding = New Padding(6)
        GroupBox1.Size = New Size(448, 390)
        GroupBox1.TabIndex = 6
        GroupBox1.TabStop = False
        ' 
        ' GroupBox_Data
        ' 
        GroupBox_Data.Controls.Add(txb_refix)
        GroupBox_Data.Controls.Add(lbl_fio)
        GroupBox_Data.Controls.Add(lbl_phone_num)
        GroupBox_Data.Controls.Add(txb_fio)
        GroupBox_Data.Controls.Add(txb_Phone)
        GroupBox_Data.Dock = DockStyle.Bottom
        GroupBox_Data.Enabled = False
        GroupBox_Data.Location = New Point(10, 446)
        GroupBox_Data.Name = "GroupBox_Data"
        GroupBox_Data.Size = New Size(448, 65)
        GroupBox_Data.TabIndex = 7
        GroupBox_Data.TabStop = False
        ' 
        ' txb_refix
        ' 
        txb_refix.Location = New Point(262, 32)
        txb_refix.Name = "txb_refix"
        txb_refix.Size = New Size(48, 23)
        txb_refix.TabIndex = 5
        txb_refix.Text = "+7"
        txb_refix.TextAlign = HorizontalAlignment.Center
        ' 
        ' btn_search
        ' 
        btn_search.Location = New Point(363, 19)
        btn_search.Name = "btn_search"
        btn_search.Size = New Size(75, 23)
        btn_search.TabIndex = 2
        btn_search.Text = "Поиск"
        btn_search.UseVisualStyleBackColor = True
        ' 
        ' txb_search
        ' 
        txb_search.Location = New Point(154, 19)
        txb_search.Name = "txb_search"
        txb_search.Size = New Size(203, 23)
        txb_search.TabIndex = 1
        ' 
        ' GroupBox3
        ' 
        GroupBox3.Controls.Add(btn_search)
        GroupBox3.Controls.Add(txb_search)
        GroupBox3.Dock = DockStyle.Top
        GroupBox3.Location = New Point(10, 2)
        GroupBox3.Margin = New Padding(3, 0, 3, 3)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Size = New Size(448, 54)
        GroupBox3.TabIndex = 8
        GroupBox3.TabStop = False
        ' 
        ' GroupBox4
        ' 
        GroupBox4.Controls.Add(btnApplay)
        GroupBox4.Controls.Add(btnCancel)
        GroupBox4.Dock = DockStyle.Bottom
        GroupBox4.Location = New Point(10, 511)
        GroupBox4.Name = "GroupBox4"
        GroupBox4.Size = New Size(448, 52)
        GroupBox4.TabIndex = 9
        GroupBox4.TabStop = False
        ' 
        ' btnApplay
        ' 
        btnApplay.Enabled = False
        btnApplay.Location = New Point(168, 19)
        btnApplay.Name = "btnApplay"
        btnApplay.Size = New Size(129, 23)
        btnApplay.TabIndex = 7
        btnApplay.Text = "Применить"
        btnApplay.UseVisualStyleBackColor = True
        ' 
        ' btnCancel
        ' 
        btnCancel.Location = New Point(303, 19)
        btnCancel.Name = "btnCancel"
        btnCancel.Size = New Size(135, 23)
        btnCancel.TabIndex = 8
        btnCancel.Tag = "0"
        btnCancel.Text = "Закрыть"
        btnCancel.UseVisualStyleBackColor = True
        ' 
        ' Panel1
        ' 
        Panel1.Controls.Add(ProgressBar1)
        Panel1.Dock = DockStyle.Bottom
        Panel1.Location = New Point(0, 573)
        Panel1.Margin = New Padding(0)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(468, 10)
        Panel1.TabIndex = 10
        ' 
        ' ProgressBar1
        ' 
        ProgressBar1.Depth = 0
        ProgressBar1.Dock = DockStyle.Bottom
        ProgressBar1.Location = New Point(0, 5)
        ProgressBar1.MouseState = MaterialSkin.MouseState.HOVER
        ProgressBar1.Name = "ProgressBar1"
        ProgressBar1.Size = New Size(468, 5)
        ProgressBar1.TabIndex = 0
        ' 
        ' Panel2
        ' 
        Panel2.Controls.Add(GroupBox1)
        Panel2.Controls.Add(GroupBox_Data)
        Panel2.Controls.Add(GroupBox3)
        Panel2.Controls.Add(GroupBox4)
        Panel2.Dock = DockStyle.Fill
        Panel2.Location = New Point(0, 0)
        Panel2.Name = "Panel2"
        Panel2.Padding = New Padding(10, 2, 10, 10)
        Panel2.Size = New Size(468, 573)
        Panel2.TabIndex = 11
        ' 
        ' ContextMenuStrip1
        ' 
        ContextMenuStrip1.Items.AddRange(New ToolStripItem() {ToolStripMenuItem_Add, ToolStripMenuItem_Edit, ToolStripSeparator_Select, ToolStripMenuItem_Select, ToolStripSeparator1, ToolStripMenuItem_Delete})
        ContextMenuStrip1.Name = "ContextMenuStrip"
        ContextMenuStrip1.Size = New Size(155, 104)
        ' 
        ' ToolStripSeparator_Select
        ' 
        ToolStripSeparator_Select.Name = "ToolStripSeparator_Select"
        ToolStripSeparator_Select.Size = New Size(151, 6)
        ' 
        ' ToolStripMenuItem_Select
        ' 
        ToolStripMenuItem_Select.ForeColor = Color.Green
        ToolStripMenuItem_Select.Name = "ToolStripMenuItem_Select"
        ToolStripMenuItem_Select.Size = New Size(154, 22)
        ToolStripMenuItem_Select.Text = "Выбрать"
        ' 
        ' frmRespons
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(468, 583)
        ContextMenuStrip = ContextMenuStrip1
        Controls.Add(Panel2)
        Controls.Add(Panel1)
        FormBorderStyle = FormBorderStyle.FixedSingle
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmRespons"
        StartPosition = FormStartPosition.CenterParent
        Text = "Абоненты"
        CType(DataGridView_Respon, ComponentModel.ISupportInitialize).EndInit()
        GroupBox1.ResumeLayout(False)
        GroupBox_Data.ResumeLayout(False)
        GroupBox_Data.PerformLayout()
        GroupBox3.ResumeLayout(False)
        GroupBox3.PerformLayout()
        GroupBox4.ResumeLayout(False)
        Panel1.ResumeLayout(False)
        Panel2.ResumeLayout(False)
        ContextMenuStrip1.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
    Friend WithEvents txb_fio As TextBox
    Friend WithEvents lbl_phone_num As Label
    Friend WithEvents lbl_fio As Label
    Friend WithEvents txb_Phone As TextBox
    Friend WithEvents DataGridView_Respon As DataGridView
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox_Data As GroupBox
    Friend WithEvents txb_refix As TextBox
    Friend WithEvents btn_search As Button
    Friend WithEvents txb_search As TextBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents btnApplay As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ProgressBar1 As MaterialSkin.Controls.MaterialProgressBar
    Friend WithEvents Panel2 As Panel
    Friend WithEvents ContextMenuStrip_Respon As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem_Add As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem_Edit As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripMenuItem_Delete As ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem_Select As ToolStripMenuItem
    Friend WithEvents ID As DataGridViewTextBoxColumn
    Friend WithEvents PREFIX As DataGridViewTextBoxColumn
    Friend WithEvents PHONE As DataGridViewTextBoxColumn
    Friend WithEvents ADDRESS As DataGridViewTextBoxColumn
    Friend WithEvents P_PHONE As DataGridViewTextBoxColumn
    Friend WithEvents FIO As DataGridViewTextBoxColumn
    Friend WithEvents ToolStripSeparator_Select As ToolStripSeparator
End Class
