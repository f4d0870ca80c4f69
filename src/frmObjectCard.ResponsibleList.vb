' Shows and edits the people responsible for the current card in DataGridView_Resp. loaddata gets
' the card id from GetCardID and passes it to LoadDataRespAsync, which reads two SQL table
' functions into a DataTable that becomes the grid's data source. The add handler opens frmRespons
' for the card, and the delete handler calls Del_Resp on the selected row's ID; both reload the
' grid only after a change succeeds. If loading fails, the grid keeps its previous data source.
Imports System.ComponentModel
Imports System.Net.WebRequestMethods
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json

Partial Public Class frmObjectCard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The columns are declared before querying, so an empty result still gives the grid a bound
    ''' table with the full NUM, ID, FIO, FULLPHONE, OPTIONID and Z1 to Z8 layout.
    ''' </summary>
    Private Async Function LoadDataRespAsync(cardid As Object) As Task(Of DataTable)
        Dim result As New DataTable
        With result
            With .Columns
                .Add("NUM", GetType(Integer))
                .Add("ID", GetType(Integer))
                .Add("FIO", GetType(String))
                .Add("FULLPHONE", GetType(String))
                .Add("OPTIONID", GetType(Integer))

                For i = 1 To 8
                    .Add($"Z{i}", GetType(Integer))
                Next
            End With

        End With

        Try
            Using Connection1 As New SqlConnection(ConString)
                Await Connection1.OpenAsync()
                ' CROSS APPLY pairs each responsible person with their detail rows, and the filter
                ' F.ID=2 keeps one option, so every returned row has OPTIONID 2; rows come ordered
                ' by S.ID.
                Dim sql = "SELECT S.ID,S.FIO, S.[PREFIX] + S.[PHONE] as FULLPHONE, S.NUM, F.Z1,F.Z2,F.Z3,F.Z4,F.Z5,F.Z6,F.Z7,F.Z8, F.ID as OPTIONID FROM [dbo].[fn_get_card_resp] (@CARDID ,0)  as S CROSS APPLY [dbo].[fn_get_card_resp_full2] (S.ID) as F WHERE F.ID=2 ORDER BY S.ID"

                Using command1 As New SqlCommand(sql, Connection1)
                    command1.Parameters.Add("@CARDID", SqlDbType.Int).Value = cardid

                    Using reader = Await command1.ExecuteReaderAsync()
                        While Await reader.ReadAsync()
                            Dim newrow = result.NewRow()
                            newrow("ID") = Convert.ToInt32(reader.Item("ID"))
                            newrow("FIO") = reader.Item("FIO").ToString()
                            newrow("NUM") = CInt(reader.Item("NUM"))
                            newrow("FULLPHONE") = reader.Item("FULLPHONE").ToString()
                            For i = 1 To 8
                                ' A NULL flag is stored as 2, so a NULL Z3 reads 2 in the grid
                                ' instead of failing the Integer column.
                                newrow($"Z{i}") = If(IsDBNull(reader.Item($"Z{i}")), 2, Convert.ToInt32(reader.Item($"Z{i}")))
                            Next
                            newrow("OPTIONID") = Convert.ToInt32(reader.Item("OPTIONID"))
                            result.Rows.Add(newrow)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            LogMessage($"[dbo].[fn_get_card_resp] [dbo].[fn_get_card_resp_full2] : {ex.Message}")
            ' Returning Nothing tells loaddata the query failed, so it skips rebinding.
            result = Nothing
        End Try
        Return result
    End Function

    Private Async Function loaddata() As Task
        Dim cardid = Await Me.GetCardID(Me.ModulID)
        ' A card id of zero or less means there is no card to query, and the grid is left
        ' unchanged.
        If cardid > 0 Then
            Dim data As DataTable = Await LoadDataRespAsync(cardid)
            If data IsNot Nothing Then Me.DataGridView_Resp.DataSource = data
        End If
    End Function


    Private Async Sub Add_ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Add_ToolStripMenuItem.Click
        Dim cardid = Await Me.GetCardID(Me.ModulID)
        Using editor As New frmRespons
            editor.Cardid = cardid
            If editor.ShowDialog() = DialogResult.OK Then Await loaddata()
        End Using
    End Sub
    Private Async Sub Del_ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Del_ToolStripMenuItem.Click
        With Me.DataGridView_Resp
            ' A null or non-numeric ID read here is skipped later without deleting anything.
            Dim id = If(.CurrentRow Is Nothing, Nothing, .Rows(.CurrentRow.Index).Cells("ID").Value)
            If .CurrentRow Is Nothing OrElse .SelectedRows.Count = 0 Then
                MessageBox.Show("Не выбрана строка для удаления!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            Else
                Dim result As DialogResult = MessageBox.Show("Записей будут удалена. Продолжить?", "Подтверждение", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

                If result = DialogResult.No Then Exit Sub
            End If

            If id IsNot Nothing AndAlso IsNumeric(id) Then
                ' The grid is reloaded only after Del_Resp reports success; on failure the old
                ' rows stay visible.
                If Await Del_Resp(CInt(id)) = False Then
                    MessageBox.Show("Ошибка удаления записи!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                Await loaddata()
            End If
        End With
    End Sub


End Class
