''' <summary>
''' Checks the login path in two parts. The login done at program start must leave the main window
''' with station id 1, an organisation id and a module list holding both online and offline modules,
''' which the Online, Offline and All filters narrow and restore. A second login dialog, opened with
''' Post because ShowDialog blocks, must refuse a wrong password, an unconfirmed user, a user
''' without a station and an unreachable server. After each refusal it stays open. For the server
''' case the test replaces the dialog's private connection string through reflection.
''' </summary>
<Collection("Program")>
Public Class LoginTests

    Private Shared Function Statuses(main As frmMain) As List(Of String)
        ' Reads the STATUS of every listed row on the UI thread; it is called afresh on each poll
        ' because filtering rebuilds the list.
        Return OnUi(Function() main.DataGridView_Moduls.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("STATUS").Value)).ToList())
    End Function

    ' Вход при старте программы дал ПЦН и организацию станции; модули станции в списке, фильтр их отбирает.
    <Fact>
    Public Sub Login_SeededUser_ListsStationModulesAndFilterSelectsThem()
        Dim main = CType(Ui.Main, frmMain)
        Assert.Equal(1, OnUi(Function() main.GLOBAL_PCNID))
        Assert.True(OnUi(Function() main.GLOBAL_ORGID) > 0)
        Assert.Contains("ONLINE", Statuses(main))
        Assert.Contains("OFFLINE", Statuses(main))

        OnUi(Sub() main.Menu_Filter_Online.PerformClick())
        ' The Count > 0 guard is needed because All is true on an empty list, which would let a
        ' filter that hides every row pass.
        Assert.True(WaitUntil(Function() Statuses(main).Count > 0 AndAlso Statuses(main).All(Function(s) s = "ONLINE")))
        OnUi(Sub() main.Menu_Filter_Offline.PerformClick())
        Assert.True(WaitUntil(Function() Statuses(main).Count > 0 AndAlso Statuses(main).All(Function(s) s = "OFFLINE")))
        OnUi(Sub() main.Menu_Filter_All.PerformClick())
        Assert.True(WaitUntil(Function() Statuses(main).Contains("ONLINE") AndAlso Statuses(main).Contains("OFFLINE")))
    End Sub

    ' Отказы входа: каждое сообщение из своей ветки Login.
    <Theory>
    <InlineData("user@zenlaria.local", "wrong", "", "Неправильный E-mail или пароль!")>
    <InlineData("new@zenlaria.local", "secret", "", "Пользователь существует, но он не подтвердил E-mail!")>
    <InlineData("nopcn@zenlaria.local", "secret", "", "Для этого пользователя не создан ПЦН!")>
    <InlineData("user@zenlaria.local", "secret", "Data Source=127.0.0.1,1;User ID=x;Password=x;Encrypt=False;Connect Timeout=3", "Нет соединения с сервером!")>
    Public Sub Login_Refused_ShowsReasonAndStaysOpen(email As String, password As String, conString As String, expected As String)
        ' The dialog is shown modally inside Post so the test thread can go on; Using disposes it
        ' once it closes.
        Post(Sub()
                 Using f As New frmLogin
                     f.ShowDialog()
                 End Using
             End Sub)
        Dim login = WaitFor(Of frmLogin)()
        OnUi(Sub()
                 ' An empty conString keeps the dialog's own connection. Otherwise the private
                 ' ConString field is replaced with one to local port 1 and a 3-second timeout, so
                 ' the login fails at connecting.
                 If conString <> "" Then login.GetType().GetField("ConString", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(login, conString)
                 login.TextBoxEmail.Text = email
                 login.TextBoxPassword.Text = password
                 login.btnLogin.PerformClick()
             End Sub)
        ' Each refusal is answered with No; Contains allows extra text around the reason.
        Assert.Contains(expected, Answer(DialogResult.No))
        ' A DialogResult of None together with a visible dialog means the login was not accepted.
        Assert.True(OnUi(Function() login.Visible AndAlso login.DialogResult = DialogResult.None))
        OnUi(Sub() login.Close())
    End Sub
End Class
