' Lets the user view and edit the SIM rotation settings row in dbo.tbl_SIM_ROTATE_CFG for the PCN
' given by frmMain.GLOBAL_PCNID. On load the form fills the mode list, reads that row into the
' controls and then syncs control enablement and the mode hint. On save it asks for confirmation
' when rotation is being switched on, then writes the controls back with UPDATE or INSERT,
' depending on whether the load found a row. Database errors are logged and shown to the user, and
' the form stays open.
Imports Microsoft.Data.SqlClient

Public Class frmSimRotationConfig

    ' Строка подключения к БД
    ReadOnly ConString As String = New ConnectionString().ConnectopnString

    ''' <summary>
    ''' ModeSoft and ModeReset are the MODE values stored in the table; combo index 0 corresponds to
    ''' ModeSoft and index 1 to ModeReset.
    ''' </summary>
    Private Const ModeSoft As Integer = 1
    Private Const ModeReset As Integer = 2

    ' Нашлась ли в БД запись настроек для этого ПЦН
    Private _existing As Boolean

    Private Sub frmSimRotationConfig_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        cmbMode.Items.AddRange({"Без перезагрузки прибора", "С перезагрузкой прибора"})
        ' Index 0 is set before loading so that a PCN without a stored row starts in the no-reboot
        ' mode; this assignment also fires cmbMode_SelectedIndexChanged.
        cmbMode.SelectedIndex = 0

        ' LoadSettings must run before the two Update calls so that they reflect the loaded
        ' values; the explicit calls also cover the case with no row, where Checked never changes
        ' and its handler never fires.
        LoadSettings()
        UpdateEnabledState()
        UpdateModeHint()
    End Sub

    ' Загружает текущие настройки ПЦН из таблицы tbl_SIM_ROTATE_CFG
    Private Sub LoadSettings()
        Try
            Using conn = New SqlConnection(ConString)
                conn.Open()
                Dim query As String = "SELECT ENABLED, PERIOD_DAYS, MODE  " &
                                      "FROM dbo.tbl_SIM_ROTATE_CFG WHERE PCN = @PCN"
                Using cmd As New SqlCommand(query, conn)
                    cmd.Parameters.Add("@PCN", SqlDbType.Int).Value = frmMain.GLOBAL_PCNID
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        ' Only the first row is read; if there is none, _existing stays False and
                        ' btnSave_Click will INSERT. Each column is read with GetInt32, so a NULL
                        ' or non-integer value throws into the Catch below and leaves the later
                        ' controls at their defaults.
                        If reader.Read() Then
                            _existing = True
                            chkEnabled.Checked = reader.GetInt32(0) <> 0
                            ' Assigning an out-of-range value to a NumericUpDown throws, so the
                            ' stored period is clamped first.
                            numPeriod.Value = ClampPeriod(reader.GetInt32(1))
                            cmbMode.SelectedIndex = ModeToIndex(reader.GetInt32(2))
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Call LogMessage($"Чтение tbl_SIM_ROTATE_CFG: {ex.Message}")
            MessageBox.Show(Me, $"Не удалось прочитать настройки: {ex.Message}", "Ошибка",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' For example, if Maximum is 30 and the table holds 45, this returns 30; values already inside
    ''' the range pass unchanged.
    ''' </summary>
    Private Function ClampPeriod(value As Integer) As Decimal
        If value < numPeriod.Minimum Then Return numPeriod.Minimum
        If value > numPeriod.Maximum Then Return numPeriod.Maximum
        Return value
    End Function

    ''' <summary>
    ''' Any stored mode other than ModeSoft, including unknown values such as 0 or 3, maps to index
    ''' 1, the reboot mode.
    ''' </summary>
    Private Shared Function ModeToIndex(mode As Integer) As Integer
        Return If(mode = ModeSoft, 0, 1)
    End Function

    ''' <summary>
    ''' Only index 1 gives ModeReset; index 0, or -1 when nothing is selected, gives ModeSoft.
    ''' </summary>
    Private Function IndexToMode() As Integer
        Return If(cmbMode.SelectedIndex = 1, ModeReset, ModeSoft)
    End Function

    ' Блокирует поля настройки, пока ротация выключена
    Private Sub UpdateEnabledState()
        numPeriod.Enabled = chkEnabled.Checked
        cmbMode.Enabled = chkEnabled.Checked
        lblPeriod.Enabled = chkEnabled.Checked
        lblPeriodUnit.Enabled = chkEnabled.Checked
        lblMode.Enabled = chkEnabled.Checked
    End Sub

    ' Поясняет выбранный режим перевода прибора
    Private Sub UpdateModeHint()
        If cmbMode.SelectedIndex = 1 Then
            lblModeHint.Text =
                "Целевая SIM назначается главной, прибор перезагружается и поднимается на ней. Быстро, около минуты." &
                Environment.NewLine &
                "После перезагрузки все нарушенные и не восстановленные зоны дадут тревогу повторно."
        Else
            lblModeHint.Text =
                "Прибор не перезагружается — его переводят переподключениями к пульту. " &
                "Занимает минуты, изредка дольше."
        End If
    End Sub

    Private Sub chkEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnabled.CheckedChanged
        UpdateEnabledState()
    End Sub

    Private Sub cmbMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMode.SelectedIndexChanged
        UpdateModeHint()
    End Sub

    ' Сохраняет настройки ротации в БД
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Stops the save before any row can be written for a non-positive PCN.
        If frmMain.GLOBAL_PCNID <= 0 Then
            MessageBox.Show(Me, "ПЦН не определён. Войдите в программу заново.", "Внимание!",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The confirmation appears only when rotation goes from off to on; re-saving an enabled
        ' setup or disabling it skips the prompt. The hint text follows the mode that is about to
        ' be saved.
        If chkEnabled.Checked AndAlso Not WasEnabled() Then
            Dim hint As String = If(IndexToMode() = ModeReset,
                "Прибор перезагружается, и после перезагрузки все нарушенные" & Environment.NewLine &
                "и не восстановленные зоны дадут тревогу повторно.",
                "Во время переключения прибор несколько раз переподключается к пульту.")
            If MessageBox.Show(Me, "Служба начнёт переключать приборы этого ПЦН по расписанию." &
                               Environment.NewLine & hint & Environment.NewLine & Environment.NewLine &
                               "Включить ротацию?", "Подтверждение",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Exit Sub
            End If
        End If

        Dim query As String
        ' Only the UPDATE stamps DT_CHANGE; the INSERT leaves that column to the table.
        If _existing Then
            query = "UPDATE dbo.tbl_SIM_ROTATE_CFG " &
                    "  SET ENABLED = @ENABLED, PERIOD_DAYS = @PERIOD, MODE = @MODE, " &
                    "      DT_CHANGE = GETDATE() WHERE PCN = @PCN"
        Else
            query = "INSERT INTO dbo.tbl_SIM_ROTATE_CFG (PCN, ENABLED, PERIOD_DAYS, MODE) " &
                    "VALUES (@PCN, @ENABLED, @PERIOD, @MODE)"
        End If

        Try
            Using conn = New SqlConnection(ConString)
                conn.Open()
                Using cmd As New SqlCommand(query, conn)
                    cmd.Parameters.Add("@PCN", SqlDbType.Int).Value = frmMain.GLOBAL_PCNID
                    cmd.Parameters.Add("@ENABLED", SqlDbType.Int).Value = If(chkEnabled.Checked, 1, 0)
                    cmd.Parameters.Add("@PERIOD", SqlDbType.Int).Value = Convert.ToInt32(numPeriod.Value)
                    cmd.Parameters.Add("@MODE", SqlDbType.Int).Value = IndexToMode()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            MessageBox.Show(Me, "Настройки сохранены. Служба подхватит их в течение минуты.", "Успех",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Setting DialogResult lets a caller using ShowDialog see that the save succeeded; on
            ' failure the form stays open with the user's edits intact.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Call LogMessage($"Запись tbl_SIM_ROTATE_CFG: {ex.Message}")
            MessageBox.Show(Me, $"Не удалось сохранить настройки: {ex.Message}", "Ошибка",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Была ли ротация уже включена в сохранённых настройках ПЦН
    Private Function WasEnabled() As Boolean
        ' Reads ENABLED afresh from the database instead of using the checkbox, which the user may
        ' already have ticked. With no loaded row it returns False without a query, and a missing
        ' row, a NULL or any error also gives False, so the confirmation is shown rather than
        ' skipped.
        If Not _existing Then Return False
        Try
            Using conn = New SqlConnection(ConString)
                conn.Open()
                Using cmd As New SqlCommand("SELECT ENABLED FROM dbo.tbl_SIM_ROTATE_CFG WHERE PCN = @PCN", conn)
                    cmd.Parameters.Add("@PCN", SqlDbType.Int).Value = frmMain.GLOBAL_PCNID
                    Dim val = cmd.ExecuteScalar()
                    Return val IsNot Nothing AndAlso Not IsDBNull(val) AndAlso CInt(val) <> 0
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function
End Class
