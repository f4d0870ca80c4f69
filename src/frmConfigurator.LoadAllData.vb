' Reads a module's configuration from the database function fn_get_full_answer row by row and
' dispatches each row by its packet type to the matching decoder, which fills form state such as
' zones, users, SIM, signal level and section state. The reader stays open while each decoder
' runs, so rows are handled in the order the function returns them. After the loop the zone view
' is refreshed and the configuration is saved through SaveConfigToBase, with splash captions
' reporting each stage. GetModulType separately fetches a module's type as an integer.
Imports Microsoft.Data.SqlClient

Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False on a zero zone count or any exception, otherwise True; a failed save only
    ''' changes the caption and adds a three-second pause.
    ''' </summary>
    Protected Async Function LoadAllDataAsync(ByVal ModulID As Integer, _MAXID As Integer) As Task(Of Boolean)
        Try

            Using connection As New SqlConnection(ConString)

                Await connection.OpenAsync()

                ' === Загружаем конфигурацию из базы ===
                Using cmd As New SqlCommand("SELECT * FROM [dbo].[fn_get_full_answer] (@MODUL,@MAXID)", connection)
                    cmd.Parameters.Add("@MODUL", SqlDbType.Int).Value = ModulID
                    cmd.Parameters.Add("@MAXID", SqlDbType.Int).Value = _MAXID
                    Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync()

                        While Await reader.ReadAsync()
                            ' PT picks the decoder, and ID is passed on as the message number so
                            ' the decoder reads that exact packet.
                            Dim packetType As Integer = reader("PT")
                            Dim MessageNum As Integer = reader("ID")

                            Await LoadModulInfoAsync(ModulID) ' Считаем базовую информацию о модуле
                            UpdateSplashCaption(splash, "Загрузка информации о модуле...")
                            Select Case packetType


                                Case 11
                                    ' === Загружаем максимальное количество зон ===
                                    UpdateSplashCaption(splash, "Проверка количество зон...")
                                    MaxZoneCount = Await GetMaxZoneCountForModulAsync(ModulID)

                                    ' A zero count ends the whole load before anything is saved;
                                    ' the Using blocks still close the reader and connection.
                                    If MaxZoneCount = 0 Then
                                        Return False
                                    End If

                                    ' Module types 154, 156 and 171 skip the siren configuration
                                    ' here and the user packet below, while zones load for every
                                    ' type.
                                    If Not (ModulType = 154 OrElse ModulType = 156 OrElse ModulType = 171) Then
                                        UpdateSplashCaption(splash, "Версия модуля...")
                                        Await LoadData_DECODE_ZONESIRENCONFIGAsync(ModulID, MessageNum)
                                    End If

                                    UpdateSplashCaption(splash, "Загрузка  зон...")
                                    Await LoadData_DECODE_ZONECONFIGAsync(ModulID, MessageNum)

                                Case 21 ' === Загружаем пользователей ===
                                    If ModulType = 154 OrElse ModulType = 156 OrElse ModulType = 171 Then Exit Select
                                    UpdateSplashCaption(splash, "Загрузка пользователей...")
                                    Await LoadData_DECODE_USERCONFIGAsync(ModulID, MessageNum)

                                Case 17 ' 🔹 Читаем UserInterFaceSQ
                                    UpdateSplashCaption(splash, "Уровень сигнала")
                                    Await LoadData_DECODE_USERINTERFACE_SQAsync(ModulID, MessageNum, ModulType)

                                    UpdateSplashCaption(splash, "Состояние зон")
                                    ' CInt on a Boolean gives -1 when checked and 0 when
                                    ' unchecked, so the decoder receives -1 or 0.
                                    Await LoadData_DECODE_ZONESTATEAsync(ModulID, MessageNum, CInt(Ch_ATZ.Checked))

                                    UpdateSplashCaption(splash, "Состояние разделов")
                                    Await LoadData_DECODE_SECTIONSTATEAsync(ModulID, MessageNum)

                                Case 19 ' === Загружаем SIM-карту ===
                                    UpdateSplashCaption(splash, "Загрузка информации о SIM...")
                                    Await LoadData_DECODE_MAINSIMAsync(ModulID, MessageNum)

                                Case 25 ' === Читаем данные по БРШС ===
                                    UpdateSplashCaption(splash, "Загрузка параметров о БРШС...")
                                    Await LoadData_DECODE_BRHSAsync(ModulID, MessageNum)

                                ' Packet types 18 and 20, like any unlisted type, are read and
                                ' skipped without calling a decoder.
                                Case 18

                                Case 20

                                Case Else
                                    ' Ничего не делаем
                            End Select
                        End While
                    End Using
                End Using
            End Using
            ' Runs after the reader and connection are disposed, so it works only from what the
            ' decoders stored.
            UpdateZoneState()

            UpdateSplashCaption(splash, "Обновление данных в объекте!")
            Await Task.Delay(100)
            If Await SaveConfigToBase() Then
                UpdateSplashCaption(splash, "Обновление данных в объекте, выполнено!")
            Else
                UpdateSplashCaption(splash, "Произошла ошибка создания карточки объекта!")
                Await Task.Delay(3000)

            End If
            Await Task.Delay(100)
            UpdateSplashCaption(splash, "Все параметры прочитаны!")
            ' Keeps the final caption on screen for three seconds before returning.
            Await Task.Delay(3000)

            Return True

        Catch ex As Exception
            ' Only the message is logged; the caller just sees False.
            LogMessage("Ошибка: " & ex.Message)
            Return False
        End Try

    End Function

    Private Async Function GetModulType(ModulID As Integer) As Task(Of Integer)
        ' Starts at 0, so a failed query or a value that cannot become an Integer yields 0.
        Dim result As Integer
        Try
            Using connection As New SqlConnection(ConString)
                Await connection.OpenAsync()
                Using cmd As New SqlCommand("SELECT [dbo].[f_get_modul_adt] (@ID)", connection)
                    cmd.Parameters.Add("@ID", SqlDbType.Int).Value = ModulID

                    ' ExecuteScalarAsync returns Object and the assignment converts it implicitly,
                    ' so DBNull throws here and lands in the Catch.
                    result = Await cmd.ExecuteScalarAsync()

                End Using
            End Using
        Catch ex As Exception
            LogMessage("SELECT [dbo].[f_get_modul_adt] " & ex.Message)
        End Try
        Return result
    End Function

End Class
