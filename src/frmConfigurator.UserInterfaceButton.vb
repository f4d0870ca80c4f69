' Handles the module's user-interface setting on the configurator form. The save handler passes
' the checkbox state to SaveConfigUSERINTERFACEAsync and then to UpdateUserInterfase, showing
' progress in a splash screen. DECODE_USERINTERFACE loads the stored value through a stored
' procedure into both the checkbox and the USER_INTERFACE_ENABLE field. The save handler compares
' against that field to decide whether anything changed. fn_get_in_maxid reads a scalar from a
' database function and returns -1 on failure.
Imports MaterialSkin
Imports MaterialSkin.Controls
Imports Microsoft.Data.SqlClient
Imports System.IO.Compression
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Json

Partial Public Class frmConfigurator
    Inherits Form


    Private Async Sub bt_save_ui_Click(sender As Object, e As EventArgs) Handles bt_save_ui.Click
        Dim success As Boolean = False
        Try
            ' A disabled checkbox makes the click do nothing at all, with no message.
            If Ch_USER_INTERFACE_ENABLE.Enabled Then
                ' Equal to the last loaded value means nothing changed, so only an information box
                ' is shown and no database call is made.
                If USER_INTERFACE_ENABLE <> Ch_USER_INTERFACE_ENABLE.Checked Then
                    ' The state is captured before any await, so the second call uses the value
                    ' from the moment of the click.
                    Dim setu = Ch_USER_INTERFACE_ENABLE.Checked
                    ShowSplashScreen("Устанавливаю интерфейс пользователя!")

                    success = Await SaveConfigUSERINTERFACEAsync(MODULID, Ch_USER_INTERFACE_ENABLE.Checked)
                    If success Then
                        UpdateSplashCaption(splash, "Конфигурация успешно сохранена!")
                        ' This runs only after a successful save; if it fails, the saved
                        ' configuration is kept and the error stays visible for 4 s plus the usual
                        ' 2 s.
                        Dim ss = Await UpdateUserInterfase(MODULID, setu)
                        If Not ss Then
                            UpdateSplashCaption(splash, "Ошибка отключения доступа к мобильному приложению!")
                            Await Task.Delay(4000)
                        End If

                        Await Task.Delay(2000)
                        CloseSplashScreen()
                    Else
                        CloseSplashScreen()
                        MessageBox.Show(Me, "Произошла ошибка при сохранении конфигурации.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    MessageBox.Show(Me, "Интерфейс пользователя установлен", "Успех", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            CloseSplashScreen()
            LogMessage($"Произошла ошибка: {ex.Message}")
            MessageBox.Show(Me, $"Произошла ошибка: {ex.Message}", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Закрываем заставку, если она была открыта ранее
            CloseSplashScreen()
            Me.Activate()
        End Try
    End Sub

    Private Async Function DECODE_USERINTERFACE(MODULID As Integer, ID As Integer) As Task
        Try
            Using sqlConnection1 As New SqlConnection(ConString)
                Await sqlConnection1.OpenAsync

                Using cmd As New SqlCommand("EXECUTE [dbo].[sp_DECODE_USERINTERFACE] @MODUL,@ID", sqlConnection1)
                    cmd.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                    cmd.Parameters.Add("@ID", SqlDbType.Int).Value = ID
                    ' -1 or lower leaves the form and the field untouched; 0 means enabled and any
                    ' other non-negative value means disabled, so 2 gives unchecked and False.
                    Dim vibor As Integer = CInt(Await cmd.ExecuteScalarAsync)
                    If vibor > -1 Then
                        Ch_USER_INTERFACE_ENABLE.Checked = If(vibor = 0, True, False)
                        USER_INTERFACE_ENABLE = If(vibor = 0, True, False)
                    End If
                End Using

            End Using
        Catch ex As Exception
            ' Errors are only logged, so the checkbox keeps whatever state it had.
            LogMessage($"Ошибка: EXECUTE [dbo].[sp_DECODE_USERINTERFACE] {ex.Message}")
        End Try


    End Function


    Private Async Function fn_get_in_maxid() As Task(Of Integer)
        Try
            Using sqlConnection1 As New SqlConnection(ConString)
                Await sqlConnection1.OpenAsync
                Using cmd As New SqlCommand("Select [dbo].[fn_get_in_maxid] ()", sqlConnection1)
                    Return CInt(Await cmd.ExecuteScalarAsync)
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"[dbo].[fn_get_in_maxid]{ex.Message}")
            ' -1 also comes back if the function itself returns -1, so callers can't tell that
            ' apart from a failure.
            Return -1
        End Try
    End Function
End Class
