' Reads a module's configuration into the form behind a splash screen whose caption tracks each
' step. It gets the module type, then its group and section count, sends a request and takes MAXID
' from the reply. It then loads the data in two passes keyed by the module id and MAXID. Failures
' log, show an error caption, then close the splash and the form. Success enables saving.
Imports System.Data.Common
Imports MaterialSkin
Imports ZenlaRia.frmMain
Imports ZenlaRia.LoggerModule
Imports ZenlaRia.frmDataExchange

Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

#Region "Чтение DB4"

    ''' <summary>
    ''' Each step feeds the next: the type picks the group and section count, and the MAXID from
    ''' SendData keys both loads.
    ''' </summary>
    Private Async Function AsyncReadConfig() As Task
        ShowSplashScreen("Пожалуйста, подождите...")

        MODULID = frmMain._MODUL_ID
        'Получим тип модуля.
        UpdateSplashCaption(splash, "Получаем тип модуля...")
        ModulType = Await GetModulType(MODULID)
        'Получим тип групп
        UpdateSplashCaption(splash, "Определяем группу...")
        ModulGroup = Await CheckModulType(ModulType)
        ' A type of zero or less ends the read silently, with no error dialog.
        If ModulType > 0 Then
            'Если модуль выбран не paradox
            UpdateSplashCaption(splash, "Получаем количество разделов...")
            ' Paradox types skip the section query, so SectionCount becomes 0 and still passes the
            ' check below.
            If IsParadox(ModulType) Then
                SectionCount = 0
            Else
                'Получаем количество разделов
                SectionCount = Await GetSectionCount(ModulType)
            End If
            ' A negative count closes the splash without sending a request or reporting an error.
            If SectionCount >= 0 Then
                UpdateSplashCaption(splash, "Отправляем запрос.")
                ' Item1 of the returned tuple is the success flag and Item3 is taken as MAXID.
                Dim smResult = Await SendData(MODULID, sessionId)
                Dim isSuccess As Boolean = smResult.Item1
                If isSuccess Then
                    MAXID = smResult.Item3
                    UpdateSplashCaption(splash, "Ждем ответ от модуля.")
                    Dim result As Boolean = Await LoadData(MODULID, MAXID)
                    If result Then
                        If ModulType > 0 Then
                            Try
                                Dim resultAwait As Boolean = Await LoadAllDataAsync(MODULID, MAXID)
                                If Not resultAwait Then
                                    ' This returns at once; the error dialog keeps its caption up,
                                    ' then closes the splash and the form; saving is not enabled.
                                    ErrorSplashScreenDialog(NameOf(LoadAllDataAsync))
                                Else
                                    Me.btn_save_config.Enabled = True
                                    CloseSplashScreen()
                                End If
                            Catch ex As Exception
                                ErrorSplashScreenDialog(ex.Message)
                            End Try
                        End If
                    Else
                        ErrorSplashScreenDialog("Чтение LoadData")
                    End If
                Else
                    ErrorSplashScreenDialog("Получение MAXID")
                End If
            Else
                CloseSplashScreen()
            End If
        Else
            CloseSplashScreen()
        End If
    End Function

    ''' <summary>
    ''' The caption stays up for three seconds, then the splash and the whole form close.
    ''' </summary>
    Private Async Sub ErrorSplashScreenDialog(str As String)
        LogMessage($"Ошибка! {str}")
        UpdateSplashCaption(splash, "Ошибка обмена данными!")
        Await Task.Delay(3000)
        CloseSplashScreen()
        Me.Close()
    End Sub

    Private Async Sub btn_ReadConfig_Click(sender As Object, e As EventArgs) Handles btn_ReadConfig.Click
        Await AsyncReadConfig()
    End Sub

#End Region

End Class
