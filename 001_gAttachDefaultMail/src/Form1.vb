''' <summary>
''' Registers gAttach.exe from the application's folder as the machine-wide mail client, named
''' Mapi2Xml, and as the mailto: handler. It then deletes the current user's own mailto entries so
''' they no longer override it. Everything runs once on load, and the application then exits.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim mailKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.CreateSubKey("Software\Clients\Mail")
            ' The unnamed value picks the default client among the subkeys of Clients\Mail, so it
            ' must match the Mapi2Xml key written next.
            mailKey.SetValue(Nothing, "Mapi2Xml")

            'register mail
            mailKey = My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\Clients\Mail\Mapi2Xml")
            ' Quotes keep a path with spaces as one argument, e.g. C:\My Apps gives "C:\My
            ' Apps\gAttach.exe".
            mailKey.SetValue("Exe", String.Format("""{0}\gAttach.exe""", My.Application.Info.DirectoryPath))
            mailKey.SetValue("Parameters", "/MAPI ""%1""")
            mailKey = My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\Clients\Mail\Mapi2Xml\shell\open\command")
            mailKey.SetValue(Nothing, String.Format("""{0}\gAttach.exe""", My.Application.Info.DirectoryPath))

            'register mailto:
            mailKey = My.Computer.Registry.ClassesRoot.CreateSubKey("mailto\DefaultIcon")
            mailKey.SetValue(Nothing, String.Format("""{0}\gAttach.exe"",0", My.Application.Info.DirectoryPath))
            mailKey = My.Computer.Registry.ClassesRoot.CreateSubKey("mailto\shell\open\command")
            ' %1 receives the whole mailto URL, after the /mailto switch.
            mailKey.SetValue(Nothing, String.Format("""{0}\gAttach.exe"" /mailto ""%1""", My.Application.Info.DirectoryPath))

            'remove (ifexists)
            mailKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Classes")
            If Not mailKey Is Nothing Then
                ' Checked first because DeleteSubKeyTree throws when the subtree is absent.
                If Not mailKey.OpenSubKey("mailto") Is Nothing Then
                    mailKey.DeleteSubKeyTree("mailto")
                End If
            End If

            'remove
            mailKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\Shell\Associations\UrlAssociations")
            If Not mailKey Is Nothing Then
                If Not mailKey.OpenSubKey("mailto") Is Nothing Then
                    mailKey.DeleteSubKeyTree("mailto")
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on success or failure, so the form never shows; an error is shown first.
            Application.Exit()

        End Try
    End Sub
End Class
