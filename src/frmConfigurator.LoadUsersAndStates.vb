' Loads user, interface, zone and section data for the configurator form by calling stored
' procedures. Each method opens its own connection from ConString and passes the module and ID as
' integer parameters. Results go to a bound grid, to the shared dt_ZONESTATE table, or to per-row
' calls that update controls and section state. Every method catches any exception, logs it
' through LogMessage and returns normally, so a caller cannot tell a failed load from an empty
' one.
Imports Microsoft.Data.SqlClient

Partial Public Class frmConfigurator
    Inherits System.Windows.Forms.Form

    Protected Async Function LoadData_DECODE_USERCONFIGAsync(MODULID As Integer, ID As Integer) As Task
        Dim dt_User_SG As New DataTable()

        Try
            Using connection As New SqlConnection(ConString)
                Await connection.OpenAsync() ' Подключение к локальной базе данных

                Using command As New SqlCommand("EXECUTE [dbo].[sp_DECODE_USERCONFIG]  @MODUL,@ID", connection)
                    command.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                    command.Parameters.Add("@ID", SqlDbType.Int).Value = ID

                    Using dataReader As SqlDataReader = Await command.ExecuteReaderAsync()

                        dt_User_SG.Load(dataReader)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"Ошибка: EXECUTE [dbo].[sp_DECODE_USERCONFIG] {ex.Message}.  Ошибка чтения пользователей!")
        Finally
            ' This runs in Finally, so the grid is set up and bound even after an error, in which
            ' case it shows the empty table. The column setup is also repeated on every call.
            DataGridView_Users_Columns_Add()
            Me.DataGridView_Users.DataSource = dt_User_SG

        End Try


    End Function
    Protected Async Function LoadData_DECODE_USERINTERFACE_SQAsync(MODULID As Integer, ID As Integer, MODULTYPE As Integer) As Task

        Try
            Using connection As New SqlConnection(ConString)
                Await connection.OpenAsync() ' Подключение к локальной базе данных

                Using command As New SqlCommand("EXECUTE [dbo].[sp_DECODE_USERINTERFACE_SQ] @MODUL,@ID", connection)
                    command.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                    command.Parameters.Add("@ID", SqlDbType.Int).Value = ID

                    Using dataReader As SqlDataReader = Await command.ExecuteReaderAsync()
                        While dataReader.Read()

                            ' The value is turned into text and then implicitly converted to
                            ' Integer. Non-numeric text throws, which ends the loop in the Catch
                            ' block.
                            Dim Enable As Integer = dataReader.GetSqlValue(0).ToString()
                            Dim SignalLevel As Integer = dataReader.GetSqlValue(2).ToString()
                            ' Module types 154, 156 and 171, and an Enable value of -1, leave the
                            ' checkbox untouched. Otherwise the flag is inverted: Enable 0 checks
                            ' the box and sets USER_INTERFACE_ENABLE to True, while Enable 1
                            ' clears both. When several rows are returned, the last matching row
                            ' decides.
                            If (MODULTYPE <> 154 AndAlso MODULTYPE <> 156) AndAlso MODULTYPE <> 171 AndAlso Enable <> -1 Then
                                Ch_USER_INTERFACE_ENABLE.Checked = Not CBool(Enable)
                                Ch_USER_INTERFACE_ENABLE.Enabled = True
                                USER_INTERFACE_ENABLE = Not CBool(Enable)
                                bt_save_ui.Enabled = True

                            End If
                            ' This is called for every row, whatever the module type or Enable
                            ' value.
                            AntLivel(SignalLevel)

                        End While

                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"Ошибка: EXECUTE [dbo].[sp_DECODE_USERINTERFACE_SQ]  {ex.Message}.  Ошибка чтения уровня сигнала!")
        End Try


    End Function

    Protected Async Function LoadData_DECODE_ZONESTATEAsync(MODULID As Integer, ID As Integer, ATZ As Integer) As Task

        Try
            Using connection As New SqlConnection(ConString)
                Await connection.OpenAsync() ' Подключение к локальной базе данных

                Using command As New SqlCommand("EXECUTE [dbo].[sp_DECODE_ZONESTATE] @MODUL,@ID,@ATZ", connection)
                    command.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                    command.Parameters.Add("@ID", SqlDbType.Int).Value = ID
                    command.Parameters.Add("@ATZ", SqlDbType.Int).Value = ATZ
                    Using dataReader As SqlDataReader = Await command.ExecuteReaderAsync()

                        ' Rows are loaded into the form-level dt_ZONESTATE, which this method does
                        ' not clear first, so repeated calls add to whatever it already holds.
                        dt_ZONESTATE.Load(dataReader)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"Ошибка: EXECUTE [dbo].[sp_DECODE_ZONESTATE] {ex.Message}.  Ошибка чтения состояния зон!")
        End Try


    End Function
    Protected Async Function LoadData_DECODE_SECTIONSTATEAsync(MODULID As Integer, ID As Integer) As Task

        Try
            ' The state is cleared before connecting, so old contents are gone even if the query
            ' then fails.
            SectionState.Clear()
            Using connection As New SqlConnection(ConString)
                Await connection.OpenAsync() ' Подключение к локальной базе данных
                Using command As New SqlCommand("EXECUTE [dbo].[sp_DECODE_SECTIONSTATE] @MODUL,@ID", connection)
                    command.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                    command.Parameters.Add("@ID", SqlDbType.Int).Value = ID
                    Using dataReader As SqlDataReader = Await command.ExecuteReaderAsync()
                        While dataReader.Read()

                            ' Column 0 gives the ID and column 1 the state. Both go through text
                            ' to Integer, and each row is handed to SaveSectionConrolState as it
                            ' is read.
                            Dim _ID As Integer = dataReader.GetSqlValue(0).ToString()
                            Dim State As Integer = dataReader.GetSqlValue(1).ToString()
                            SaveSectionConrolState(_ID, State)

                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"Ошибка: EXECUTE [dbo].[sp_DECODE_SECTIONSTATE]  {ex.Message}.  Ошибка чтения состояния разделов!")
        End Try


    End Function

End Class
