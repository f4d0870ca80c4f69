' Reads card data from tbl_CARD and writes grid edits back for this form. When the form is shown,
' and after any successful save, it finds the card row by the form's ModulID and reloads the
' object grid through getcard. When a cell edit ends, the handler puts CellValue back if the new
' value is blank and ignores unchanged values. Otherwise it disables the grid and chooses the save
' routines from the row's CARDID, SECTIONID and ZONEID cells, running each through
' StartLoadDataWithProgressBarAccelerationBoolean.
Imports Microsoft.Data.SqlClient

Partial Public Class frmObjectCard
    Inherits Form

    ''' <summary>
    ''' Returns True only when the first byte of FLAG's Int32 bytes is zero. For example, FLAG=1
    ''' gives b(0)=1 and returns False, while FLAG=256 gives b(0)=0 and returns True. A missing row,
    ''' a null FLAG or any error returns False.
    ''' </summary>
    Private Async Function GetObjectStatus(cardid As Integer) As Task(Of Boolean)
        Dim result As Boolean = False
        Try
            Using connection As New SqlConnection(ConString)
                Await connection.OpenAsync()
                Using sqlComm As New SqlCommand("SELECT [FLAG] FROM [dbo].[tbl_CARD] WHERE [ID]=@ID", connection)

                    sqlComm.Parameters.Add("@ID", SqlDbType.Int).Value = cardid
                    Dim sqlReader As SqlDataReader = Await sqlComm.ExecuteReaderAsync()
                    If sqlReader.HasRows Then
                        sqlReader.Read()

                        If Not IsDBNull(sqlReader.Item("FLAG")) Then
                            Dim b() As Byte = System.BitConverter.GetBytes(CInt(sqlReader.Item("FLAG")))
                            result = Not CBool(b(0))
                        End If
                    End If

                End Using
            End Using
        Catch ex As Exception
            LogMessage($"SELECT [dbo].[tbl_CARD]: {ex.Message}")
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns 0 when modulid is not positive, no row matches, or ID is null. Returns -1 when the
    ''' query fails, and otherwise the ID of the first row read. Callers treat only positive results
    ''' as a card.
    ''' </summary>
    Private Async Function GetCardID(modulid As Integer) As Task(Of Integer)
        Dim result As Integer = 0
        If modulid > 0 Then
            Try
                Using connection As New SqlConnection(ConString)
                    Await connection.OpenAsync()
                    Using sqlComm As New SqlCommand("SELECT [ID] FROM [dbo].[tbl_CARD] WHERE [MODUL]= @MODUL", connection)

                        sqlComm.Parameters.Add("@MODUL", SqlDbType.Int).Value = modulid
                        Dim sqlReader As SqlDataReader = Await sqlComm.ExecuteReaderAsync()
                        If sqlReader.HasRows Then
                            sqlReader.Read()

                            If Not IsDBNull(sqlReader.Item("ID")) Then
                                result = Convert.ToInt32(sqlReader.Item("ID"))
                            End If
                        End If

                    End Using
                End Using
            Catch ex As Exception
                LogMessage($"SELECT [dbo].[tbl_CARD]: {ex.Message}")
                result = -1
            End Try
        End If

        Return result
    End Function

    ''' <summary>
    ''' Loads the card grid once the form is displayed. Nothing is loaded unless both ModulID and
    ''' the looked-up id are positive.
    ''' </summary>
    Private Async Sub FrmObjectCard_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If ModulID > 0 Then
            Dim id As Integer = Await GetCardID(ModulID)
            If id > 0 Then
                Await getcard(frmMain.GLOBAL_PCNID, id, DataGridView_Object)
            End If

        End If
    End Sub

    Private Async Sub DataGridView_Object_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView_Object.CellEndEdit
        Dim dataGridView As DataGridView = CType(sender, DataGridView)
        Dim editedCell As DataGridViewCell = dataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex)

        ' A null cell becomes empty text, so the blank check below also catches it and restores
        ' CellValue.
        Dim editedCellValue As String = If(editedCell.Value IsNot Nothing, editedCell.Value.ToString(), "")
        If String.IsNullOrWhiteSpace(editedCellValue) Then
            MessageBox.Show("Значение ячейки не должно быть пустым!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            editedCell.Value = CellValue
            Exit Sub
        End If

        ' An unchanged value triggers no save and no reload.
        If editedCell.Value = CellValue Then Exit Sub

        ' Keeps the grid from accepting further edits while the awaited saves run.
        dataGridView.Enabled = False

        Dim SECTIONID As Object = dataGridView.Rows(e.RowIndex).Cells("SECTIONID").Value
        Dim ZONEID As Object = dataGridView.Rows(e.RowIndex).Cells("ZONEID").Value
        Dim CARDID As Object = dataGridView.Rows(e.RowIndex).Cells("CARDID").Value

        Dim result As Boolean = False
        ' For a card row, an edit in column 4 calls EditCard with the name from cell "1" plus the
        ' edited text. An edit in column 3 passes the edited text plus the value from cell "2".
        ' Edits in other columns save nothing for the card.
        If CARDID IsNot Nothing AndAlso
            IsNumeric(CARDID) Then
            If CInt(CARDID.ToString()) > 0 Then


                Dim name As Object = dataGridView.Rows(e.RowIndex).Cells("1").Value
                Dim opis As Object = dataGridView.Rows(e.RowIndex).Cells("2").Value
                Select Case e.ColumnIndex
                    Case 4
                        result = Await StartLoadDataWithProgressBarAccelerationBoolean(EditCard(CInt(CARDID.ToString()), name.ToString(), editedCellValue))
                    Case 3
                        result = Await StartLoadDataWithProgressBarAccelerationBoolean(EditCard(CInt(CARDID.ToString()), editedCellValue, opis.ToString()))
                End Select

            End If
        End If

        ' A section row passes the number from cell "4" with the edited text. If the row also has
        ' a zone id, the zone save below overwrites result.
        If SECTIONID IsNot Nothing AndAlso
                IsNumeric(SECTIONID) Then
            If CInt(SECTIONID.ToString()) > 0 Then
                Dim sectionNum As Object = dataGridView.Rows(e.RowIndex).Cells("4").Value
                If sectionNum IsNot Nothing AndAlso
                        IsNumeric(sectionNum) Then
                    result = Await StartLoadDataWithProgressBarAccelerationBoolean(EditSectionDef(CInt(SECTIONID.ToString()), CInt(sectionNum.ToString()), editedCellValue))

                End If
            End If
        End If

        ' Zone rows need numeric cells "3" and "4", and cell "4" is passed as the section id here.
        If ZONEID IsNot Nothing AndAlso
                IsNumeric(ZONEID) Then
            If CInt(ZONEID.ToString()) > 0 Then
                Dim zoneNum As Object = dataGridView.Rows(e.RowIndex).Cells("3").Value
                Dim zoneSectionId As Object = dataGridView.Rows(e.RowIndex).Cells("4").Value
                If zoneNum IsNot Nothing AndAlso
                                        IsNumeric(zoneNum) AndAlso
                                        zoneSectionId IsNot Nothing AndAlso
                                        IsNumeric(zoneSectionId) Then
                    result = Await StartLoadDataWithProgressBarAccelerationBoolean(EditZoneDef(CInt(ZONEID.ToString()), CInt(zoneSectionId.ToString()), CInt(zoneNum.ToString()), editedCellValue))

                End If
            End If
        End If

        ' Only a save that reports success reloads the grid, repeating the Shown lookup so the
        ' grid shows the stored data.
        If result Then
            If ModulID > 0 Then
                Dim id As Integer = Await GetCardID(ModulID)
                If id > 0 Then
                    Await getcard(frmMain.GLOBAL_PCNID, id, DataGridView_Object)
                End If
            End If
        End If
        ' Re-enabled once the handler reaches its end, whether or not anything was saved.
        dataGridView.Enabled = True
    End Sub

End Class
