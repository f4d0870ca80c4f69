Imports ClosedXML.Excel

' Выгрузка таблицы в файл Excel (.xlsx): видимые столбцы в порядке показа, заголовки и строки.
Public Module ExcelExport
    Public Sub SaveGrid(dgv As DataGridView, fileName As String, sheetName As String)
        ' Hidden columns are dropped and the rest are sorted by DisplayIndex, so the sheet follows
        ' the order the user sees.
        Dim columns = dgv.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
        Using book As New XLWorkbook()
            Dim sheet = book.Worksheets.Add(sheetName)
            For c As Integer = 0 To columns.Count - 1
                sheet.Cell(1, c + 1).Value = columns(c).HeaderText
            Next
            Dim r As Integer = 2
            For Each row As DataGridViewRow In dgv.Rows
                ' Skips the grid's new-row placeholder and hidden rows, and r advances only for
                ' written rows, so the sheet has no blank gaps.
                If row.IsNewRow OrElse Not row.Visible Then Continue For
                For c As Integer = 0 To columns.Count - 1
                    ' columns(c).Index finds the cell by its grid position, while c + 1 is its
                    ' place on the sheet.
                    sheet.Cell(r, c + 1).Value = XLCellValue.FromObject(row.Cells(columns(c).Index).Value)
                Next
                r += 1
            Next
            sheet.Columns().AdjustToContents()
            book.SaveAs(fileName)
        End Using
    End Sub
End Module
