Partial Public Class frmConfigurator
    Inherits Form

#Region "SaveConfiguration"
    ''' <summary>
    ''' Any tab other than index 0 saves users, so the selected tab alone decides which
    ''' configuration is written; an exception at any step lands in the Catch below.
    ''' </summary>
    Private Async Sub btn_save_config_Click(sender As Object, e As EventArgs) Handles btn_save_config.Click
        Try
            If TabControl.SelectedIndex = 0 Then ' Сохраняем зоны
                ' Проверяем, находится ли таблица в режиме редактирования
                If _isEditing Then
                    MessageBox.Show("Завершите редактирование ячейки перед сохранением.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                ShowSplashScreen("Сохранение конфигурации зон")

                ' The zone save's result decides the path; if it returns False, the object-card
                ' update is skipped entirely.
                If Await fn_SetConfigZone(sessionId, MODULID) Then
                    UpdateSplashCaption(splash, "Обновление данных в объекте!")
                    'Вызываем метод обновления объекта, изменения записываются только в базу. Для записи в прибор, необходимо воспользоваться функцией на вкладке Приложения
                    If Await SaveConfigToBase() Then
                        UpdateSplashCaption(splash, "Обновление данных в объекте прошло успешно!")
                        Await Task.Delay(500)
                    Else
                        UpdateSplashCaption(splash, "ВНИМАНИЕ! Произошла ошибка обновление данных карточки объекта!")
                        Await Task.Delay(3000)
                    End If
                    ' This caption follows either outcome of SaveConfigToBase, because the zone
                    ' configuration itself was already saved by fn_SetConfigZone.
                    UpdateSplashCaption(splash, "Конфигурация зон успешно сохранена!")
                    Await Task.Delay(3000)
                Else
                    UpdateSplashCaption(splash, "Произошла ошибка сохранениия зон.")
                    Await Task.Delay(3000)
                End If
                ' CloseSplashScreen sets splash to Nothing, so the later calls in Catch and
                ' Finally do nothing for this instance.
                CloseSplashScreen()

            Else
                If _isEditing Then
                    MessageBox.Show("Завершите редактирование ячейки перед сохранением.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                ShowSplashScreen("Сохранение конфигурации пользователей")

                If Await fn_SetConfigUser(sessionId, MODULID) Then
                    UpdateSplashCaption(splash, "Конфигурация пользователей успешно сохранена!")
                    Await Task.Delay(3000)
                Else
                    UpdateSplashCaption(splash, "Произошла ошибка сохранения пользователей.")
                    Await Task.Delay(3000)
                End If
                CloseSplashScreen()
            End If
        Catch ex As Exception
            LogMessage($"Произошла ошибка: {ex.Message}")
            ' The splash is closed before the modal message box so it does not stay on screen over
            ' the error dialog.
            CloseSplashScreen()
            MessageBox.Show(Me, $"Произошла ошибка: {ex.Message}", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Finally also runs after the Exit Sub branches, where no splash was created, so this
            ' call does nothing then; Activate brings focus back to the form.
            CloseSplashScreen()
            Activate()
        End Try
    End Sub
#End Region

#Region "Чтение конфигурации"
    ''' <summary>
    ''' Shown fires after the form is first displayed, so the configuration is read automatically,
    ''' through the same path as the read button.
    ''' </summary>
    Private Async Sub frmConfigurator_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Await AsyncReadConfig()
    End Sub
#End Region


End Class
