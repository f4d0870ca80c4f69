Imports ZenlaRia
Namespace DraroVex_Admin
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMobileApp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMobileApp))
        GroupBox1 = New GroupBox()
        btnOk = New Button()
        btnClose = New Button()
        PanelSettings = New GroupBox()
        Label3 = New Label()
        TextBox_value_4 = New TextBox()
        TextBox_value_3 = New TextBox()
        TextBox_value_2 = New TextBox()
        TextBox_value_1 = New TextBox()
        TextBox_type_4 = New TextBox()
        TextBox_type_3 = New TextBox()
        btnLoadImage = New Button()
        Label2 = New Label()
        PictureBox_logo = New PictureBox()
        TextBox_type_2 = New TextBox()
        TextBox_type_1 = New TextBox()
        TextBox_Org_Name = New TextBox()
        Label1 = New Label()
        ProgressBar = New MaterialSkin.Controls.MaterialProgressBar()
        GroupBox1.SuspendLayout()
        PanelSettings.SuspendLayout()
        CType(PictureBox_logo, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(btnOk)
        GroupBox1.Controls.Add(btnClose)
        GroupBox1.Dock = DockStyle.Bottom
        GroupBox1.Location = New Point(5, 395)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(428, 55)
        GroupBox1.TabIndex = 0
        GroupBox1.TabStop = False
        ' 
        ' btnOk
        ' 
        btnOk.Location = New Point(129, 20)
        btnOk.Name = "btnOk"
        btnOk.Size = New Size(140, 23)
        btnOk.TabIndex = 1
        btnOk.Text = "Сохранить"
        btnOk.UseVisualStyleBackColor = True
        ' 
        ' btnClose
        ' 
        btnClose.Location = New Point(275, 20)
        btnClose.Name = "btnClose"
        btnClose.Size = New Size(140, 23)
        btnClose.TabIndex = 0
        btnClose.Text = "Закрыть"
        btnClose.UseVisualStyleBackColor = True
        ' 
        ' PanelSettings
        ' 
        PanelSettings.Controls.Add(Label3)
        PanelSettings.Controls.Add(TextBox_value_4)
        PanelSettings.Controls.Add(TextBox_value_3)
        PanelSettings.Controls.Add(TextBox_value_2)
        PanelSettings.Controls.Add(TextBox_value_1)
        PanelSettings.Controls.Add(TextBox_type_4)
        PanelSettings.Controls.Add(TextBox_type_3)
        PanelSettings.Controls.Add(btnLoadImage)
        PanelSettings.Controls.Add(Label2)
        PanelSettings.Controls.Add(PictureBox_logo)
        PanelSettings.Controls.Add(TextBox_type_2)
        PanelSettings.Controls.Add(TextBox_type_1)
        PanelSettings.Controls.Add(TextBox_Org_Name)
        PanelSettings.Controls.Add(Label1)
        PanelSettings.Dock = DockStyle.Fill
        PanelSettings.Enabled = False
        PanelSettings.Location = New Point(5, 5)
        PanelSettings.Name = "PanelSettings"
        PanelSettings.Size = New Size(428, 390)
        PanelSettings.TabIndex = 1
        PanelSettings.TabStop = False
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(19, 245)
        Label3.Name = "Label3"
        Label3.Size = New Size(147, 15)
        Label3.TabIndex = 13
        Label3.Text = "Контактная информация:"
        ' 
        ' TextBox_value_4
        ' 
        TextBox_value_4.BorderStyle = BorderStyle.FixedSingle
        TextBox_value_4.Location = New Point(195, 350)
        TextBox_value_4.MaxLength = 40
        TextBox_value_4.Name = "TextBox_value_4"
        TextBox_value_4.Size = New Size(220, 23)
        TextBox_value_4.TabIndex = 9
        ' 
        ' TextBox_value_3
        ' 
        TextBox_value_3.BorderStyle = BorderStyle.FixedSingle
        TextBox_value_3.Location = New Point(195, 321)
        TextBox_value_3.MaxLength = 40
        TextBox_value_3.Name = "TextBox_value_3"
        TextBox_value_3.Size = New Size(220, 23)
        TextBox_value_3.TabIndex = 8
        ' 
        ' TextBox_value_2
        ' 
        TextBox_value_2.BorderStyle = BorderStyle.FixedSingle
        TextBox_value_2.Location = New Point(195, 292)
        TextBox_value_2.MaxLength = 40
        TextBox_value_2.Name = "TextBox_value_2"
        TextBox_value_2.Size = New Size(220, 23)
        TextBox_value_2.TabIndex = 7
        ' 
        ' TextBox_value_1
        ' 
        TextBox_value_1.BorderStyle = BorderStyle.FixedSingle
        TextBox_value_1.Location = New Point(195, 263)
        TextBox_value_1.MaxLength = 40
        TextBox_value_1.Name = "TextBox_value_1"
        TextBox_value_1.Size = New Size(220, 23)
        TextBox_value_1.TabIndex = 6
        ' 
        ' TextBox_type_4
        ' 
        TextBox_type_4.BorderStyle = BorderStyle.FixedSingle
        TextBox_type_4.Location = New Point(19, 350)
        TextBox_type_4.MaxLength = 20
        TextBox_type_4.Name = "TextBox_type_4"
        TextBox_type_4.Size = New Size(170, 23)
        TextBox_type_4.TabIndex = 5
        TextBox_type_4.Text = "Адрес:"
        ' 
        ' TextBox_type_3
        ' 
        TextBox_type_3.BorderStyle = BorderStyle.FixedSingle
        TextBox_type_3.Location = New Point(19, 321)
        TextBox_type_3.MaxLength = 20
        TextBox_type_3.Name = "TextBox_type_3"
        TextBox_type_3.Size = New Size(170, 23)
        TextBox_type_3.TabIndex = 4
        TextBox_type_3.Text = "E-mail:"
        ' 
        ' btnLoadImage
        ' 
        btnLoadImage.Location = New Point(19, 152)
        btnLoadImage.Name = "btnLoadImage"
        btnLoadImage.Size = New Size(170, 23)
        btnLoadImage.TabIndex = 6
        btnLoadImage.Text = "Выбрать файл"
        btnLoadImage.UseVisualStyleBackColor = True
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(16, 196)
        Label2.Name = "Label2"
        Label2.Size = New Size(136, 15)
        Label2.TabIndex = 5
        Label2.Text = "Название организации:"
        ' 
        ' PictureBox_logo
        ' 
        PictureBox_logo.BorderStyle = BorderStyle.FixedSingle
        PictureBox_logo.Location = New Point(19, 30)
        PictureBox_logo.MaximumSize = New Size(170, 116)
        PictureBox_logo.Name = "PictureBox_logo"
        PictureBox_logo.Size = New Size(170, 116)
        PictureBox_logo.TabIndex = 4
        PictureBox_logo.TabStop = False
        ' 
        ' TextBox_type_2
        ' 
        TextBox_type_2.BorderStyle = BorderStyle.FixedSingle
        TextBox_type_2.Location = New Point(19, 292)
        TextBox_type_2.MaxLength = 20
        TextBox_type_2.Name = "TextBox_type_2"
        TextBox_type_2.Size = New Size(170, 23)
        TextBox_type_2.TabIndex = 3
        TextBox_type_2.Text = "Тел.:"
        ' 
        ' TextBox_type_1
        ' 
        TextBox_type_1.BorderStyle = BorderStyle.FixedSingle
        TextBox_type_1.Location = New Point(19, 263)
        TextBox_type_1.MaxLength = 20
        TextBox_type_1.Name = "TextBox_type_1"
        TextBox_type_1.Size = New Size(170, 23)
        TextBox_type_1.TabIndex = 2
        TextBox_type_1.Text = "Тел.:"
        ' 
        ' TextBox_Org_Name
        ' 
        TextBox_Org_Name.BorderStyle = BorderStyle.FixedSingle
        TextBox_Org_Name.Location = New Point(19, 214)
        TextBox_Org_Name.MaxLength = 30
        TextBox_Org_Name.Name = "TextBox_Org_Name"
        TextBox_Org_Name.Size = New Size(396, 23)
        TextBox_Org_Name.TabIndex = 1
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(16, 12)
        Label1.Name = "Label1"
        Label1.Size = New Size(56, 15)
        Label1.TabIndex = 0
        Label1.Text = "Логотип:"
        ' 
        ' ProgressBar
        ' 
        ProgressBar.Depth = 0
        ProgressBar.Dock = DockStyle.Bottom
        ProgressBar.Location = New Point(5, 450)
        ProgressBar.MouseState = MaterialSkin.MouseState.HOVER
        ProgressBar.Name = "ProgressBar"
        ProgressBar.Size = New Size(428, 5)
        ProgressBar.TabIndex = 2
        ' 
        ' frmMobileApp
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = btnClose
        ClientSize = New Size(438, 460)
        Controls.Add(PanelSettings)
        Controls.Add(GroupBox1)
        Controls.Add(ProgressBar)
        FormBorderStyle = FormBorderStyle.FixedSingle
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        MaximizeBox = False
        MinimizeBox = False
        Name = "frmMobileApp"
        Padding = New Padding(5)
        StartPosition = FormStartPosition.CenterParent
        Text = "Настрока мобильного прилодения"
        GroupBox1.ResumeLayout(False)
        PanelSettings.ResumeLayout(False)
        PanelSettings.PerformLayout()
        CType(PictureBox_logo, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents btnClose As Button
    Friend WithEvents PanelSettings As GroupBox
    Friend WithEvents TextBox_type_2 As TextBox
    Friend WithEvents TextBox_type_1 As TextBox
    Friend WithEvents TextBox_Org_Name As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btnOk As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents PictureBox_logo As PictureBox
    Friend WithEvents btnLoadImage As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBox_value_4 As TextBox
    Friend WithEvents TextBox_value_3 As TextBox
    Friend WithEvents TextBox_value_2 As TextBox
    Friend WithEvents TextBox_value_1 As TextBox
    Friend WithEvents TextBox_type_4 As TextBox
    Friend WithEvents TextBox_type_3 As TextBox
    Friend WithEvents ProgressBar As MaterialSkin.Controls.MaterialProgressBar
End Class
End Namespace
