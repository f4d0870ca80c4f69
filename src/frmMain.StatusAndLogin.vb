' Runs the main form's startup login and a timed refresh of a status row read from SQL Server. On
' Shown, a login dialog supplies GLOBAL_PCNID, the organisation id is looked up, and only when
' both are positive does the form become opaque and start loading data; any failure closes the
' form. A timer tick then reuses GLOBAL_PCNID to query the latest log row and hand it to the
' status label. GLOBAL_PCNID is the shared state that gates both paths.
Imports System.CodeDom
Imports System.ComponentModel.Design
Imports System.Data
Imports System.Data.Common
Imports System.Diagnostics.Eventing.Reader
Imports Lib_ST
Imports Microsoft.Data.SqlClient
Imports OpenCvSharp.Dnn.Net

Partial Public Class frmMain
    Inherits Form

#Region "Check log on_SQL"

    ''' <summary>
    ''' Returns Nothing for a non-positive id, when the function yields no rows, or after logging
    ''' any exception. Otherwise it builds the status from the first row, which has the highest ID
    ''' because of the descending order. NULL IP or PORT becomes "", and NULL STATUS becomes False.
    ''' </summary>
    Private Async Function Get_SH_Status(pcn As Integer) As Task(Of Sh_Status)
        If pcn <= 0 Then Return Nothing
        Try
            Using conn As New SqlConnection(ConString)
                Await conn.OpenAsync()
                Using cmd As New SqlCommand("SELECT [IP], [PORT], [STATUS] ,[DT] FROM [dbo].[fn_get_sh_log] (@PCN) ORDER BY ID DESC", conn)
                    cmd.Parameters.Add("@PCN", SqlDbType.Int).Value = pcn
                    Dim sdr As SqlDataReader = Await cmd.ExecuteReaderAsync()

                    If sdr.HasRows = True Then
                        If Await sdr.ReadAsync Then
                            Return New Sh_Status(If(IsDBNull(sdr("IP")), "", sdr("IP").ToString),
                                       If(IsDBNull(sdr("PORT")), "", sdr("PORT").ToString),
                                       If(IsDBNull(sdr("STATUS")), False, Convert.ToBoolean(sdr("STATUS"))),
                                       If(IsDBNull(sdr("DT")), Nothing, Convert.ToDateTime(sdr("DT"))))
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"SELECT FROM [dbo].[fn_get_sh_log] : {ex.Message}")
            Return Nothing
        End Try
        Return Nothing
    End Function

    Private Async Sub Timer_Update_SH_Status_Tick(sender As Object, e As EventArgs) Handles Timer_Update_SH_Status.Tick
        ' Skips the query until login has stored a positive id.
        If GLOBAL_PCNID <= 0 Then Exit Sub
        Dim result = Await Get_SH_Status(GLOBAL_PCNID)
        ' Marshals the label update to the UI thread if the continuation runs elsewhere. The
        ' result may be Nothing.
        If Me.InvokeRequired Then
            Me.Invoke(Sub() UpdateStatusLabel(result))
        Else
            UpdateStatusLabel(result)
        End If
    End Sub

#End Region

#Region "SplashScreen"

    Private Async Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If GLOBAL_PCNID <= 0 Then
            Using frm As New frmLogin
                If frm.ShowDialog() = DialogResult.OK Then
                    GLOBAL_PCNID = frm.loginResult
                    If GLOBAL_PCNID > 0 Then
                        GLOBAL_ORGID = Await GetOrgID(GLOBAL_PCNID)
                        ' A non-positive org id ends the session, because loading depends on it.
                        If GLOBAL_ORGID <= 0 Then
                            MessageBox.Show("Организация не была создана или была удалена! Обратитесь в поддержку.", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            LogMessage("Организация не была создана или была удалена!")
                            Me.Close()
                        Else
                            Me.Opacity = 1
                            ' If the load reports False, the form shows an error and closes.
                            If Await StartLoadData(filter_param) = False Then
                                MessageBox.Show("Ошибка подключения!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                LogMessage("Ошибка подключения!")
                                Me.Close()
                            End If
                        End If
                    Else
                        Me.Close()
                    End If
                Else
                    Me.Close()
                End If
            End Using
        Else
            ' Reached when the id was already positive on entry. This branch reports an error and
            ' closes instead of logging in.
            MessageBox.Show("Ошибка получения PCNID!", "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LogMessage($"Ошибка получения PCNID! {GLOBAL_PCNID}")
            Me.Close()
        End If
    End Sub

#End Region

End Class
