<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MyConfigControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        lb_MODULNUM = New Label()
        Label1 = New Label()
        ComboBox1 = New ComboBox()
        SuspendLayout()
        ' 
        ' lb_MODULNUM
        ' 
        lb_MODULNUM.AutoSize = True
        lb_MODULNUM.Font = New Font("Segoe UI", 12F, FontStyle.Regular, GraphicsUnit.Point)
        lb_MODULNUM.ForeColor = SystemColors.ActiveCaptionText
        lb_MODULNUM.Location = New Point(22, 14)
        lb_MODULNUM.Name = "lb_MODULNUM"
        lb_MODULNUM.Size = New Size(55, 21)
        lb_MODULNUM.TabIndex = 2
        lb_MODULNUM.Text = "00000"
        ' 
        ' Label1
        ' 
        Label1.BackColor = SystemColors.HotTrack
        Label1.BorderStyle = BorderStyle.FixedSingle
        Label1.ForeColor = SystemColors.ActiveCaption
        Label1.Location = New Point(22, 40)
        Label1.Name = "Label1"
        Label1.Size = New Size(1336, 2)
        Label1.TabIndex = 3
        Label1.Text = "12"
        ' 
        ' ComboBox1
        ' 
        ComboBox1.FormattingEnabled = True
        ComboBox1.Location = New Point(93, 14)
        ComboBox1.Name = "ComboBox1"
        ComboBox1.Size = New Size(181, 23)
        ComboBox1.TabIndex = 4
        ' 
        ' MyConfigControl
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(ComboBox1)
        Controls.Add(Label1)
        Controls.Add(lb_MODULNUM)
        Name = "MyConfigControl"
        Size = New Size(1391, 49)
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents lb_MODULNUM As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ComboBox1 As ComboBox

End Class
