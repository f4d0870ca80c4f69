<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSimRotation
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim dataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim dataGridViewCellStyle2 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim dataGridViewCellStyle3 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim dataGridViewCellStyle4 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim dataGridViewCellStyle5 As DataGridViewCellStyle = New DataGridViewCellStyle()
        pnlTop = New Panel()
        lblState = New Label()
        cmbState = New ComboBox()
        lblPeriod = New Label()
        cmbPeriod = New ComboBox()
        btnRefresh = New Button()
        btnExcel = New Button()
        pnlCounters = New FlowLayoutPanel()
        dgv = New DataGridView()
        ctxGrid = New ContextMenuStrip(components)
        Menu_Search = New ToolStripMenuItem()
        statusStrip = New StatusStrip()
        lblShown = New ToolStripStatusLabel()
        lblService = New ToolStripStatusLabel()
        lblHint = New ToolStripStatusLabel()
        lblUpdated = New ToolStripStatusLabel()
        pnlTimeline = New Panel()
        pnlRanges = New Panel()
        flowRanges = New FlowLayoutPanel()
        lblTimeline = New Label()
        timeline = New SimTimeline()
        splitTimeline = New Splitter()
        tmrTimeline = New Timer(components)
        pnlDevice = New Panel()
        pnlVerdict = New Panel()
        lblVerdict = New Label()
        pnlRotDetail = New Panel()
        tlpRotDetail = New TableLayoutPanel()
        lblRotHead = New Label()
        dgvRotations = New DataGridView()
        splitDevice = New Splitter()
        pnlTop.SuspendLayout()
        pnlTimeline.SuspendLayout()
        pnlRanges.SuspendLayout()
        pnlDevice.SuspendLayout()
        pnlRotDetail.SuspendLayout()
        pnlVerdict.SuspendLayout()
        CType(dgvRotations, ComponentModel.ISupportInitialize).BeginInit()
        CType(dgv, ComponentModel.ISupportInitialize).BeginInit()
        statusStrip.SuspendLayout()
        SuspendLayout()
        ' 
        ' pnlTop
        ' 
        pnlTop.Controls.Add(lblState)
        pnlTop.Controls.Add(cmbState)
        pnlTop.Controls.Add(lblPeriod)
        pnlTop.Controls.Add(cmbPeriod)
        pnlTop.Controls.Add(btnRefresh)
        pnlTop.Controls.Add(btnExcel)
        pnlTop.Dock = DockStyle.Top
        pnlTop.Location = New Point(0, 0)
        pnlTop.Name = "pnlTop"
        pnlTop.Padding = New Padding(10, 8, 10, 8)
        pnlTop.Size = New Size(1100, 42)
        pnlTop.TabIndex = 0
        ' 
        ' lblState
        ' 
        lblState.AutoSize = True
        lblState.Location = New Point(12, 12)
        lblState.Name = "lblState"
        lblState.Size = New Size(66, 15)
        lblState.TabIndex = 0
        lblState.Text = "Состояние"
        ' 
        ' cmbState
        ' 
        cmbState.DropDownStyle = ComboBoxStyle.DropDownList
        cmbState.Location = New Point(86, 8)
        cmbState.Name = "cmbState"
        cmbState.Size = New Size(160, 23)
        cmbState.TabIndex = 1
        ' 
        ' lblPeriod
        ' 
        lblPeriod.AutoSize = True
        lblPeriod.Location = New Point(262, 12)
        lblPeriod.Name = "lblPeriod"
        lblPeriod.Size = New Size(48, 15)
        lblPeriod.TabIndex = 2
        lblPeriod.Text = "Период"
        ' 
        ' cmbPeriod
        ' 
        cmbPeriod.DropDownStyle = ComboBoxStyle.DropDownList
        cmbPeriod.Location = New Point(316, 8)
        cmbPeriod.Name = "cmbPeriod"
        cmbPeriod.Size = New Size(130, 23)
        cmbPeriod.TabIndex = 3
        ' 
        ' btnRefresh
        ' 
        btnRefresh.Location = New Point(462, 7)
        btnRefresh.Name = "btnRefresh"
        btnRefresh.Size = New Size(96, 25)
        btnRefresh.TabIndex = 4
        btnRefresh.Text = "Обновить"
        btnRefresh.UseVisualStyleBackColor = True
        ' 
        ' btnExcel
        ' 
        btnExcel.Location = New Point(566, 7)
        btnExcel.Name = "btnExcel"
        btnExcel.Size = New Size(96, 25)
        btnExcel.TabIndex = 5
        btnExcel.Text = "В Excel"
        btnExcel.UseVisualStyleBackColor = True
        ' 
        ' pnlCounters
        ' 
        pnlCounters.BackColor = Color.White
        pnlCounters.Dock = DockStyle.Top
        pnlCounters.Location = New Point(0, 42)
        pnlCounters.Name = "pnlCounters"
        pnlCounters.Padding = New Padding(6, 4, 6, 4)
        pnlCounters.Size = New Size(1100, 54)
        pnlCounters.TabIndex = 1
        pnlCounters.WrapContents = False
        ' 
        ' dgv
        ' 
        dgv.AllowUserToAddRows = False
        dgv.AllowUserToDeleteRows = False
        dgv.AllowUserToResizeRows = False
        dgv.AllowUserToOrderColumns = True
        dgv.AllowUserToResizeColumns = False
        dataGridViewCellStyle1.BackColor = SystemColors.ControlLight
        dgv.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1
        dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        dgv.BackgroundColor = Color.White
        dgv.BorderStyle = BorderStyle.None
        dgv.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
        dgv.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.[Single]
        dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgv.EnableHeadersVisualStyles = False
        dataGridViewCellStyle2.BackColor = Color.White
        dataGridViewCellStyle2.ForeColor = Color.FromArgb(CByte(74), CByte(86), CByte(101))
        dataGridViewCellStyle2.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point)
        dataGridViewCellStyle2.Padding = New Padding(3, 4, 3, 4)
        dataGridViewCellStyle2.SelectionBackColor = Color.White
        dataGridViewCellStyle2.SelectionForeColor = Color.FromArgb(CByte(74), CByte(86), CByte(101))
        dgv.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle2
        dgv.GridColor = SystemColors.ControlLight
        dgv.Dock = DockStyle.Fill
        dgv.Location = New Point(0, 96)
        dgv.MultiSelect = False
        dgv.Name = "dgv"
        dgv.ReadOnly = True
        dgv.RowHeadersVisible = False
        dataGridViewCellStyle3.Font = New Font("Segoe UI", 9F, FontStyle.Regular, GraphicsUnit.Point)
        dataGridViewCellStyle3.ForeColor = SystemColors.WindowText
        dataGridViewCellStyle3.Padding = New Padding(3)
        dataGridViewCellStyle3.SelectionBackColor = Color.FromArgb(CByte(188), CByte(220), CByte(244))
        dataGridViewCellStyle3.SelectionForeColor = SystemColors.WindowText
        dgv.RowsDefaultCellStyle = dataGridViewCellStyle3
        dgv.RowTemplate.Height = 25
        dgv.ShowCellToolTips = False
        dgv.ShowEditingIcon = False
        dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgv.Size = New Size(1100, 458)
        dgv.TabIndex = 2
        dgv.ContextMenuStrip = ctxGrid
        ' 
        ' ctxGrid
        ' 
        ctxGrid.Items.AddRange(New ToolStripItem() {Menu_Search})
        ctxGrid.Name = "ctxGrid"
        ctxGrid.Size = New Size(160, 26)
        ' 
        ' Menu_Search
        ' 
        Menu_Search.Name = "Menu_Search"
        Menu_Search.ShortcutKeys = Keys.Control Or Keys.F
        Menu_Search.Size = New Size(159, 22)
        Menu_Search.Text = "Поиск"
        ' 
        ' statusStrip
        ' 
        statusStrip.Items.AddRange(New ToolStripItem() {lblShown, lblService, lblHint, lblUpdated})
        statusStrip.Location = New Point(0, 554)
        statusStrip.Name = "statusStrip"
        statusStrip.Size = New Size(1100, 22)
        statusStrip.TabIndex = 3
        ' 
        ' lblShown
        ' 
        lblShown.Name = "lblShown"
        lblShown.Size = New Size(0, 17)
        ' 
        ' lblService
        ' 
        lblService.Name = "lblService"
        lblService.Size = New Size(0, 17)
        lblService.Margin = New Padding(18, 3, 0, 2)
        ' 
        ' lblHint
        ' 
        lblHint.Name = "lblHint"
        lblHint.Size = New Size(220, 17)
        lblHint.Spring = True
        lblHint.Text = "Ctrl+F — поиск,  колесо и перетаскивание — масштаб ленты"
        lblHint.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' lblUpdated
        ' 
        lblUpdated.Name = "lblUpdated"
        lblUpdated.Size = New Size(0, 17)
        ' 
        ' pnlTimeline
        ' 
        pnlTimeline.BackColor = Color.White
        pnlTimeline.Controls.Add(timeline)
        pnlTimeline.Controls.Add(pnlRanges)
        pnlTimeline.Dock = DockStyle.Bottom
        pnlTimeline.Location = New Point(0, 424)
        pnlTimeline.MinimumSize = New Size(0, 106)
        pnlTimeline.Name = "pnlTimeline"
        pnlTimeline.Padding = New Padding(10, 4, 10, 4)
        pnlTimeline.Size = New Size(1100, 162)
        pnlTimeline.TabIndex = 4
        ' 
        ' pnlRanges
        ' 
        pnlRanges.BackColor = Color.White
        pnlRanges.Controls.Add(lblTimeline)
        pnlRanges.Controls.Add(flowRanges)
        pnlRanges.Dock = DockStyle.Top
        pnlRanges.Location = New Point(10, 4)
        pnlRanges.Name = "pnlRanges"
        pnlRanges.Padding = New Padding(0, 2, 0, 3)
        pnlRanges.Size = New Size(1080, 32)
        pnlRanges.TabIndex = 0
        ' 
        ' flowRanges
        ' 
        flowRanges.BackColor = Color.White
        flowRanges.Dock = DockStyle.Right
        flowRanges.FlowDirection = FlowDirection.RightToLeft
        flowRanges.Location = New Point(620, 2)
        flowRanges.Name = "flowRanges"
        flowRanges.Size = New Size(460, 27)
        flowRanges.TabIndex = 1
        flowRanges.WrapContents = False
        ' 
        ' lblTimeline
        ' 
        lblTimeline.Dock = DockStyle.Fill
        lblTimeline.ForeColor = Color.FromArgb(CByte(122), CByte(134), CByte(149))
        lblTimeline.Location = New Point(0, 2)
        lblTimeline.Name = "lblTimeline"
        lblTimeline.Size = New Size(620, 27)
        lblTimeline.TabIndex = 0
        lblTimeline.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' timeline
        ' 
        timeline.BackColor = Color.White
        timeline.Dock = DockStyle.Fill
        timeline.Location = New Point(10, 36)
        timeline.Name = "timeline"
        timeline.Size = New Size(1080, 122)
        timeline.TabIndex = 1
        ' 
        ' splitTimeline
        ' 
        splitTimeline.BackColor = SystemColors.ControlLight
        splitTimeline.Dock = DockStyle.Bottom
        splitTimeline.Location = New Point(0, 421)
        splitTimeline.MinExtra = 120
        splitTimeline.MinSize = 70
        splitTimeline.Name = "splitTimeline"
        splitTimeline.Size = New Size(1100, 3)
        splitTimeline.TabIndex = 5
        splitTimeline.TabStop = False
        ' 
        ' tmrTimeline
        ' 
        tmrTimeline.Interval = 350
        ' 
        ' pnlDevice
        ' 
        pnlDevice.BackColor = Color.FromArgb(CByte(247), CByte(249), CByte(251))
        pnlDevice.Controls.Add(pnlVerdict)
        pnlDevice.Controls.Add(pnlRotDetail)
        pnlDevice.Controls.Add(dgvRotations)
        pnlDevice.Dock = DockStyle.Right
        pnlDevice.Location = New Point(756, 96)
        pnlDevice.MinimumSize = New Size(280, 0)
        pnlDevice.Name = "pnlDevice"
        pnlDevice.Size = New Size(344, 328)
        pnlDevice.TabIndex = 6
        ' 
        ' pnlVerdict
        ' 
        pnlVerdict.AutoSize = True
        pnlVerdict.AutoSizeMode = AutoSizeMode.GrowAndShrink
        pnlVerdict.Controls.Add(lblVerdict)
        pnlVerdict.Dock = DockStyle.Bottom
        pnlVerdict.Location = New Point(0, 272)
        pnlVerdict.Name = "pnlVerdict"
        pnlVerdict.Size = New Size(344, 56)
        pnlVerdict.TabIndex = 3
        ' 
        ' lblVerdict
        ' 
        lblVerdict.AutoSize = True
        lblVerdict.Dock = DockStyle.Top
        lblVerdict.ForeColor = Color.FromArgb(CByte(74), CByte(86), CByte(101))
        lblVerdict.Location = New Point(0, 0)
        lblVerdict.MaximumSize = New Size(320, 0)
        lblVerdict.Name = "lblVerdict"
        lblVerdict.Padding = New Padding(12, 10, 12, 12)
        lblVerdict.Size = New Size(320, 56)
        lblVerdict.TabIndex = 0
        ' 
        ' pnlRotDetail
        ' 
        pnlRotDetail.AutoSize = True
        pnlRotDetail.AutoSizeMode = AutoSizeMode.GrowAndShrink
        pnlRotDetail.Controls.Add(tlpRotDetail)
        pnlRotDetail.Controls.Add(lblRotHead)
        pnlRotDetail.Dock = DockStyle.Bottom
        pnlRotDetail.Location = New Point(0, 182)
        pnlRotDetail.Name = "pnlRotDetail"
        pnlRotDetail.Padding = New Padding(12, 8, 12, 8)
        pnlRotDetail.Size = New Size(344, 90)
        pnlRotDetail.TabIndex = 2
        ' 
        ' tlpRotDetail
        ' 
        tlpRotDetail.AutoSize = True
        tlpRotDetail.AutoSizeMode = AutoSizeMode.GrowAndShrink
        tlpRotDetail.ColumnCount = 2
        tlpRotDetail.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tlpRotDetail.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        tlpRotDetail.Dock = DockStyle.Top
        tlpRotDetail.Location = New Point(12, 26)
        tlpRotDetail.Name = "tlpRotDetail"
        tlpRotDetail.RowCount = 0
        tlpRotDetail.Size = New Size(320, 56)
        tlpRotDetail.TabIndex = 1
        ' 
        ' lblRotHead
        ' 
        lblRotHead.AutoSize = True
        lblRotHead.Dock = DockStyle.Top
        lblRotHead.Font = New Font("Segoe UI", 8F, FontStyle.Bold, GraphicsUnit.Point)
        lblRotHead.ForeColor = Color.FromArgb(CByte(122), CByte(134), CByte(149))
        lblRotHead.Location = New Point(12, 8)
        lblRotHead.Name = "lblRotHead"
        lblRotHead.Padding = New Padding(0, 0, 0, 5)
        lblRotHead.Size = New Size(320, 18)
        lblRotHead.TabIndex = 0
        ' 
        ' dgvRotations
        ' 
        dgvRotations.AllowUserToAddRows = False
        dgvRotations.AllowUserToDeleteRows = False
        dgvRotations.AllowUserToResizeRows = False
        dgvRotations.AllowUserToResizeColumns = False
        dgvRotations.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        dgvRotations.BackgroundColor = Color.White
        dgvRotations.BorderStyle = BorderStyle.None
        dgvRotations.CellBorderStyle = DataGridViewCellBorderStyle.SingleHorizontal
        dgvRotations.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.[Single]
        dgvRotations.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvRotations.EnableHeadersVisualStyles = False
        dataGridViewCellStyle4.BackColor = Color.White
        dataGridViewCellStyle4.ForeColor = Color.FromArgb(CByte(74), CByte(86), CByte(101))
        dataGridViewCellStyle4.Font = New Font("Segoe UI", 8.25F, FontStyle.Regular, GraphicsUnit.Point)
        dataGridViewCellStyle4.Padding = New Padding(2, 2, 2, 2)
        dataGridViewCellStyle4.SelectionBackColor = Color.White
        dataGridViewCellStyle4.SelectionForeColor = Color.FromArgb(CByte(74), CByte(86), CByte(101))
        dgvRotations.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle4
        dgvRotations.Dock = DockStyle.Fill
        dgvRotations.GridColor = SystemColors.ControlLight
        dgvRotations.Location = New Point(0, 62)
        dgvRotations.MultiSelect = False
        dgvRotations.Name = "dgvRotations"
        dgvRotations.ReadOnly = True
        dgvRotations.RowHeadersVisible = False
        dataGridViewCellStyle5.BackColor = Color.White
        dataGridViewCellStyle5.Font = New Font("Segoe UI", 8.75F, FontStyle.Regular, GraphicsUnit.Point)
        dataGridViewCellStyle5.ForeColor = SystemColors.WindowText
        dataGridViewCellStyle5.Padding = New Padding(2)
        dataGridViewCellStyle5.SelectionBackColor = Color.FromArgb(CByte(224), CByte(238), CByte(249))
        dataGridViewCellStyle5.SelectionForeColor = SystemColors.WindowText
        dgvRotations.RowsDefaultCellStyle = dataGridViewCellStyle5
        dgvRotations.RowTemplate.Height = 23
        dgvRotations.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvRotations.ShowCellToolTips = False
        dgvRotations.Size = New Size(344, 120)
        dgvRotations.TabIndex = 1
        ' 
        ' splitDevice
        ' 
        splitDevice.BackColor = SystemColors.ControlLight
        splitDevice.Dock = DockStyle.Right
        splitDevice.Location = New Point(753, 96)
        splitDevice.MinExtra = 420
        splitDevice.MinSize = 280
        splitDevice.Name = "splitDevice"
        splitDevice.Size = New Size(3, 328)
        splitDevice.TabIndex = 7
        splitDevice.TabStop = False
        ' 
        ' frmSimRotation
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1100, 576)
        Controls.Add(dgv)
        Controls.Add(splitDevice)
        Controls.Add(pnlDevice)
        Controls.Add(splitTimeline)
        Controls.Add(pnlTimeline)
        Controls.Add(pnlCounters)
        Controls.Add(pnlTop)
        Controls.Add(statusStrip)
        MaximizeBox = True
        MinimizeBox = False
        MinimumSize = New Size(900, 400)
        Name = "frmSimRotation"
        StartPosition = FormStartPosition.CenterParent
        Text = "Ротация SIM"
        pnlTop.ResumeLayout(False)
        pnlTop.PerformLayout()
        pnlRanges.ResumeLayout(False)
        pnlTimeline.ResumeLayout(False)
        CType(dgvRotations, ComponentModel.ISupportInitialize).EndInit()
        pnlRotDetail.ResumeLayout(False)
        pnlRotDetail.PerformLayout()
        pnlVerdict.ResumeLayout(False)
        pnlVerdict.PerformLayout()
        pnlDevice.ResumeLayout(False)
        pnlDevice.PerformLayout()
        CType(dgv, ComponentModel.ISupportInitialize).EndInit()
        statusStrip.ResumeLayout(False)
        statusStrip.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents pnlTop As Panel
    Friend WithEvents lblState As Label
    Friend WithEvents cmbState As ComboBox
    Friend WithEvents lblPeriod As Label
    Friend WithEvents cmbPeriod As ComboBox
    Friend WithEvents btnRefresh As Button
    Friend WithEvents btnExcel As Button
    Friend WithEvents pnlCounters As FlowLayoutPanel
    Friend WithEvents dgv As DataGridView
    Friend WithEvents ctxGrid As ContextMenuStrip
    Friend WithEvents Menu_Search As ToolStripMenuItem
    Friend WithEvents statusStrip As StatusStrip
    Friend WithEvents lblShown As ToolStripStatusLabel
    Friend WithEvents lblService As ToolStripStatusLabel
    Friend WithEvents lblHint As ToolStripStatusLabel
    Friend WithEvents lblUpdated As ToolStripStatusLabel
    Friend WithEvents pnlTimeline As Panel
    Friend WithEvents pnlRanges As Panel
    Friend WithEvents flowRanges As FlowLayoutPanel
    Friend WithEvents lblTimeline As Label
    Friend WithEvents timeline As SimTimeline
    Friend WithEvents splitTimeline As Splitter
    Friend WithEvents tmrTimeline As Timer
    Friend WithEvents pnlDevice As Panel
    Friend WithEvents dgvRotations As DataGridView
    Friend WithEvents pnlRotDetail As Panel
    Friend WithEvents lblRotHead As Label
    Friend WithEvents tlpRotDetail As TableLayoutPanel
    Friend WithEvents pnlVerdict As Panel
    Friend WithEvents lblVerdict As Label
    Friend WithEvents splitDevice As Splitter
End Class
