<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmConfigDraroVex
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigDraroVex))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.txb_Port1 = New System.Windows.Forms.TextBox()
        Me.txb_IP1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnTestIP1 = New System.Windows.Forms.Button()
        Me.btnTestIP2 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txb_Port2 = New System.Windows.Forms.TextBox()
        Me.txb_IP2 = New System.Windows.Forms.TextBox()
        Me.CheckBox_EnableDraroVex = New System.Windows.Forms.CheckBox()
        Me.Panel_Connect_Params = New System.Windows.Forms.Panel()
        Me.ProgressBar = New MaterialSkin.Controls.MaterialProgressBar()
        Me.Timer_Update_Log = New System.Windows.Forms.Timer(Me.components)
        Me.RichTextBox_Log = New System.Windows.Forms.RichTextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.Panel_Connect_Params.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(285, 172)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(127, 23)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Закрыть"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'txb_Port1
        '
        Me.txb_Port1.Location = New System.Drawing.Point(207, 35)
        Me.txb_Port1.Name = "txb_Port1"
        Me.txb_Port1.Size = New System.Drawing.Size(112, 23)
        Me.txb_Port1.TabIndex = 6
        '
        'txb_IP1
        '
        Me.txb_IP1.Location = New System.Drawing.Point(12, 34)
        Me.txb_IP1.Name = "txb_IP1"
        Me.txb_IP1.Size = New System.Drawing.Size(186, 23)
        Me.txb_IP1.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(162, 15)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Основной IP-адрес сервера:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(207, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 15)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Порт:"
        '
        'btnTestIP1
        '
        Me.btnTestIP1.Location = New System.Drawing.Point(325, 35)
        Me.btnTestIP1.Name = "btnTestIP1"
        Me.btnTestIP1.Size = New System.Drawing.Size(89, 23)
        Me.btnTestIP1.TabIndex = 9
        Me.btnTestIP1.Text = "Проверить "
        Me.btnTestIP1.UseVisualStyleBackColor = True
        '
        'btnTestIP2
        '
        Me.btnTestIP2.Location = New System.Drawing.Point(325, 94)
        Me.btnTestIP2.Name = "btnTestIP2"
        Me.btnTestIP2.Size = New System.Drawing.Size(89, 23)
        Me.btnTestIP2.TabIndex = 14
        Me.btnTestIP2.Text = "Проверить "
        Me.btnTestIP2.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(207, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 15)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Порт:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(15, 70)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(166, 15)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Резервный IP-адрес сервера:"
        '
        'txb_Port2
        '
        Me.txb_Port2.Location = New System.Drawing.Point(207, 94)
        Me.txb_Port2.Name = "txb_Port2"
        Me.txb_Port2.Size = New System.Drawing.Size(112, 23)
        Me.txb_Port2.TabIndex = 11
        '
        'txb_IP2
        '
        Me.txb_IP2.Location = New System.Drawing.Point(12, 94)
        Me.txb_IP2.Name = "txb_IP2"
        Me.txb_IP2.Size = New System.Drawing.Size(186, 23)
        Me.txb_IP2.TabIndex = 10
        '
        'CheckBox_EnableDraroVex
        '
        Me.CheckBox_EnableDraroVex.AutoSize = True
        Me.CheckBox_EnableDraroVex.Location = New System.Drawing.Point(12, 15)
        Me.CheckBox_EnableDraroVex.Name = "CheckBox_EnableDraroVex"
        Me.CheckBox_EnableDraroVex.Size = New System.Drawing.Size(291, 19)
        Me.CheckBox_EnableDraroVex.TabIndex = 16
        Me.CheckBox_EnableDraroVex.Text = "Включить передачу событий на сервер  DraroVex"
        Me.CheckBox_EnableDraroVex.UseVisualStyleBackColor = True
        '
        'Panel_Connect_Params
        '
        Me.Panel_Connect_Params.Controls.Add(Me.Label1)
        Me.Panel_Connect_Params.Controls.Add(Me.txb_IP1)
        Me.Panel_Connect_Params.Controls.Add(Me.txb_Port1)
        Me.Panel_Connect_Params.Controls.Add(Me.Label2)
        Me.Panel_Connect_Params.Controls.Add(Me.btnTestIP2)
        Me.Panel_Connect_Params.Controls.Add(Me.btnTestIP1)
        Me.Panel_Connect_Params.Controls.Add(Me.Label3)
        Me.Panel_Connect_Params.Controls.Add(Me.txb_IP2)
        Me.Panel_Connect_Params.Controls.Add(Me.Label4)
        Me.Panel_Connect_Params.Controls.Add(Me.txb_Port2)
        Me.Panel_Connect_Params.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel_Connect_Params.Location = New System.Drawing.Point(0, 127)
        Me.Panel_Connect_Params.Name = "Panel_Connect_Params"
        Me.Panel_Connect_Params.Size = New System.Drawing.Size(424, 129)
        Me.Panel_Connect_Params.TabIndex = 19
        '
        'ProgressBar
        '
        Me.ProgressBar.Depth = 0
        Me.ProgressBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar.Location = New System.Drawing.Point(0, 458)
        Me.ProgressBar.MouseState = MaterialSkin.MouseState.HOVER
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(424, 5)
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar.TabIndex = 20
        '
        'Timer_Update_Log
        '
        Me.Timer_Update_Log.Interval = 1000
        '
        'RichTextBox_Log
        '
        Me.RichTextBox_Log.BackColor = System.Drawing.SystemColors.Control
        Me.RichTextBox_Log.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox_Log.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox_Log.Location = New System.Drawing.Point(3, 19)
        Me.RichTextBox_Log.Name = "RichTextBox_Log"
        Me.RichTextBox_Log.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical
        Me.RichTextBox_Log.Size = New System.Drawing.Size(394, 104)
        Me.RichTextBox_Log.TabIndex = 21
        Me.RichTextBox_Log.Text = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RichTextBox_Log)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 40)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(400, 126)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Лог-соединений с сервером:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CheckBox_EnableDraroVex)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.btnClose)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 256)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(424, 202)
        Me.Panel1.TabIndex = 23
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.RichTextBox1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(9)
        Me.Panel2.Size = New System.Drawing.Size(424, 127)
        Me.Panel2.TabIndex = 24
        '
        'RichTextBox1
        '
        Me.RichTextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox1.Enabled = False
        Me.RichTextBox1.ForeColor = System.Drawing.Color.Red
        Me.RichTextBox1.Location = New System.Drawing.Point(9, 9)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(406, 109)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = resources.GetString("RichTextBox1.Text")
        '
        'frmConfigDraroVex
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(424, 463)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel_Connect_Params)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ProgressBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigDraroVex"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmConfigDraroVex"
        Me.Panel_Connect_Params.ResumeLayout(False)
        Me.Panel_Connect_Params.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnClose As Button
    Friend WithEvents txb_Port1 As TextBox
    Friend WithEvents txb_IP1 As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents btnTestIP1 As Button
    Friend WithEvents btnTestIP2 As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents txb_Port2 As TextBox
    Friend WithEvents txb_IP2 As TextBox
    Friend WithEvents CheckBox_EnableDraroVex As CheckBox
    Friend WithEvents Panel_Connect_Params As Panel
    Friend WithEvents ProgressBar As MaterialSkin.Controls.MaterialProgressBar
    Friend WithEvents Timer_Update_Log As Timer
    Friend WithEvents RichTextBox_Log As RichTextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents RichTextBox1 As RichTextBox
End Class
