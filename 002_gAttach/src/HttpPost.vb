'HttpPost sends form values and files as multipart/form-data,
'with the cookies of the signed-in session
Public Class HttpPost
    Private m_url As String
    ''' <summary>
    ''' Set only by Send, so it stays Nothing until a post has been answered.
    ''' </summary>
    Private m_uri As Uri
    ''' <summary>
    ''' Form fields in the order added; a repeated name is kept and written as its own part.
    ''' </summary>
    Private m_values As New List(Of KeyValuePair(Of String, String))
    ''' <summary>
    ''' Paths of files to attach; Send reads each one whole into memory and names its part file0,
    ''' file1, and so on, by index.
    ''' </summary>
    Private m_files As New List(Of String)

    Public AllowAutoRedirect As Boolean = True
    ''' <summary>
    ''' Milliseconds, passed to HttpWebRequest.Timeout; 100000 is also that class's own default.
    ''' </summary>
    Public Timeout As Integer = 100000

    Public Sub New(ByVal url As String)
        m_url = url
    End Sub

    'The address that the service answered from, or redirected to;
    'available after Send
    Public ReadOnly Property URI() As Uri
        Get
            Return m_uri
        End Get
    End Property

    Public Sub AddFormValue(ByVal name As String, ByVal value As String)
        m_values.Add(New KeyValuePair(Of String, String)(name, value))
    End Sub

    Public Sub AddFile(ByVal fileName As String)
        m_files.Add(fileName)
    End Sub

    Public Function Send() As String
        ' The boundary is the current ticks in hex, so two sends differ; values and file bytes are
        ' written as they are, so neither may contain it.
        Dim boundary As String = "----gAttach" & DateTime.Now.Ticks.ToString("x")
        Dim request As HttpWebRequest = CType(WebRequest.Create(m_url), HttpWebRequest)
        request.Method = "POST"
        request.ContentType = "multipart/form-data; boundary=" & boundary
        request.AllowAutoRedirect = AllowAutoRedirect
        request.Timeout = Timeout
        ' Shares Login's container, so the request carries the session cookie only if
        ' Login.DoLogin ran first.
        request.CookieContainer = Login.Cookies

        Using body As Stream = request.GetRequestStream()
            For Each pair As KeyValuePair(Of String, String) In m_values
                ' Each part is the delimiter line, a disposition header, a blank line, then the
                ' value and CRLF.
                write(body, String.Format("--{0}{1}Content-Disposition: form-data; name=""{2}""{1}{1}{3}{1}", boundary, vbCrLf, pair.Key, pair.Value))
            Next
            For i As Integer = 0 To m_files.Count - 1
                ' For a second file C:\x\a.txt the part is named file1 with filename a.txt; the
                ' folder is not sent.
                write(body, String.Format("--{0}{1}Content-Disposition: form-data; name=""file{2}""; filename=""{3}""{1}Content-Type: application/octet-stream{1}{1}", boundary, vbCrLf, i, Path.GetFileName(m_files(i))))
                Dim data As Byte() = File.ReadAllBytes(m_files(i))
                body.Write(data, 0, data.Length)
                write(body, vbCrLf)
            Next
            ' The closing delimiter ends with -- after the boundary, which marks the end of the
            ' body for the server.
            write(body, "--" & boundary & "--" & vbCrLf)
        End Using

        Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
            m_uri = response.ResponseUri
            If response.Headers("Location") IsNot Nothing Then
                m_uri = New Uri(m_uri, response.Headers("Location"))
            End If
        End Using
        Return m_uri.ToString
    End Function

    ''' <summary>
    ''' Headers, values and the closing line all go out as UTF-8.
    ''' </summary>
    Private Shared Sub write(ByVal body As Stream, ByVal value As String)
        Dim data As Byte() = Text.Encoding.UTF8.GetBytes(value)
        body.Write(data, 0, data.Length)
    End Sub
End Class
