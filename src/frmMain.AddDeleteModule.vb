' Deletes modules, opens the add/edit dialog for them, and looks up an organisation ID by PCN, all
' against the DataGridView_Moduls grid and the database at ConString. A delete starts from the
' menu click: the user confirms, then Delet_Modul removes the module's card, found through
' GetCardID, and then the module itself, using stored procedures. The bound grid row is removed
' only if both steps succeed. Add_Edit_modul shows frmModul and, on OK, reloads data with the
' current filter_param. Each database call opens and disposes its own connection.
Imports MaterialSkin
Imports MaterialSkin.Controls
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json
Imports Microsoft.Win32
Imports OpenCvSharp
Imports System.Security.Cryptography

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False when GetCardID gives -1 or either delete raises SqlException. A card ID of 0,
    ''' or any negative other than -1, skips the card delete and goes straight to the module.
    ''' </summary>
    Private Async Function Delet_Modul(modulid As Integer) As Task(Of Boolean)
        Dim CardId As Integer = Await GetCardID(modulid, GLOBAL_PCNID)

        If CardId = -1 Then
            Return False
        ElseIf CardId > 0 Then

            Try
                Using connection As New SqlConnection(ConString)

                    Await connection.OpenAsync()

                    ' The card is deleted before the module. If this call fails, the function
                    ' returns before the module delete, so the module stays.
                    Using Command_Delete_CardId As New SqlCommand("EXECUTE [dbo].[sp_DELETE_CARD] @CARDID", connection)
                        Command_Delete_CardId.Parameters.Add("@CARDID", SqlDbType.Int).Value = CardId

                        Await Command_Delete_CardId.ExecuteNonQueryAsync()
                    End Using
                End Using
            Catch ex As SqlException
                LogMessage(String.Format("Ошибка удаления объекта! {0}", ex.Message)) : Return False

            End Try
        End If
        ' This uses a second, separate connection with no transaction around both calls. A failure
        ' here does not undo the card deletion above.
        Try
            Using connection As New SqlConnection(ConString)

                Await connection.OpenAsync()

                Using Command_Delete_Modul As New SqlCommand("EXECUTE [dbo].[sp_DELETE_MODUL] " & _
                 " @ID", connection)
                    Command_Delete_Modul.Parameters.Add("@ID", SqlDbType.Int).Value = modulid


                    Await Command_Delete_Modul.ExecuteNonQueryAsync()
                End Using
            End Using

        Catch ex As SqlException
            LogMessage(String.Format("Удаление моудля вызвало ошибку! {0}", ex.Message))
            Return False

        End Try
        Return True
    End Function

    Private Async Sub Menu_DeletModul_Click(sender As Object, e As EventArgs) Handles Menu_DeletModul.Click

        If DataGridView_Moduls.CurrentRow Is Nothing Then
            MessageBox.Show("Выберите строку!.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Both values are read as strings from the current row. modul_id is later passed to the
        ' Integer parameter of Delet_Modul by implicit conversion.
        Dim modul_num As String = DataGridView_Moduls.Item("MODULNUM", DataGridView_Moduls.CurrentRow.Index).Value.ToString

        Dim modul_id As String = DataGridView_Moduls.Item("MODULID", DataGridView_Moduls.CurrentRow.Index).Value.ToString

        Dim r As DialogResult = MessageBox.Show("Номер модуля будет удалён и его нельзя будет использовать дальше. Продолжить?", String.Format("Удаление модуля № {0}", modul_num), MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

        If r = DialogResult.Yes Then

            Dim res = Await Delet_Modul(modul_id)

            If res = True Then
                ' Удаляем строку из DataGridView
                Dim Index = If(DataGridView_Moduls.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(x) x.Cells("MODULID").Value.ToString = modul_id)?.Index, -1)

                ' The row is found again by its module ID: the current row or the grid may have
                ' changed while the delete ran.
                If Index >= 0 AndAlso Index < DataGridView_Moduls.Rows.Count Then
                    ' The cast assumes the grid is bound to a DataView. Deleting the DataRowView
                    ' marks its DataRow deleted, which drops it from the grid; the database row is
                    ' already gone at this point.
                    CType(DataGridView_Moduls.Rows(Index).DataBoundItem, DataRowView).Delete()
                End If

                MessageBox.Show($"Модуль {modul_num} успешно удалён.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show($"Произошла ошибка удаления модуля {modul_num}.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            MessageBox.Show($"Удаление модуля {modul_num} отменено.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub


    ''' <summary>
    ''' A modulid of 0 means a new module, and it only decides which message is shown. As an Async
    ''' Sub, callers cannot await the reload that follows.
    ''' </summary>
    Private Async Sub Add_Edit_modul(imei As String, modulid As Integer, modulnum As Integer)
        Using frm = New frmModul(imei, modulid, GLOBAL_PCNID, modulnum)
            Dim r = frm.ShowDialog()
            If r = DialogResult.OK Then
                If modulid = 0 Then
                    MessageBox.Show($"Модуль создан.", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show($"Данные изменены.", "Информация", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ' The reload happens only after OK. The sort by MODULNUM descending is applied
                ' only when StartLoadData returns True.
                Dim res = Await StartLoadData(filter_param)
                If res = True Then
                    DataGridView_Moduls.Sort(DataGridView_Moduls.Columns("MODULNUM"), System.ComponentModel.ListSortDirection.Descending)
                End If
            Else

            End If
        End Using

    End Sub

    ''' <summary>
    ''' Returns the first tbl_ORG ID whose PCN matches, or -1 when no row matches or any exception
    ''' is caught. For example, an unknown PCN leaves HasRows False, so -1 is returned.
    ''' </summary>
    Private Async Function GetOrgID(pcn As Integer) As Task(Of Integer)
        Dim OrgId As Integer = -1
        Try
            Using connection As New SqlConnection(ConString)


                Await connection.OpenAsync()

                Using Command_SELECT_PCN As New SqlCommand("SELECT [ID] " &
                                                        " FROM [dbo].[tbl_ORG]" &
                                                        " WHERE [PCN]=@PCN", connection)
                    Command_SELECT_PCN.Parameters.Add("@PCN", SqlDbType.Int).Value = pcn


                    Dim reader As SqlDataReader = Await Command_SELECT_PCN.ExecuteReaderAsync()

                    If reader.HasRows = True Then
                        Await reader.ReadAsync()
                        ' Only the first row is read, so if several organisations share the PCN,
                        ' the first one in reader order wins.
                        OrgId = reader.Item("ID")
                    End If
                End Using

            End Using
        Catch ex As Exception
            LogMessage(String.Format(" SELECT [ID] FROM [dbo].[tbl_CARD]   {0}", ex.Message))
            Return OrgId
        End Try

        Return OrgId

    End Function


End Class
