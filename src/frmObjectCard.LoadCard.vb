' Loads an object's card into grids when the form opens. The Load handler resolves a card id from
' ModulID and checks the object's status. If that status flag is set, it warns the user and closes
' the form; otherwise it binds the result of LoadDataRespAsync to DataGridView_Resp. getcard
' builds one flat table: a caption row and the card row, then each section followed by its zones,
' which GetZones fetches over a separate connection. It binds that table on the UI thread together
' with the mobile-app alarm checkbox.
Imports Microsoft.Data.SqlClient

Partial Public Class frmObjectCard
    Inherits System.Windows.Forms.Form

    Private Async Function getcard(pcn As Integer, id As Integer, grid As DataGridView) As Task
        Dim dt As New DataTable
        Dim mobAppAlarm As Boolean
        ' Row kind is read from the first three columns: a card row fills only CARDID, a section
        ' row only SECTIONID and a zone row only ZONEID, with zeros elsewhere. For sections, "4"
        ' holds the section number; for zones, "3" holds the zone number and "4" the parent
        ' section id.
        With dt.Columns
            .Add("CARDID", GetType(Integer))
            .Add("SECTIONID", GetType(Integer))
            .Add("ZONEID", GetType(Integer))
            .Add("1", GetType(String))
            .Add("2", GetType(String))
            .Add("3", GetType(Integer))
            .Add("4", GetType(Integer))
        End With
        Try
            Using cn = New SqlConnection(Me.ConString)
                Await cn.OpenAsync()
                Using cmd As New SqlCommand("SELECT [ID],[NAME],[ADDRESS], [FLAG] FROM [dbo].[tbl_CARD] WHERE [ID]=@ID", cn)
                    cmd.Parameters.Add("@ID", SqlDbType.Int).Value = id

                    Dim reader As SqlDataReader = Await cmd.ExecuteReaderAsync()
                    While reader.Read()
                        ' A caption row is added before each card row read; its id columns stay
                        ' null, so it matches none of the row kinds.
                        dt.Rows.Add(Nothing, Nothing, Nothing, "Наименование объекта", "Адрес объекта", 0, 0)
                        dt.Rows.Add(Convert.ToInt32(reader("ID")), 0, 0, reader("NAME").ToString(), reader("ADDRESS").ToString(), 0, 0)
                        ' GetBytes returns the bytes in machine order, so on a little-endian
                        ' machine byt(1) is bits 8–15 of FLAG, and any nonzero byte becomes True.
                        ' FLAG = 256 gives {0,1,0,0} and True; FLAG = 255 gives byt(1) = 0 and
                        ' False.
                        Dim byt() As Byte = BitConverter.GetBytes(CInt(reader("FLAG")))
                        mobAppAlarm = byt(1)
                    End While
                End Using
            End Using

            Using cn = New SqlConnection(Me.ConString)
                Await cn.OpenAsync()
                Using cmd As New SqlCommand("SELECT [ID],[NUM], [NAME] FROM [dbo].[tbl_SECTION] WHERE [CARD]=@CARD AND DT_DELETE IS NULL", cn)
                    cmd.Parameters.Add("@CARD", SqlDbType.Int).Value = id
                    Dim reader As SqlDataReader = Await cmd.ExecuteReaderAsync()
                    Dim sectionId As Integer
                    While reader.Read()
                        sectionId = Convert.ToInt32(reader("ID"))
                        dt.Rows.Add(0, Convert.ToInt32(reader("ID")), 0, String.Format("Рездел №{0}", reader("NUM")), reader("NAME").ToString(), 0, CInt(reader("NUM")))
                        ' Runs while this section reader is still open, so GetZones opens its own
                        ' connection for each section. If it fails, it returns Nothing and the
                        ' section row is kept with no zones.
                        Dim result As DataTable = Await GetZones(sectionId)
                        If IsNothing(result) = False Then
                            If result.Rows.Count > 0 Then
                                For Each row As DataRow In result.Rows
                                    dt.Rows.Add(0, 0, Convert.ToInt32(row("ID")), String.Format("Зона №{0}", row("NUM")), row("DEF").ToString(), CInt(row("NUM").ToString()), sectionId)
                                Next
                            End If
                        End If
                    End While
                End Using
            End Using
            ' Binding the grid and setting the checkbox must happen on the UI thread, so Invoke
            ' marshals the work when this code runs elsewhere.
            If Me.InvokeRequired Then
                Me.Invoke(New Action(Sub()
                                         grid.DataSource = dt
                                         ConfigureGrid(grid)
                                         CheckBox_Mob_App_Alarm_Btn.Checked = mobAppAlarm
                                     End Sub))
            Else
                grid.DataSource = dt
                ConfigureGrid(grid)
                CheckBox_Mob_App_Alarm_Btn.Checked = mobAppAlarm
            End If

        Catch ex As Exception
            ' A failure in either query is only logged; nothing is bound, so the grid keeps
            ' whatever source it had.
            LogMessage($"{Me.Name} - {ex.Message}")
        End Try
    End Function

    Private Async Function GetZones(sectionId As String) As Task(Of DataTable)
        Dim dt As New DataTable
        Try
            Using cn As New SqlConnection(Me.ConString)
                Await cn.OpenAsync()
                ' ORDER BY NUM means the zone rows appear under their section in number order.
                Using cmd = New SqlCommand("SELECT [ID],[NUM],[DEF] FROM dbo.fn_get_zones(@SECTIONID) ORDER BY NUM", cn)
                    cmd.Parameters.Add("@SECTIONID", SqlDbType.Int).Value = sectionId
                    Using reader As SqlDataReader = Await cmd.ExecuteReaderAsync()
                        dt.Load(reader)
                    End Using

                End Using
            End Using
            Return dt
        Catch ex As Exception
            MessageBox.Show($"Ошибка: {ex.Message}")
            Return Nothing
        End Try

    End Function

    Private Async Sub FrmObjectCard_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The status check comes before the resp test, so a blocked object closes the form even
        ' when no card id was found.
        Dim resp As Integer = Await GetCardID(ModulID)
        Dim viewFlag As Boolean = Await GetObjectStatus(resp)
        With DataGridView_Object
            .CellBorderStyle = DataGridViewCellBorderStyle.None
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
        End With

        ' Only affects the columns and rows present at this point.
        For Each col As DataGridViewColumn In DataGridView_Object.Columns
            col.Resizable = DataGridViewTriState.False
        Next

        For Each row As DataGridViewRow In DataGridView_Object.Rows
            row.Resizable = DataGridViewTriState.False
        Next

        If viewFlag Then
            MessageBox.Show("Интерфейс пользователя на этом объекте заблокирован!" & vbCrLf & vbCrLf &
                "                Объект не отображается в мобильном приложении и клавиатура прибора заблокирована !" & vbCrLf & vbCrLf &
                "Если вы хотите предоставить доступ к мобильному приложению и раазблокировать клавиуатуру прибора, нужно включить интерфейс пользователя через конфигуратор.",
"Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Return
        End If
        ' A card id of zero or less means there is nothing to load, so the response grid is left
        ' untouched.
        If resp <= 0 Then
            Return
        End If

        Dim result As DataTable = Await LoadDataRespAsync(resp)

        If result IsNot Nothing Then
            DataGridView_Resp.DataSource = result
        End If

    End Sub

End Class
