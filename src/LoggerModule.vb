Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Data.SqlClient
Imports Newtonsoft.Json

Public Module LoggerModule
    ''' <summary>
    ''' Appends "HH:mm:ss - message" to one file per day, Logs\yyyyMMdd_log.txt under the
    ''' application base directory, and creates the folder on first use.
    ''' </summary>
    Public Sub LogMessage(message As String)
        Try
            Dim baseDirectory As String = AppDomain.CurrentDomain.BaseDirectory
            Dim logDirectory As String = Path.Combine(baseDirectory, "Logs")
            Dim logFilePath As String = Path.Combine(logDirectory, $"{DateTime.Now.ToString("yyyyMMdd")}_log.txt")

            ' Создаем папку "Logs", если такой папки нет
            If Not Directory.Exists(logDirectory) Then
                Directory.CreateDirectory(logDirectory)
            End If

            Dim logEntry As String = $"{DateTime.Now.ToString("HH:mm:ss")} - {message}"
            File.AppendAllText(logFilePath, logEntry & Environment.NewLine)
        Catch ex As Exception
            ' Any failure, such as a locked file, is written to the console instead, so logging
            ' never throws into its caller.
            Console.WriteLine($"Ошибка логирования: {ex.Message}")
        End Try
    End Sub
End Module
