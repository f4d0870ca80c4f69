' Sends a reset request for one module and waits for the module to confirm it. The click handler
' checks the selected grid row, shows a splash screen, awaits ResetModul, and shows the outcome
' for two seconds. ResetModul runs a stored procedure that returns a request id. It then polls a
' scalar function with that id once a second, at most 30 times, updating the shared splash caption
' each time. GetCardID is a separate lookup of a card id by module and PCN.
Imports System.IdentityModel.Tokens
Imports System.Reflection.Emit
Imports Microsoft.Data.SqlClient
Imports System.Windows.Forms.AxHost
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Json

Partial Public Class frmMain

    Inherits Form

    ''' <summary>
    ''' Returns True only when polling sees a positive result. A failed connection or procedure, a
    ''' non-positive request id, a -1 result, a timeout or any exception all give False.
    ''' </summary>
    Public Async Function ResetModul(ByVal MODULID As Integer) As Task(Of Boolean)

        Dim MAXID As Integer = 0

        Try

            Using SQLConConnect2 As New SqlConnection(ConString)
                Try
                    Await SQLConConnect2.OpenAsync()
                    Using sqlcommand As New SqlCommand("EXECUTE [dbo].[sp_MODUL_RESET] @MODUL", SQLConConnect2)
                        sqlcommand.Parameters.Add("@MODUL", SqlDbType.Int).Value = MODULID
                        ' The returned scalar is the request id used for polling. A failed
                        ' conversion, such as of a null result, is caught below and returns False.
                        MAXID = CInt(Await sqlcommand.ExecuteScalarAsync())
                    End Using
                Catch exc As Exception
                    Return False
                End Try
            End Using

            If MAXID <= 0 Then Return False

            Dim val As Integer = 0
            While val < 30 ' Ждите не более 30 секунд

                ' The caption shows 0 through 29, because val is shown before it is incremented.
                UpdateSplashCaption(splash, $"Ждите! Отправяем команду сброса.  {val} сек.")

                val += 1
                Await Task.Delay(1000)

                Dim LastID As Integer = 0
                Using SQLConConnect2 As New SqlConnection(ConString)
                    Await SQLConConnect2.OpenAsync()
                    Using sqlcommand As New SqlCommand("Select [dbo].[fn_get_query_result_1] (@MAXID)", SQLConConnect2)
                        sqlcommand.Parameters.Add("@MAXID", SqlDbType.Int).Value = MAXID
                        ' Zero means there is no answer yet and polling continues. A positive
                        ' value confirms the reset, and -1 reports a failure.
                        LastID = Await sqlcommand.ExecuteScalarAsync()
                    End Using
                End Using

                If LastID > 0 Then Return True
                If LastID = -1 Then Return False ' ошибка - Модуль не подтверждает смену состояния 

            End While

            ' The loop exits without returning only when val reaches 30, so this is the timeout
            ' case.
            If val = 30 Then Return False ' ошибка - Модуль не подтверждает смену состояния 

        Catch ex As Exception

            LogMessage($"Сброс моудля вызвало ошибку! {ex.Message}") ' записываем в лог

            Return False

        End Try

        Return True

    End Function


    ''' <summary>
    ''' Returns the ID of the first matching card, 0 when no row matches, and -1 when the query
    ''' throws.
    ''' </summary>
    Private Async Function GetCardID(ByVal moduleId As Integer, ByVal pcn As Integer) As Task(Of Integer)

        Try

            Using SQLConConnect2 As New SqlConnection(ConString)
                Await SQLConConnect2.OpenAsync()
                Using sqlcommand As New SqlCommand("SELECT [ID] FROM [dbo].[tbl_CARD] where [MODUL]=@MODULID and [PCN]=@PCN", SQLConConnect2)

                    sqlcommand.Parameters.Add("@MODULID", SqlDbType.Int).Value = moduleId
                    sqlcommand.Parameters.Add("@PCN", SqlDbType.Int).Value = pcn

                    Dim sqlreader As SqlDataReader = Await sqlcommand.ExecuteReaderAsync()

                    If sqlreader.HasRows() Then
                        Await sqlreader.ReadAsync()
                        Return CInt(sqlreader.Item("ID"))
                    End If

                End Using
            End Using

        Catch exc As Exception

            LogMessage($" SELECT [ID] FROM [dbo].[tbl_CARD]   {exc.Message}")

            Return -1

        End Try

        Return 0

    End Function


    Private Async Sub Menu_ResetModul_Click(sender As Object, e As EventArgs) Handles Menu_ResetModul.Click

        If Not (DataGridView_Moduls.CurrentRow Is Nothing) Then ' если текущий Row - не пустой

            Dim selectedModulId = CStr(DataGridView_Moduls.Item("MODULID", DataGridView_Moduls.CurrentRow.Index).Value)

            ' Both cells are converted to numbers. CON must equal 1 and MODULID must be positive;
            ' otherwise the module is reported as offline.
            If CDbl(CStr(Me.DataGridView_Moduls.Item("CON", DataGridView_Moduls.CurrentRow.Index).Value)) = 1 AndAlso CDbl(selectedModulId) > 0 Then
                ShowSplashScreen("Пожалуйста, подождите...")

                If Await ResetModul(CInt(selectedModulId)) Then
                    UpdateSplashCaption(splash, "Модуль сброшен!")
                    Await Task.Delay(2000)
                Else
                    UpdateSplashCaption(splash, "Произошла ошибка сброса модуля.")
                    Await Task.Delay(2000)
                End If
                ' The splash screen closes after the two-second pause on either outcome.
                CloseSplashScreen()

            Else
                MessageBox.Show($"Выбранный Модуль # {DataGridView_Moduls.Item("MODULNUM", DataGridView_Moduls.CurrentRow.Index).Value}  OFFLINE!")
                CloseSplashScreen()
            End If
        Else

            MessageBox.Show("Выберите строку!.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

    End Sub


End Class
