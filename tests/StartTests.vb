''' <summary>
''' Checks what the shared fixture saw when login appeared: Single() requires exactly one frmMain
''' and one frmLogin, frmMain must be the project's default instance, and login was modal.
''' </summary>
<Collection("Program")>
Public Class StartTests
    Private ReadOnly program As ProgramFixture

    Public Sub New(fixture As ProgramFixture)
        program = fixture
    End Sub

    <Fact>
    Public Sub Start_OpensMainWindowWithLoginDialogInFront()
        Dim main = program.StartForms.OfType(Of frmMain).Single()
        Dim login = program.StartForms.OfType(Of frmLogin).Single()
        Assert.Same(main, OnUi(Function() ZenlaRia.My.MyProject.Forms.frmMain))
        Assert.True(program.LoginWasModal)
        Assert.Contains("ZenlaRia Версия: 1.0.0.0", OnUi(Function() login.LabelProductName.Text))
    End Sub
End Class
