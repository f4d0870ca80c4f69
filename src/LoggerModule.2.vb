Module LoggerModule
    ''' <summary>
    ''' Записывает сообщение в лог-файл рядом с исполняемым файлом.
    ''' </summary>
    ''' <param name="message">Сообщение для логирования.</param>
    Public Sub LogMessage(message As String)
        ' Any failure, such as an unwritable program folder, goes only to the console, so logging
        ' never throws to the caller.
        Try
            Dim basePath As String = AppDomain.CurrentDomain.BaseDirectory
            Dim exeName As String = System.IO.Path.GetFileNameWithoutExtension(AppDomain.CurrentDomain.FriendlyName)
            Dim logFilePath As String = System.IO.Path.Combine(basePath, $"{exeName}.log")
            ' One line per record: local time to the second, a hyphen, then the message text.
            Dim logRecord As String = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} - {message}"

            ' Создание или дозапись в файл
            If Not System.IO.File.Exists(logFilePath) Then
                Using writer As System.IO.StreamWriter = System.IO.File.CreateText(logFilePath)
                    writer.WriteLine(logRecord)
                End Using
            Else
                Using writer As System.IO.StreamWriter = System.IO.File.AppendText(logFilePath)
                    writer.WriteLine(logRecord)
                End Using
            End If
        Catch ex As Exception
            Console.WriteLine($"Ошибка логирования: {ex.Message}")
        End Try
    End Sub
End Module
