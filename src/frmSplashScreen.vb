''' <summary>
''' Shows a splash progress bar that advances one step per Timer tick with scripted status texts,
''' until SetCaption, callable from any thread, shows a real status, stops the timer and switches
''' the bar to marquee.
''' </summary>
Public Class frmSplashScreen

    Public Sub SetCaption(text As String)
        If InvokeRequired Then
            ' Re-enters on the form's thread; Invoke waits until the update finishes.
            Invoke(New Action(Of String)(AddressOf SetCaption), text)
            Return
        End If

        ' Blank text changes nothing, so the scripted sequence keeps running.
        If Len(text.Trim) > 0 Then
            Timer.Enabled = False
            ProgressBar.Style = ProgressBarStyle.Marquee
            lb_status.Text = text
        End If
    End Sub
    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        If ProgressBar.InvokeRequired Then
            ProgressBar.Invoke(Sub() Timer_Tick(sender, e))
            Return
        End If

        If ProgressBar.Value < ProgressBar.Maximum Then
            ' Value 2 has no case, so the previous text stays shown for two ticks.
            Select Case ProgressBar.Value
                Case 0
                    lb_status.Text = "Проверка соединения..."
                Case 1
                    lb_status.Text = "Подключение к модулю."
                Case 3
                    lb_status.Text = "Подключение завершено успешно."
                Case 4
                    lb_status.Text = "Ожидание ответа от модуля..."
                Case 5
                    lb_status.Text = "Чтение данных..."
                Case 6
                    lb_status.Text = "Подготовка к обработке данных..."
                Case 7
                    lb_status.Text = "Обработка данных..."
                Case 8
                    lb_status.Text = "Инициализация..."
            End Select

            ProgressBar.Value += 1
        Else
            ProgressBar.Style = ProgressBarStyle.Marquee
            Timer.Enabled = False
        End If
    End Sub
End Class
