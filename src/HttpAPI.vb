' Talks to a local REST service through one shared HttpClient, blocking on each async call.
' GetToken logs in through GetAuthInfo with the stored REST credentials, which also saves the
' token in frmGlobal.Token. That token is then handed to DownloadFiles, which posts the part
' number and optional area and parses the returned list of file downloads. Failures come back as
' Nothing or an empty token, with login errors recorded in frmGlobal.UpdateErrorException.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json

Public Class HttpAPI
    ''' <summary>
    ''' Shared by every instance, so headers set on it, such as the bearer token, carry over to
    ''' every later request made through it.
    ''' </summary>
    Private Shared ReadOnly client As HttpClient = New HttpClient

    Function IsServerRunning() As Boolean
        Return False
    End Function

    Function DownloadFiles(ByVal token As String, Optional ByVal area As String = "") As List(Of FileDownload)
        Try
            Dim fu = New FileUpload()
            fu.PartNumber = UpdateSettings.PartNumber
            If area.Length > 0 Then
                fu.Area = area
            End If

            Dim uri = "https://localhost:44368/api/filesapi/list"
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", token)
            Dim response As HttpResponseMessage = client.PostAsJsonAsync(uri, fu).GetAwaiter().GetResult()
            ' A failed connection or a non-success status throws HttpRequestException, which the
            ' handler below turns into a Nothing return.
            response.EnsureSuccessStatusCode()
            Dim body = response.Content.ReadAsStringAsync
            Console.WriteLine(body)
            ' Reading Result blocks until the body has arrived; a JSON parsing failure is not an
            ' HttpRequestException and so escapes to the caller.
            Dim t = JsonConvert.DeserializeObject(Of List(Of FileDownload))(body.Result)
            Return t
        Catch e As HttpRequestException
            Console.WriteLine(vbLf & "Exception Caught.")
            Console.WriteLine("Message :{0} ", e.Message)
        End Try
        Return Nothing
    End Function

    Function GetAuthInfo() As Auth
        Try
            Dim model = New Login()
            model.EmailAddress = UpdateSettings.RestUserID
            model.Password = UpdateSettings.RestPassword

            Dim uri = "https://localhost:44368/api/Authentication/login-user"

            ' This catch-all takes request, status and parsing failures, returning Nothing
            ' with the failure's message in UpdateErrorException.
            Try
                Dim response As HttpResponseMessage = client.PostAsJsonAsync(uri, model).GetAwaiter().GetResult()
                response.EnsureSuccessStatusCode()
                Dim body = response.Content.ReadAsStringAsync
                Dim t = JsonConvert.DeserializeObject(Of Auth)(body.Result)
                frmGlobal.Token = t.Token

                Return t
            Catch ex As System.Exception
                frmGlobal.UpdateErrorException = ex.Message
                Return Nothing
            End Try
        Catch e As HttpRequestException
            frmGlobal.UpdateErrorException = e.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' An empty string signals a failed login, and the reason is left in
    ''' frmGlobal.UpdateErrorException.
    ''' </summary>
    Function GetToken() As String
        Dim t = GetAuthInfo()
        If t Is Nothing Then
            Return String.Empty
        End If
        Return t.Token
    End Function

End Class
