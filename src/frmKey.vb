' Shows a hex key in a dialog with its byte order reversed, and lets the user edit it using hex
' digits only. On Apply, the edited text is put back into its original byte order and checked with
' CRC8. If it passes, that text is stored in KeyValue and the dialog closes with OK, so the caller
' gets the key back in the order it passed in.
Imports System.Text.RegularExpressions

Public Class frmKey

    Private _KeyValue As String

    Public Sub New(ByVal key As String)
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте все инициализации после вызова InitializeComponent().
        TextBox_key.Text = ReverseHexBytes(key)
    End Sub

    Public Property KeyValue As String
        Get
            Return _KeyValue
        End Get
        Set(value As String)
            _KeyValue = value
        End Set
    End Property

    ''' <summary>
    ''' Reverses whole byte pairs, not single characters, so "A1B2C3" becomes "C3B2A1". Spaces are
    ''' removed first, and an odd length throws ArgumentException.
    ''' </summary>
    Public Function ReverseHexBytes(ByVal hexString As String) As String
        hexString = hexString.Replace(" ", "")
        If hexString.Length Mod 2 <> 0 Then
            Throw New ArgumentException("Строка должна содержать чётное количество символов HEX.")
        End If

        Dim bytes As New List(Of String)
        For i As Integer = 0 To hexString.Length - 1 Step 2
            bytes.Add(hexString.Substring(i, 2))
        Next

        bytes.Reverse()
        Return String.Join("", bytes)
    End Function

    ''' <summary>
    ''' Runs the 1-Wire CRC8 (reflected polynomial 0x8C, starting value 0) over the first seven
    ''' bytes and compares the result with the eighth byte. The input must have exactly 16 hex
    ''' digits once separators are removed.
    ''' </summary>
    Public Function ValidateRomCrc8(ByVal hexRom As String) As Boolean
        Dim romHex As String = hexRom.Replace(" ", "").Replace("-", "").Trim().ToUpperInvariant()
        If romHex.Length <> 16 Then
            Throw New ArgumentException("ROM-код iButton должен содержать 8 байт (16 HEX-символов).")
        End If
        Dim rom(7) As Byte
        For i As Integer = 0 To 7
            rom(i) = Convert.ToByte(romHex.Substring(i * 2, 2), 16)
        Next
        Dim crc As Integer = 0
        For i As Integer = 0 To 6
            crc = crc Xor rom(i)
            For j As Integer = 0 To 7
                If (crc And 1) <> 0 Then
                    crc = (crc >> 1) Xor &H8C
                Else
                    crc = crc >> 1
                End If
                crc = crc And &HFF
            Next
        Next
        Return crc = rom(7)
    End Function


    Private Sub btnCansel_Click(sender As Object, e As EventArgs) Handles btnCansel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnApplay_Click(sender As Object, e As EventArgs) Handles btnApplay.Click

        Dim key As String = TextBox_key.Text

        Try
            ' The text box holds reversed byte order, so it is reversed back before the check;
            ' this means the CRC byte is the first pair shown in the box.
            If Not ValidateRomCrc8(ReverseHexBytes(key)) Then
                MessageBox.Show("Контрольная сумма CRC8 не совпадает!", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
        Catch ex As ArgumentException
            MessageBox.Show(ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        KeyValue = ReverseHexBytes(key)
        DialogResult = DialogResult.OK
        Close()

    End Sub



    Private Sub TextBox_key_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox_key.KeyPress
        If Not Char.IsControl(e.KeyChar) Then
            Dim ch As Char = e.KeyChar
            ' Characters that are not hex digits are dropped, while control keys such as Backspace
            ' still work.
            If "0123456789ABCDEFabcdef".IndexOf(ch) = -1 Then
                e.Handled = True
            End If
        End If
    End Sub


    Private Sub TextBox_key_TextChanged(sender As Object, e As EventArgs) Handles TextBox_key.TextChanged
        Dim tb = DirectCast(sender, TextBox)

        Dim selStart = tb.SelectionStart
        ' Pasted text does not go through KeyPress, so it is filtered here. Setting Text fires
        ' this handler again, but that second pass finds nothing to change. The caret is put back,
        ' limited to the new length.
        Dim corrected As String = Regex.Replace(tb.Text, "[^0-9a-fA-F]", "")
        If corrected <> tb.Text Then
            tb.Text = corrected.ToUpperInvariant()
            tb.SelectionStart = Math.Min(selStart, tb.Text.Length)
        End If
    End Sub

    Private Sub frmKey_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TextBox_key.CharacterCasing = CharacterCasing.Upper
        ' Sixteen characters are eight bytes, the length the CRC check needs.
        TextBox_key.MaxLength = 16
        TextBox_key.Focus()
        TextBox_key.Select()
        TextBox_key.SelectAll()
    End Sub

End Class
