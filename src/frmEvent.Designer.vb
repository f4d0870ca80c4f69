<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEvent
    Inherits System.Windows.Forms.Form

    'Required designer variable.
    Private components As System.ComponentModel.IContainer

    'Clean up any resources being used.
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

    'Required method for Designer support - do not modify
    'the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEvent))
        Me.DataGridView = New System.Windows.Forms.DataGridView()
        Me.ACOD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.E_DISC = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ProgressBar = New MaterialSkin.Controls.MaterialProgressBar()
        Me.ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuItem_Copy = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView
        '
        Me.DataGridView.AllowUserToAddRows = False
        Me.DataGridView.AllowUserToDeleteRows = False
        Me.DataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ACOD, Me.E_DISC})
        Me.DataGridView.ContextMenuStrip = Me.ContextMenuStrip
        Me.DataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView.Name = "DataGridView"
        Me.DataGridView.ReadOnly = True
        Me.DataGridView.RowTemplate.Height = 25
        Me.DataGridView.Size = New System.Drawing.Size(591, 605)
        Me.DataGridView.TabIndex = 0
        '
        'ACOD
        '
        Me.ACOD.DataPropertyName = "ACOD"
        Me.ACOD.HeaderText = "Код события"
        Me.ACOD.Name = "ACOD"
        Me.ACOD.ReadOnly = True
        '
        'E_DISC
        '
        Me.E_DISC.DataPropertyName = "E_DISC"
        Me.E_DISC.HeaderText = "Описание"
        Me.E_DISC.Name = "E_DISC"
        Me.E_DISC.ReadOnly = True
        Me.E_DISC.Width = 400
        '
        'ProgressBar
        '
        Me.ProgressBar.Depth = 0
        Me.ProgressBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar.Location = New System.Drawing.Point(0, 605)
        Me.ProgressBar.MouseState = MaterialSkin.MouseState.HOVER
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(591, 5)
        Me.ProgressBar.TabIndex = 1
        '
        'ContextMenuStrip
        '
        Me.ContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItem_Copy})
        Me.ContextMenuStrip.Name = "ContextMenuStrip"
        Me.ContextMenuStrip.Size = New System.Drawing.Size(274, 48)
        '
        'MenuItem_Copy
        '
        Me.MenuItem_Copy.Name = "MenuItem_Copy"
        Me.MenuItem_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.MenuItem_Copy.Size = New System.Drawing.Size(273, 22)
        Me.MenuItem_Copy.Text = "Копировать в буфер обмена"
        '
        'frmEvent
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0F, 15.0F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(591, 610)
        Me.Controls.Add(Me.DataGridView)
        Me.Controls.Add(Me.ProgressBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(607, 100)
        Me.Name = "frmEvent"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "События"
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Private WithEvents DataGridView As System.Windows.Forms.DataGridView
    Private WithEvents ProgressBar As MaterialSkin.Controls.MaterialProgressBar
    Private WithEvents ACOD As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents E_DISC As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents ContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Private WithEvents MenuItem_Copy As System.Windows.Forms.ToolStripMenuItem
End Class
