' Stand-in for the web mail service that gAttach signs in to and saves drafts at.
' Usage: MailService.exe <port> <account> <password> <draft folder>
' It listens on 127.0.0.1 only, for that one account:
'   POST /login  Email, Passwd: sets the session cookie and answers with the settings as
'                name=value lines; any other account gets 403.
'   POST /draft  multipart/form-data with the session cookie: stores each field as a file
'                and each attached file under files/, in <draft folder>/<id>, and redirects
'                to /mail?draft=<id>; without the session, 403.
Module MailService

    Sub Main(ByVal args As String())
        Dim prefix As String = String.Format("http://127.0.0.1:{0}/", args(0))
        Dim session As String = Guid.NewGuid().ToString("N")
        Dim drafts As Integer = 0
        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("Listening on " & prefix)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim request As HttpListenerRequest = context.Request
            Dim response As HttpListenerResponse = context.Response
            Console.WriteLine(request.HttpMethod & " " & request.Url.ToString)
            If request.Url.AbsolutePath = "/login" Then
                Dim form = Web.HttpUtility.ParseQueryString(New StreamReader(request.InputStream).ReadToEnd())
                If form("Email") = args(1) AndAlso form("Passwd") = args(2) Then
                    response.AppendCookie(New Cookie("SID", session, "/"))
                    Dim answer As Byte() = Text.Encoding.UTF8.GetBytes(String.Format( _
                        "PostURL={0}draft{1}AttachTotalSize=26214400{1}DefaultWindowsContent=Your message is ready to be sent with the following file or link attachments:{1}", prefix, vbLf))
                    response.OutputStream.Write(answer, 0, answer.Length)
                Else
                    response.StatusCode = 403
                End If
            ElseIf request.Url.AbsolutePath = "/draft" AndAlso request.Cookies("SID") IsNot Nothing _
                   AndAlso request.Cookies("SID").Value = session Then
                drafts += 1
                Dim id As String = drafts.ToString("x8")
                Dim folder As String = Path.Combine(args(3), id)
                Directory.CreateDirectory(Path.Combine(folder, "files"))
                Dim body = MimeKit.MimeEntity.Load(MimeKit.ContentType.Parse(request.ContentType), request.InputStream)
                For Each part As MimeKit.MimePart In CType(body, MimeKit.Multipart)
                    If part.FileName Is Nothing Then
                        File.WriteAllText(Path.Combine(folder, part.ContentDisposition.Parameters("name")), CType(part, MimeKit.TextPart).Text)
                    Else
                        Using target As Stream = File.Create(Path.Combine(folder, "files", part.FileName))
                            part.Content.DecodeTo(target)
                        End Using
                    End If
                Next
                response.Redirect(prefix & "mail?draft=" & id)
            Else
                response.StatusCode = 403
            End If
            response.Close()
        Loop
    End Sub
End Module
