<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKey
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
        TextBox_key = New TextBox()
        btnApplay = New Button()
        btnCansel = New Button()
        GroupBox1 = New GroupBox()
        GroupBox1.SuspendLayout()
        SuspendLayout()
        ' 
        ' TextBox_key
        ' 
        TextBox_key.Location = New Point(89, 22)
        TextBox_key.Name = "TextBox_key"
        TextBox_key.Size = New Size(249, 23)
        TextBox_key.TabIndex = 0
        ' 
        ' btnApplay
        ' 
        btnApplay.Location = New Point(101, 80)
        btnApplay.Name = "btnApplay"
        btnApplay.Size = New Size(128, 23)
        btnApplay.TabIndex = 1
        btnApplay.Text = "Применить"
        btnApplay.UseVisualStyleBackColor = True
        ' 
        ' btnCansel
        ' 
        btnCansel.Location = New Point(235, 80)
        btnCansel.Name = "btnCansel"
        btnCansel.Size = New Size(129, 23)
        btnCansel.TabIndex = 2
        btnCansel.Text = "Отмена"
        btnCansel.UseVisualStyleBackColor = True
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(TextBox_key)
        GroupBox1.Font = New Font("Segoe UI", 9F, FontStyle.Italic, GraphicsUnit.Point)
        GroupBox1.Location = New Point(12, 12)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(352, 62)
        GroupBox1.TabIndex = 3
        GroupBox1.TabStop = False
        GroupBox1.Text = "Введите номер ключа "
        ' 
        ' frmKey
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = btnCansel
        ClientSize = New Size(378, 109)
        Controls.Add(GroupBox1)
        Controls.Add(btnCansel)
        Controls.Add(btnApplay)
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmKey"
        StartPosition = FormStartPosition.CenterParent
        Text = "Ключ"
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        ResumeLayout(False)
    End Sub

    Friend WithEvents TextBox_key As TextBox
    Friend WithEvents btnApplay As Button
    Friend WithEvents btnCansel As Button
    Friend WithEvents GroupBox1 As GroupBox
End Class
