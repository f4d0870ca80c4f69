Imports System.Security.Cryptography
Imports Microsoft.Data.SqlClient
Imports System.Text.Json
Imports Newtonsoft.Json
Imports System.Threading
Imports MaterialSkin.Controls
Imports System.Text.RegularExpressions


''' <summary>
''' Login and registration dialog. Callers read DialogResult and, on OK, loginResult.
''' </summary>
Public Class frmLogin

    ''' <summary>
    ''' Set only on a successful login, to the positive value Login returned; otherwise it keeps its
    ''' default of 0.
    ''' </summary>
    Public Property loginResult As Integer

    ''' <summary>
    ''' Connection string for every query in this form, read from a new ConnectionString instance
    ''' when the form is created.
    ''' </summary>
    Dim ConString As String = New ConnectionString().ConnectopnString
    ''' <summary>
    ''' Base address used in the confirmation and password-reset links placed in emails.
    ''' </summary>
    Private httpServerName As String = New ConnectionString().httpServerName

    Private Function IsValidEmail(email As String) As Boolean
        Dim pattern As String = "^[a-zA-Z0-9._%+-]+@[a-zA-Z0-9.-]+\.[a-zA-Z]{2,}$"
        Dim regex As New Regex(pattern)
        Return regex.IsMatch(email)
    End Function

    ''' <summary>
    ''' Checks five rules independently and returns one message per failed rule, so an empty list
    ''' means the password is accepted. Example: "abc" fails the length, uppercase, digit and
    ''' special-character rules, giving four messages; "Abcdefg1" lacks only a special character.
    ''' Any character that is neither a letter nor a digit, including an inner space, counts as
    ''' special.
    ''' </summary>
    Public Function GetPasswordErrors(password As String) As List(Of String)
        Dim errors As New List(Of String)

        If password.Length < 8 Then
            errors.Add("Пароль должен быть не менее 8 символов")
        End If
        If Not password.Any(Function(c) Char.IsUpper(c)) Then
            errors.Add("Пароль должен содержать хотя бы одну заглавную букву")
        End If
        If Not password.Any(Function(c) Char.IsLower(c)) Then
            errors.Add("Пароль должен содержать хотя бы одну строчную букву")
        End If
        If Not password.Any(Function(c) Char.IsDigit(c)) Then
            errors.Add("Пароль должен содержать хотя бы одну цифру")
        End If
        If Not password.Any(Function(c) Not Char.IsLetterOrDigit(c)) Then
            errors.Add("Пароль должен содержать хотя бы один специальный символ")
        End If

        Return errors
    End Function

    ''' <summary>
    ''' Switches between the two panels; True shows registration. Tab stops follow visibility so Tab
    ''' skips hidden controls. Leaving registration clears the confirmation box so an old entry is
    ''' not reused.
    ''' </summary>
    Private Sub Restration(flag As Boolean)
        PanelRegistration.Visible = flag
        PanelLogin.Visible = Not flag

        TextBoxConfirmPassword.TabStop = flag
        BtnOkRegistration.TabStop = flag
        BtnCanselRegistration.TabStop = flag
        If Not flag Then
            TextBoxConfirmPassword.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Tokens are GUID strings of hex digits and hyphens, so they can go into a link's query string
    ''' without encoding.
    ''' </summary>
    Private Function GenerateToken() As String
        Return Guid.NewGuid().ToString()
    End Function

    ''' <summary>
    ''' The Cancel result lets the caller tell a dismissed dialog from a successful login.
    ''' </summary>
    Private Sub btnCansel_Click(sender As Object, e As EventArgs) Handles btnCanselX.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub LinkLabelRegistration_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelRegistration.LinkClicked
        Restration(True)
    End Sub

    Private Sub BtnCanselRegistration_Click(sender As Object, e As EventArgs) Handles BtnCanselRegistration.Click
        Restration(False)
    End Sub

    ''' <summary>
    ''' Shows an error for -2, -1 and 1 and returns False. Only 3 returns True, which sends
    ''' BtnOkRegistration_Click down the password-update path. Other values, including 0, return
    ''' False without a message so the caller can handle them.
    ''' </summary>
    Private Function HandleEmailCheckResult(result As Integer) As Boolean
        Select Case result
            Case -2
                MessageBox.Show("Нет соединения с сервером!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Case -1
                MessageBox.Show("Пользователь существует, но он не подтвердил E-mail!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Case 1
                MessageBox.Show("Пользователь с таким E-mail существует!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Case 3
                Return True
            Case Else
                Return False
        End Select
        Return False
    End Function

    Private Async Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click

        ' Or evaluates both sides. Either field being blank after trimming stops here, before any
        ' query or progress animation.
        If TextBoxEmail.Text.Trim = "" Or TextBoxPassword.Text.Trim = "" Then
            MessageBox.Show("Введите E-mail и пароль!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        MaterialProgressBar1.Value = 0
        Dim isCompleted As Boolean = False
        Dim stepSize As Integer = 1
        Dim delay As Integer = 100
        ' Animates the bar from a pool thread, using Invoke so each change runs on the UI thread.
        ' While Login runs, each 100 ms tick adds 1. Once isCompleted is set, each tick adds
        ' stepSize, which grows 1, 3, 5, 7, 9 and then stays at 10, while delay drops by 10 ms
        ' down to 10. Example: from 40 the bar goes 41, 44, 49, 56, 65, 75, 85, 95, 100.
        Dim progressTask As Task = Task.Run(Sub()
                                                ' The loop ends at 100. While waiting, that takes
                                                ' about 100 ticks of 100 ms, so a login slower than
                                                ' roughly ten seconds finds the bar already full.
                                                While MaterialProgressBar1.Value < 100
                                                    Thread.Sleep(delay)
                                                    ' Leaves the loop once the form is closed or has no
                                                    ' handle, since Invoke would fail then.
                                                    If Not Me.IsHandleCreated OrElse Me.IsDisposed Then
                                                        Exit While
                                                    End If
                                                    Me.Invoke(Sub()
                                                                  If Not isCompleted Then
                                                                      MaterialProgressBar1.Value += 1
                                                                  Else
                                                                      MaterialProgressBar1.Value = Math.Min(100, MaterialProgressBar1.Value + stepSize)
                                                                      stepSize = Math.Min(10, stepSize + 2)
                                                                      delay = Math.Max(10, delay - 10)
                                                                  End If
                                                              End Sub)
                                                End While
                                            End Sub)
        ' isCompleted is set only after Login returns, which switches the animation to its fast
        ' finishing steps.
        Dim result As Integer = Await Login(TextBoxEmail.Text, TextBoxPassword.Text)
        isCompleted = True
        ' Waiting for the loop to reach 100 before resetting to 0 keeps the background loop from
        ' writing to the bar after the reset.
        Await progressTask
        MaterialProgressBar1.Value = 0
        Select Case result
            Case 0
                MessageBox.Show("Неправильный E-mail или пароль!", "Ошибка авторизации!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Case -1
                ' Reuses the token already stored for this email rather than creating one. A blank
                ' token means no row, a NULL TOKEN or a query error.
                If MessageBox.Show("Пользователь существует, но он не подтвердил E-mail!" & Environment.NewLine & "Отправить письмо повторно?", "Ошибка!", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                    Dim Token As String = Await GetTokenFromBase(TextBoxEmail.Text)
                    If String.IsNullOrWhiteSpace(Token) = True Then
                        MessageBox.Show("Произошла ошибка, повторите позже.", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        Dim emailSent = Await SendRegisterUserEmailMessag(TextBoxEmail.Text, Token)
                        If emailSent Then
                            MessageBox.Show("Письмо подтверждения на Ваш E-mail отправлено повторно.", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show("Не удалось отправить письмо подтверждения на Ваш E-mail. Попробуйте позже.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End If
                End If
            Case -2
                MessageBox.Show("Нет соединения с сервером!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Case -3
                MessageBox.Show("Для этого пользователя не создан ПЦН!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Any positive value counts as success. The email is saved so frmLogin_Load prefills
            ' it next time, and closing with OK hands control back to the caller.
            Case Is > 0
                loginResult = result
                My.Settings.UserLogin = TextBoxEmail.Text
                My.Settings.Save()
                Me.DialogResult = DialogResult.OK
                Me.Close()
        End Select

    End Sub

    ''' <summary>
    ''' Handles both new registration and setting a password on an existing row, chosen by
    ''' CheckEmailInBase. Checks run in order: email format, matching confirmation, then password
    ''' rules. Each failure returns before the animation starts, so no task is left to await.
    ''' </summary>
    Private Async Sub BtnOkRegistration_Click(sender As Object, e As EventArgs) Handles BtnOkRegistration.Click
        Dim UserPassword As String
        Dim UserEmail As String
        ' The password is trimmed here and again in the SQL helpers, so surrounding spaces are
        ' never stored. The email is validated untrimmed, so surrounding spaces make it fail.
        UserPassword = TextBoxPassword.Text.Trim
        UserEmail = TextBoxEmail.Text
        Dim errors As List(Of String) = GetPasswordErrors(UserPassword)
        MaterialProgressBar1.Value = 0
        Dim isCompleted As Boolean = False
        Dim stepSize As Integer = 1
        Dim delay As Integer = 100
        If Not IsValidEmail(UserEmail) Then
            MessageBox.Show("Вы ввели некорректный  E-mail.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Parsed as (confirmation = password) = False, so it is true when the trimmed confirmation
        ' differs from the trimmed password.
        If TextBoxConfirmPassword.Text.Trim = UserPassword = False Then
            MessageBox.Show("Пароли не совпадают.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If errors.Count <> 0 Then
            MessageBox.Show("Ошибки:" & Environment.NewLine & String.Join(Environment.NewLine & "- ", errors), "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim Registered As Boolean = False
        Dim Updated As Boolean = False
        Dim IsEmailSendSuccess As Boolean = False
        ' Same animation as in btnLogin_Click; Task.Delay(delay).Wait() blocks the pool thread
        ' just as Thread.Sleep does.
        Dim progressTask As Task = Task.Run(Sub()
                                                While MaterialProgressBar1.Value < 100
                                                    Task.Delay(delay).Wait()
                                                    If Not Me.IsHandleCreated OrElse Me.IsDisposed Then
                                                        Exit While
                                                    End If
                                                    Me.Invoke(Sub()
                                                                  If Not isCompleted Then
                                                                      MaterialProgressBar1.Value += 1
                                                                  Else
                                                                      MaterialProgressBar1.Value = Math.Min(100, MaterialProgressBar1.Value + stepSize)
                                                                      stepSize = Math.Min(10, stepSize + 2)
                                                                      delay = Math.Max(10, delay - 10)
                                                                  End If
                                                              End Sub)
                                                End While
                                            End Sub)
        Dim CheckEmail As Int32
        ' Returns 0 for no row, -1 for an unconfirmed row, -2 for a connection failure, or
        ' otherwise the row's ENA value.
        CheckEmail = Await CheckEmailInBase(UserEmail)
        If HandleEmailCheckResult(CheckEmail) Then
            IsEmailSendSuccess = True
        End If
        ' ENA 3 updates the existing password and 0 inserts a new user. Every other value makes no
        ' database change after the message shown above.
        If IsEmailSendSuccess Then
            Updated = Await UpdateUserPassword(UserEmail, UserPassword)
        ElseIf CheckEmail = 0 Then
            Registered = Await RegisterUser(UserEmail, UserPassword)
        End If
        isCompleted = True
        Await progressTask
        MaterialProgressBar1.Value = 0
        ' Reuses CheckEmail instead of querying again, so the message matches the branch that
        ' actually ran.
        If IsEmailSendSuccess Then
            If Updated Then
                MessageBox.Show("Ваш пароль был изменен успешно!", "Успех", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Изменить пароль не удалось! Повторите позже.", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        ElseIf CheckEmail = 0 Then
            If Registered Then
                MessageBox.Show($"Регистрация прошла успешно. На E-mail: {UserEmail} отправлено письмо для подтверждения. " &
                 vbCrLf & "Не закрывайте окно программы.", "Успех",
                 MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Произошла ошибка регистрации, повторите позже.", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
        ' Always returns to the login panel, whatever the outcome; the email and password boxes
        ' keep their text for signing in.
        Restration(False)
    End Sub

    Private Sub TextBoxEmail_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxEmail.KeyDown
        If e.KeyCode = Keys.Enter Then
            TextBoxPassword.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Enter moves to the confirmation box during registration; otherwise it starts a login as if
    ''' the button were clicked. That async handler runs without being awaited.
    ''' </summary>
    Private Sub TextBoxPassword_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxPassword.KeyDown
        If e.KeyCode = Keys.Enter Then
            If PanelRegistration.Visible Then
                TextBoxConfirmPassword.Focus()
            Else
                btnLogin_Click(sender, e)
            End If
        End If
    End Sub

    Private Sub TextBoxConfirmPassword_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxConfirmPassword.KeyDown
        If e.KeyCode = Keys.Enter Then
            BtnOkRegistration.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Prefills the password only when ConnectionString supplies a non-empty one. Recovery and
    ''' registration are enabled only when Permission is true. Focus goes to the email box when no
    ''' saved login exists, otherwise to the password box.
    ''' </summary>
    Private Sub frmLogin_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim UserPassword As String = New ConnectionString().Password
        If UserPassword <> "" Then
            TextBoxPassword.Text = UserPassword
        End If

        btnForget.Enabled = New ConnectionString().Permission
        LinkLabelRegistration.Enabled = New ConnectionString().Permission

        LabelProductName.Text = $"Welcome to the Contoso {My.Application.Info.ProductName} Версия: {My.Application.Info.Version}"
        LabelCopyright.Text = My.Application.Info.Copyright
        TextBoxEmail.Text = My.Settings.UserLogin
        If String.IsNullOrWhiteSpace(TextBoxEmail.Text) Then
            TextBoxEmail.Focus()
            Exit Sub
        End If
        TextBoxPassword.Focus()

    End Sub

    ''' <summary>
    ''' Assigning "" to the Char property gives the null character, which makes both boxes show
    ''' plain text; "*" masks them again.
    ''' </summary>
    Private Sub CheckBox_Show_Password_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Show_Password.CheckedChanged
        If CheckBox_Show_Password.Checked = True Then
            TextBoxPassword.PasswordChar = ""
            TextBoxConfirmPassword.PasswordChar = ""
        Else
            TextBoxPassword.PasswordChar = "*"
            TextBoxConfirmPassword.PasswordChar = "*"
        End If
    End Sub


    ''' <summary>
    ''' UseShellExecute must be True for a link to open in the default browser on current .NET,
    ''' where it defaults to False.
    ''' </summary>
    Private Sub Label6_Click(sender As Object, e As EventArgs) Handles Label6.Click
        Dim url As String = "https://contoso.example"
        Try
            Process.Start(New ProcessStartInfo() With {.FileName = url, .UseShellExecute = True})
        Catch ex As Exception
            MessageBox.Show("Не удалось открыть ссылку: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Matches both email and password, trimmed and sent as VarChar parameters, and reads only the
    ''' first matching row. Examples: ENA 1 with PCN 17 returns 17; ENA 1 with a NULL PCN returns
    ''' -3; a NULL or 0 ENA returns -1 whatever PCN holds. Blank input returns 0 without touching
    ''' the database.
    ''' </summary>
    Private Async Function Login(email As String, password As String) As Task(Of Int32)
        'Возвращает значения:
        '   >0-Успешная авторизация, ПЦН
        '   0-Неправильный E-mail или пароль
        '   -1-Пользователь существует, но не подтвердил почту
        '   -2-Нет соединения с сервером
        '   -3-Для пользователя не создан ПЦН

        If String.IsNullOrWhiteSpace(email) OrElse String.IsNullOrWhiteSpace(password) Then
            Return 0
        End If

        Try
            Using cnn As New SqlConnection(ConString)
                Await cnn.OpenAsync()
                Using cmd As New SqlCommand("SELECT [ID] ,[EMAIL] ,[PWD] ,[TOKEN] ,[ENA] ,[PCN] FROM [dbo].[tbl_USER_SH] WHERE [EMAIL]=@EMAIL AND [PWD]=@PWD",
                                            cnn)
                    cmd.Parameters.Add("@EMAIL", SqlDbType.VarChar).Value = email.Trim
                    cmd.Parameters.Add("@PWD", SqlDbType.VarChar).Value = password.Trim

                    Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync()

                        If reader.HasRows Then
                            If Await reader.ReadAsync Then
                                Dim Ena As Integer = If(IsDBNull(reader.Item("ENA")), 0, CType(reader.Item("ENA"), Integer))
                                Dim PCN As Integer = If(IsDBNull(reader.Item("PCN")), 0, CType(reader.Item("PCN"), Integer))
                                Return If(Ena = 0, -1, If(PCN = 0, -3, PCN))
                            End If
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including an unreachable server or a query error, is logged and
            ' reported as -2.
            LogMessage($"Проблема авторизации: {ex.Message}")

            Return -2
        End Try
        ' Reached when no row matches, giving 0 for wrong credentials.
        Return 0
    End Function

    ''' <summary>
    ''' Looks up by email only, so it tells whether an account exists regardless of password.
    ''' </summary>
    Private Async Function CheckEmailInBase(email As String) As Task(Of Integer)
        'Возвращает:
        '0-ничего не найдено
        '1-Юзер есть и уже подтвердил Email
        '-1-Юзер есть, но еще не подтверждал email
        '-2-Нет соединения с сервером
        Try
            Using cnn As New SqlConnection(ConString)
                Await cnn.OpenAsync()
                Using cmd As New SqlCommand("SELECT [ID] ,[EMAIL] ,[PWD] ,[TOKEN] ,[ENA] ,[PCN] FROM [dbo].[tbl_USER_SH] WHERE [EMAIL]=@EMAIL",
                                            cnn)
                    cmd.Parameters.Add("@EMAIL", SqlDbType.VarChar).Value = email.Trim

                    Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync()

                        If reader.HasRows Then
                            If Await reader.ReadAsync Then
                                Dim Ena As Integer = If(IsDBNull(reader.Item("ENA")), 0, CType(reader.Item("ENA"), Integer))
                                ' A NULL or 0 ENA becomes -1. Any other ENA is returned unchanged,
                                ' so callers can receive values such as 3 besides 1.
                                Return If(Ena = 0, -1, Ena)
                            End If
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"Проблема авторизации: {ex.Message}")
            Return -2
        End Try
        Return 0
    End Function

    Private Async Function UpdateProgressBarWhileRunning(isCompleted As Boolean, stepSize As Integer, delay As Integer) As Task
        Do While Not isCompleted
            Await Task.Delay(delay)
            If Not Me.IsHandleCreated OrElse Me.IsDisposed Then
                Exit Do
            End If
            Me.Invoke(Sub()
                          MaterialProgressBar1.Value = Math.Min(100, MaterialProgressBar1.Value + stepSize)
                          If MaterialProgressBar1.Value >= 100 Then
                              MaterialProgressBar1.Value = 0
                          End If
                      End Sub)
        Loop
    End Function

    ''' <summary>
    ''' Builds the confirmation link with the token as a query parameter and sends it through
    ''' EmailSender. Returns False when the server answers with a failure status or with success
    ''' false.
    ''' </summary>
    Public Async Function SendRegisterUserEmailMessag(email As String, Token As String) As Task(Of Boolean)
        Dim message As String = $"Для подтверждения регистрации, перейдите по этой ссылке: {httpServerName}/Confirm.aspx?token={Token}"
        Dim subject As String = "Регистрации ZenlaRia"
        Dim emailSender As New EmailSender()
        Return Await emailSender.SendEmailAsync(email, message, subject)
    End Function

    ''' <summary>
    ''' Inserts the user unconfirmed (ENA 0) with a fresh token, then emails the confirmation link.
    ''' Any database exception returns False before an email is sent.
    ''' </summary>
    Private Async Function RegisterUser(email As String, password As String) As Task(Of Boolean)
        'Регистрирует пользователя Возвращает False если порблема.
        Dim Token As String
        Token = GenerateToken()
        Try
            Using conn As New SqlConnection(ConString)
                Await conn.OpenAsync()
                Using cmd As New SqlCommand("INSERT INTO [dbo].[tbl_USER_SH] ([EMAIL],[PWD],[TOKEN],[ENA]) VALUES(@EMAIL, @PWD, @TOKEN, @ENA)", conn)
                    cmd.Parameters.AddWithValue("@EMAIL", email.Trim())
                    cmd.Parameters.AddWithValue("@PWD", password.Trim())
                    cmd.Parameters.AddWithValue("@TOKEN", Token)
                    cmd.Parameters.AddWithValue("@ENA", 0)
                    Await cmd.ExecuteNonQueryAsync()

                End Using
            End Using
        Catch ex As Microsoft.Data.SqlClient.SqlException
            LogMessage($"Произошла ошибка: {ex.Message}")
            Return False
        Catch ex As Exception
            LogMessage($"Произошла ошибка: {ex.Message}")
            Return False
        End Try
        ' The email goes out only after the insert succeeds. A failed send is only logged, and the
        ' method still returns True because the row exists.
        Dim EmailSend As Boolean = Await SendRegisterUserEmailMessag(email.Trim, Token)
        If EmailSend = False Then
            LogMessage($"Ошибка отправки почты:{email.Trim}")
        End If
        Return True
    End Function

    ''' <summary>
    ''' Changes the password only on a row whose ENA is 3, setting that ENA to 1 in the same
    ''' statement. The affected-row count is not read, so True means the statement ran without an
    ''' exception, even if no row matched.
    ''' </summary>
    Private Async Function UpdateUserPassword(email As String, password As String) As Task(Of Boolean)
        Try
            Using conn As New SqlConnection(ConString)
                Await conn.OpenAsync()
                Using cmd As New SqlCommand("UPDATE [dbo].[tbl_USER_SH] SET [PWD] = @PWD ,[ENA] = 1  WHERE [EMAIL]=@EMAIL and [ENA]=3  ", conn)
                    cmd.Parameters.AddWithValue("@PWD", password.Trim)
                    cmd.Parameters.AddWithValue("@EMAIL", email.Trim)
                    Await cmd.ExecuteNonQueryAsync()

                End Using
            End Using
        Catch ex As Microsoft.Data.SqlClient.SqlException
            LogMessage($"Произошла ошибка: {ex.Message}")
            Return False
        Catch ex As Exception
            LogMessage($"Произошла ошибка: {ex.Message}")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the stored token, or "" when no row exists, TOKEN is NULL or the query fails;
    ''' callers treat a blank result as an error.
    ''' </summary>
    Private Async Function GetTokenFromBase(email As String) As Task(Of String)
        Dim Token As String = ""
        Try
            Using cnn As New SqlConnection(ConString)
                Await cnn.OpenAsync()
                Using cmd As New SqlCommand("SELECT [ID] ,[EMAIL] ,[PWD] ,[TOKEN] ,[ENA] ,[PCN] FROM [dbo].[tbl_USER_SH] WHERE [EMAIL]=@EMAIL",
                                            cnn)
                    cmd.Parameters.Add("@EMAIL", SqlDbType.VarChar).Value = email.Trim

                    Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync()

                        If reader.HasRows Then
                            If Await reader.ReadAsync Then
                                Token = If(IsDBNull(reader.Item("TOKEN")), "", reader.Item("TOKEN").ToString())
                            End If
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"Проблема авторизации: {ex.Message}")
            Return ""
        End Try
        Return Token
    End Function

    ''' <summary>
    ''' Same as SendRegisterUserEmailMessag but links to the password-reset page using the user's
    ''' existing token.
    ''' </summary>
    Private Async Function SendForgetPasswordEmailMessag(email As String, Token As String) As Task(Of Boolean)
        Dim message As String = $"Для восстановления пароля, перейдите по этой ссылке: {httpServerName}/ForgetPassword.aspx?token={Token}"
        Dim subject As String = "Восстановление пароля ZenlaRia"
        Dim emailSender As New EmailSender()
        Return Await emailSender.SendEmailAsync(email, message, subject)
    End Function

    ''' <summary>
    ''' Only rows with a positive ENA get a reset email. After sending, the registration panel opens
    ''' so the new password goes through BtnOkRegistration_Click, whose update runs only when ENA is
    ''' 3.
    ''' </summary>
    Private Async Sub btnForget_Click(sender As Object, e As EventArgs) Handles btnForget.Click
        If String.IsNullOrWhiteSpace(TextBoxEmail.Text) Then
            MessageBox.Show("Введите E-mail!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim CheckEmail As Int32
        CheckEmail = Await CheckEmailInBase(TextBoxEmail.Text)
        If CheckEmail > 0 Then
            Dim Token As String = Await GetTokenFromBase(TextBoxEmail.Text)
            If String.IsNullOrWhiteSpace(Token) = True Then
                MessageBox.Show("Произошла ошибка, повторите позже.", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                Dim emailSent = Await SendForgetPasswordEmailMessag(TextBoxEmail.Text, Token)
                If emailSent Then
                    MessageBox.Show($"На E-mail: {TextBoxEmail.Text} отправлено письмо для восстановления пароля. Нужно подтвердить E-mail прежде чем установить пароль!", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Restration(True)
                Else
                    MessageBox.Show("Произошла ошибка, повторите позже.", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        ElseIf CheckEmail < 0 Then
            ' Negative codes here are -1 or -2, both of which HandleEmailCheckResult reports, so
            ' its return value is not needed.
            HandleEmailCheckResult(CheckEmail)
        Else
            ' A result of 0 means no row with this email.
            MessageBox.Show("Пользователя с таким E-mail не существует!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

End Class
