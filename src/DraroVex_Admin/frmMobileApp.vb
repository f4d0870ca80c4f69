' Loads one organisation's mobile-app settings from the mobile-app database into this form and
' writes edits back through a stored procedure. The settings are a name, four type/value phone
' pairs stored as JSON, and a PNG logo. On Load, GetMobileAppSettingsAsync runs inside the
' progress-bar helper and fills _id and _pcnid; btnOk_Click later passes both to
' UpdateMobileAppSettingsAsync, so a save relies on a load having run first. The logo is scaled to
' the PictureBox by ResizeImageToPictureBox when picked from disk and again before saving. The
' phones travel as a compact JSON array built by BuildJsonString and read back with
' System.Text.Json in the loader.
Imports ZenlaRia
Imports System.Data.Common
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports System.Text.Json
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json.Linq
Namespace DraroVex_Admin
Public Class frmMobileApp
    ''' <summary>
    ''' Read once per form instance; every database method opens its own short-lived connection with
    ''' this string.
    ''' </summary>
    Dim MobileAppConString As String = New ConnectionString().MobAppConnString
    Private _id As Integer
    Private _pcnid As Integer
    ''' <summary>
    ''' Lets the user pick a PNG, decodes a private copy, shrinks it if needed and shows it centred.
    ''' Any failure, such as an unreadable file, only shows a message box and leaves the current
    ''' logo in place.
    ''' </summary>
    Private Sub btnLoadImage_Click(sender As Object, e As EventArgs) Handles btnLoadImage.Click

        Using openFileDialog As New OpenFileDialog()
            openFileDialog.Filter = "PNG Files|*.png"
            openFileDialog.Title = "Выберите PNG-файл"

            If openFileDialog.ShowDialog() = DialogResult.OK Then
                Try
                    ' Load the original image; a copy is kept so the file is not held open
                    Dim originalImage As Image
                    Using fileImage As Image = Image.FromFile(openFileDialog.FileName)
                        originalImage = New Bitmap(fileImage)
                    End Using

                    ' Resize the image to fit the PictureBox
                    Dim resizedImage As Image = ResizeImageToPictureBox(originalImage, PictureBox_logo.Width, PictureBox_logo.Height)
                    ' A scaled copy replaces the original, which is then no longer needed
                    If resizedImage IsNot originalImage Then originalImage.Dispose()

                    ' Set the resized image to the PictureBox
                    PictureBox_logo.Image = resizedImage
                    ' CenterImage draws at natural size without stretching, and the resize above
                    ' guarantees the image fits the box.
                    PictureBox_logo.SizeMode = PictureBoxSizeMode.CenterImage
                Catch ex As Exception
                    MessageBox.Show("Ошибка при загрузке файла: " & ex.Message, "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Shrinks by a single factor so the aspect ratio is kept, and never enlarges. When the image
    ''' already fits, the same instance comes back, and callers compare references to decide what to
    ''' dispose. Example: 400×200 into 200×150 gives widthRatio 0.5 and heightRatio 0.75; ratio 0.5
    ''' yields 200×100.
    ''' </summary>
    Private Function ResizeImageToPictureBox(originalImage As Image, maxWidth As Integer, maxHeight As Integer) As Image
        ' Обчислення співвідношення сторін
        If originalImage.Width <= maxWidth AndAlso originalImage.Height <= maxHeight Then
            Return originalImage ' If the image already fits, return without modification
        Else
            Dim widthRatio As Double = CDbl(maxWidth) / originalImage.Width
            Dim heightRatio As Double = CDbl(maxHeight) / originalImage.Height
            ' The smaller ratio makes both sides fit; the other side is left with slack.
            Dim ratio As Double = Math.Min(widthRatio, heightRatio)


            ' Обчислення нових розмірів
            Dim newWidth As Integer = CInt(originalImage.Width * ratio)
            Dim newHeight As Integer = CInt(originalImage.Height * ratio)

            ' Створення нового зображення з визначеними розмірами
            Dim resizedBitmap As New Bitmap(newWidth, newHeight)

            ' Масштабування зображення
            Using g As Graphics = Graphics.FromImage(resizedBitmap)
                ' These three settings favour quality over speed for the downscale.
                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                g.PixelOffsetMode = PixelOffsetMode.HighQuality
                g.SmoothingMode = SmoothingMode.HighQuality
                g.DrawImage(originalImage, 0, 0, newWidth, newHeight)
            End Using

            '   Return the resized image
            Return resizedBitmap
        End If
    End Function
    ''' <summary>
    ''' Produces an array of four one-property objects keyed "0" to "3", e.g.
    ''' [{"0":{"type":"…","value":"…"}},…]. The loader maps each key back to TextBox_type_N and
    ''' TextBox_value_N by adding 1, so the keys and the text box numbering must stay in step.
    ''' Formatting.None keeps the string on one line.
    ''' </summary>
    Private Function BuildJsonString() As String
        Dim jsonArray As New JArray()

        Dim item0 As New JProperty("0",
                                   New JObject(
                                   New JProperty("type", TextBox_type_1.Text),
                                   New JProperty("value", TextBox_value_1.Text)))
        jsonArray.Add(New JObject(item0))

        Dim item1 As New JProperty("1",
                                   New JObject(
                                   New JProperty("type", TextBox_type_2.Text),
                                   New JProperty("value", TextBox_value_2.Text)))
        jsonArray.Add(New JObject(item1))

        Dim item2 As New JProperty("2",
                                   New JObject(
                                   New JProperty("type", TextBox_type_3.Text),
                                   New JProperty("value", TextBox_value_3.Text)))
        jsonArray.Add(New JObject(item2))

        Dim item3 As New JProperty("3",
                                   New JObject(
                                   New JProperty("type", TextBox_type_4.Text),
                                   New JProperty("value", TextBox_value_4.Text)))
        jsonArray.Add(New JObject(item3))

        ' Convert the JSON array to a string
        Return jsonArray.ToString(Newtonsoft.Json.Formatting.None)
    End Function
    ''' <summary>
    ''' Returns False in four cases: the probe connection fails, the query throws, the enable flag
    ''' is 0, or any other exception occurs, which is also shown in a message box. A JSON error is
    ''' only logged and the load still succeeds.
    ''' </summary>
    Private Async Function GetMobileAppSettingsAsync(orgid As Integer, pcnid As Integer) As Task(Of Boolean)
        Dim org_name As String = ""
        Dim json As String = ""
        Dim pcn_ena As Integer = 0
        Dim org_logo As Byte() = Nothing

        Try
            '---------------------------------------------------------------check mob app connect
            Try
                ' This probe opens and closes a connection so that a connectivity failure is
                ' logged and returns before the query is attempted.
                Using connection As New SqlConnection(MobileAppConString)
                    Await connection.OpenAsync()
                End Using
            Catch ex As Exception
                LoggerModule.LogMessage($"Ошибка подключения к БД: {ex.Message}")
                Return False
            End Try

            '---------------------------------------------------------------select data
            Try
                Using connection As New SqlConnection(MobileAppConString)
                    Await connection.OpenAsync()
                    ' CROSS APPLY pairs organisation rows with PCN rows; the WHERE clause keeps
                    ' only the pair that matches both parameters and is linked by F.ID = S.PCNID.
                    Using cmd As New SqlCommand("SELECT S.ID, S.[NAME], S.[IMG] ,S.[PHONES] ,S.[PCNENA] , F.ID as PCNID  FROM [dbo].[fn_get_org] () as S CROSS APPLY [dbo].[fn_get_pcn] () as F WHERE F.PCN=@PCN AND S.[ORG]=@ORG and F.[ID]=S.[PCNID]", connection)
                        cmd.Parameters.Add("@ORG", SqlDbType.VarChar).Value = orgid
                        cmd.Parameters.Add("@PCN", SqlDbType.VarChar).Value = pcnid

                        ' Only the first row is read; any further matches are ignored.
                        Dim reader As SqlDataReader = Await cmd.ExecuteReaderAsync()
                        If reader.HasRows Then
                            If Await reader.ReadAsync() Then
                                ' NULL columns fall back to 0, an empty string or Nothing, so a
                                ' row with NULL PCNENA behaves like a disabled one.
                                _id = If(IsDBNull(reader("ID")), 0, CInt(reader("ID")))
                                _pcnid = If(IsDBNull(reader("PCNID")), 0, CInt(reader("PCNID")))
                                pcn_ena = If(IsDBNull(reader("PCNENA")), 0, CInt(reader("PCNENA")))
                                json = If(IsDBNull(reader("PHONES")), "", reader("PHONES").ToString())
                                org_name = If(IsDBNull(reader("NAME")), "", reader("NAME").ToString())
                                org_logo = If(IsDBNull(reader("IMG")), Nothing, CType(reader("IMG"), Byte()))
                            End If
                        End If
                    End Using
                End Using
            Catch ex As Exception
                LoggerModule.LogMessage($"Ошибка подключения к БД: {ex.Message}")
                Return False
            End Try

            '----------------------------------------------------------------fill controll
            If pcn_ena = 0 Then
                Return False
            End If

            Console.WriteLine("json " & json)

            ' Performing JSON parsing
            Try
                ' An empty PHONES value skips parsing, and the text boxes keep their design-time
                ' text.
                If json.Length > 0 Then
                    Using jsonDocument As JsonDocument = JsonDocument.Parse(json)
                        Dim root As JsonElement = jsonDocument.RootElement

                        ' Expects the shape BuildJsonString writes: an array of objects whose
                        ' property names are numeric strings.
                        For Each item As JsonElement In root.EnumerateArray()
                            For Each prop As JsonProperty In item.EnumerateObject()
                                Dim key As String = prop.Name
                                ' Key "0" becomes 1, which selects TextBox_type_1. A non-numeric
                                ' key throws, is caught below and logged, and stops the remaining
                                ' items while earlier ones stay filled. A key of "-1" gives 0 and
                                ' is skipped.
                                Dim index As Integer = CInt(key) + 1

                                If index > 0 Then
                                    Dim header_type As String = $"TextBox_type_{index}"
                                    Dim header_value As String = $"TextBox_value_{index}"

                                    ' Find with True searches child containers by Name, so boxes
                                    ' inside PanelSettings are reached. Keys above 3 find no
                                    ' control and change nothing.
                                    Dim controlHType As Control() = Me.Controls.Find(header_type, True)
                                    Dim controlHValue As Control() = Me.Controls.Find(header_value, True)

                                    ' Inserting values into controls
                                    If controlHType.Length > 0 AndAlso TypeOf controlHType(0) Is TextBox Then
                                        Dim textBox As TextBox = DirectCast(controlHType(0), TextBox)
                                        ' A missing "type" or "value" property, or a non-string
                                        ' value, throws and ends up in the logging catch below.
                                        textBox.Text = prop.Value.GetProperty("type").GetString()
                                    End If

                                    If controlHValue.Length > 0 AndAlso TypeOf controlHValue(0) Is TextBox Then
                                        Dim textBox As TextBox = DirectCast(controlHValue(0), TextBox)
                                        textBox.Text = prop.Value.GetProperty("value").GetString()
                                    End If
                                End If
                            Next
                        Next
                    End Using
                End If
            Catch ex As Exception
                LoggerModule.LogMessage($"Ошибка при разборе JSON: {ex.Message}")
            End Try

            ' The bytes are copied into a new Bitmap because an image from FromStream needs its
            ' stream for its lifetime, and the copy lets the stream be disposed. No resize is done
            ' here, so a larger stored logo shows centred and cropped.
            If org_logo IsNot Nothing AndAlso org_logo.Length > 0 Then
                Using ms As New MemoryStream(org_logo)
                    Using loadedImage As Image = Image.FromStream(ms)
                        Dim orgImage As Image = New Bitmap(loadedImage)
                        PictureBox_logo.Image = orgImage
                        PictureBox_logo.SizeMode = PictureBoxSizeMode.CenterImage
                    End Using
                End Using
            End If

            ' The name is set last; if the logo fails to decode, the outer catch runs first, the
            ' name stays unfilled and False is returned.
            TextBox_Org_Name.Text = org_name

        Catch ex As Exception
            MessageBox.Show($"Ошибка: {ex.Message}")
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Refuses to save without a logo. The current image is rescaled so the stored PNG never
    ''' exceeds the box size. IMG_FLAG is always 1 and IMGTYPE always ".png". SQL errors are logged
    ''' and return False.
    ''' </summary>
    Private Async Function UpdateMobileAppSettingsAsync(id As Integer, pcnid As Integer, orgid As Integer, orgname As String, phones As String) As Task(Of Boolean)
        ' Convert PictureBox_logo.Image to Byte()
        If PictureBox_logo.Image Is Nothing Then
            MessageBox.Show("Нет изображения для сохранения!")
            Return False
        End If

        Dim originalImage As Image = PictureBox_logo.Image
        ' This usually returns the displayed instance itself, because images picked from disk were
        ' already scaled; only an oversized logo loaded from the database gets a new copy here.
        Dim resizedImage As Image = ResizeImageToPictureBox(originalImage, PictureBox_logo.Width, PictureBox_logo.Height)
        Dim imageBytes As Byte()

        Using ms As New MemoryStream()
            ' Saved as PNG whatever the source format was.
            resizedImage.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            imageBytes = ms.ToArray()
        End Using
        ' A scaled copy made only for saving is released; the shown logo stays.
        If resizedImage IsNot originalImage Then resizedImage.Dispose()

        Try
            Using connection As New SqlConnection(MobileAppConString)
                Await connection.OpenAsync()

                ' Arguments are passed by position, so their order must match the procedure's
                ' parameter list.
                Dim query As String = "EXECUTE [dbo].[sp_EDIT_ORG] @ORGID,@PCNID,@ORG,@NAME,@PHONES,@IMG,@IMG_FLAG, @IMGTYPE"
                Using cmd As New SqlCommand(query, connection)
                    '@ORGID int, @PCNID int, @ORG int, @NAME varchar(50) , @PHONES varchar(MAX), @IMG varbinary(MAX), @IMG_FLAG int, @IMGTYPE varchar(10)
                    cmd.Parameters.Add("@ORGID", SqlDbType.Int).Value = id
                    cmd.Parameters.Add("@PCNID", SqlDbType.Int).Value = pcnid
                    cmd.Parameters.Add("@ORG", SqlDbType.Int).Value = orgid
                    cmd.Parameters.Add("@NAME", SqlDbType.VarChar).Value = TextBox_Org_Name.Text
                    cmd.Parameters.Add("@PHONES", SqlDbType.VarChar).Value = phones
                    cmd.Parameters.Add("@IMG", SqlDbType.VarBinary).Value = imageBytes
                    cmd.Parameters.Add("@IMG_FLAG", SqlDbType.Int).Value = 1
                    cmd.Parameters.Add("@IMGTYPE", SqlDbType.VarChar).Value = ".png"

                    Await cmd.ExecuteNonQueryAsync()
                End Using
            End Using
        Catch ex As Exception
            LoggerModule.LogMessage($"Ошибка: {ex.Message}")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Checks the TextBoxes that are direct children of PanelSettings, in tab order; the first
    ''' empty or whitespace one gets focus and a warning. The panel stays disabled during the save
    ''' to block edits and repeat clicks, and is re-enabled only on failure; on success the form
    ''' closes.
    ''' </summary>
    Private Async Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click



        For Each textbox As TextBox In PanelSettings.Controls.OfType(Of TextBox)() _
    .OrderBy(Function(t) t.TabIndex)
            If String.IsNullOrWhiteSpace(textbox.Text) Then
                textbox.Focus()
                MessageBox.Show("Пожалуйста, заполните все поля.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        Next

        PanelSettings.Enabled = False

        Dim jsonString As String = BuildJsonString()

        ' The update task starts running as soon as it is passed here; the helper only awaits it
        ' while animating the bar.
        Dim success As Boolean = Await StartLoadDataWithProgressBarAccelerationBoolean(
           UpdateMobileAppSettingsAsync(_id, _pcnid, frmMain.GLOBAL_ORGID, TextBox_Org_Name.Text, jsonString))

        If success Then
            MessageBox.Show("Данные мобильного приложения успешно обновлены.",
                            "Успех", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Close()
        Else
            PanelSettings.Enabled = True
            MessageBox.Show("Ошибка при обновлении данных.", "Ошибка", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' On failure this reports, logs and closes. The Enabled assignment after Close still runs and
    ''' keeps the panel disabled.
    ''' </summary>
    Private Async Sub frmMobileApp_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim success As Boolean = Await StartLoadDataWithProgressBarAccelerationBoolean(
            GetMobileAppSettingsAsync(frmMain.GLOBAL_ORGID, frmMain.GLOBAL_PCNID))

        If Not success Then
            MessageBox.Show("Ошибка загрузки данных!",
                          "Ошибка!",
                          MessageBoxButtons.OK, MessageBoxIcon.Error)
            LoggerModule.LogMessage("Ошибка загрузки данных с сервера мобильного приложения!")
            Close()
        End If

        PanelSettings.Enabled = success

    End Sub

    ''' <summary>
    ''' A background loop advances the bar while the task runs, one point per 100 ms, so it reaches
    ''' 100 and stops after about ten seconds if the task is slow. Once the task finishes, each tick
    ''' adds _progressSpeed, which grows by 2 up to 10, while the interval drops by 10 ms down to
    ''' 10. Example: finished at 40, the bar goes 41, 44, 49, 56, 65, 75 and so on.
    ''' </summary>
    Private Async Function StartLoadDataWithProgressBarAccelerationBoolean(_task As Task(Of Boolean)) As Task(Of Boolean)
        ProgressBar.Value = 0

        Dim _result As Boolean
        Dim _finished As Boolean = False
        Dim _progressSpeed As Integer = 1
        Dim _timerInterval As Integer = 100

        Dim progressTask As Task = Task.Run(Sub()
                                                While ProgressBar.Value < 100

                                                    ' The sleep reads _timerInterval fresh each pass, so
                                                    ' changes made in the UI callback speed the loop up.
                                                    Threading.Thread.Sleep(_timerInterval)

                                                    ' Stops once the form is closed or disposed, so that
                                                    ' Invoke is not called on a dead handle.
                                                    If Not Me.IsHandleCreated OrElse Me.IsDisposed Then
                                                        Exit While
                                                    End If

                                                    ' Control updates must run on the UI thread, and
                                                    ' _finished is read there, on the same thread that
                                                    ' sets it.
                                                    Me.Invoke(Sub()
                                                                  If Not _finished Then
                                                                      ProgressBar.Value += 1
                                                                  Else
                                                                      ' Math.Min caps the value at the ProgressBar maximum
                                                                      ' of 100.
                                                                      ProgressBar.Value = Math.Min(100, ProgressBar.Value + _progressSpeed)
                                                                      _progressSpeed = Math.Min(10, _progressSpeed + 2)
                                                                      _timerInterval = Math.Max(10, _timerInterval - 10)
                                                                  End If

                                                              End Sub)
                                                End While
                                            End Sub)

        _result = Await _task
        ' Set after the await resumes on the UI thread, the same thread that reads it inside
        ' Invoke.
        _finished = True
        ' Waits for the bar to finish filling before it is reset, so the fill is visible before
        ' the result is returned.
        Await progressTask

        ProgressBar.Value = 0

        Return _result
    End Function
End Class
End Namespace
