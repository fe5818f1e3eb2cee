'CookieManager hands the signed-in session's cookies to the browser
Public Class CookieManager

    ''' <summary>
    ''' Wininet's per-user cookie setter, declared with ANSI strings.
    ''' </summary>
    <Runtime.InteropServices.DllImport("wininet.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi)> _
    Private Shared Function InternetSetCookie(ByVal url As String, ByVal cookieName As String, ByVal cookieData As String) As Boolean
    End Function

    Public Shared Sub SetBrowserCookies(ByVal url As String)
        ' Copies the session cookies kept for the sign-in address onto url; before Login.DoLogin
        ' the container holds none, so nothing is written.
        For Each c As Cookie In Login.Cookies.GetCookies(New Uri(Login.SignInURL))
            RunSettings.WriteLog("Browser cookie: " & c.Name)
            InternetSetCookie(url, c.Name, c.Value)
        Next
    End Sub
End Class
