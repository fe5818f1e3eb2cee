'The stand-in mail service for the whole run, and the way the tests start the programs
Public Class ServiceFixture
    Implements IDisposable

    ''' <summary>
    ''' Folder of the test build; gAttach.exe and its config are read and written here.
    ''' </summary>
    Public Shared ReadOnly Bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Two levels above Bin, where the stubs folder is looked up.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(Bin, "..", ".."))
    ''' <summary>
    ''' One new folder for the whole run, where the service keeps each draft as Store/id/field
    ''' files.
    ''' </summary>
    Public Shared ReadOnly Store As String = NewFolder()
    Public Const Account As String = "ann@example.com"
    Public Const Password As String = "secret"
    Private ReadOnly m_service As Process

    Public Sub New()
        Dim config As New Xml.XmlDocument()
        ' Copies the sign-in address the tests load into gAttach.exe's config, so the program
        ' started as a process signs in at the same address as the in-process tests.
        config.Load(Path.Combine(Bin, "gAttach.exe.config"))
        CType(config.SelectSingleNode("//add[@key='LoginURL']/@value"), Xml.XmlAttribute).Value = gAttach.Login.SignInURL
        config.Save(Path.Combine(Bin, "gAttach.exe.config"))

        ' Runs the service under mono on that address's port, with the one account, password and
        ' draft store; paths are quoted for spaces.
        m_service = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} {2} {3} ""{4}""", _
            Path.Combine(Root, "stubs", "bin", "MailService.exe"), New Uri(gAttach.Login.SignInURL).Port, Account, Password, Store)) _
            With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the service prints its first line, after its listener has started, so no
        ' test posts before it listens.
        m_service.StandardOutput.ReadLine() 'Listening on ...
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stops the service once, after every test of the collection.
        m_service.Kill()
    End Sub

    Public Shared Function NewFolder() As String
        ' Named by a new GUID, so each call gets its own folder.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "gAttach.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    'Runs a program of the build under Mono, as the README starts it, with the stand-in browser and
    'wininet; stops it once its log holds untilLog. Returns the run's folder: log, browser and cookies
    Public Shared Function Run(ByVal exe As String, ByVal args As String(), Optional ByVal untilLog As String = Nothing, _
                               Optional ByVal home As String = Nothing) As String
        Dim folder As String = NewFolder()
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Bin, exe) & """") With {.UseShellExecute = False}
        For Each a As String In args
            ' Each argument is quoted, so a mailto with & or spaces reaches the program as one
            ' argument.
            psi.Arguments &= " """ & a & """"
        Next
        ' TMPDIR moves the program's log into this run's folder, and Mono's registry goes there
        ' too.
        psi.EnvironmentVariables("TMPDIR") = folder
        psi.EnvironmentVariables("MONO_REGISTRY_PATH") = Path.Combine(folder, "registry")
        ' The browser script and the native library found first on LD_LIBRARY_PATH write
        ' browser.txt and cookies.txt into the run folder.
        psi.EnvironmentVariables("BROWSER") = Path.Combine(Root, "stubs", "browser.sh")
        psi.EnvironmentVariables("BROWSER_LOG") = Path.Combine(folder, "browser.txt")
        psi.EnvironmentVariables("WININET_COOKIES") = Path.Combine(folder, "cookies.txt")
        psi.EnvironmentVariables("LD_LIBRARY_PATH") = Path.Combine(Root, "stubs", "bin")
        ' A given HOME moves the per-user Mono registry to that folder.
        If home IsNot Nothing Then psi.EnvironmentVariables("HOME") = home
        Using p As Process = Process.Start(psi)
            Dim log As String = Path.Combine(folder, "gAttach.log")
            ' Up to 600 polls of 100 ms, about a minute: stops when the program exits or its log
            ' contains untilLog, and a program still running then is killed.
            For i As Integer = 1 To 600
                If p.WaitForExit(100) Then Exit For
                If untilLog IsNot Nothing AndAlso File.Exists(log) AndAlso File.ReadAllText(log).Contains(untilLog) Then Exit For
            Next
            If Not p.HasExited Then p.Kill()
        End Using
        Return folder
    End Function

    'A file that a run's browser or wininet writes, once it is there
    Public Shared Function ReadWhenThere(ByVal file As String) As String
        ' Waits up to 50 × 100 ms; if the file has not appeared, ReadAllText throws and the test
        ' fails.
        For i As Integer = 1 To 50
            If IO.File.Exists(file) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return IO.File.ReadAllText(file)
    End Function

    Public Shared Function Draft(ByVal id As String, ByVal field As String) As String
        ' One field of a stored draft, e.g. Store/id/subject; a field that was not posted has no
        ' file, and the read throws.
        Return File.ReadAllText(Path.Combine(Store, id, field))
    End Function

    'Sets the user's options as the Options screen keeps them
    Public Shared Sub UseOptions(Optional ByVal password As String = ServiceFixture.Password, Optional ByVal rich As Boolean = False)
        ' Goes through gAttach's own Save, so in-process tests and started programs both see these
        ' options in the registry.
        gAttach.RunSettings.Username = Account
        gAttach.RunSettings.Password = password
        gAttach.RunSettings.DoLogin = True
        gAttach.RunSettings.UseApps = False
        gAttach.RunSettings.UseHTTPS = True
        gAttach.RunSettings.BasicHTML = False
        gAttach.RunSettings.LaunchMail = True
        gAttach.RunSettings.RichFormatting = rich
        gAttach.RunSettings.SuppressWindowsContent = True
        gAttach.RunSettings.DefaultBrowser = gAttach.RunSettings.BrowsersEnum.SystemDefault
        gAttach.RunSettings.Save()
    End Sub
End Class

''' <summary>
''' Every class marked Collection("gAttach") shares one ServiceFixture, and xUnit does not run tests
''' of one collection in parallel.
''' </summary>
<CollectionDefinition("gAttach")> _
Public Class GAttachCollection
    Implements ICollectionFixture(Of ServiceFixture)
End Class
