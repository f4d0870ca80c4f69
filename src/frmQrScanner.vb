' A modal dialog that lists cameras, streams frames from the chosen one on a background task, and
' looks for a 15-digit number in any QR code it decodes. Load probes device indices and fills the
' list, and selecting an entry restarts capture on that device. The loop reads a frame, decodes
' it, extracts the number, posts a preview to the UI thread, and on success stores ResultImei and
' closes the dialog with OK. StopCamera cancels the loop and releases the capture, and closing the
' form also calls it.
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports OpenCvSharp
Imports OpenCvSharp.Extensions

Partial Public Class frmQrScanner

    ''' <summary>
    ''' Shared by the UI thread and the capture loop. The loop copies it to a local on each pass, so
    ''' when StopCamera sets it to Nothing the loop waits instead of failing.
    ''' </summary>
    Private _cap As VideoCapture
    Private cts As CancellationTokenSource
    Private captureTask As Task

    Private ReadOnly qrDetector As New QRCodeDetector()
    ' Device index of each camera in the list: indices that fail to open are skipped, so the list
    ' position need not match the device index.
    Private ReadOnly cameraIndices As New List(Of Integer)
    ''' <summary>
    ''' Set by the loop when a number is found and reset by StartCamera. Once it is true, the loop
    ''' shows that frame and then exits.
    ''' </summary>
    Private decoded As Boolean = False

    ''' <summary>
    ''' Stays empty unless a number was extracted, so read it only after the dialog returns OK.
    ''' </summary>
    Public Property ResultImei As String = ""

    Public Sub New()
        Me.Text = "Сканирование QR-кода"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Drawing.Size(480, 420)

        cmbCameras = New ComboBox() With {
            .DropDownStyle = ComboBoxStyle.DropDownList,
            .Left = 10, .Top = 10, .Width = 460
        }
        AddHandler cmbCameras.SelectedIndexChanged, AddressOf CmbCameras_SelectedIndexChanged

        picPreview = New PictureBox() With {
            .Left = 10, .Top = 45, .Width = 460, .Height = 320,
            .BorderStyle = BorderStyle.FixedSingle,
            .SizeMode = PictureBoxSizeMode.Zoom,
            .BackColor = Drawing.Color.Black
        }

        lblStatus = New Label() With {
            .Left = 10, .Top = 375, .Width = 350, .Height = 30, .Text = "Наведите камеру на QR-код."
        }

        btnCancelScan = New Button() With {
            .Text = "Отмена", .Left = 380, .Top = 372, .Width = 90, .Height = 30, .DialogResult = DialogResult.Cancel
        }

        Me.Controls.AddRange(New Control() {cmbCameras, picPreview, lblStatus, btnCancelScan})
        ' Escape presses the cancel button, whose DialogResult closes the dialog with Cancel.
        ' FormClosing then stops the camera.
        Me.CancelButton = btnCancelScan
    End Sub

    Private Sub frmQrScanner_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim found As Integer = 0
        ' Each index from 0 to 3 is opened with DirectShow and closed at once. Indices that fail
        ' to open or that throw are skipped.
        For i = 0 To 3
            Try
                Using cap As New VideoCapture(i, VideoCaptureAPIs.DSHOW)
                    If cap.IsOpened() Then
                        cmbCameras.Items.Add($"Камера {i}")
                        cameraIndices.Add(i)
                        found += 1
                    End If
                End Using
            Catch
            End Try
        Next

        If found = 0 Then
            lblStatus.Text = "Камера не найдена."
        Else
            ' Setting the index raises SelectedIndexChanged, which starts the first camera found.
            cmbCameras.SelectedIndex = 0
        End If
    End Sub

    Private Sub CmbCameras_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Maps the list position to the device index. With no selection, -1 makes StartCamera only
        ' stop the current capture.
        StartCamera(If(cmbCameras.SelectedIndex < 0, -1, cameraIndices(cmbCameras.SelectedIndex)))
    End Sub

    Private Sub StartCamera(index As Integer)
        ' Stopping first keeps at most one loop and one capture alive.
        StopCamera()
        If index < 0 Then Return

        decoded = False
        lblStatus.Text = "Наведите камеру на QR-код."

        _cap = New VideoCapture(index, VideoCaptureAPIs.DSHOW)
        If Not _cap.IsOpened() Then
            lblStatus.Text = "Не удалось открыть камеру."
            Return
        End If

        cts = New CancellationTokenSource()
        Dim token As CancellationToken = cts.Token
        ' The token is passed as a local because StopCamera disposes cts and sets it to Nothing
        ' while the loop may still run.
        captureTask = Task.Run(Sub() CaptureLoop(token))
    End Sub

    Private Sub CaptureLoop(token As CancellationToken)
        Using frameMat As New Mat()
            While Not token.IsCancellationRequested
                Dim cap = _cap
                ' When no frame is available, the loop sleeps 30 ms and retries until it is
                ' cancelled, instead of spinning.
                If cap Is Nothing OrElse Not cap.Read(frameMat) OrElse frameMat.Empty Then
                    Thread.Sleep(30)
                    Continue While
                End If

                Dim textResult As String = ""
                Try
                    Dim points As Point2f() = Nothing
                    ' Decoder exceptions are swallowed, which leaves textResult empty, so the
                    ' frame simply yields no number.
                    textResult = qrDetector.DetectAndDecode(frameMat, points, Nothing)
                Catch
                End Try

                Dim extracted = ExtractImei(textResult)
                If extracted <> "" Then
                    ResultImei = extracted
                    decoded = True
                End If

                Try
                    Dim bmp = MatToBitmap(frameMat)
                    If bmp IsNot Nothing Then ShowPreview(bmp)
                Catch
                End Try

                If decoded Then
                    FinishOk()
                    Exit While
                End If
            End While
        End Using
    End Sub

    Private Function MatToBitmap(m As Mat) As Bitmap
        Dim bytes As Byte() = Nothing
        ' The frame is encoded to BMP bytes and loaded through a stream. The copy made by New
        ' Bitmap(baseBmp) does not depend on the stream, which is disposed on return.
        If Not Cv2.ImEncode(".bmp", m, bytes) Then Return Nothing
        Using ms As New MemoryStream(bytes)
            Using baseBmp As New Bitmap(ms)
                Return New Bitmap(baseBmp)
            End Using
        End Using
    End Function

    Private Sub ShowPreview(bmp As Bitmap)
        If Me.IsHandleCreated AndAlso Not Me.IsDisposed Then
            Try
                ' The picture box takes ownership of bmp, and the image it replaces is disposed.
                ' If posting fails, or the form has no handle, bmp is disposed here instead.
                Me.BeginInvoke(Sub()
                                   Dim old = picPreview.Image
                                   picPreview.Image = bmp
                                   If old IsNot Nothing Then old.Dispose()
                               End Sub)
            Catch
                bmp.Dispose()
            End Try
        Else
            bmp.Dispose()
        End If
    End Sub

    Private Sub FinishOk()
        If Me.IsHandleCreated AndAlso Not Me.IsDisposed Then
            Try
                ' Closing runs on the UI thread and raises FormClosing and StopCamera. The loop
                ' exits right after this call, so StopCamera's wait returns quickly.
                Me.BeginInvoke(Sub()
                                   Me.DialogResult = DialogResult.OK
                                   Me.Close()
                               End Sub)
            Catch
            End Try
        End If
    End Sub

    Private Sub StopCamera()
        Dim stopped As Boolean = True
        Try
            If cts IsNot Nothing Then cts.Cancel()
            ' Wait up to one second for the loop to stop before the capture is released. If it
            ' takes longer, the capture is released when the loop ends, not while it still reads.
            If captureTask IsNot Nothing Then stopped = captureTask.Wait(1000)
        Catch
        End Try

        Try
            ' If the loop outlived the one-second wait, release is deferred to a continuation on
            ' the task. That continuation uses the local copy, because _cap is cleared below.
            If _cap IsNot Nothing AndAlso Not stopped Then
                Dim cap = _cap
                captureTask.ContinueWith(Sub(t)
                                             cap.Release()
                                             cap.Dispose()
                                         End Sub)
            ElseIf _cap IsNot Nothing Then
                _cap.Release()
                _cap.Dispose()
            End If
        Catch
        Finally
            ' Cleared in every case, so a loop still running reads Nothing and only sleeps until
            ' cancellation takes effect.
            _cap = Nothing
        End Try

        If cts IsNot Nothing Then
            cts.Dispose()
            cts = Nothing
        End If
        captureTask = Nothing
    End Sub

    Private Sub frmQrScanner_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        StopCamera()
        ' Disposes the last preview image, which the picture box still owns.
        If picPreview.Image IsNot Nothing Then
            picPreview.Image.Dispose()
            picPreview.Image = Nothing
        End If
    End Sub

    Private Function ExtractImei(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        ' Matches "IMEI" at the start of the text or after a non-alphanumeric character, then an
        ' optional ":" or "=", then 14 to 17 digits. For example, "IMEI=1234567890123456" yields
        ' its first 15 digits, "123456789012345".
        Dim explicitMatch As Match = Regex.Match(text, "(?:^|[^A-Za-z0-9])IMEI\s*[:=]?\s*([0-9]{14,17})", RegexOptions.IgnoreCase)
        If explicitMatch.Success Then
            Dim digits As String = Regex.Replace(explicitMatch.Groups(1).Value, "\D", "")
            Dim idMatch As Match = Regex.Match(digits, "\d{15}")
            ' A labelled run of only 14 digits has no 15-digit match, so it falls through to the
            ' generic search below.
            If idMatch.Success Then
                Return idMatch.Value
            End If
        End If
        ' Falls back to the first run of exactly 15 digits not touching other digits. A lone
        ' 16-digit run matches nothing, and an empty string is returned.
        Dim generic As Match = Regex.Match(text, "(?<!\d)\d{15}(?!\d)")
        If generic.Success Then
            Return generic.Value
        End If
        Return ""
    End Function

End Class
