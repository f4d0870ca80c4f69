' Sends configuration commands to a module through SQL Server and waits for the module's reply by
' polling. The user-interface save queues a command with a stored procedure and polls until that
' command resolves. It then polls for the module's answer and passes it to DECODE_USERINTERFACE.
' The SIM button wraps SaveConfigSIMAsync in a splash screen and reports the outcome in a message
' box.
Imports System.Data
Imports System.Data.Common
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Text.Json
Imports Microsoft.Data.SqlClient
Imports MaterialSkin

Partial Public Class frmConfigurator
    Inherits Form

    ''' <summary>
    ''' Any failure returns False instead of throwing. Database errors are logged, but a -1 sentinel
    ''' or a timeout returns without a log entry.
    ''' </summary>
    Private Async Function SaveConfigUSERINTERFACEAsync(MODULID As Integer, USER_INTERFACE As Boolean) As Task(Of Boolean)
        Dim query As Boolean = False

        Try
            ' This is read before the command is queued, and it is this value, not MAXID, that the
            ' answer lookup below uses. A value of -1 aborts with False.
            Dim IN_MAXID As Integer = Await fn_get_in_maxid()
            If IN_MAXID = -1 Then
                Return query
            End If

            Dim MAXID As Integer
            Dim result As Integer
            Dim i As Integer

            Try
                Using connection As New SqlConnection(ConString)
                    Await connection.OpenAsync()

                    Using command As New SqlCommand("EXECUTE [dbo].[sp_SET_CMD_USERINTERFACE_OFF] @MODUL ,@USRINT", connection)
                        command.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                        ' The flag is inverted: USER_INTERFACE = True sends 0, and False sends 1.
                        command.Parameters.Add("@USRINT", SqlDbType.Int).Value = If(USER_INTERFACE = False, 1, 0)

                        ' The scalar returned is the id that the first polling loop checks.
                        MAXID = Await command.ExecuteScalarAsync()
                    End Using
                End Using
            Catch ex As Exception
                LogMessage($"Ошибка: [dbo].[sp_SET_CMD_USERINTERFACE_OFF]  {ex.Message}")
                Return False
            End Try

            ' First wait: up to 30 polls one second apart, about 30 s in total. A result of 1
            ' means the command completed, -1 means it failed, and any other value keeps polling.
            i = 0
            While i < 30
                i += 1
                Await Task.Delay(1000)

                Try
                    Using connectionGet As New SqlConnection(ConString)
                        Await connectionGet.OpenAsync()
                        Using commandGet As New SqlCommand("Select [dbo].[fn_get_query_result_1] (@MAXID)", connectionGet)
                            commandGet.Parameters.Add("@MAXID", SqlDbType.Int).Value = MAXID
                            result = Await commandGet.ExecuteScalarAsync()
                        End Using
                    End Using
                Catch ex As Exception
                    LogMessage($"Ошибка: [dbo].[fn_get_query_result_1]  {ex.Message}")
                    Return False
                End Try

                If result = 1 Then
                    Exit While
                ElseIf result = -1 Then
                    Return False
                End If
            End While

            ' Reached when all 30 polls pass without a result of 1, which is a timeout.
            If result <> 1 Then
                Return False
            End If

            ' Second wait, with the same 30 × 1 s budget. A positive value is the module's answer,
            ' -1 is a failure, and any other non-positive value keeps waiting.
            i = 0
            While i < 30
                i += 1
                Await Task.Delay(1000)

                Try
                    Using connectionGet As New SqlConnection(ConString)
                        Await connectionGet.OpenAsync()
                        Using commandGet As New SqlCommand("SELECT [dbo].[fn_get_query_answer] (@MODUL,@MAXID,16)", connectionGet)
                            commandGet.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                            commandGet.Parameters.Add("@MAXID", SqlDbType.Int).Value = IN_MAXID
                            result = Await commandGet.ExecuteScalarAsync()
                        End Using
                    End Using
                Catch ex As Exception
                    LogMessage($"Ошибка:[dbo].[fn_get_query_answer] {ex.Message}")
                    Return False
                End Try

                If result > 0 Then
                    Exit While
                ElseIf result = -1 Then
                    Return False
                End If
            End While

            If result <= 0 Then
                Return False
            End If

            ' The positive answer from the poll goes to the decoder as its second argument.
            Await DECODE_USERINTERFACE(MODULID, result)

            query = True
        Catch ex As Exception
            LogMessage($"Ошибка: {ex.Message}")
            Return False
        End Try

        Return query
    End Function

    Private Async Sub bt_save_sim_Click(sender As Object, e As EventArgs) Handles bt_save_sim.Click
        Dim activeSim As Integer = CInt(lb_Active_SIM.Text)
        ' CompareAndAct decides whether to save. When it returns False, the user is only told that
        ' the SIM configuration is unchanged.
        If CompareAndAct(GroupBox_SIM) Then
            Try
                ShowSplashScreen("")

                Dim result As Boolean = Await SaveConfigSIMAsync(MODULID, RadioButton_Activ_SIM1, RadioButton_Activ_SIM2, CheckBo_SMS_SIM1, CheckBo_SMS_SIM2, CheckBox_ETH_WIFI)

                ' Обновляем сообщение в сплеш-экране
                If result Then
                    UpdateSplashCaption(splash, "Конфигурация SIM успешно сохранена!")
                    ' Keeps the success caption visible for 3 s before Finally closes the splash.
                    Await Task.Delay(3000)
                Else
                    CloseSplashScreen()
                    MessageBox.Show("Произошла ошибка при сохранении конфигурации SIM.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Catch ex As Exception
                CloseSplashScreen()
                MessageBox.Show(Me, $"Произошла ошибка: {ex.Message}", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Runs on every path, so the splash closes even where an error branch has already
                ' closed it. Activate then brings this form back to the front.
                CloseSplashScreen()
                Activate()
            End Try
        Else
            MessageBox.Show("Конфигурация SIM не изменилась!", "Успех", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

End Class
