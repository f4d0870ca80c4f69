<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplashScreen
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
        lb_status = New Label()
        Timer = New System.Windows.Forms.Timer(components)
        Label1 = New Label()
        Label2 = New Label()
        ProgressBar = New System.Windows.Forms.ProgressBar()
        SuspendLayout()
        ' 
        ' lb_status
        ' 
        lb_status.Font = New Font("Segoe UI", 9.75F, FontStyle.Italic, GraphicsUnit.Point)
        lb_status.Location = New Point(30, 82)
        lb_status.Name = "lb_status"
        lb_status.Size = New Size(328, 18)
        lb_status.TabIndex = 1
        lb_status.Text = "Обмен данными с модулем..."
        lb_status.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' Timer
        ' 
        Timer.Enabled = True
        Timer.Interval = 1000
        ' 
        ' Label1
        ' 
        Label1.Font = New Font("Segoe UI", 12F, FontStyle.Bold, GraphicsUnit.Point)
        Label1.Location = New Point(3, 29)
        Label1.Name = "Label1"
        Label1.Size = New Size(381, 23)
        Label1.TabIndex = 2
        Label1.Text = "Raptor  ZenlaRia v1.0"
        Label1.TextAlign = ContentAlignment.MiddleCenter
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Font = New Font("Segoe UI", 8.25F, FontStyle.Italic, GraphicsUnit.Point)
        Label2.Location = New Point(195, 138)
        Label2.Name = "Label2"
        Label2.Size = New Size(180, 13)
        Label2.TabIndex = 3
        Label2.Text = "© 2024  ТОО «Northwind Labs»"
        ' 
        ' ProgressBar
        ' 
        ProgressBar.Location = New Point(30, 106)
        ProgressBar.Maximum = 9
        ProgressBar.Name = "ProgressBar"
        ProgressBar.Size = New Size(328, 10)
        ProgressBar.Style = ProgressBarStyle.Continuous
        ProgressBar.TabIndex = 4
        ' 
        ' frmSplashScreen
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.LightGray
        ClientSize = New Size(387, 160)
        Controls.Add(ProgressBar)
        Controls.Add(Label2)
        Controls.Add(Label1)
        Controls.Add(lb_status)
        FormBorderStyle = FormBorderStyle.None
        Name = "frmSplashScreen"
        StartPosition = FormStartPosition.CenterParent
        Text = "Загрузка...."
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents lb_status As Label
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
End Class
