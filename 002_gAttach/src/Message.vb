Imports System
Imports System.IO
Imports System.Web
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class Message
    Private m_messageId As String = Nothing
    Private m_post As HttpPost

    'New creates a new message, based on the contents of the 
    'RunSettings.WorkingFolder
    Public Sub New()
        RunSettings.WriteLog("Entering Message.New.")

        m_post = New HttpPost(RunSettings.PostURL)
        m_post.AllowAutoRedirect = False
        ' 30000 * 60 = 1,800,000, which as milliseconds is the 30 minutes noted here.
        m_post.Timeout = 30000 * 60 '30 minutes

        createMessageFromXml()
    End Sub

    'New creates a new message, based on the content of a 
    'mailto string
    Public Sub New(ByVal mailto As String)
        RunSettings.WriteLog("Entering Message.New (mailto).")

        m_post = New HttpPost(RunSettings.PostURL)
        m_post.AllowAutoRedirect = False
        m_post.Timeout = 30000 * 60 '30 minutes

        createMessageFromMailto(mailto)
    End Sub

    'Read-only access to the message ID; available after
    'a successful send operation
    Public ReadOnly Property MessageID() As String
        Get
            ' Nothing until Send finds a draft id.
            Return m_messageId
        End Get
    End Property

    'Send saves the current message as a Google Mail draft,
    'and gets the Google Mail draft Id, for later access.
    Public Sub Send()
        RunSettings.WriteLog("Entering Send.")
        Dim draftmatch As Match
        m_post.Send()

        ' The draft id is read from m_post.URI after the post, not from the returned value. For
        ' "...?draft=abc&x=1" it yields "abc". With no "draft=" present, MessageID stays Nothing.
        draftmatch = Regex.Match(m_post.URI.ToString, "draft=(?<draftId>[^&]+)", RegexOptions.IgnoreCase)
        If draftmatch.Success Then
            m_messageId = draftmatch.Groups("draftId").Value
            RunSettings.WriteLog("draftId: " + m_messageId)
        Else
            RunSettings.WriteLog("Cannot find draftId.")
        End If

        ' The whole working folder is deleted recursively, message.xml and any copied files
        ' included, whether or not a draft id was found. Cleanup errors never reach the caller. If
        ' m_post.Send throws, this step is not reached.
        Try
            If Not String.IsNullOrEmpty(RunSettings.WorkingFolder) Then
                Dim wrkFolder As New DirectoryInfo(RunSettings.WorkingFolder)
                If wrkFolder.Exists Then
                    RunSettings.WriteLog("Deleting: " + wrkFolder.FullName)
                    wrkFolder.Delete(True)
                End If
            End If
        Catch ex As Exception
            'Suppress any errors during cleanup
            'When debugging you can log the error here, but be prepared to 
            'clean up C:\WINDOWS\temp\g* manually
        End Try
    End Sub

    'CreateMessageFromXml creates the message object from the
    'Windows SendTo envelope, contained as XML in the working
    'folder, as: message.xml
    Private Sub createMessageFromXml()
        RunSettings.WriteLog("Entering createMessageFromXml.")

        Dim src As New XmlDocument()

        Dim errorText As String = _
            My.Resources.UnableToFindAttachment & vbCrLf & vbCrLf & _
            My.Resources.IncludesAlphabet & vbCrLf & vbCrLf & _
            My.Resources.UseSendTo

        RunSettings.WriteLog("Attempting to load message from: " + RunSettings.WorkingFolder + "message.xml")
        ' The file name is appended with no separator, so RunSettings.WorkingFolder must already
        ' end with a path separator.
        src.Load(RunSettings.WorkingFolder + "message.xml")
        RunSettings.WriteLog("Message XML: " + src.OuterXml)

        ' Evaluated once, and used to blank both subject and body only when SuppressWindowsContent
        ' is also set.
        Dim wasWinDefaultText As Boolean = Me.isWindowsDefaultText(src)

        Dim root As XmlElement = src.DocumentElement

        Dim recipients As XmlElement
        recipients = root.SelectSingleNode("recipients")

        'Craft the meta elements of the message for Gmail
        m_post.AddFormValue("redir", "?")
        m_post.AddFormValue("nvp_bu_sd", "Save Draft")

        'Pass to, cc, bcc to Gmail
        Dim reciNode As XmlElement
        Dim emailNode As XmlElement
        Dim nameNode As XmlElement
        Dim strTemp As String
        Dim toField As String = ""
        Dim ccField As String = ""
        Dim bccField As String = ""

        ' Every child of recipients must be an XmlElement. A missing recipients element fails
        ' here.
        For Each reciNode In recipients.ChildNodes
            strTemp = ""
            nameNode = reciNode.SelectSingleNode("name")
            emailNode = reciNode.SelectSingleNode("email")
            If nameNode IsNot Nothing AndAlso emailNode IsNot Nothing Then
                If Not String.IsNullOrEmpty(nameNode.InnerText) AndAlso _
                   Not String.IsNullOrEmpty(emailNode.InnerText) Then
                    strTemp += nameNode.InnerText
                    strTemp += " <"
                    strTemp += Me.returnAddress(emailNode.InnerText)
                    strTemp += ">"
                ElseIf Not String.IsNullOrEmpty(emailNode.InnerText) Then
                    strTemp += Me.returnAddress(emailNode.InnerText)
                End If
            End If
            If strTemp.Length > 0 Then
                strTemp += "; "
            End If
            ' Names are compared case-sensitively; child elements other than to, cc and bcc are
            ' dropped.
            If reciNode.LocalName = "to" Then
                toField += strTemp
            ElseIf reciNode.LocalName = "cc" Then
                ccField += strTemp
            ElseIf reciNode.LocalName = "bcc" Then
                bccField += strTemp
            End If
        Next reciNode

        RunSettings.WriteLog("To: " + toField)
        RunSettings.WriteLog("CC: " + ccField)
        RunSettings.WriteLog("BCC: " + bccField)

        m_post.AddFormValue("to", toField)
        m_post.AddFormValue("cc", ccField)
        m_post.AddFormValue("bcc", bccField)

        'Pass subject to Gmail
        Dim subject As XmlElement
        subject = root.SelectSingleNode("subject")

        If wasWinDefaultText And RunSettings.SuppressWindowsContent Then
            RunSettings.WriteLog("Empty subject.")
            m_post.AddFormValue("subject", "")
        Else
            RunSettings.WriteLog("Subject: " + subject.InnerText)
            m_post.AddFormValue("subject", subject.InnerText)
        End If

        'Pass reformatted body to Gmail
        Dim node As XmlElement
        node = root.SelectSingleNode("text")

        If wasWinDefaultText And RunSettings.SuppressWindowsContent Then
            RunSettings.WriteLog("Empty body.")
            m_post.AddFormValue("body", "")
            ' ishtml is still sent for an empty body, so rich mode applies whichever branch is
            ' taken.
            If RunSettings.RichFormatting Then
                m_post.AddFormValue("ishtml", "1")
            End If
        ElseIf RunSettings.RichFormatting Then
            RunSettings.WriteLog("Rich body: " + node.InnerText)
            m_post.AddFormValue("body", Me.plain2HTML(node.InnerText))
            m_post.AddFormValue("ishtml", "1")
        Else
            RunSettings.WriteLog("Text body: " + node.InnerText)
            m_post.AddFormValue("body", node.InnerText)
        End If

        'Now add any and all file attachments to Gmail
        'Report error if a file is not found, or too large
        Dim attachlist As XmlNodeList = _
                        root.SelectNodes("attachments/attachment")

        ' Sizes are summed as Integer, so CInt throws OverflowException once a length or the
        ' running total passes Integer.MaxValue. The check runs after adding each file. A total
        ' equal to AttachTotalSize is allowed; the file that pushes it over aborts the whole
        ' message, and files before it have already been added to m_post.
        Dim totalAttachmentSize As Integer = 0
        For Each node In attachlist
            Try
                Dim attachmentFile As New FileInfo(node.InnerText)
                If attachmentFile.Exists Then
                    totalAttachmentSize += CInt(attachmentFile.Length)
                    If totalAttachmentSize > RunSettings.AttachTotalSize Then
                        RunSettings.WriteLog("totalAttachmentSize: " + totalAttachmentSize.ToString)
                        RunSettings.WriteLog("RunSettings.AttachTotalSize: " + RunSettings.AttachTotalSize.ToString)

                        Throw New ManagedException(My.Resources.ExceedsMaximumSize)
                    Else
                        RunSettings.WriteLog("Adding: " + node.InnerText)
                        m_post.AddFile(node.InnerText)
                    End If
                Else
                    Throw New ManagedException(errorText)
                End If
            Catch ex As ArgumentException
                Throw New ManagedException(errorText)
            End Try
        Next node

    End Sub

    'ReturnAddress returns a portion of the incoming address
    'that should be retrieved only; having email address in format:
    'email@domain.com or internationalalphanumeric@domain.com
    Private Function returnAddress(ByVal address As String) As String
        Dim r As Match
        r = Regex.Match(address, "\b[A-Z0-9._%+-]+@[A-Z0-9.-]+\.[A-Z]{2,}\b", RegexOptions.IgnoreCase)
        If r.Success Then
            Return r.Value
        Else
            Throw New ManagedException(String.Format(My.Resources.EmailNotValid, address))
        End If
    End Function

    'createMessageFromMailto constructs a message from the mailto string to be passed by
    'command line. Example:
    'mailto
    'Do not add file attachments using this command.
    Private Sub createMessageFromMailto(ByVal mailto As String)
        RunSettings.WriteLog("Entering createMessageFromMailto.")

        Dim m As Match = Nothing
        Dim strTemp As String = Nothing, toArray As String() = Nothing, ccArray As String() = Nothing, bccArray As String() = Nothing

        'TO
        Dim toString As String, ccString As String, bccString As String
        Dim subject As String = "", body As String = ""

        'Grab "to" recipients, if any
        m = Regex.Match(mailto, "mailto:(?<recipients>[^\?\&]+)", RegexOptions.IgnoreCase)
        If m.Success Then
            RunSettings.WriteLog("Found ""to"" recipients.")
            strTemp = m.Groups("recipients").Value.Replace(",", ";")
            ' UrlDecode also turns "+" into a space.
            strTemp = HttpUtility.UrlDecode(strTemp)
            toArray = strTemp.Split(";"c)
        End If

        'Grab "cc" recipients, if any
        m = Regex.Match(mailto, "[?&]cc=(?<cc>[^&]*)", RegexOptions.IgnoreCase)
        If m.Success Then
            RunSettings.WriteLog("Found ""cc"" recipients.")
            strTemp = m.Groups("cc").Value.Replace(",", ";")
            strTemp = HttpUtility.UrlDecode(strTemp)
            ccArray = strTemp.Split(";"c)
        End If

        'Grab "bcc" recipients, if any
        m = Regex.Match(mailto, "bcc=(?<bcc>[^&]*)", RegexOptions.IgnoreCase)
        If m.Success Then
            RunSettings.WriteLog("Found ""bcc"" recipients.")
            strTemp = m.Groups("bcc").Value.Replace(",", ";")
            strTemp = HttpUtility.UrlDecode(strTemp)
            bccArray = strTemp.Split(";"c)
        End If
        ' A Nothing array gives "", so the field is always posted.
        toString = merge(toArray)
        ccString = merge(ccArray)
        bccString = merge(bccArray)

        m_post.AddFormValue("to", toString)
        m_post.AddFormValue("cc", ccString)
        m_post.AddFormValue("bcc", bccString)

        'Pick up subject
        m = Regex.Match(mailto, "subject=(?<subject>[^&]*)", RegexOptions.IgnoreCase)
        If m.Success Then
            RunSettings.WriteLog("Found subject.")
            strTemp = m.Groups("subject").Value
            strTemp = HttpUtility.UrlDecode(strTemp)
            subject = strTemp
            m_post.AddFormValue("subject", subject)
        Else
            m_post.AddFormValue("subject", "")
        End If

        'pick up body
        m = Regex.Match(mailto, "body=(?<body>[^&]*)", RegexOptions.IgnoreCase)
        If m.Success Then
            RunSettings.WriteLog("Found message body.")
            body = m.Groups("body").Value
            body = HttpUtility.UrlDecode(body)

            If RunSettings.RichFormatting Then
                m_post.AddFormValue("body", Me.plain2HTML(body))
                m_post.AddFormValue("ishtml", "1")
            Else
                m_post.AddFormValue("body", body)
            End If
        Else
            m_post.AddFormValue("body", "")
            If RunSettings.RichFormatting Then
                m_post.AddFormValue("ishtml", "1")
            End If
        End If

        m_post.AddFormValue("redir", "?")
        m_post.AddFormValue("nvp_bu_sd", "Save Draft")

    End Sub

    'Utility function to convert plain text to HTML content
    'Including auto-add of anchors for email address and web site
    'Use this function to create rich text for email body, 
    'converting plain to HTML
    Private Function plain2HTML(ByVal plain As String) As String
        RunSettings.WriteLog("Entering plain2HTML.")

        Dim sb As New Text.StringBuilder
        Dim sReader As New StringReader(plain)
        Dim line As String

        Dim rawResult As String
        Dim anchoredEmail As String
        Dim anchoredWebsite As String
        Dim anchoredWWW As String
        Dim index As Integer
        Dim matches As MatchCollection

        line = sReader.ReadLine()
        Do While line IsNot Nothing
            ' Whitespace-only lines become a non-breaking-space DIV, so blank lines still take up
            ' a line.
            If line.Trim.Length = 0 Then
                sb.AppendLine("<DIV>&nbsp;</DIV>")
            Else
                ' Lines are HTML-encoded before links are searched, so an "&" in a URL appears as
                ' "&amp;". The URL pattern's character class includes the characters & a m p ; so
                ' the match runs on past it.
                sb.AppendFormat("<DIV>{0}</DIV>" + vbCrLf, HttpUtility.HtmlEncode(line))
            End If
            line = sReader.ReadLine()
        Loop

        rawResult = sb.ToString()

        'Find email addresses, to anchor them
        matches = Regex.Matches(rawResult, "[\w-\.]+@([\w-]+\.)+[\w-]{2,}", RegexOptions.IgnoreCase)
        ' Matches are replaced from last to first, because each anchor is longer than the text it
        ' replaces. Working backwards keeps the Index of the earlier matches still waiting valid.
        For index = matches.Count - 1 To 0 Step -1
            Dim m As Match = matches(index)
            If m.Success Then
                anchoredEmail = "<A href=""mailto:" + m.Value + """>" + m.Value + "</A>"
                rawResult = rawResult.Remove(m.Index, m.Length)
                rawResult = rawResult.Insert(m.Index, anchoredEmail)
            End If
        Next index

        'Find websites (that start with http, ftp or https, to anchor them
        matches = Regex.Matches(rawResult, "(http|ftp|https):\/\/[\w\-_]+(\.[\w\-_]+)+([\w\-\.,@?^=%&amp;:/~\+#]*[\w\-\@?^=%&amp;/~\+#])?", RegexOptions.IgnoreCase)
        For index = matches.Count - 1 To 0 Step -1
            Dim m As Match = matches(index)
            If m.Success Then
                anchoredWebsite = "<A href=""" + m.Value + """>" + m.Value + "</A>"
                rawResult = rawResult.Remove(m.Index, m.Length)
                rawResult = rawResult.Insert(m.Index, anchoredWebsite)
            End If
        Next index

        'Find websites (without protocol) to anchor them
        matches = Regex.Matches(rawResult, "(?<=[^\/])www\.[^\s<]+", RegexOptions.IgnoreCase)
        For index = matches.Count - 1 To 0 Step -1
            Dim m As Match = matches(index)
            If m.Success Then
                anchoredWWW = "<A href=""http://" + m.Value + """>" + m.Value + "</A>"
                rawResult = rawResult.Remove(m.Index, m.Length)
                rawResult = rawResult.Insert(m.Index, anchoredWWW)
            End If
        Next index

        RunSettings.WriteLog("Result: " + rawResult)
        Return rawResult
    End Function

    'Utility function to check if the message contains only default Windows SendTo text
    Private Function isWindowsDefaultText(ByVal src As XmlDocument) As Boolean
        RunSettings.WriteLog("Entering isWindowsDefaultText.")

        Dim body As XmlElement
        Dim bodyText As String
        body = src.DocumentElement.SelectSingleNode("text")
        ' The body is trimmed and only needs to start with DefaultWindowsContent. An empty setting
        ' never counts as default text. A message with no text element fails here.
        bodyText = body.InnerText.Trim
        RunSettings.WriteLog("Body: " + bodyText)
        If Not String.IsNullOrEmpty(RunSettings.DefaultWindowsContent) Then
            If bodyText.StartsWith(RunSettings.DefaultWindowsContent) Then
                RunSettings.WriteLog("This is Windows default text.")
                Return True
            Else
                RunSettings.WriteLog("This is not Windows default text.")
                Return False
            End If
        Else
            RunSettings.WriteLog("Cannot establish default Windows text.")
            Return False
        End If

    End Function

    'Utility function to merge a string array of email addresses 
    'into a semicolon delimited string
    'Do not use this function with email name format, that includes
    'such as: John Smith <jsmith@domain.com>, just email addresses
    'of the format jsmith@domain.com
    Private Shared Function merge(ByVal items As String()) As String
        RunSettings.WriteLog("Entering merge.")
        If items IsNot Nothing Then
            Dim value As String = ""
            For Each item As String In items
                value += item + "; "
            Next item
            Return value
        Else
            Return ""
        End If
    End Function

End Class
