Imports System.IO
Imports System.Net.Http
Imports System.Reflection
Imports System.Text.RegularExpressions

' Письма, ссылки подтверждения и сброса пароля, проверка порта: через окно входа и окно DraroVex.
<Collection("Program")>
Public Class WebTests
    Implements IDisposable

    ''' <summary>
    ''' Mails are files in this folder, under ZR_RUN if that variable is set and under
    ''' /tmp/zenlaria-run otherwise.
    ''' </summary>
    Private Shared ReadOnly Outbox As String = Path.Combine(If(Environment.GetEnvironmentVariable("ZR_RUN"), "/tmp/zenlaria-run"), "outbox")
    ''' <summary>
    ''' Mails already present when this instance is built; MailTo compares against it, so each test
    ''' instance sees only mails written since it was created.
    ''' </summary>
    Private ReadOnly Before As String() = Mails()
    ''' <summary>
    ''' Dispose writes this value back, so whatever a test's login stores in UserLogin doesn't carry
    ''' over to later tests.
    ''' </summary>
    Private ReadOnly SavedLogin As String = ZenlaRia.My.MySettings.Default.UserLogin
    Private Login As frmLogin

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs on the UI thread; once ShowDialog returns, the Using in OpenLogin has disposed the
        ' dialog, so only a dialog that is still open gets closed.
        If Login IsNot Nothing Then OnUi(Sub() If Not Login.IsDisposed Then Login.Close())
        ZenlaRia.My.MySettings.Default.UserLogin = SavedLogin
    End Sub

    ''' <summary>
    ''' Without the folder this returns an empty array, so Before and Except still work before the
    ''' first mail is written.
    ''' </summary>
    Private Shared Function Mails() As String()
        Return If(Directory.Exists(Outbox), Directory.GetFiles(Outbox), New String() {})
    End Function

    ' Текст единственного нового письма на адрес email.
    Private Function MailTo(email As String) As String
        ' Matches by file path containing "_" plus the address; Single fails the test if no new
        ' mail, or more than one, matches.
        Return File.ReadAllText(Mails().Except(Before).Single(Function(f) f.Contains("_" & email)))
    End Function

    ''' <summary>
    ''' Blocks the test thread on the request; only a 2xx status counts as true.
    ''' </summary>
    Private Shared Function Open(link As String) As Boolean
        Using client As New HttpClient()
            Return client.GetAsync(link).Result.IsSuccessStatusCode
        End Using
    End Function

    Private Function OpenLogin() As frmLogin
        ' Posted rather than invoked: ShowDialog blocks the UI thread until the dialog closes, and
        ' OnUi would wait for that before returning.
        Post(Sub()
                 Using f As New frmLogin()
                     f.ShowDialog()
                 End Using
             End Sub)
        Login = WaitFor(Of frmLogin)()
        Return Login
    End Function

    ''' <summary>
    ''' Filling the confirm box too lets one helper serve login, registration and password reset;
    ''' the button passed picks the action.
    ''' </summary>
    Private Shared Sub Enter(f As frmLogin, email As String, password As String, button As Button)
        OnUi(Sub()
                 f.TextBoxEmail.Text = email
                 f.TextBoxPassword.Text = password
                 f.TextBoxConfirmPassword.Text = password
                 button.PerformClick()
             End Sub)
    End Sub

    ' Щелчок мышью посередине ссылки «Создать аккаунт» (ссылка ловит щелчок только там, где нарисован её текст).
    Private Shared Sub ClickRegistration(f As frmLogin)
        OnUi(Sub()
                 Dim l = f.LinkLabelRegistration
                 Dim e As New MouseEventArgs(MouseButtons.Left, 1, l.Width \ 2, l.Height \ 2, 0)
                 For Each name In {"OnMouseDown", "OnMouseUp"}
                     ' The protected mouse handlers are called through reflection, down then up,
                     ' in the order a real click raises them.
                     GetType(LinkLabel).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(l, {e})
                 Next
             End Sub)
        Assert.True(OnUi(Function() f.PanelRegistration.Visible), "Панель регистрации не открылась")
    End Sub

    Private Shared Sub AssertLoggedIn(f As frmLogin, pcn As Integer)
        ' The dialog hides on success; loginResult must then equal the expected PCN.
        Assert.True(WaitUntil(Function() OnUi(Function() Not f.Visible)), "Окно входа не закрылось")
        Assert.Equal(pcn, OnUi(Function() f.loginResult))
    End Sub

    <Fact>
    Public Sub Register_MailedLinkConfirmsAccount_ThenLoginPasses()
        ' Ticks make a new address on each run, so registration never meets an existing account.
        Dim email = $"reg{Date.Now.Ticks}@zenlaria.local"
        Try
            Dim f = OpenLogin()
            ClickRegistration(f)
            Enter(f, email, "Passw0rd!", f.BtnOkRegistration)
            Assert.Contains($"Регистрация прошла успешно. На E-mail: {email} отправлено письмо", Answer(DialogResult.OK))
            ' Requires a token of 36 hex digits and dashes after Confirm.aspx.
            Dim link = Regex.Match(MailTo(email), "http://\S+/Confirm\.aspx\?token=[0-9a-f-]{36}").Value
            Assert.NotEmpty(link)
            Enter(f, email, "Passw0rd!", f.btnLogin)
            ' No declines the resend offer, so no second message follows.
            Assert.Contains("не подтвердил E-mail", Answer(DialogResult.No))
            ' The account is confirmed only once the link has been opened.
            Assert.True(Open(link))
            ' Подтверждён: дальше вход упирается только в ПЦН, который назначает администрирование станции.
            Enter(f, email, "Passw0rd!", f.btnLogin)
            Assert.Equal("Для этого пользователя не создан ПЦН!", Answer(DialogResult.OK))
            ' Setting PCN to 1 is what makes the next login pass with loginResult 1.
            Sql("UPDATE tbl_USER_SH SET PCN = 1 WHERE EMAIL = @p0", email)
            Enter(f, email, "Passw0rd!", f.btnLogin)
            AssertLoggedIn(f, 1)
        Finally
            ' Runs even after a failed assertion, so no test user stays in the table.
            Sql("DELETE FROM tbl_USER_SH WHERE EMAIL = @p0", email)
        End Try
    End Sub

    <Fact>
    Public Sub Register_ExistingEmail_IsRefused()
        Dim f = OpenLogin()
        ClickRegistration(f)
        Enter(f, "user@zenlaria.local", "Passw0rd!", f.BtnOkRegistration)
        Assert.Equal("Пользователь с таким E-mail существует!", Answer(DialogResult.OK))
        ' Отказ не ведёт к попытке зарегистрировать тот же адрес и второму сообщению.
        Assert.False(WaitUntil(Function() ShownMessageBox() IsNot Nothing, 3))
    End Sub

    <Fact>
    Public Sub UnconfirmedLogin_Resend_MailsTheUsersLink()
        Dim f = OpenLogin()
        ' A seeded user with an unconfirmed E-mail; Yes asks for the link to be sent again.
        Enter(f, "new@zenlaria.local", "secret", f.btnLogin)
        Assert.Contains("Отправить письмо повторно?", Answer(DialogResult.Yes))
        Assert.Contains("отправлено повторно", Answer(DialogResult.OK))
        Assert.Contains("/Confirm.aspx?token=8d4e6a20-1f3b-4c59-a7e2-5b9c0d1e2f33", MailTo("new@zenlaria.local"))
    End Sub

    <Fact>
    Public Sub ForgotPassword_AfterMailedLink_NewPasswordLogsIn()
        Dim email = $"fp{Date.Now.Ticks}@zenlaria.local"
        Dim token = Guid.NewGuid().ToString()
        ' ENA 1 and PCN 1 make the user ready to log in; the known token lets the regex find this
        ' user's exact reset link.
        Sql("INSERT INTO tbl_USER_SH (EMAIL, PWD, TOKEN, ENA, PCN) VALUES (@p0, 'secret', @p1, 1, 1)", email, token)
        Try
            Dim f = OpenLogin()
            OnUi(Sub()
                     f.TextBoxEmail.Text = email
                     f.btnForget.PerformClick()
                 End Sub)
            Assert.Contains("отправлено письмо для восстановления пароля", Answer(DialogResult.OK))
            Assert.True(OnUi(Function() f.PanelRegistration.Visible))
            ' Opening the reset link must come before the new password is submitted.
            Assert.True(Open(Regex.Match(MailTo(email), "http://\S+/ForgetPassword\.aspx\?token=" & token).Value))
            Enter(f, email, "N3w-Passw0rd", f.BtnOkRegistration)
            Assert.Equal("Ваш пароль был изменен успешно!", Answer(DialogResult.OK))
            ' The old password must now be refused.
            Enter(f, email, "secret", f.btnLogin)
            Assert.Equal("Неправильный E-mail или пароль!", Answer(DialogResult.OK))
            Enter(f, email, "N3w-Passw0rd", f.btnLogin)
            AssertLoggedIn(f, 1)
        Finally
            Sql("DELETE FROM tbl_USER_SH WHERE EMAIL = @p0", email)
        End Try
    End Sub
End Class
