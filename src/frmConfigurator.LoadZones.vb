' Loads one module's settings from SQL Server into the configurator form: its zone limit, identity
' labels, siren options and zone grid. Each method opens its own connection from ConString, runs
' one parameterized function or stored procedure, and writes the results straight into form
' controls after awaiting. No method here depends on another having run first. Failures are
' written with LogMessage and swallowed, so the affected controls keep whatever they held before;
' only the zone-limit lookup substitutes a value.
Imports System.Data
Imports System.Data.Common
Imports System.Drawing.Drawing2D
Imports System.Threading.Timer
Imports System.Windows.Forms.ListViewItem
Imports MaterialSkin
Imports MaterialSkin.Controls
Imports System.Data.SqlTypes

Imports Newtonsoft.Json
Imports System.Text.Json
Imports OpenCvSharp.Blob
Imports System.Runtime.CompilerServices
Imports Microsoft.Data.SqlClient

Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the zone limit computed by the scalar SQL function for the given module.
    ''' </summary>
    Public Async Function GetMaxZoneCountForModulAsync(MODULID As Integer) As Task(Of Integer)
        Dim maxZ As Integer

        Try
            Using con As New SqlConnection(ConString)
                Await con.OpenAsync()
                Using cmd As New SqlCommand("select [dbo].[fn_get_max_zone] (@MODULID)", con)
                    cmd.Parameters.Add("@MODULID", SqlDbType.Int).Value = MODULID
                    Dim result = Await cmd.ExecuteScalarAsync()
                    ' A NULL result makes CInt throw, which lands in the Catch and yields the
                    ' fallback.
                    maxZ = CInt(result)
                End Using
            End Using
        Catch ex As Exception
            LogMessage("select [dbo].[fn_get_max_zone]: " & ex.Message)
            ' Any failure, including a closed server or a NULL result, gives 32 zones instead of
            ' propagating.
            maxZ = 32
        End Try
        Return maxZ
    End Function

    Protected Async Function LoadModulInfoAsync(ModulID As Integer) As Task
        Try
            Using con As New SqlConnection(ConString)
                Await con.OpenAsync()
                ' The module list is filtered to the current PCN from frmMain.GLOBAL_PCNID, so a
                ' module outside that PCN returns no row.
                Using COM As New SqlCommand("SELECT NUM, VER, IMEI FROM dbo.fn_get_modul_list(@PCN) WHERE ID = @IDMODUL", con)
                    COM.Parameters.Add("@PCN", SqlDbType.Int).Value = frmMain.GLOBAL_PCNID
                    COM.Parameters.Add("@IDMODUL", SqlDbType.Int).Value = ModulID
                    Using RDR As SqlDataReader = Await COM.ExecuteReaderAsync()
                        ' With no row the three labels stay unchanged; with several rows the last
                        ' one wins.
                        While Await RDR.ReadAsync()
                            ' отображаем полученные данные
                            lb_Modul_Inf.Text = Format(CInt(RDR("NUM")), "00000")
                            lb_ModulVer_inf.Text = CStr(RDR("VER"))
                            lb_Imei_Inf.Text = CStr(RDR("IMEI"))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage("SELECT NUM, VER, IMEI FROM dbo.fn_get_modul_list(@PCN) " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills the siren checkboxes and time boxes from the decode procedure, where -1 in a column
    ''' means the setting does not apply.
    ''' </summary>
    Protected Async Function LoadData_DECODE_ZONESIRENCONFIGAsync(MODULID As Integer, ID As Integer) As Task
        Try
            Using con As New SqlConnection(ConString)
                Await con.OpenAsync()
                Using COM As New SqlCommand("EXECUTE [dbo].[sp_DECODE_ZONESIRENCONFIG] @MODUL,@ID", con)
                    COM.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                    COM.Parameters.Add("@ID", SqlDbType.Int).Value = ID
                    Dim r As SqlDataReader = COM.ExecuteReader
                    While Await r.ReadAsync()
                        ' A value of -1 leaves the control untouched, so it keeps its earlier
                        ' checked and enabled state. For example, "1" checks and enables Ch_ATZ,
                        ' while "-1" skips it.
                        If CDbl(r.GetSqlValue(0).ToString) <> -1 Then
                            Ch_ATZ.Checked = CBool(r.GetSqlValue(0).ToString)
                            Ch_ATZ.Enabled = True
                        End If
                        ' The parallel option is read only when column 0 converts to True;
                        ' otherwise Ch_PARALLEL is not touched.
                        If CBool(r.GetSqlValue(0).ToString) = True Then

                            If CDbl(r.GetSqlValue(1).ToString) <> -1 Then
                                Ch_PARALLEL.Checked = CBool(r.GetSqlValue(1).ToString)
                                Ch_PARALLEL.Enabled = True
                            End If
                        End If

                        If CDbl(r.GetSqlValue(2).ToString) <> -1 Then
                            Ch_INDELAY.Checked = CBool(r.GetSqlValue(2).ToString)
                            Ch_INDELAY.Enabled = True
                        End If

                        If CDbl(r.GetSqlValue(3).ToString) <> -1 Then
                            Ch_DISABLE_LOST_STAY.Checked = CBool(r.GetSqlValue(3).ToString)
                            Ch_DISABLE_LOST_STAY.Enabled = True
                        End If

                        If CDbl(r.GetSqlValue(4).ToString) <> -1 Then
                            Ch_ENABLE_SIREN_ALARM_BUTTON.Checked = CBool(r.GetSqlValue(4).ToString)
                            Ch_ENABLE_SIREN_ALARM_BUTTON.Enabled = True
                        End If

                        ' Columns 5 and 6 of the result are not read here.
                        If CDbl(r.GetSqlValue(7).ToString) <> -1 Then
                            Ch_SIREN_ON_ENTRY.Checked = CBool(r.GetSqlValue(7).ToString)
                            Ch_SIREN_ON_ENTRY.Enabled = True
                        End If

                        If CDbl(r.GetSqlValue(8).ToString) <> -1 Then
                            ' Time values are copied as the text the server returns, with no
                            ' conversion.
                            txb_SIREN_ALARM_TIME.Text = r.GetSqlValue(8).ToString
                            txb_SIREN_ALARM_TIME.Enabled = True
                        End If

                        If CDbl(r.GetSqlValue(9).ToString) <> -1 Then
                            txb_SIREN_ALARM_TIME_OFF.Text = r.GetSqlValue(9).ToString
                            txb_SIREN_ALARM_TIME_OFF.Enabled = True
                        End If

                        If CDbl(r.GetSqlValue(10).ToString) <> -1 Then
                            txb_SIREN_ALARM_TIME_ON.Text = r.GetSqlValue(10).ToString
                            txb_SIREN_ALARM_TIME_ON.Enabled = True
                        End If


                    End While
                End Using
            End Using
        Catch ex As Exception
            ' On error, controls already set by earlier rows or columns keep their new values.
            LogMessage($"Ошибка: EXECUTE [dbo].[sp_DECODE_ZONESIRENCONFIG] {ex.Message}.  Ошибка чтения настроек сирены!")
        End Try
    End Function

    ''' <summary>
    ''' Binds the zone rows returned by the decode procedure to DataGridView_Zone as a new
    ''' DataTable.
    ''' </summary>
    Protected Async Function LoadData_DECODE_ZONECONFIGAsync(MODULID As Integer, ID As Integer) As Task
        Try
            Dim dataTable = New DataTable

            Using con As New SqlConnection(ConString)
                Await con.OpenAsync()
                Using COM As New SqlCommand("EXECUTE [dbo].[sp_DECODE_ZONECONFIG_SH] @MODUL,@ID", con)
                    COM.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                    COM.Parameters.Add("@ID", SqlDbType.Int).Value = ID
                    Try
                        ' DataTable.Load reads the whole result set and closes the reader before
                        ' the grid is bound.
                        dataTable.Load(Await COM.ExecuteReaderAsync)

                        DataGridView_Zone.DataSource = dataTable
                        ' SetupComboBoxColumn runs only after the DataSource is assigned, and it
                        ' is skipped if the load throws.
                        SetupComboBoxColumn(DataGridView_Zone)
                    Catch ex As Exception
                        LogMessage(String.Format("Ошибка: EXECUTE [dbo].[sp_DECODE_ZONECONFIG] {0}.  Ошибка чтения зон!", ex.Message))
                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' The outer handler catches connection and command failures with the same message as
            ' the inner one.
            LogMessage(String.Format("Ошибка: EXECUTE [dbo].[sp_DECODE_ZONECONFIG] {0}.  Ошибка чтения зон!", ex.Message))
        End Try
    End Function
End Class
