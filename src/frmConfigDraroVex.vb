' A settings form that edits two IP address and port pairs and an on/off switch for sending
' events, all stored in the tbl_PCN row for the current PCN. On load it reads the saved pair
' values and switch state, then fills a colored connection log from fn_get_sh_log. Keystroke
' filters and Validating handlers set per-field validity flags, and the test buttons ask an HTTP
' handler whether each address and port answers, which sets per-pair connection flags. Clicking
' the switch saves through sp_EDIT_PCN only when those flags allow it, while a timer refreshes the
' log. Every awaited database or HTTP call is wrapped in
' StartLoadDataWithProgressBarAccelerationBoolean, which animates ProgressBar until the call
' finishes.
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json.Linq

Public Class frmConfigDraroVex
    ''' <summary>
    ''' Validity flags for the four text boxes, set by the Validating handlers or by GetSHParams;
    ''' the test buttons and the switch handler read them, and a flag is True only after its box has
    ''' held an accepted value.
    ''' </summary>
    Dim ValidIp1 As Boolean = False
    Dim ValidIp2 As Boolean = False
    Dim ValidPort1 As Boolean = False
    Dim ValidPort2 As Boolean = False
    ''' <summary>
    ''' Per-pair flags meaning the address and port passed the HTTP check; any edit to that pair
    ''' clears its flag, so a changed value must be tested again before the switch can be turned on.
    ''' </summary>
    Dim ValidConnect1 As Boolean = False
    Dim ValidConnect2 As Boolean = False
    ''' <summary>
    ''' Connection string for every SQL call on this form, read once when the form is created.
    ''' </summary>
    Dim ConString As String = New ConnectionString().ConnectopnString

    ''' <summary>
    ''' Tick counter that drives the progress bar between log refreshes; it climbs by 2 per tick and
    ''' the refresh fires when it equals timer_Max_Count.
    ''' </summary>
    Dim timer_Update_Count As Integer = 0
    Dim timer_Max_Count As Integer = 100
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
#Region "Проверка правильности введеных данных"
    ''' <summary>
    ''' Typed characters other than digits, the dot and backspace (Chr(8)) are swallowed. Pasted
    ''' text and values loaded from the database skip this filter, so the Validating handler is what
    ''' checks the final text.
    ''' </summary>
    Private Sub IPTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txb_IP1.KeyPress, txb_IP2.KeyPress
        ' Разрешаем только цифры и точку
        If Not ("0123456789." & Chr(8)).Contains(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs when focus leaves an IP box. The box name chooses which flag to set, and setting
    ''' e.Cancel keeps focus in the box until the value is fixed.
    ''' </summary>
    Private Sub ValidateIPAddress(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txb_IP1.Validating, txb_IP2.Validating
        Dim textbox As TextBox = DirectCast(sender, TextBox)
        Dim ip As String = textbox.Text.Trim()
        If textbox.Text.Trim().Length <> 0 Then
            ' Проверяем формат IP-адреса с помощью регулярного выражения
            If Not Regex.IsMatch(ip, "^\d{1,3}(\.\d{1,3}){3}$") Then
                MessageBox.Show("Некорректный IP-адрес.")
                If textbox.Name = "txb_IP1" Then ValidIp1 = False
                If textbox.Name = "txb_IP2" Then ValidIp2 = False
                e.Cancel = True ' Отмена выхода из элемента управления
                Exit Sub
            End If

            ' Проверяем каждый октет на диапазон (0-255)
            Dim parts As String() = ip.Split("."c)
            If parts.Select(Function(x) Integer.Parse(x)).Any(Function(part) (part < 0 OrElse part > 255)) Then
                MessageBox.Show("Части IP-адреса должны быть от 0 до 255.")
                If textbox.Name = "txb_IP1" Then ValidIp1 = False
                If textbox.Name = "txb_IP2" Then ValidIp2 = False
                e.Cancel = True ' Отмена выхода из элемента управления
                Exit Sub
            End If
            If textbox.Name = "txb_IP1" Then ValidIp1 = True
            If textbox.Name = "txb_IP2" Then ValidIp2 = True
        Else
            ' An empty IP box clears its flag but lets focus leave without a message.
            If textbox.Name = "txb_IP1" Then ValidIp1 = False
            If textbox.Name = "txb_IP2" Then ValidIp2 = False
        End If
    End Sub
    ' Методы для проверки введенных портов
    Private Sub PortTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txb_Port1.KeyPress, txb_Port2.KeyPress
        ' Разрешаем только цифры
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> ChrW(Keys.Back) Then
            e.Handled = True
        End If
    End Sub
    Private Sub ValidatePortInput(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txb_Port1.Validating, txb_Port2.Validating

        Dim textbox As TextBox = DirectCast(sender, TextBox)


        ' An empty port box clears its flag without a message, so the user can leave it blank for
        ' now.
        If textbox.Text.Trim().Length = 0 Then
            If textbox.Name = "txb_Port1" Then ValidPort1 = False
            If textbox.Name = "txb_Port2" Then ValidPort2 = False
        Else
            Dim port As Integer

            ' Text that does not parse or falls outside 1–65535 is rejected; "0" and "70000" both
            ' fail here, while "8080" sets the flag.
            If Not Integer.TryParse(textbox.Text, port) OrElse port < 1 OrElse port > 65535 Then
                MessageBox.Show("Введите корректный номер порта (1–65535).")
                If textbox.Name = "txb_Port1" Then ValidPort1 = False
                If textbox.Name = "txb_Port2" Then ValidPort2 = False
                e.Cancel = True ' Отмена выхода из элемента управления
                Exit Sub
            End If
            If textbox.Name = "txb_Port1" Then ValidPort1 = True
            If textbox.Name = "txb_Port2" Then ValidPort2 = True
        End If


    End Sub

    ' A changed address or port has to be checked again before forwarding is turned on.
    Private Sub ConnectParams_TextChanged(sender As Object, e As EventArgs) Handles txb_IP1.TextChanged, txb_Port1.TextChanged, txb_IP2.TextChanged, txb_Port2.TextChanged
        ' Any edit to pair 1 clears ValidConnect1; every other sender in the Handles list belongs
        ' to pair 2 and clears ValidConnect2.
        If sender Is txb_IP1 OrElse sender Is txb_Port1 Then ValidConnect1 = False Else ValidConnect2 = False
    End Sub
#End Region

    '-----------------------------------------------------------------------
    'Процедура проверки введенных пользователем айпишника и порта. 
    'Дальше идёт проверка доступности через серверный обработчик
    Private Sub btnTestIP1_Click(sender As Object, e As EventArgs) Handles btnTestIP1.Click
        ' Both the address and the port of pair 1 must have passed validation before the port
        ' number text is converted with CInt and sent for checking.
        If ValidPort1 And ValidIp1 Then
            ' Focus moves to the address box before the check begins.
            txb_IP1.Select()
            CheckPort(sender, CheckBox_EnableDraroVex, txb_IP1.Text, CInt(txb_Port1.Text))
        Else
            MessageBox.Show("Укажите правильно ip-адрес и порт!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

    'Процедура проверки введенных пользователем айпишника и порта. 
    'Дальше идёт проверка доступности через серверный обработчик
    Private Sub btnTestIP2_Click(sender As Object, e As EventArgs) Handles btnTestIP2.Click
        ' Same as pair 1, using the second address and port boxes and ValidConnect2 through the
        ' button name that CheckPort reads.
        If ValidPort2 And ValidIp2 Then
            txb_IP2.Select()
            CheckPort(sender, CheckBox_EnableDraroVex, txb_IP2.Text, CInt(txb_Port2.Text))
        Else
            MessageBox.Show("Укажите правильно ip-адрес и порт!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    'Проверка доступности порта с HTTP
    Public Shared Async Function CheckPortAsync(ip As String, port As Integer) As Task(Of Boolean)
        Dim server = New ConnectionString
        Dim urlPhp As String = String.Format("{0}/CheckPort.ashx", server.httpServerName)
        Dim fetchDataUrl As String = $"{urlPhp}?ip={ip}&port={port}"
        ' Выполняем GET запрос к серверному обработчику
        Using client As New HttpClient()
            Try
                Dim response As HttpResponseMessage = Await client.GetAsync(fetchDataUrl)
                If response.IsSuccessStatusCode Then
                    Dim result As String = Await response.Content.ReadAsStringAsync()
                    ' Only a trimmed response body of exactly "10" counts as reachable. Every
                    ' other body, a non-success status and any exception all give False, so the
                    ' caller sees a plain yes or no.
                    Select Case result.Trim()
                        Case "10"

                            Return True
                        Case "11"

                            Return False
                        Case "0"

                            Return False
                        Case "1"

                            Return False
                        Case "2"

                            Return False
                        Case Else

                            Return False
                    End Select
                Else

                    Return False
                End If
            Catch ex As Exception

                Return False

            End Try
        End Using
    End Function

    Private Sub frmConfigDraroVex_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Stops the refresh timer so no tick tries to touch controls after the form has closed.
        Me.Timer_Update_Log.Enabled = False
    End Sub

    'Получаем статус для последнего SH сигнала в таблице SH
    Private Async Function Get_SH_Status(pcn As Integer) As Task(Of Boolean)
        Using connection As New SqlConnection(ConString)
            Try
                Await connection.OpenAsync()
                ' Rows come newest first by ID, so the top line of the log is the latest attempt.
                Using command As New SqlCommand("SELECT [IP], [PORT], [STATUS] ,[DT] FROM [dbo].[fn_get_sh_log] (@PCN) ORDER BY ID DESC", connection)
                    command.Parameters.Add("@PCN", SqlDbType.Int).Value = pcn
                    Using reader As SqlDataReader = Await command.ExecuteReaderAsync()
                        ' The log is cleared only when rows exist; with no rows the old text stays
                        ' and the function returns False.
                        If reader.HasRows Then
                            RichTextBox_Log.Text = ""
                            While Await reader.ReadAsync()
                                Dim ip As String = If(IsDBNull(reader("IP")), "", reader("IP").ToString())
                                Dim port As String = If(IsDBNull(reader("PORT")), "", reader("PORT").ToString())
                                ' A null STATUS counts as a failed connection and is drawn in red.
                                Dim status As Boolean = If(IsDBNull(reader("STATUS")), False, Convert.ToBoolean(reader("STATUS")))
                                Dim dt As String = If(IsDBNull(reader("DT")), "", reader("DT").ToString())
                                ' SelectionColor is set before AppendText, so each appended line
                                ' takes the color of its own STATUS: green for connected, red
                                ' otherwise.
                                If status Then
                                    RichTextBox_Log.SelectionColor = Color.Green
                                Else
                                    RichTextBox_Log.SelectionColor = Color.Red
                                End If
                                RichTextBox_Log.AppendText($"{dt} IP:{ip} Port:{port} {If(status, "Подключен", "Ошибка подключения")}" & Environment.NewLine)

                            End While

                            ' Moving the caret to position 0 and scrolling to it keeps the newest
                            ' row in view after the appends have moved the caret to the end.
                            RichTextBox_Log.SelectionStart = 0 ' Устанавливаем позицию в начало
                            RichTextBox_Log.SelectionLength = 0 ' Снимаем выделение текста
                            RichTextBox_Log.ScrollToCaret() ' Прокручиваем до начала текста

                            Return True ' Возвращаем True, если данные загружены
                        End If
                    End Using
                End Using
            Catch ex As Exception
                ' Errors are written to the log with the query text and reported as False instead
                ' of being thrown to the caller.
                LogMessage($"SELECT [IP], [PORT], [STATUS] ,[DT] FROM [dbo].[fn_get_sh_log] : {ex.Message}")
                Return False
            End Try
        End Using
        Return False

    End Function

    'Получаем из таблицы PCN сохраненные параметры подключения
    'и признак включения передачи событий.
    Private Async Function GetSHParams(pcn) As Task(Of Boolean)
        ' Loads the saved pair values and switch state for one PCN id. It returns False only when
        ' an exception occurs, so a missing row still returns True and leaves the boxes as they
        ' were.
        Using connection As New SqlConnection(ConString)
            Try
                Await connection.OpenAsync()
                ' Создаем параметризованный запрос
                Using command As New SqlCommand("SELECT [DRAROVEXENA],[IP],[PORT],[IP1],[PORT1]FROM [dbo].[tbl_PCN] where ID=@PCN", connection)
                    ' Параметр с номером PCN
                    command.Parameters.Add("@PCN", SqlDbType.Int).Value = pcn
                    Using reader As SqlDataReader = Await command.ExecuteReaderAsync()
                        If reader.HasRows Then
                            If Await reader.ReadAsync() Then
                                txb_IP1.Text = If(IsDBNull(reader("IP")), "", reader("IP").ToString())
                                ' Loaded values are marked valid only when non-empty; the
                                ' Validating range checks do not run on text set from code.
                                ValidIp1 = txb_IP1.Text.Length > 0
                                txb_IP2.Text = If(IsDBNull(reader("IP1")), "", reader("IP1").ToString())
                                ValidIp2 = txb_IP2.Text.Length > 0

                                txb_Port1.Text = If(IsDBNull(reader("PORT")), "", reader("PORT").ToString())
                                ValidPort1 = txb_Port1.Text.Length > 0
                                txb_Port2.Text = If(IsDBNull(reader("PORT1")), "", reader("PORT1").ToString())
                                ValidPort2 = txb_Port2.Text.Length > 0
                                ' Forwarding counts as on for any DRAROVEXENA above 0. A row saved
                                ' as on also marks both connections checked, so it can be turned
                                ' off without a new check.
                                If Not IsDBNull(reader("DRAROVEXENA")) AndAlso CInt(reader("DRAROVEXENA")) > 0 Then
                                    CheckBox_EnableDraroVex.Checked = True
                                    ValidConnect1 = True
                                    ValidConnect2 = True
                                Else
                                    CheckBox_EnableDraroVex.Checked = False
                                    ValidConnect1 = False
                                    ValidConnect2 = False
                                End If
                                ' While forwarding is on, the connection fields are locked so that
                                ' saved values cannot be edited unseen.
                                Panel_Connect_Params.Enabled = Not CheckBox_EnableDraroVex.Checked

                            End If
                        End If
                    End Using
                End Using
            Catch ex As Exception
                LogMessage($"SELECT [DRAROVEXENA],[IP],[PORT],[IP1],[PORT1]FROM [dbo].[tbl_PCN] : {ex.Message}")
                Return False
            End Try
        End Using
        Return True
    End Function


    'Функция сохраняет айпишники, порты и признак включения в таблицу PCN.
    '-----------------------------------------------------------------------
    Private Async Function EditPCN(pcnid As Integer, ip1 As String, ip2 As String, port1 As Integer, port2 As Integer, ena As Integer) As Task(Of Boolean)
        ' Stays False unless the procedure returns a first row whose ID column is above 0, so no
        ' row, an ID of 0 or an exception all mean the save failed.
        Dim returnValue As Boolean = False
        Using connection As New SqlConnection(ConString)
            Try
                Await connection.OpenAsync()
                Using command As New SqlCommand("EXECUTE [dbo].[sp_EDIT_PCN] @PCN, @NAME,@DEF,@DIR,@PHONE,@FAX,@ADDRESS,@DRAROVEXENA,@IP,@PORT,@IP1,@PORT1", connection)
                    With command.Parameters
                        .Add("@PCN", SqlDbType.Int).Value = pcnid
                        ' Name and description are always sent as the same fixed text, and the
                        ' directory, phone, fax and address fields are sent empty, so each save
                        ' overwrites those columns with these values.
                        .Add("@NAME", SqlDbType.VarChar).Value = "Создан программой ZenlaRia"
                        .Add("@DEF", SqlDbType.VarChar).Value = "Создан программой ZenlaRia"
                        .Add("@DIR", SqlDbType.VarChar).Value = ""
                        .Add("@PHONE", SqlDbType.VarChar).Value = ""
                        .Add("@FAX", SqlDbType.VarChar).Value = ""
                        .Add("@ADDRESS", SqlDbType.VarChar).Value = ""
                        ' ena is 1 to turn forwarding on and 0 to turn it off, as passed in from
                        ' the switch handler.
                        .Add("@DRAROVEXENA", SqlDbType.Int).Value = ena
                        .Add("@IP", SqlDbType.VarChar).Value = ip1
                        .Add("@PORT", SqlDbType.Int).Value = port1
                        .Add("@IP1", SqlDbType.VarChar).Value = ip2
                        .Add("@PORT1", SqlDbType.Int).Value = port2
                    End With

                    Using reader As SqlDataReader = Await command.ExecuteReaderAsync()
                        If Await reader.ReadAsync() Then
                            returnValue = Convert.ToInt32(reader("ID")) > 0
                        End If
                    End Using
                End Using
            Catch ex As Exception
                LogMessage($"EXECUTE [dbo].[sp_EDIT_PCN] : {ex.Message}")
                Return returnValue ' Возвращаем результат сохранения
            End Try
        End Using
        Return returnValue ' Возвращаем результат сохранения
    End Function


    'Обработка таймера. Периодически обновляем строки в RichTextBox_Log
    Private Async Sub Timer_Update_Log_Tick(sender As Object, e As EventArgs) Handles Timer_Update_Log.Tick

        ' The counter runs 0, 2, …, 100, then 102. The next tick resets it to 0 before the bar is
        ' set, so ProgressBar never gets a value above 100, and a full cycle takes 52 ticks.
        If timer_Update_Count > timer_Max_Count Then
            timer_Update_Count = 0
        End If
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Sub()
                                     ProgressBar.Value = timer_Update_Count
                                 End Sub))
        Else
            ProgressBar.Value = timer_Update_Count
        End If

        ' The log refresh happens only on the tick where the counter equals 100. The wrapper
        ' resets the bar to 0 at the start and end of that refresh.
        If timer_Update_Count = timer_Max_Count Then
            Await StartLoadDataWithProgressBarAccelerationBoolean(Get_SH_Status(frmMain.GLOBAL_PCNID))

        End If

        ' Увеличиваем значение прогресс-бара
        timer_Update_Count = timer_Update_Count + 2

    End Sub

    'Обработчик на CheckBox_EnableDraroVex
    Private Async Sub CheckBox_EnableDraroVex_Click(sender As Object, e As EventArgs) Handles CheckBox_EnableDraroVex.Click
        ' Click fires after WinForms has already toggled the box, so Checked holds the state the
        ' user is asking for: 1 to turn forwarding on, 0 to turn it off.
        Dim val As Integer = If(CheckBox_EnableDraroVex.Checked, 1, 0)


        ' Turning off: saves with 0. On success the fields unlock, the box stays clear and the
        ' timer stops; on failure the box is checked again and the timer keeps running.
        If ValidIp1 = True And ValidIp2 = True And ValidPort1 And ValidPort2 And CheckBox_EnableDraroVex.Checked = False Then

            Dim saveparams As Boolean = Await StartLoadDataWithProgressBarAccelerationBoolean(EditPCN(frmMain.GLOBAL_PCNID, txb_IP1.Text, txb_IP2.Text, CInt(txb_Port1.Text), CInt(txb_Port2.Text), val))
            Panel_Connect_Params.Enabled = saveparams
            CheckBox_EnableDraroVex.Checked = Not saveparams
            Timer_Update_Log.Enabled = Not saveparams
            ' After turning off, both pairs must be tested again before forwarding can be turned
            ' back on, and the refresh counter restarts from zero.
            ValidConnect1 = False
            ValidConnect2 = False
            ProgressBar.Value = 0
            timer_Update_Count = 0
        ElseIf ValidIp1 = True And ValidIp2 = True And ValidPort1 And ValidPort2 And CheckBox_EnableDraroVex.Checked = True Then
            ' When Permission is False, the connection test is skipped by marking both pairs as
            ' tested; this matches the load handler, which disables the test buttons in that case.
            Dim permission As Boolean = New ConnectionString().Permission
            If permission = False Then
                ValidConnect1 = True
                ValidConnect2 = True
            End If
            If ValidConnect1 = True And ValidConnect2 = True Then
                ' Turning on: saves with 1. On success the fields lock, the box stays checked and
                ' log refreshes start; on failure the box is cleared.
                Dim saveparams As Boolean = Await StartLoadDataWithProgressBarAccelerationBoolean(EditPCN(frmMain.GLOBAL_PCNID, txb_IP1.Text, txb_IP2.Text, CInt(txb_Port1.Text), CInt(txb_Port2.Text), val))
                Panel_Connect_Params.Enabled = Not saveparams
                CheckBox_EnableDraroVex.Checked = saveparams
                Timer_Update_Log.Enabled = saveparams

            Else
                ' The box is cleared again because at least one pair has not passed the HTTP check
                ' since it was last changed.
                CheckBox_EnableDraroVex.Checked = False
                MessageBox.Show(Me, "Перед сохранением параметров нужно проверить доступность ваших ip и портов! ", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            ' Reached when any address or port flag is False; the box is left clear whichever
            ' direction the user clicked.
            MessageBox.Show(Me, "Перед включением, нужно заполнить все поля! ", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            CheckBox_EnableDraroVex.Checked = False
        End If

    End Sub

    'Обработчик загрузки формы
    Private Async Sub frmConfigDraroVex_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Получаем последние введенные параметры из таблицы PCN
        Await GetSHParams(frmMain.GLOBAL_PCNID)
        'Получаем статус последнего SH сигнала из таблицы Logs
        Await Get_SH_Status(frmMain.GLOBAL_PCNID)

        ' Permission from ConnectionString decides whether the test buttons can be used at all.
        btnTestIP1.Enabled = New ConnectionString().Permission
        btnTestIP2.Enabled = New ConnectionString().Permission
        Timer_Update_Log.Enabled = CheckBox_EnableDraroVex.Checked
    End Sub


    'Асинхронный метод проверки доступности порта
    Public Async Sub CheckPort(sender As Object, sender2 As Object, ip As String, port As Integer)
        Dim btn = DirectCast(sender, Windows.Forms.Button)
        Dim checkbox = DirectCast(sender2, Windows.Forms.CheckBox)
        btn.Enabled = False
        checkbox.Enabled = False
        Dim res As String
        btn.Text = "Ждите"
        res = Await StartLoadDataWithProgressBarAccelerationBoolean(CheckPortAsync(ip, port))
        btn.Text = "Проверить"
        btn.Enabled = True
        checkbox.Enabled = True
        ' The button name decides which pair's connection flag gets the result of the check.
        If btn.Name = "btnTestIP1" Then ValidConnect1 = res
        If btn.Name = "btnTestIP2" Then ValidConnect2 = res
        If res = True Then

            MessageBox.Show("Проверка завершена: сервер доступен, IP отвечает, порт открыт.", "Результат проверки", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("Сервер недоступен: IP не отвечает или порт закрыт.", "Ошибка подключения", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If
    End Sub
    ''' <summary>
    ''' Shows progress while an already-started task runs, since the argument expression starts the
    ''' work before this method is entered. A background loop sleeps for updateInterval and then, on
    ''' the UI thread, adds 1 to the bar each pass. Once isFinished is set the steps become 1, 3, 5,
    ''' 7, 9 and then 10 per pass until the bar reaches 100, while the wait drops from 100 ms by 10
    ''' ms down to 10 ms. The task's result is returned only after that animation ends.
    ''' </summary>
    Private Async Function StartLoadDataWithProgressBarAccelerationBoolean(_task As Task(Of Boolean)) As Task(Of Boolean)
        ProgressBar.Value = 0 ' Сбрасываем значение прогресс-бара

        Dim isFinished As Boolean = False ' Флаг, указывающий, завершена ли загрузка данных
        Dim acceleration As Integer = 1 ' Начальное значение ускорения
        Dim updateInterval As Integer = 100 ' Время ожидания (в миллисекундах) для обновления прогресс-бара

        ' Создаем задачу, которая будет двигать прогресс-бар
        Dim statusTask As Task = Task.Run(Sub()

                                              While ProgressBar.Value < 100

                                                  ' Ожидание заданного интервала
                                                  Thread.Sleep(updateInterval)

                                                  ' The loop stops early if the form has no handle or
                                                  ' is disposed, because Invoke on a closed form would
                                                  ' throw.
                                                  If Not Me.IsHandleCreated OrElse Me.IsDisposed Then
                                                      ' Прерываем цикл, так как Form уже закрыта или уничтожена
                                                      Exit While
                                                  End If

                                                  ' ProgressBar is changed only through Invoke, on the
                                                  ' UI thread, and isFinished is a local shared
                                                  ' between the loop and the code below it.
                                                  Me.Invoke(Sub()
                                                                If isFinished = False Then
                                                                    ' Увеличиваем значение прогресс-бара постепенно
                                                                    ProgressBar.Value += 1
                                                                Else
                                                                    ' Увеличиваем значение прогресс-бара с использованием ускорения
                                                                    ProgressBar.Value = Math.Min(100, ProgressBar.Value + acceleration)

                                                                    ' Увеличиваем ускорение постепенно, в однократном цикле
                                                                    acceleration = Math.Min(10, acceleration + 2)
                                                                    updateInterval = Math.Max(10, updateInterval - 10) ' Уменьшаем время ожидания при каждой итерации
                                                                End If
                                                            End Sub)
                                              End While
                                          End Sub)
        ' Ожидаем результат переданной задачи
        Dim status As Boolean = Await _task
        ' Setting this switches the loop into its accelerating phase. A task that runs longer than
        ' about ten seconds lets the slow +1 steps reach 100 first, and then the loop has already
        ' ended.
        isFinished = True
        ' Ожидаем завершения задачи прогресс-бара
        Await statusTask
        ProgressBar.Value = 0 ' Сбрасываем значение прогресс-бара
        Return status
    End Function

End Class
