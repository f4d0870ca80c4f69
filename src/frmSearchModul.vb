Public Class frmSearchModul

    Public Property SearchData As String

    Private _search_type As Integer
    Private _selectedColumnName As String = ""
    Private _grid As DataGridView = Nothing
    ''' <summary>
    ''' Row of the last match. The next search starts one row below it, and -1 means it starts from
    ''' row 0. The value is kept between clicks for as long as the dialog is open.
    ''' </summary>
    Private currentSearchIndex As Integer = -1 ' Закладка для отслеживания текущего индекса

    Private ReadOnly Property TargetGrid As DataGridView
        Get
            ' Only the four-argument constructor sets a grid; every other constructor searches
            ' frmMain.DataGridView_Moduls.
            Return If(Me._grid IsNot Nothing, Me._grid, frmMain.DataGridView_Moduls)
        End Get
    End Property
    Public Sub New(search_type As Integer, columnHeaderText As String, columnName As String, grid As DataGridView)
        ' Этот вызов является обязательным для работы конструктора форм (Windows Form).
        InitializeComponent()

        ' Добавьте любой код инициализации после вызова InitializeComponent().
        _search_type = search_type
        _selectedColumnName = columnName
        _grid = grid
        GroupBox1.Text = If(String.IsNullOrEmpty(columnHeaderText), "Поиск по тексту", $"Поиск по тексту - {columnHeaderText}")
    End Sub
    Public Sub New(search_type As Integer)
        ' Этот вызов является обязательным для работы конструктора форм (Windows Form).
        InitializeComponent()

        ' Добавьте любой код инициализации после вызова InitializeComponent().
        _search_type = search_type
    End Sub
    Public Sub New(search_type As Integer, columnName As String)
        ' Этот вызов является обязательным для работы конструктора форм (Windows Form).
        InitializeComponent()

        ' Добавьте любой код инициализации после вызова InitializeComponent().
        _search_type = search_type
        _selectedColumnName = columnName
        GroupBox1.Text = $"Поиск по тексту - {columnName}"
    End Sub

    Public Sub New(search_type As Integer, columnHeaderText As String, columnName As String)
        ' Этот вызов является обязательным для работы конструктора форм (Windows Form).
        InitializeComponent()

        ' Добавьте любой код инициализации после вызова InitializeComponent().
        _search_type = search_type
        _selectedColumnName = columnName
        GroupBox1.Text = $"Поиск по тексту - {columnHeaderText}"
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        ' A query of only spaces is ignored, but any other query is searched as typed, with its
        ' spaces kept.
        If Not String.IsNullOrWhiteSpace(txbSearch.Text) Then
            SearchInDataGridView(txbSearch.Text)
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub SearchInDataGridView(query As String)
        Dim found As Boolean = False ' Переменная для отслеживания найденных совпадений
        Dim grid As DataGridView = Me.TargetGrid

        ' An empty column name means every column is searched.
        If Not String.IsNullOrEmpty(_selectedColumnName) Then
            For i As Integer = currentSearchIndex + 1 To grid.Rows.Count - 1
                Dim row As DataGridViewRow = grid.Rows(i)
                ' If the grid has no such column, nothing matches, so the message appears and the
                ' position resets.
                If grid.Columns.Contains(_selectedColumnName) Then
                    Dim cell As DataGridViewCell = row.Cells(_selectedColumnName)
                    ' Both sides are lowercased, so the match ignores case. Empty cells are
                    ' skipped.
                    If cell.Value IsNot Nothing AndAlso cell.Value.ToString().ToLower().Contains(query.ToLower()) Then
                        row.Selected = True
                        grid.FirstDisplayedScrollingRowIndex = row.Index
                        ' Update the current search index
                        currentSearchIndex = i
                        found = True
                        ' No need to search further if found
                        Exit For
                    End If
                End If
            Next
        Else
            ' Loop through all cells in each row and column
            For i As Integer = currentSearchIndex + 1 To grid.Rows.Count - 1
                Dim row As DataGridViewRow = grid.Rows(i)
                For Each column As DataGridViewColumn In grid.Columns
                    Dim cell As DataGridViewCell = row.Cells(column.Index)
                    If cell.Value IsNot Nothing AndAlso cell.Value.ToString().ToLower().Contains(query.ToLower()) Then
                        row.Selected = True
                        grid.FirstDisplayedScrollingRowIndex = row.Index
                        ' Update the current search index
                        currentSearchIndex = i
                        found = True
                        ' No need to search further if found
                        Exit For
                    End If
                Next
                ' Exit For inside the column loop only leaves that loop, so this check is what
                ' stops the row scan.
                If found Then
                    Exit For
                End If
            Next
        End If

        ' Display search complete message
        If Not found Then
            ' Resetting to -1 makes the next click wrap to the top. For example, with matches in
            ' rows 2 and 5, clicks select 2, then 5, then show this message, then select 2 again.
            MessageBox.Show("Поиск завершен. Больше совпадений не найдено.", "Результат поиска", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Reset the current search index
            currentSearchIndex = -1
        End If
    End Sub
End Class
