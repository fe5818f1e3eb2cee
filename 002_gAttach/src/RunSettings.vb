'RunSettings holds the user's options, kept per user in the registry,
'the service's settings from the sign-in answer, and the log
Public Module RunSettings

    ''' <summary>
    ''' Kept in the registry by member name and read back with Enum.Parse, so renaming a member
    ''' makes saved values fail to parse.
    ''' </summary>
    Public Enum BrowsersEnum
        SystemDefault
        Firefox3
    End Enum

    ''' <summary>
    ''' Per-user key under HKEY_CURRENT_USER; Load and Save both create it when absent.
    ''' </summary>
    Private Const OptionsKey As String = "Software\gAttach"
    ''' <summary>
    ''' File name of the extension, both in the program's folder and in each profile's extensions
    ''' folder.
    ''' </summary>
    Private Const FirefoxExtension As String = "rcbn@gattach.xpi"
    ''' <summary>
    ''' Log in the temp folder; a process given another temp folder, as the tests do through TMPDIR,
    ''' logs there instead.
    ''' </summary>
    Public ReadOnly LogFile As String = Path.Combine(Path.GetTempPath(), "gAttach.log")

    'The user's options
    Public Username As String
    Public Password As String
    Public DoLogin As Boolean
    Public UseApps As Boolean
    Public AppsDomain As String
    Public UseHTTPS As Boolean
    Public BasicHTML As Boolean
    Public LaunchMail As Boolean
    Public RichFormatting As Boolean
    Public SuppressWindowsContent As Boolean
    Public DefaultBrowser As BrowsersEnum
    Public FirefoxPath As String

    'The service's settings, from the sign-in answer
    Public PostURL As String
    ''' <summary>
    ''' Byte limit from the sign-in answer; 0 until ParseConfig reads it.
    ''' </summary>
    Public AttachTotalSize As Integer
    Public DefaultWindowsContent As String

    'The folder given after /MAPI, ending with a path separator
    Public WorkingFolder As String = ""

    ''' <summary>
    ''' Module constructor: runs once, before the first use of any member, so the options are loaded
    ''' before anything reads them.
    ''' </summary>
    Sub New()
        Load()
        Dim args As ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
        ' Only exactly two arguments with the first /MAPI in any case set the folder; /mapi C:\m
        ' gives C:\m\, and any other command line leaves it empty.
        If args.Count = 2 AndAlso args(0).ToUpper = "/MAPI" Then
            WorkingFolder = args(1)
            If Not WorkingFolder.EndsWith(Path.DirectorySeparatorChar) Then
                WorkingFolder += Path.DirectorySeparatorChar
            End If
        End If
    End Sub

    'Reads the user's options, as each start does
    Public Sub Load()
        ' CreateSubKey opens the key or makes it empty, so a first start gets every default given
        ' here.
        Using key As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(OptionsKey)
            Username = key.GetValue("Username", "")
            Password = key.GetValue("Password", "")
            ' SetValue keeps a Boolean as its text, and the implicit conversion on assignment
            ' turns "True" back into True.
            DoLogin = key.GetValue("DoLogin", True)
            UseApps = key.GetValue("UseApps", False)
            AppsDomain = key.GetValue("AppsDomain", "")
            UseHTTPS = key.GetValue("UseHTTPS", True)
            BasicHTML = key.GetValue("BasicHTML", False)
            LaunchMail = key.GetValue("LaunchMail", True)
            RichFormatting = key.GetValue("RichFormatting", False)
            SuppressWindowsContent = key.GetValue("SuppressWindowsContent", True)
            ' "Firefox3" parses back to 1, the value the Options list uses as its index.
            DefaultBrowser = [Enum].Parse(GetType(BrowsersEnum), key.GetValue("DefaultBrowser", "SystemDefault"))
            FirefoxPath = key.GetValue("FirefoxPath", Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), "Mozilla Firefox", "firefox.exe"))
        End Using
    End Sub

    'Writes the user's options, for the next start
    Public Sub Save()
        Using key As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(OptionsKey)
            key.SetValue("Username", Username)
            key.SetValue("Password", Password)
            key.SetValue("DoLogin", DoLogin)
            key.SetValue("UseApps", UseApps)
            key.SetValue("AppsDomain", AppsDomain)
            key.SetValue("UseHTTPS", UseHTTPS)
            key.SetValue("BasicHTML", BasicHTML)
            key.SetValue("LaunchMail", LaunchMail)
            key.SetValue("RichFormatting", RichFormatting)
            key.SetValue("SuppressWindowsContent", SuppressWindowsContent)
            ' Saved by name, not number, to match the Parse in Load.
            key.SetValue("DefaultBrowser", DefaultBrowser.ToString)
            key.SetValue("FirefoxPath", FirefoxPath)
        End Using
    End Sub

    Public ReadOnly Property Protocol() As String
        Get
            ' https when UseHTTPS is set, otherwise http.
            Return If(UseHTTPS, "https", "http")
        End Get
    End Property

    Public ReadOnly Property SystemDescription() As String
        Get
            ' One line: OS version, runtime version, then this product's name and version.
            Return String.Format("{0}; CLR {1}; {2} {3}", Environment.OSVersion, Environment.Version, _
                                 My.Application.Info.ProductName, My.Application.Info.Version)
        End Get
    End Property

    Public Sub WriteLog(ByVal text As String)
        ' Opens, appends and closes the file on each call; {0:u} puts a sortable date and time
        ' before the text, and the tests wait on this file's contents.
        File.AppendAllText(LogFile, String.Format("{0:u} {1}{2}", DateTime.Now, text, vbCrLf))
    End Sub

    'Reads the name=value lines of the sign-in answer
    Public Sub ParseConfig(ByVal text As String)
        For Each line As String In text.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim pair As String() = line.Split(New Char() {"="c}, 2)
            ' Lines without = and unknown names are skipped; a non-numeric AttachTotalSize throws
            ' from CInt.
            If pair.Length = 2 Then
                Select Case pair(0)
                    Case "PostURL" : PostURL = pair(1)
                    Case "AttachTotalSize" : AttachTotalSize = CInt(pair(1))
                    Case "DefaultWindowsContent" : DefaultWindowsContent = pair(1)
                End Select
            End If
        Next
    End Sub

    'Starts the browser on a URL; where shell execute cannot open a URL (Mono), xdg-open does
    Public Sub LaunchProcess(ByVal url As String)
        Try
            ' Shell execute hands the URL to the system's handler; when that throws
            ' Win32Exception, xdg-open is started directly with the URL in quotes.
            LaunchProcess(New ProcessStartInfo(url))
        Catch ex As ComponentModel.Win32Exception
            WriteLog("Shell execute failed: " & ex.Message)
            LaunchProcess(New ProcessStartInfo("xdg-open", """" & url & """") With {.UseShellExecute = False})
        End Try
    End Sub

    Public Sub LaunchProcess(ByVal psi As ProcessStartInfo)
        ' Logged before starting, so the command shows in the log even if Process.Start throws.
        WriteLog("Starting: " & psi.FileName & " " & psi.Arguments)
        Process.Start(psi)
    End Sub

    'Installs the extension that opens rcbn: links in each Firefox profile that lacks it
    Public Sub EnsureFirefoxExtension()
        ' Profiles under the roaming application data folder; with no such folder nothing is
        ' installed.
        Dim profiles As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Mozilla", "Firefox", "Profiles")
        If Directory.Exists(profiles) Then
            For Each profile As String In Directory.GetDirectories(profiles)
                Dim target As String = Path.Combine(profile, "extensions", FirefoxExtension)
                ' A profile that already has the file keeps its copy; a newer extension file does
                ' not replace it.
                If Not File.Exists(target) Then
                    WriteLog("Installing Firefox extension: " & target)
                    ' Makes the extensions folder when missing, since File.Copy needs it to exist.
                    Directory.CreateDirectory(Path.GetDirectoryName(target))
                    File.Copy(Path.Combine(My.Application.Info.DirectoryPath, FirefoxExtension), target)
                End If
            Next
        End If
    End Sub
End Module
