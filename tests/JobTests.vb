'One test a job, each through the program as it is started
<Collection("gAttach")> _
Public Class JobTests

    <Fact()> _
    Public Sub DefaultMailRegistersTheMailClientAndRemovesTheMailtoOverrides()
        ' Gives the run its own HOME holding a per-user mailto handler in Mono's registry layout,
        ' which the program is expected to remove.
        Dim home As String = ServiceFixture.NewFolder()
        Dim override As String = Path.Combine(home, ".mono", "registry", "CurrentUser", "software", "classes", "mailto")
        Directory.CreateDirectory(override)
        File.WriteAllText(Path.Combine(override, "values.xml"), "<values><value name="""" type=""string"">other</value></values>")

        ' The program's registry writes land in the run folder's registry folder.
        Dim machine As String = Path.Combine(ServiceFixture.Run("gAttachDefaultMail.exe", New String() {}, home:=home), "registry")

        ' Machine-wide mail client entry, its MAPI command, and the mailto open command calling
        ' gAttach.exe with /mailto; values.xml stores quotes as &quot;.
        Assert.Contains("Mapi2Xml", File.ReadAllText(Path.Combine(machine, "LocalMachine", "software", "clients", "mail", "values.xml")))
        Assert.Contains("/MAPI &quot;%1&quot;", File.ReadAllText(Path.Combine(machine, "LocalMachine", "software", "clients", "mail", "mapi2xml", "values.xml")))
        Assert.Contains("gAttach.exe&quot; /mailto &quot;%1&quot;", File.ReadAllText(Path.Combine(machine, "ClassesRoot", "mailto", "shell", "open", "command", "values.xml")))
        ' The per-user mailto key is gone after the run.
        Assert.False(Directory.Exists(override))
    End Sub

    <Fact()> _
    Public Sub OptionsScreenKeepsWhatOkSavesAndCancelChangesNothing()
        ' Starts from known options, so the asserts do not depend on earlier tests.
        ServiceFixture.UseOptions()
        Dim screen As New gAttach.Options()
        screen.Show()
        ' Changes three options and saves with OK; index 1 of the browser list is Firefox3.
        screen.Controls("txtAppsDomain").Text = "example.com"
        CType(screen.Controls("chkUseApps"), CheckBox).Checked = True
        CType(screen.Controls("cboDefaultBrowser"), ComboBox).SelectedIndex = 1
        CType(screen.Controls("btnOK"), Button).PerformClick()

        ' A second screen changes the user name and cancels, which must leave the saved name as it
        ' was.
        screen = New gAttach.Options()
        screen.Show()
        screen.Controls("txtUsername").Text = "someone.else@example.com"
        CType(screen.Controls("btnCancel"), Button).PerformClick()

        ' Clearing the field in memory first means the True below can only come from the registry
        ' through Load.
        gAttach.RunSettings.UseApps = False
        gAttach.RunSettings.Load()
        Assert.Equal("example.com", gAttach.RunSettings.AppsDomain)
        Assert.True(gAttach.RunSettings.UseApps)
        Assert.Equal(gAttach.RunSettings.BrowsersEnum.Firefox3, gAttach.RunSettings.DefaultBrowser)
        ' Still the account UseOptions saved, so Cancel wrote nothing.
        Assert.Equal(ServiceFixture.Account, gAttach.RunSettings.Username)
    End Sub

    <Fact()> _
    Public Sub NoArgumentSignsInAndOpensTheMailboxWithTheSessionCookie()
        ServiceFixture.UseOptions()
        ' With no arguments the program signs in and opens the mailbox.
        Dim run As String = ServiceFixture.Run("gAttach.exe", New String() {})

        ' browser.txt holds the URL opened; cookies.txt holds URL, cookie name and value separated
        ' by tabs, so the session cookie SID was set for the mailbox address.
        Assert.Equal("https://mail.google.com/mail/", ServiceFixture.ReadWhenThere(Path.Combine(run, "browser.txt")).Trim)
        Assert.Matches("^https://mail.google.com/mail/\tSID\t\w+", ServiceFixture.ReadWhenThere(Path.Combine(run, "cookies.txt")))
    End Sub

    <Fact()> _
    Public Sub MailtoLinkIsSavedAsADraftAndOpened()
        ServiceFixture.UseOptions()
        ' The mailto carries to, cc, subject and body; %20 and + both decode to a space.
        Dim run As String = ServiceFixture.Run("gAttach.exe", New String() {"mailto:ann@example.com?cc=bob@example.org&subject=Hi%20Ann&body=See+you"})

        ' The draft id is what remains of the opened URL once the drafts address is cut off.
        Dim id As String = ServiceFixture.ReadWhenThere(Path.Combine(run, "browser.txt")).Trim.Replace("https://mail.google.com/mail/#drafts/", "")
        ' Each address is followed by "; ", the joined form that is posted.
        Assert.Equal("ann@example.com; ", ServiceFixture.Draft(id, "to"))
        Assert.Equal("bob@example.org; ", ServiceFixture.Draft(id, "cc"))
        Assert.Equal("Hi Ann", ServiceFixture.Draft(id, "subject"))
        Assert.Equal("See you", ServiceFixture.Draft(id, "body"))
    End Sub

    <Fact()> _
    Public Sub MapiMessageIsSavedWithItsAttachmentsAndItsFolderDeleted()
        ServiceFixture.UseOptions()
        ' Copies the sample into a new folder and puts that folder in place of FOLDER in
        ' message.xml, so the attachment paths point at the copies.
        Dim folder As String = ServiceFixture.NewFolder()
        For Each f As String In Directory.GetFiles(Path.Combine(ServiceFixture.Root, "stubs", "sample"))
            File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
        Next
        File.WriteAllText(Path.Combine(folder, "message.xml"), File.ReadAllText(Path.Combine(folder, "message.xml")).Replace("FOLDER", folder))

        ' Passed with a trailing slash, as a mail client would pass the folder after /MAPI.
        Dim run As String = ServiceFixture.Run("gAttach.exe", New String() {"/MAPI", folder & "/"})

        Dim id As String = ServiceFixture.ReadWhenThere(Path.Combine(run, "browser.txt")).Trim.Replace("https://mail.google.com/mail/#drafts/", "")
        Assert.Equal("Ann Example <ann@example.com>; ", ServiceFixture.Draft(id, "to"))
        Assert.Equal("bob@example.museum; ", ServiceFixture.Draft(id, "cc"))
        Assert.Equal("Two files", ServiceFixture.Draft(id, "subject"))
        ' Attachment bytes arrive unchanged under files/; notes.txt only has to exist.
        Assert.Equal(File.ReadAllText(Path.Combine(ServiceFixture.Root, "stubs", "sample", "report.txt")), ServiceFixture.Draft(id, Path.Combine("files", "report.txt")))
        Assert.True(File.Exists(Path.Combine(ServiceFixture.Store, id, "files", "notes.txt")))
        ' The program deletes the working folder after sending.
        Assert.False(Directory.Exists(folder))
    End Sub
End Class
