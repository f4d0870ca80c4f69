' Sends a SIM and channel configuration command for one module through the database, waits for the
' device to confirm it, then waits for its answer and hands that answer off for decoding.
' SaveConfigSIMAsync first reads the current maximum id, queues the command with a stored
' procedure, and polls one database function once per second until the command's id is confirmed.
' It then polls a second function, keyed on that earlier maximum id, until a positive answer id
' appears. Each database step opens its own connection, and any exception is logged through
' LogMessage and turns into a False result. DEL_CMD_PACKET runs a deletion procedure for a range
' of command ids and logs rather than rethrows errors.
Imports System.Drawing.Drawing2D
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports MaterialSkin
Imports MaterialSkin.Controls
Imports Microsoft.Data.SqlClient
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.Logging
Imports Newtonsoft.Json

Partial Public Class frmConfigurator

    ''' <summary>
    ''' Returns True only after LoadData_DECODE_MAINSIMAsync has finished; every abort, timeout or
    ''' exception path returns False. The controls are only read for their Checked and Enabled
    ''' state.
    ''' </summary>
    Public Async Function SaveConfigSIMAsync(MODULID As Integer, RadioButton_SIM1 As RadioButton,
                                              RadioButton_SIM2 As RadioButton, chb_SMS_SIM1 As CheckBox,
                                              chb_SMS_SIM2 As CheckBox, chb_ETH_WIFI As CheckBox) As Task(Of Boolean)
        Dim Result As Boolean = False
        Try

            ' This maximum id is read before the command is queued and is later passed as @MAXID
            ' to the answer query; a -1 from fn_get_in_maxid stops the method before anything is
            ' written.
            Dim MAXID As Integer = Await fn_get_in_maxid()
            If MAXID = -1 Then
                Return Result
            Else
                Dim ID As Integer
                Try
                    Using SQLConnection As New SqlConnection(ConString)
                        Await SQLConnection.OpenAsync()
                        Using SQLCommand As New SqlCommand("EXECUTE [dbo].[sp_SET_CMD_MAINSIM] @MODUL ,@MAINSIM, @SMS_SIM1, @SMS_SIM2, @ETH", SQLConnection)
                            SQLCommand.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                            ' @MAINSIM is -1 when neither radio button is checked, 0 when SIM1 is
                            ' checked and 1 otherwise. If both were checked, SIM1 would take
                            ' priority.
                            If Not RadioButton_SIM1.Checked AndAlso Not RadioButton_SIM2.Checked Then
                                SQLCommand.Parameters.Add("@MAINSIM", SqlDbType.Int).Value =
                                                            -1
                            Else
                                Dim MAINSIM As Integer
                                If RadioButton_SIM1.Checked Then
                                    MAINSIM = 0
                                Else
                                    MAINSIM = 1
                                End If
                                SQLCommand.Parameters.Add("@MAINSIM", SqlDbType.Int).Value = MAINSIM
                            End If

                            Dim SMS_SIM1 As Integer
                            ' A disabled checkbox sends -1, meaning no value; an enabled one sends
                            ' 1 when checked and 0 when not. For example, enabled and checked
                            ' gives SMS_SIM1 = 1.
                            If chb_SMS_SIM1.Enabled Then
                                SMS_SIM1 = Convert.ToInt32(chb_SMS_SIM1.Checked)
                            Else
                                SMS_SIM1 = -1
                            End If
                            SQLCommand.Parameters.Add("@SMS_SIM1", SqlDbType.Int).Value = SMS_SIM1

                            Dim SMS_SIM2 As Integer
                            If chb_SMS_SIM2.Enabled Then
                                SMS_SIM2 = Convert.ToInt32(chb_SMS_SIM2.Checked)
                            Else
                                SMS_SIM2 = -1
                            End If
                            SQLCommand.Parameters.Add("@SMS_SIM2", SqlDbType.Int).Value = SMS_SIM2

                            Dim ETH As Integer
                            If chb_ETH_WIFI.Enabled Then
                                ETH = Convert.ToInt32(chb_ETH_WIFI.Checked)
                            Else
                                ETH = -1
                            End If
                            SQLCommand.Parameters.Add("@ETH", SqlDbType.Int).Value = ETH

                            ' The scalar returned by the procedure becomes ID, which the first
                            ' polling loop uses to look up the command's status.
                            ID = Await SQLCommand.ExecuteScalarAsync()
                        End Using
                    End Using
                Catch ex As Exception
                    LogMessage(String.Format("EXECUTE [dbo].[sp_SET_CMD_MAINSIM] {0}", ex.Message))
                    Return Result
                End Try
                ' ANSWERID is shared by both loops. In the first loop, 1 confirms the command, -1
                ' aborts, and any other value keeps waiting. Each loop allows 30 attempts spaced
                ' one second apart, so each phase waits about 30 seconds at most.
                Dim ANSWERID As Integer
                Dim COUNTER As Integer = 0
                While (COUNTER < 30)
                    Await Task.Delay(1000)
                    COUNTER = COUNTER + 1
                    Try
                        Using SQLConnection As New SqlConnection(ConString)
                            Await SQLConnection.OpenAsync()
                            Using SQLCommand As New SqlCommand("Select [dbo].[fn_get_query_result_1] (@MAXID)", SQLConnection)
                                ' The first poll is keyed on the command id returned by the
                                ' procedure, not on MAXID.
                                SQLCommand.Parameters.Add("@MAXID", SqlDbType.Int).Value = ID
                                ANSWERID = Await SQLCommand.ExecuteScalarAsync()
                            End Using

                        End Using
                    Catch ex As Exception
                        LogMessage(String.Format("Ошибка: elect [dbo].[fn_get_query_result_1] {0}", ex.Message))
                        Return Result
                    End Try
                    If (ANSWERID = 1) Then
                        Exit While
                    End If
                    If (ANSWERID = -1) Then Return Result
                End While
                ' Without a confirmation the loop has run out, which is treated as a timeout.
                If (ANSWERID <> 1) Then Return Result
                ' The counter is reset so the answer phase gets its own 30 attempts. This query
                ' uses the module id, the MAXID captured at the start and the fixed 19 and 18
                ' values.
                COUNTER = 0
                While (COUNTER < 30)
                    Await Task.Delay(1000)
                    COUNTER = COUNTER + 1
                    Try
                        Using SQLConnection As New SqlConnection(ConString)
                            Await SQLConnection.OpenAsync()
                            Using SQLCommand As New SqlCommand("SELECT [dbo].[fn_get_query_answer_1] (@MODUL,@MAXID,@PTREAD,@PTWRITE)", SQLConnection)
                                SQLCommand.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                                SQLCommand.Parameters.Add("@MAXID", SqlDbType.Int).Value = MAXID
                                SQLCommand.Parameters.Add("@PTREAD", SqlDbType.Int).Value = 19
                                SQLCommand.Parameters.Add("@PTWRITE", SqlDbType.Int).Value = 18
                                ANSWERID = Await SQLCommand.ExecuteScalarAsync()
                            End Using

                        End Using
                    Catch ex As Exception
                        LogMessage(String.Format("Ошибка: SELECT [dbo].[fn_get_query_answer_1] {0}", ex.Message))
                        Return Result
                    End Try
                    ' Any positive value is taken as the answer's id; 0 or a negative value other
                    ' than -1 keeps the loop waiting.
                    If (ANSWERID > 0) Then
                        Exit While
                    End If
                    If (ANSWERID = -1) Then Return Result
                End While
                ' Reached with a non-positive value only after all 30 attempts have run out, which
                ' is treated as a timeout.
                If (ANSWERID <= 0) Then Return Result
                ' Result becomes True only after decoding succeeds. An exception thrown while
                ' decoding is caught by the outer handler, so the method still returns False.
                Await LoadData_DECODE_MAINSIMAsync(MODULID, ANSWERID)
                Result = True
            End If
        Catch ex As Exception
            LogMessage(String.Format("Произошла ошибка: {0}", ex.Message))
            Return Result
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Passes the id range, SID, module and packet to the deletion procedure. Because every
    ''' exception is caught and logged here, awaiting this task never throws.
    ''' </summary>
    Private Async Function DEL_CMD_PACKET(ByVal MINID As Integer, ByVal MAXID As Integer, ByVal SID As String, ByVal MODUL As Integer, ByVal PACKET As Integer) As Task
        Try
            Using SqlConnection As New SqlConnection(ConString)
                Await SqlConnection.OpenAsync()
                Using SqlCommand As New SqlCommand("EXECUTE [dbo].[sp_DEL_CMD_PACKET] @MINID,@MAXID,@SID,@MODUL,@PACKET", SqlConnection)
                    SqlCommand.Parameters.Add("@MINID", SqlDbType.Int).Value = MINID
                    SqlCommand.Parameters.Add("@MAXID", SqlDbType.Int).Value = MAXID
                    SqlCommand.Parameters.Add("@SID", SqlDbType.VarChar).Value = SID
                    SqlCommand.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODUL
                    SqlCommand.Parameters.Add("@PACKET", SqlDbType.Int).Value = PACKET
                    Await SqlCommand.ExecuteNonQueryAsync()
                End Using
            End Using
        Catch ex As Exception
            LogMessage(String.Format("Ошибка: EXECUTE [dbo].[sp_DEL_CMD_PACKET {0}", ex.Message))
        End Try
    End Function
End Class
