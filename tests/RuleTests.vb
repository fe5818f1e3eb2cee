'The rules and error paths that the jobs rest on, through gAttach's own classes
<Collection("gAttach")> _
Public Class RuleTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test signs in again and reloads PostURL,
    ''' the size limit and the default content first.
    ''' </summary>
    Public Sub New()
        ServiceFixture.UseOptions()
        Dim login As New gAttach.Login()
        Assert.True(login.DoLogin())
        gAttach.RunSettings.ParseConfig(login.ResponseText)
    End Sub

    Private Shared Function resourceText(ByVal name As String) As String
        ' Message texts from gAttach's own resources, so the asserts follow their wording.
        Return New Resources.ResourceManager("gAttach.Resources", GetType(gAttach.Message).Assembly).GetString(name)
    End Function

    ''' <summary>
    ''' MessageID after Send is what the tests use as the draft's folder name under Store.
    ''' </summary>
    Private Shared Function send(ByVal msg As gAttach.Message) As String
        msg.Send()
        Return msg.MessageID
    End Function

    'Points the working folder at a new message.xml, as /MAPI does
    Private Shared Sub writeMessage(ByVal recipients As String, ByVal text As String, ByVal ParamArray attachments As String())
        ' A new folder with a trailing separator, the form the module constructor gives for /MAPI.
        Dim folder As String = ServiceFixture.NewFolder() & Path.DirectorySeparatorChar
        ' Recipients, text and attachments are pasted in as they are, so callers pass well-formed
        ' XML fragments.
        Dim xml As String = "<message><recipients>" & recipients & "</recipients><subject>Files</subject><text>" & text & "</text><attachments>"
        For Each a As String In attachments
            xml &= "<attachment>" & a & "</attachment>"
        Next
        File.WriteAllText(folder & "message.xml", xml & "</attachments></message>")
        ' New Message() with no arguments reads message.xml from this folder.
        gAttach.RunSettings.WorkingFolder = folder
    End Sub

    <Fact()> _
    Public Sub SignInReadsTheServiceSettingsAndARefusedSignInPostsNothing()
        ' The service answers with its draft address, the sign-in address with /login replaced by
        ' /draft.
        Assert.Equal(gAttach.Login.SignInURL.Replace("/login", "/draft"), gAttach.RunSettings.PostURL)
        Assert.Equal(26214400, gAttach.RunSettings.AttachTotalSize)
        Assert.StartsWith("Your message is ready to be sent", gAttach.RunSettings.DefaultWindowsContent)

        ' With a wrong password the service answers 403 and DoLogin returns False; the run is
        ' stopped once the log says "Login failed.".
        ServiceFixture.UseOptions(password:="wrong")
        ' Equal counts of draft folders before and after show the refused run posted nothing.
        Dim drafts As Integer = Directory.GetDirectories(ServiceFixture.Store).Length
        Dim run As String = ServiceFixture.Run("gAttach.exe", New String() {"mailto:bob@example.org"}, "Login failed.")
        Assert.Contains("Login failed.", File.ReadAllText(Path.Combine(run, "gAttach.log")))
        Assert.Equal(drafts, Directory.GetDirectories(ServiceFixture.Store).Length)
    End Sub

    <Fact()> _
    Public Sub MailtoFieldsAreDecodedAndJoined()
        ' Addresses split at commas and %40 decodes to @; + and %26 give a space and &; bcc and cc
        ' may come in either order; %0A gives a bare LF.
        Dim id As String = send(New gAttach.Message("mailto:ann@example.com,bob%40example.org?subject=A+b%26c&bcc=dan@example.com&cc=carl@example.net,eve@example.net&body=x%0Ay"))
        Assert.Equal("ann@example.com; bob@example.org; ", ServiceFixture.Draft(id, "to"))
        Assert.Equal("carl@example.net; eve@example.net; ", ServiceFixture.Draft(id, "cc"))
        Assert.Equal("dan@example.com; ", ServiceFixture.Draft(id, "bcc"))
        Assert.Equal("A b&c", ServiceFixture.Draft(id, "subject"))
        Assert.Equal("x" & vbLf & "y", ServiceFixture.Draft(id, "body"))

        ' A bare address still posts cc, subject and body, each empty.
        id = send(New gAttach.Message("mailto:ann@example.com"))
        Assert.Equal("", ServiceFixture.Draft(id, "cc"))
        Assert.Equal("", ServiceFixture.Draft(id, "subject"))
        Assert.Equal("", ServiceFixture.Draft(id, "body"))
    End Sub

    <Fact()> _
    Public Sub RichFormattingAnchorsAddressesAndLinksAndKeepsBlankLines()
        ' With rich formatting on, the body is posted as HTML and ishtml as 1.
        ServiceFixture.UseOptions(rich:=True)
        Dim id As String = send(New gAttach.Message("mailto:ann@example.com?body=Write+to+x.y@example.museum%0A%0Asee+https://a.example.com/p?x=1%26y=2+or+www.example.org"))
        Dim body As String = ServiceFixture.Draft(id, "body")
        Assert.Contains("<DIV>Write to <A href=""mailto:x.y@example.museum"">x.y@example.museum</A></DIV>", body)
        Assert.Contains("<DIV>&nbsp;</DIV>", body)
        Assert.Contains("<A href=""https://a.example.com/p?x=1&amp;y=2"">https://a.example.com/p?x=1&amp;y=2</A>", body)
        Assert.Contains("<A href=""http://www.example.org"">www.example.org</A>", body)
        Assert.Equal("1", ServiceFixture.Draft(id, "ishtml"))
    End Sub

    <Fact()> _
    Public Sub MessageXmlRefusesBadAddressesAndAttachmentsBeforeAnyPost()
        writeMessage("<to><name>Ann</name><email>not an address</email></to>", "Hi")
        ' The constructor throws ManagedException with the resource text filled with the bad
        ' address, before anything is posted.
        Assert.Equal(String.Format(resourceText("EmailNotValid"), "not an address"), Assert.Throws(Of gAttach.ManagedException)(Function() New gAttach.Message()).Message)

        writeMessage("<to><email>ann@example.com</email></to>", "Hi", "/no/such/file.txt")
        ' The missing attachment's message starts with the resource text; more may follow it.
        Assert.StartsWith(resourceText("UnableToFindAttachment"), Assert.Throws(Of gAttach.ManagedException)(Function() New gAttach.Message()).Message)

        Dim file As String = Path.Combine(ServiceFixture.NewFolder(), "big.bin")
        ' New Byte(n) has upper bound n, so n + 1 bytes: one byte over AttachTotalSize, the
        ' smallest file that must be refused.
        IO.File.WriteAllBytes(file, New Byte(gAttach.RunSettings.AttachTotalSize) {})
        writeMessage("<to><email>ann@example.com</email></to>", "Hi", file)
        Assert.Equal(resourceText("ExceedsMaximumSize"), Assert.Throws(Of gAttach.ManagedException)(Function() New gAttach.Message()).Message)
    End Sub

    <Fact()> _
    Public Sub WindowsDefaultTextIsLeftOutWhenSuppressed()
        ' Text that is the service's default content plus a file name; with SuppressWindowsContent
        ' on, subject and body both post empty.
        writeMessage("<to><email>ann@example.com</email></to>", gAttach.RunSettings.DefaultWindowsContent & " report.txt")
        Dim id As String = send(New gAttach.Message())
        Assert.Equal("", ServiceFixture.Draft(id, "subject"))
        Assert.Equal("", ServiceFixture.Draft(id, "body"))
    End Sub
End Class
