Imports System.Net.Http
Imports System.Text.Json
Imports Newtonsoft.Json

Public Class EmailSender
    ''' <summary>
    ''' Base server address, read once per instance and joined with the endpoint path for each
    ''' request.
    ''' </summary>
    Private httpServerName As String = New ConnectionString().httpServerName
    Public Async Function SendEmailAsync(email As String, message As String, subject As String) As Task(Of Boolean)

        ' Newtonsoft serializes the anonymous type's members under these exact names, so they
        ' become the JSON fields the endpoint receives; the sender address and name are fixed.
        Dim emailData = New With {
            .subject = subject,
            .message = message,
            .fromEmail = "noreply@contoso.example",
            .fromName = "ZenlaRia",
            .toEmail = email
        }


        Dim json As String = JsonConvert.SerializeObject(emailData)

        ' Each call creates its own HttpClient, which is disposed when the Using block ends.
        Using client As New HttpClient()
            Dim content As New StringContent(json, System.Text.Encoding.UTF8, "application/json")
            Dim response As HttpResponseMessage = Await client.PostAsync(httpServerName & "/sendReminderEmail.aspx", content)
            Dim responseContent As String = Await response.Content.ReadAsStringAsync()

            ' A non-success status returns False without reading the JSON. Exceptions from the
            ' request or from parsing are not caught and reach the caller.
            If response.IsSuccessStatusCode Then
                Dim responseObj = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(responseContent)
                ' The value is an Object converted to Boolean at run time; a body without a
                ' "success" key throws KeyNotFoundException.
                If responseObj("success") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Using
    End Function
End Class
