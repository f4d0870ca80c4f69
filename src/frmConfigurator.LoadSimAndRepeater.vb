' Reads device state from SQL Server stored procedures and lookup tables and shows it on the
' configurator form. Each async method opens its own connection, passes the module and ID values
' as integer parameters, and copies each returned row onto checkboxes, radio buttons, labels or a
' tooltip. Errors are caught and passed to LogMessage rather than rethrown, so the awaiting
' caller's task completes normally either way. After the SIM load, SaveControlStates is called on
' the SIM group box, whether the read worked or failed.
Imports MaterialSkin
Imports MaterialSkin.Controls
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices
Partial Public Class frmConfigurator
    Inherits Form

#Region "Просмотр состояний SMS SIM. ETH WIFI"
    ''' <summary>
    ''' Each state column uses -1 for "not available", which disables the matching control and
    ''' leaves its Checked value as it was. A 0 clears the control and any other value checks it. If
    ''' several rows come back, the last row sets the final state. If no row comes back, no control
    ''' changes.
    ''' </summary>
    Protected Async Function LoadData_DECODE_MAINSIMAsync(MODULID As Integer, ID As Integer) As Task
        ' --- Открытие   подключения ---
        Try
            ' The inner Try logs the database error. The outer Finally then runs SaveControlStates
            ' after both success and failure, so it sees whatever the controls hold at that
            ' moment.
            Try
                Using SQLcon As New SqlConnection(ConString)
                    Await SQLcon.OpenAsync()


                    '  ' DECODE_SMS_SIM
                    Using cmd As New SqlCommand("EXECUTE [dbo].[sp_DECODE_MAINSIM] @MODUL,@ID", SQLcon)

                        cmd.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                        cmd.Parameters.Add("@ID", SqlDbType.Int).Value = ID


                        Dim reader As SqlDataReader = Await cmd.ExecuteReaderAsync()

                        While reader.Read()


                            Dim MAIN_SIM = CInt(reader("MAIN_SIM"))
                            Dim SMS_SIM1 = CInt(reader("SMS_SIM1"))
                            Dim SMS_SIM2 = CInt(reader("SMS_SIM2"))
                            Dim ETH = CInt(reader("ETH"))


                            If Not SMS_SIM1 = -1 Then
                                If SMS_SIM1 = 0 Then
                                    CheckBo_SMS_SIM1.Checked = False
                                Else
                                    CheckBo_SMS_SIM1.Checked = True
                                End If
                                CheckBo_SMS_SIM1.Enabled = True
                            Else
                                CheckBo_SMS_SIM1.Enabled = False
                            End If


                            If Not SMS_SIM2 = -1 Then
                                If SMS_SIM2 = 0 Then
                                    CheckBo_SMS_SIM2.Checked = False
                                Else
                                    CheckBo_SMS_SIM2.Checked = True
                                End If

                                CheckBo_SMS_SIM2.Enabled = True
                            Else
                                CheckBo_SMS_SIM2.Enabled = False
                            End If

                            If Not ETH = -1 Then
                                If ETH = 0 Then
                                    CheckBox_ETH_WIFI.Checked = False
                                Else
                                    CheckBox_ETH_WIFI.Checked = True
                                End If
                                CheckBox_ETH_WIFI.Enabled = True
                            Else
                                CheckBox_ETH_WIFI.Enabled = False
                            End If

                            ' MAIN_SIM picks one of the two radio buttons. A 0 selects SIM1 and
                            ' any other value except -1 selects SIM2, so 1 or 2 both select SIM2.
                            ' Both buttons are enabled or disabled together.
                            If Not MAIN_SIM = -1 Then
                                If MAIN_SIM = 0 Then
                                    RadioButton_Activ_SIM1.Checked = True
                                Else
                                    RadioButton_Activ_SIM2.Checked = True
                                End If

                                RadioButton_Activ_SIM1.Enabled = True
                                RadioButton_Activ_SIM2.Enabled = True

                            Else
                                RadioButton_Activ_SIM1.Enabled = False
                                RadioButton_Activ_SIM2.Enabled = False

                            End If

                            ' The save button is enabled as soon as any row is read, even when
                            ' every column is -1. Because nothing disables it here, an earlier
                            ' enabled state stays when no rows are returned.
                            bt_save_sim.Enabled = True

                        End While

                    End Using
                End Using
            Catch ex As Exception
                LogMessage($"Ошибка: EXECUTE [dbo].[sp_DECODE_MAINSIM] {ex.Message}.  Ошибка чтения состояния разделов!")

            End Try


        Finally
            ' END  состояние разделов ---
            SaveControlStates(GroupBox_SIM)


        End Try
    End Function
#End Region

#Region "БРШС"
    ''' <summary>
    ''' Fills the BRHS version label and its tooltip from sp_DECODE_BRHS. Unlike the SIM loader, it
    ''' has no Finally step, and errors are only logged.
    ''' </summary>
    Protected Async Function LoadData_DECODE_BRHSAsync(MODULID As Integer, ID As Integer) As Task
        ' --- Открытие подключения ---
        Try
            Using SQLcon As New SqlConnection(ConString)
                Await SQLcon.OpenAsync()
                ' начало  таблицу БРШС инфо по состоянию ПЦН -------
                Using cmdctypeptw As New SqlCommand("EXECUTE [dbo].[sp_DECODE_BRHS] @MODUL,@ID", SQLcon)
                    cmdctypeptw.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                    cmdctypeptw.Parameters.Add("@ID", SqlDbType.Int).Value = ID


                    Dim BS_CONN_STATUS As Integer
                    Dim readerctypeptw As SqlDataReader = Await cmdctypeptw.ExecuteReaderAsync()
                    While Await readerctypeptw.ReadAsync()
                        Dim FrequencyLetter As String
                        Dim RBNumStr As Integer
                        ' Column 1 holds both the frequency type and its number. A value of 16 or
                        ' more becomes "Axem - (value-16)", and a lower value becomes "MRF -
                        ' value". For example, 18 gives "Axem - 2" and 5 gives "MRF - 5". A value
                        ' that is not numeric makes CInt throw, and the outer Catch logs it.
                        If (CInt(readerctypeptw.GetSqlValue(1).ToString) >= 16) Then
                            RBNumStr = CInt(readerctypeptw.GetSqlValue(1).ToString) - 16
                            FrequencyLetter = "Axem - " + RBNumStr.ToString
                        Else
                            Dim RBNum As Integer
                            RBNum = CInt(readerctypeptw.GetSqlValue(1).ToString)
                            FrequencyLetter = "MRF - " + RBNum.ToString
                        End If
                        BS_CONN_STATUS = CInt(readerctypeptw("CONN_LOST"))
                        Dim MAJ_VER = CInt(readerctypeptw("MAJ_VER"))
                        Dim MIN_VER = CInt(readerctypeptw("MIN_VER"))
                        Dim NET_NUM = CInt(readerctypeptw("NET_NUM"))
                        ' A MAJ_VER of -1 means no version is known. In that case the label, its
                        ' visibility and the tooltip are not changed, so values from an earlier
                        ' call stay on screen. With MAJ_VER 2, MIN_VER 3, NET_NUM 7 and column 1 =
                        ' 18, the label reads "2,3(7,Axem - 2)".
                        If Not MAJ_VER = -1 Then
                            lb_brsh_inf.Text = MAJ_VER.ToString + "," + MIN_VER.ToString + "(" + NET_NUM.ToString + "," + FrequencyLetter + ")"
                            lb_brsh_inf.Visible = True
                            lb_brsh.Visible = True
                            ' Подсказка создаётся один раз на форму и освобождается вместе с ней.
                            If brshToolTip Is Nothing Then brshToolTip = New ToolTip(components) With {
                        .AutoPopDelay = 5000,      ' Время отображения подсказки (мс)
                        .InitialDelay = 1000,      ' Задержка до появления подсказки (мс)
                        .ReshowDelay = 500,        ' Задержка при повторном появлении (мс)
                        .ShowAlways = True         ' Всегда показывать даже для неактивных окон
                    }
                            ' The tooltip is created only the first time and kept in brshToolTip,
                            ' so later calls just replace the text for the same label.
                            brshToolTip.SetToolTip(lb_brsh_inf, "Версия БРШС -" + MAJ_VER.ToString + "," + MIN_VER.ToString + "(Номер сети -" + NET_NUM.ToString + ", Частотная литера -" + FrequencyLetter + ")")

                        End If
                    End While
                End Using
            End Using
            'END  таблицу БРШС ----
        Catch ex As Exception
            LogMessage($"Ошибка: EXECUTE [dbo].[sp_DECODE_BRHS] @MODUL,@ID {ex.Message}.  Ошибка чтения БРШС!")
        End Try
    End Function
#End Region

#Region "GetSectionCount"
    ''' <summary>
    ''' ModulType has no declared type and is bound to an integer parameter for the ADT filter. The
    ''' result is 0 when there is no matching row or when the query fails, so a caller cannot tell
    ''' those cases from a real count of 0.
    ''' </summary>
    Private Async Function GetSectionCount(ModulType) As Task(Of Integer)
        Dim SECTIONCOUNT As Integer = 0

        Try
            Using SQLcon As New SqlConnection(ConString)
                Await SQLcon.OpenAsync()
                Using SCcmd As New SqlCommand("SELECT [ADT] ,[SECTIONCOUNT] FROM [dbo].[tbl_SPR_ADT_ZONECONFIG] WHERE ADT=@ADT", SQLcon)
                    SCcmd.Parameters.Add("@ADT", SqlDbType.Int).Value = ModulType
                    Dim readerSC As SqlDataReader
                    readerSC = Await SCcmd.ExecuteReaderAsync()
                    ' If several rows match the ADT value, the last row read decides the returned
                    ' SECTIONCOUNT.
                    While readerSC.Read()
                        SECTIONCOUNT = CInt(readerSC("SECTIONCOUNT"))
                    End While
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"Ошибка: SELECT [ADT] ,[SECTIONCOUNT] FROM [dbo].[tbl_SPR_ADT_ZONECONFIG] {ex.Message}")
        End Try

        Return SECTIONCOUNT
    End Function
#End Region

End Class
