'Login signs in to the mail service with the account of the options;
'the session's cookies stay for HttpPost and CookieManager
Public Class Login
    Private Shared m_cookies As New CookieContainer
    Private m_responseText As String

    'The sign-in address, from the program's config file
    Public Shared ReadOnly SignInURL As String = Configuration.ConfigurationManager.AppSettings("LoginURL")

    Public Shared ReadOnly Property Cookies() As CookieContainer
        Get
            Return m_cookies
        End Get
    End Property

    'The body of the sign-in answer; available after DoLogin
    Public ReadOnly Property ResponseText() As String
        Get
            Return m_responseText
        End Get
    End Property

    'Returns False when the service refuses the account
    Public Function DoLogin() As Boolean
        RunSettings.WriteLog("Signing in at: " & SignInURL)
        Dim request As HttpWebRequest = CType(WebRequest.Create(SignInURL), HttpWebRequest)
        request.Method = "POST"
        request.ContentType = "application/x-www-form-urlencoded"
        request.CookieContainer = m_cookies
        Dim body As Byte() = Text.Encoding.UTF8.GetBytes(String.Format("Email={0}&Passwd={1}", _
            Web.HttpUtility.UrlEncode(RunSettings.Username), Web.HttpUtility.UrlEncode(RunSettings.Password)))
        Using stream As Stream = request.GetRequestStream()
            stream.Write(body, 0, body.Length)
        End Using

        Try
            Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                m_responseText = reader.ReadToEnd()
            End Using
            Return True
        Catch ex As WebException When ex.Response IsNot Nothing AndAlso _
                CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.Forbidden
            Return False
        End Try
    End Function
End Class
