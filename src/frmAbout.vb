' Окно "О программе": название, версия, описание и авторские права из My.Application.Info.
Public Class frmAbout
    Inherits Form

    Public Sub New()
        Text = $"О программе {My.Application.Info.Title}"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(380, 170)
        Dim info As New Label With {
            .Location = New Point(15, 15), .Size = New Size(350, 100),
            .Text = $"{My.Application.Info.ProductName}{vbCrLf}Версия: {My.Application.Info.Version}{vbCrLf}{My.Application.Info.Description}{vbCrLf}{My.Application.Info.Copyright}"}
        ' Setting DialogResult closes the dialog when this button is clicked.
        Dim btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(290, 130)}
        Controls.AddRange({info, btnOk})
        ' Makes the Enter key click OK.
        AcceptButton = btnOk
    End Sub
End Class
