<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSimRotationConfig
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
        Me.components = New System.ComponentModel.Container()
        Me.grpRotation = New System.Windows.Forms.GroupBox()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.lblPeriod = New System.Windows.Forms.Label()
        Me.numPeriod = New System.Windows.Forms.NumericUpDown()
        Me.lblPeriodUnit = New System.Windows.Forms.Label()
        Me.lblMode = New System.Windows.Forms.Label()
        Me.cmbMode = New System.Windows.Forms.ComboBox()
        Me.lblModeHint = New System.Windows.Forms.Label()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.sepButtons = New System.Windows.Forms.Panel()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grpRotation.SuspendLayout()
        CType(Me.numPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpRotation
        '
        Me.grpRotation.Controls.Add(Me.chkEnabled)
        Me.grpRotation.Controls.Add(Me.lblPeriod)
        Me.grpRotation.Controls.Add(Me.numPeriod)
        Me.grpRotation.Controls.Add(Me.lblPeriodUnit)
        Me.grpRotation.Controls.Add(Me.lblMode)
        Me.grpRotation.Controls.Add(Me.cmbMode)
        Me.grpRotation.Controls.Add(Me.lblModeHint)
        Me.grpRotation.Location = New System.Drawing.Point(12, 12)
        Me.grpRotation.Name = "grpRotation"
        Me.grpRotation.Size = New System.Drawing.Size(396, 224)
        Me.grpRotation.TabIndex = 0
        Me.grpRotation.TabStop = False
        Me.grpRotation.Text = "Ротация"
        '
        'chkEnabled
        '
        Me.chkEnabled.AutoSize = True
        Me.chkEnabled.Location = New System.Drawing.Point(16, 26)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.Size = New System.Drawing.Size(163, 19)
        Me.chkEnabled.TabIndex = 0
        Me.chkEnabled.Text = "Включить ротацию SIM"
        Me.chkEnabled.UseVisualStyleBackColor = True
        '
        'lblPeriod
        '
        Me.lblPeriod.AutoSize = True
        Me.lblPeriod.Location = New System.Drawing.Point(34, 60)
        Me.lblPeriod.Name = "lblPeriod"
        Me.lblPeriod.Size = New System.Drawing.Size(45, 15)
        Me.lblPeriod.TabIndex = 1
        Me.lblPeriod.Text = "Период"
        '
        'numPeriod
        '
        Me.numPeriod.Location = New System.Drawing.Point(126, 57)
        Me.numPeriod.Maximum = New Decimal(New Integer() {31, 0, 0, 0})
        Me.numPeriod.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPeriod.Name = "numPeriod"
        Me.numPeriod.Size = New System.Drawing.Size(62, 23)
        Me.numPeriod.TabIndex = 2
        Me.numPeriod.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numPeriod.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'lblPeriodUnit
        '
        Me.lblPeriodUnit.AutoSize = True
        Me.lblPeriodUnit.Location = New System.Drawing.Point(194, 60)
        Me.lblPeriodUnit.Name = "lblPeriodUnit"
        Me.lblPeriodUnit.Size = New System.Drawing.Size(38, 15)
        Me.lblPeriodUnit.TabIndex = 3
        Me.lblPeriodUnit.Text = "суток"
        '
        'lblMode
        '
        Me.lblMode.AutoSize = True
        Me.lblMode.Location = New System.Drawing.Point(34, 94)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(44, 15)
        Me.lblMode.TabIndex = 4
        Me.lblMode.Text = "Режим"
        '
        'cmbMode
        '
        Me.cmbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMode.Location = New System.Drawing.Point(126, 91)
        Me.cmbMode.Name = "cmbMode"
        Me.cmbMode.Size = New System.Drawing.Size(252, 23)
        Me.cmbMode.TabIndex = 5
        '
        'lblModeHint
        '
        Me.lblModeHint.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(107, Byte), Integer), CType(CType(120, Byte), Integer))
        Me.lblModeHint.Location = New System.Drawing.Point(126, 120)
        Me.lblModeHint.Name = "lblModeHint"
        Me.lblModeHint.Size = New System.Drawing.Size(252, 94)
        Me.lblModeHint.TabIndex = 6
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnSave)
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Controls.Add(Me.sepButtons)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 202)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(420, 48)
        Me.pnlButtons.TabIndex = 1
        '
        'sepButtons
        '
        Me.sepButtons.BackColor = System.Drawing.SystemColors.ControlDark
        Me.sepButtons.Dock = System.Windows.Forms.DockStyle.Top
        Me.sepButtons.Location = New System.Drawing.Point(0, 0)
        Me.sepButtons.Name = "sepButtons"
        Me.sepButtons.Size = New System.Drawing.Size(420, 1)
        Me.sepButtons.TabIndex = 0
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(224, 12)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(88, 26)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "Сохранить"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(320, 12)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 26)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Отмена"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmSimRotationConfig
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(420, 296)
        Me.Controls.Add(Me.grpRotation)
        Me.Controls.Add(Me.pnlButtons)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSimRotationConfig"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Настройка ротации SIM"
        Me.grpRotation.ResumeLayout(False)
        Me.grpRotation.PerformLayout()
        CType(Me.numPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grpRotation As GroupBox
    Friend WithEvents chkEnabled As CheckBox
    Friend WithEvents lblPeriod As Label
    Friend WithEvents numPeriod As NumericUpDown
    Friend WithEvents lblPeriodUnit As Label
    Friend WithEvents lblMode As Label
    Friend WithEvents cmbMode As ComboBox
    Friend WithEvents lblModeHint As Label
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents sepButtons As Panel
    Friend WithEvents btnSave As Button
    Friend WithEvents btnCancel As Button
End Class
