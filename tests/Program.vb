Imports System.Reflection
Imports System.Threading
Imports Microsoft.Data.SqlClient

' Запускает программу так, как её запускает пользователь (My.MyApplication на своём STA-потоке),
' один раз на все тесты; тесты работают с её окнами.
Public Class ProgramFixture
    Implements IDisposable

    ' Окна, открытые к моменту появления окна входа, и было ли окно входа модальным.
    Public ReadOnly StartForms As New List(Of Form)
    Public ReadOnly LoginWasModal As Boolean
    Private ReadOnly uiThread As Thread

    Public Sub New()
        uiThread = New Thread(Sub() Call New ZenlaRia.My.MyApplication().Run(New String() {}))
        uiThread.SetApartmentState(ApartmentState.STA)
        uiThread.IsBackground = True
        uiThread.Start()
        Dim login = WaitFor(Of frmLogin)()
        StartForms.AddRange(Ui.OpenForms())
        Ui.Main = StartForms.OfType(Of frmMain).First()
        LoginWasModal = OnUi(Function() login.Modal)
        ' Входит пользователь из seed.sql: дальше тесты работают в главном окне.
        OnUi(Sub()
                 login.TextBoxEmail.Text = "user@zenlaria.local"
                 login.TextBoxPassword.Text = "secret"
                 login.btnLogin.PerformClick()
             End Sub)
        WaitUntil(Function() OnUi(Function() CType(Main, frmMain).DataGridView_Moduls.Rows.Count) > 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Программа закрывается сама, до выгрузки домена тестов.
        Ui.Post(Sub() Application.Exit())
        uiThread.Join(30000)
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ProgramFixture)
End Class

' Действия на потоке программы, ожидание окон и ответы на MessageBox.
Public Module Ui
    Public Main As Form

    Public Function OpenForms() As List(Of Form)
        Do
            Try
                Return Application.OpenForms.Cast(Of Form).ToList()
            Catch ex As InvalidOperationException
            End Try
        Loop
    End Function

    Public Function OnUi(Of T)(f As Func(Of T)) As T
        Return CType(Main.Invoke(f), T)
    End Function

    Public Sub OnUi(a As Action)
        Main.Invoke(a)
    End Sub

    ' Для действий, открывающих модальные окна: не ждёт их конца.
    Public Sub Post(a As Action)
        Main.BeginInvoke(a)
    End Sub

    Public Function WaitUntil(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim until = Date.Now.AddSeconds(seconds)
        While Date.Now < until
            If condition() Then Return True
            Thread.Sleep(100)
        End While
        Return False
    End Function

    Public Function WaitFor(Of T As Form)(Optional seconds As Integer = 30) As T
        Dim found As T = Nothing
        Assert.True(WaitUntil(Function()
                                  found = OpenForms().OfType(Of T).FirstOrDefault(Function(f) f.Visible)
                                  Return found IsNot Nothing
                              End Function, seconds), $"Окно {GetType(T).Name} не открылось")
        Return found
    End Function

    ' Открытый сейчас MessageBox или Nothing.
    Public Function ShownMessageBox() As Form
        Return OpenForms().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso f.Visible)
    End Function

    ' Ждёт MessageBox, закрывает его ответом answer и возвращает его текст.
    Public Function Answer(answerResult As DialogResult, Optional seconds As Integer = 30) As String
        Dim box As Form = Nothing
        Assert.True(WaitUntil(Function()
                                  box = ShownMessageBox()
                                  Return box IsNot Nothing
                              End Function, seconds), "Сообщение не появилось")
        Dim text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box))
        OnUi(Sub() box.DialogResult = answerResult)
        WaitUntil(Function() Not box.Visible, 10)
        Return text
    End Function

    ' Запрос к базе-заглушке (свои строки тестов и уборка): первая строка или Nothing.
    Public Function Sql(text As String, ParamArray args() As Object) As Object()
        Using cn As New SqlConnection(New ZenlaRia.ConnectionString().ConnectopnString)
            cn.Open()
            Using cmd As New SqlCommand(text, cn)
                For i = 0 To args.Length - 1
                    cmd.Parameters.AddWithValue($"@p{i}", args(i))
                Next
                Using r = cmd.ExecuteReader()
                    If Not r.Read() Then Return Nothing
                    Dim row(r.FieldCount - 1) As Object
                    r.GetValues(row)
                    Return row
                End Using
            End Using
        End Using
    End Function

    ' Правка ячейки так, как её заканчивает пользователь (Enter): текст в редакторе, затем EndEdit.
    ' Сетка с EditOnEnter уже в правке, как только ячейка стала текущей.
    Public Sub EditCell(grid As DataGridView, row As Integer, col As String, text As String)
        OnUi(Sub()
                 grid.CurrentCell = grid.Rows(row).Cells(col)
                 Assert.True(grid.IsCurrentCellInEditMode OrElse grid.BeginEdit(True))
                 grid.EditingControl.Text = text
             End Sub)
        Post(Sub() grid.EndEdit())
    End Sub

    ' Значение закрытого поля или свойства формы.
    Public Function Field(Of T)(target As Object, name As String) As T
        Dim f = target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        Return CType(OnUi(Function() f.GetValue(target)), T)
    End Function
End Module
