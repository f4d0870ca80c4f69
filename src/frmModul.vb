' A dialog that adds a module by its IMEI or edits an existing module's IMEI and number, using SQL
' Server stored procedures and a table function. The constructor takes the current IMEI, the
' module ID (0 means a new module), the PCN and the module number, and Load enables the number box
' only when editing. On Apply, the IMEI must have 15 digits and, if it changed, must not already
' exist under the PCN. A new module is then added and a card is created for it, or an existing
' module is updated. The form reports its outcome only through DialogResult, which becomes OK when
' every step succeeds.
Imports Microsoft.Data.SqlClient

Public Class frmModul
    Private _modulid As Integer
    Private _pcn As Integer
    Private _modulnum As Integer
    Private _IMEI As String
    ''' <summary>
    ''' Built once per form instance and shared by every database call below.
    ''' </summary>
    Private ConString As String = New ConnectionString().ConnectopnString

    Public Sub New(imei As String, modulid As Integer, pcn As Integer, modulnum As Integer)
        InitializeComponent()
        TextBox_IMEI.Text = imei
        If String.IsNullOrEmpty(imei) Then
            ' A missing IMEI is stored as "0". CompareModulIMEI can therefore never match it with
            ' a 15-digit entry, so a new IMEI always goes through the duplicate lookup.
            _IMEI = 0
        Else
            _IMEI = imei
        End If
        _modulid = modulid
        _modulnum = modulnum
        ' The constructor's module number is also kept in _modulnum, so TextBox_ModulNum_Leave can
        ' restore it.
        TextBox_ModulNum.Text = modulnum
        _pcn = pcn

    End Sub
    ''' <summary>
    ''' Returns the ID of the first module under the PCN whose IMEI matches, 0 when no row matches,
    ''' and -1 when the query throws. Apply treats only 0 as free, and CreateObject treats only a
    ''' positive ID as found.
    ''' </summary>
    Private Function chek_imei(imei As String, pcn As Integer) As Integer
        Dim mid As Integer

        Try
            Using con As New SqlConnection(ConString)
                con.Open()
                Using cmd As New SqlCommand("Select ID From dbo.fn_get_modul_list(@PCN) Where IMEI=@IMEI", con)
                    cmd.Parameters.Add("@PCN", SqlDbType.Int).Value = pcn
                    cmd.Parameters.Add("@IMEI", SqlDbType.VarChar).Value = imei

                    Dim reader As SqlDataReader = cmd.ExecuteReader()

                    ' Only the first row is read, so a duplicated IMEI yields whichever ID the
                    ' function returns first.
                    If reader.HasRows Then
                        reader.Read()
                        mid = reader.Item("ID")
                        Return mid
                    End If
                End Using
            End Using
        Catch ex As Exception
            LogMessage($" Select * From dbo.fn_get_modul_list(@PCN) Where IMEI=@IMEI   {ex.Message}")
            Return -1
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' A modulid of 0 selects sp_ADD_MODUL with the IMEI, the PCN and a literal 0. Any other value
    ''' selects sp_EDIT_MODUL with the ID, the IMEI and the number. Each branch adds exactly the
    ''' parameters its command text names.
    ''' </summary>
    Private Function Insert_Update_IMEI(imei As String, modulid As Integer, pcn As Integer, num As Integer) As Boolean
        Dim cmdTxt As String

        If modulid = 0 Then
            cmdTxt = "EXECUTE [dbo].[sp_ADD_MODUL] @IMEI ,@PCN ,0"
        Else
            cmdTxt = "EXECUTE [dbo].[sp_EDIT_MODUL] @ID ,@IMEI, @NUM"
        End If
        Using con As New SqlConnection(ConString)
            Using cmd As New SqlCommand(cmdTxt, con)

                cmd.Parameters.Add("@IMEI", SqlDbType.VarChar).Value = imei
                If modulid = 0 Then
                    cmd.Parameters.Add("@PCN", SqlDbType.Int).Value = pcn
                End If

                If modulid > 0 Then
                    ' The module ID is sent typed as VarChar.
                    cmd.Parameters.Add("@ID", SqlDbType.VarChar).Value = modulid
                    cmd.Parameters.Add("@NUM", SqlDbType.Int).Value = num
                End If

                Try
                    con.Open()
                    cmd.ExecuteNonQuery()
                Catch oex As SqlException
                    MessageBox.Show(oex.Message, "Ошибка!", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    LogMessage($"{cmdTxt}:{oex.Message}")
                    Return False
                End Try


            End Using
        End Using

        Return True
    End Function
    Private Function CompareModulIMEI(newIMEI As String) As Boolean
        If _IMEI = newIMEI Then
            ' True in the OrElse on Apply, so an unchanged IMEI skips the duplicate lookup.
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        Dim editOk As Boolean
        Dim ms As String = TextBox_IMEI.Text
        ' Enter applies without leaving the number box, so its blank or "0" is restored here too.
        TextBox_ModulNum_Leave(sender, e)

        ' The KeyPress and TextChanged handlers limit the text to digits and 15 characters, so
        ' this check rejects only shorter entries.
        If ms.Length = 15 Then
            ' OrElse means the database lookup runs only when the IMEI differs from the one the
            ' form opened with.
            If CompareModulIMEI(TextBox_IMEI.Text) OrElse chek_imei(ms, _pcn) = 0 Then
                ' The Leave call above has put either the typed number or _modulnum in the box
                ' before CInt reads it.
                If Insert_Update_IMEI(ms, _modulid, _pcn, CInt(TextBox_ModulNum.Text)) Then
                    If _modulid = 0 Then
                        ' For a new module, the card is created only after the insert.
                        ' CreateObject looks the IMEI up again to obtain the new module's ID.
                        If CreateObject(ms, _pcn) Then
                            editOk = True
                        End If
                    Else
                        editOk = True
                    End If
                End If
            Else
                MessageBox.Show($"Модуль с таким IMEI уже существует.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Длинна IMEI должна быть 15 символов.", "Внимание!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        If editOk Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub TextBox_IMEI_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox_IMEI.KeyPress
        ' Digits and control keys such as Backspace or Ctrl+V pass. Pasted text is checked only
        ' for length, by TextChanged.
        If Not Char.IsDigit(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox_IMEI_TextChanged(sender As Object, e As EventArgs) Handles TextBox_IMEI.TextChanged
        ' Cuts pasted or scanned text to 15 characters and moves the caret to the end. Setting
        ' Text raises this event again, but with 15 characters it does nothing.
        If TextBox_IMEI.Text.Length > 15 Then
            TextBox_IMEI.Text = TextBox_IMEI.Text.Substring(0, 15)
            TextBox_IMEI.SelectionStart = TextBox_IMEI.Text.Length
        End If
    End Sub
    ''' <summary>
    ''' Creates a card for the module just added. Its number, name suffix, module and agreement all
    ''' come from the module ID, and it uses workstation 2 and the global organisation ID. It
    ''' returns True only when sp_ADD_CARD returns a positive CARDID.
    ''' </summary>
    Private Function CreateObject(imei As String, pcn As Integer) As Boolean
        Dim card_id As Integer
        Dim modiul_id As Integer

        ' Проверка входных данных
        modiul_id = chek_imei(imei, _pcn)

        ' 0 (not found) or -1 (lookup error) stops here, before any card is created.
        If modiul_id <= 0 Then
            Return False
        End If


        ' Starts from the four bytes of 0 and copies in the two low-order bytes of 1. On a
        ' little-endian machine this gives {1,0,0,0}, so @FLAG is 1.
        Dim flagInt As Byte() = BitConverter.GetBytes(0)
        flagInt(0) = BitConverter.GetBytes(1)(0)
        flagInt(1) = BitConverter.GetBytes(1)(1)
        If modiul_id > 0 Then
            ' Создание нового клиента
            Try
                Using con As New SqlConnection(ConString)
                    con.Open()
                    Using cmd As New SqlCommand("EXECUTE [dbo].[sp_ADD_CARD]  @NUM  ,@NAME  ,@ADDRESS  ,@DEF  ,@PCN  ,@MODUL  ,@WORKSTATION  ,@AGREEMENT, @FLAG, @ORG ", con)
                        With cmd.Parameters
                            .Add("@NUM", SqlDbType.Int).Value = modiul_id
                            .Add("@NAME", SqlDbType.VarChar).Value = $"Объект № {modiul_id}"
                            .Add("@ADDRESS", SqlDbType.VarChar).Value = "Адрес:"
                            .Add("@DEF", SqlDbType.VarChar).Value = "Создано программой ZenlaRia"
                            .Add("@PCN", SqlDbType.Int).Value = pcn
                            .Add("@MODUL", SqlDbType.Int).Value = modiul_id
                            .Add("@WORKSTATION", SqlDbType.Int).Value = 2
                            .Add("@AGREEMENT", SqlDbType.Int).Value = modiul_id
                            .Add("@FLAG", SqlDbType.Int).Value = BitConverter.ToInt32(flagInt, 0)
                            .Add("@ORG", SqlDbType.Int).Value = frmMain.GLOBAL_ORGID
                        End With

                        Dim reader As SqlDataReader = cmd.ExecuteReader()

                        If reader.HasRows Then
                            reader.Read()
                            ' A DBNull or missing CARDID leaves card_id at 0, which makes the
                            ' function return False.
                            card_id = If(IsDBNull(reader("CARDID")), 0, CInt(reader("CARDID")))
                        End If
                    End Using
                End Using
            Catch ex As Exception
                LogMessage($"EXECUTE [dbo].[sp_ADD_CARD]: {ex.Message}")
                Return False
            End Try
        End If
        If card_id > 0 Then
            Return True
        Else
            Return False
        End If

    End Function
    Private Sub frmModul_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' A new module gets its number from sp_ADD_MODUL's literal 0, so the box is editable only
        ' for an existing module.
        If _modulid <= 0 Then
            Me.TextBox_ModulNum.Enabled = False
        Else
            Me.TextBox_ModulNum.Enabled = True
        End If
    End Sub

    Private Sub TextBox_ModulNum_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox_ModulNum.KeyPress
        ' Backspace is the only control key allowed, so Ctrl+V is blocked. Text that still arrives
        ' non-numeric is reset by TextChanged.
        If Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> ChrW(Keys.Back) Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox_ModulNum_TextChanged(sender As Object, e As EventArgs) Handles TextBox_ModulNum.TextChanged

        Dim value As Integer
        ' Values below 1 become "0", and values above 8000 become "8000" (typing 9000 shows 8000).
        ' Non-empty text that fails to parse, such as a number too big for Integer, becomes "1".
        If Integer.TryParse(TextBox_ModulNum.Text, value) Then
            ' Проверка диапазона
            If value < 1 Then
                TextBox_ModulNum.Text = "0"
            ElseIf value > 8000 Then
                TextBox_ModulNum.Text = "8000"
            End If
        Else
            If TextBox_ModulNum.Text <> "" Then
                TextBox_ModulNum.Text = "1"
            End If
        End If
        ' Rewriting Text moves the caret to the start, so it is put back at the end for continued
        ' typing.
        TextBox_ModulNum.SelectionStart = TextBox_ModulNum.Text.Length
    End Sub

    Private Sub TextBox_ModulNum_Leave(sender As Object, e As EventArgs) Handles TextBox_ModulNum.Leave
        ' A blank box or the "0" written by TextChanged is replaced with the number the form
        ' opened with. For example, clearing the box and leaving restores the original number.
        If String.IsNullOrWhiteSpace(TextBox_ModulNum.Text) Or TextBox_ModulNum.Text = "0" Then
            TextBox_ModulNum.Text = _modulnum
        End If
    End Sub

    ''' <summary>
    ''' Opens the scanner modally. A non-empty IMEI is copied into the box only on OK, where the
    ''' TextChanged handler still cuts it to 15 characters.
    ''' </summary>
    Private Sub btnScanQr_Click(sender As Object, e As EventArgs) Handles btnScanQr.Click
        Using frm As New frmQrScanner()
            If frm.ShowDialog(Me) = DialogResult.OK Then
                If frm.ResultImei <> "" Then
                    Me.TextBox_IMEI.Text = frm.ResultImei
                End If
            End If
        End Using

    End Sub
End Class
