Imports System.Web

Public Class Browser

    ''' <summary>
    ''' Argument dispatch runs in a fixed order: /OPTIONS first, then the missing-account check,
    ''' then inbox, then draft, and the network check only for whatever remains. /OPTIONS is matched
    ''' case-sensitively, unlike /MAILTO.
    ''' </summary>
    Private Sub Browser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Each run's log begins with the system description, followed by every raw argument, so a
        ' log shows exactly what the dispatch below saw.
        RunSettings.WriteLog(RunSettings.SystemDescription)
        RunSettings.WriteLog("Entering Browser_Load.")

        For Each a As String In My.Application.CommandLineArgs
            RunSettings.WriteLog("Argument: " & a)
        Next

        ' AndAlso keeps CommandLineArgs(0) from being read when no arguments were passed. Only the
        ' first argument is inspected, and any arguments after /OPTIONS are ignored.
        If My.Application.CommandLineArgs.Count >= 1 AndAlso My.Application.CommandLineArgs(0) = "/OPTIONS" Then

            RunSettings.WriteLog("Launching options.")
            ' The options form is shown before this form is closed, and no worker thread is
            ' started on this path.
            Options.Show()
            Me.Close()

        ElseIf (RunSettings.DoLogin And String.IsNullOrEmpty(RunSettings.Username)) Then

            ' Both operands of And are evaluated, but the branch is taken only when login is
            ' enabled and the username is null or empty. The process then exits without touching
            ' the network.
            MessageBox.Show(My.Resources.AccountNotConfigured & vbCrLf & vbCrLf & My.Resources.ReviewOptionsScreen, My.Resources.Oops, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
       
        ElseIf My.Application.CommandLineArgs.Count = 0 OrElse _
            (My.Application.CommandLineArgs(0).ToUpper = "/MAILTO" And Not My.Application.CommandLineArgs.Count = 2) Then
            ' No arguments, or /MAILTO without exactly one address after it, opens the inbox
            ' instead of composing a draft.
            RunSettings.WriteLog("Launching Mail.")
            ' The ToUpper comparison accepts /mailto in any case. For example, "/MAILTO" alone
            ' (one argument) or "/MAILTO a b" (three) lands here. The work runs on a separate
            ' thread, so Browser_Load returns straight away.
            Dim th As New Threading.Thread(AddressOf doReadMail)
            th.Start()

        ElseIf (My.Application.CommandLineArgs.Count = 2 AndAlso My.Application.CommandLineArgs(0).ToUpper = "/MAILTO") OrElse _
               (My.Application.CommandLineArgs.Count = 1 AndAlso My.Application.CommandLineArgs(0).ToLower.StartsWith("mailto:")) Then
            ' Two shapes reach the draft path: "/MAILTO x" with exactly two arguments, or a single
            ' argument starting with mailto: in any case, such as "MailTo:x". Neither this branch
            ' nor the inbox branch checks whether a network is available.
            RunSettings.WriteLog("Handling MAILTO.")
            Dim th As New Threading.Thread(AddressOf doLogin)
            th.Start()
        ElseIf My.Computer.Network.IsAvailable Then
            ' This path takes what the earlier branches leave, and only when a network is
            ' available. Examples are one argument that is neither /MAILTO nor a mailto: link, or
            ' two or more arguments whose first is not /MAILTO.
            RunSettings.WriteLog("Handling MAPI.")
            Dim th As New Threading.Thread(AddressOf doLogin)
            th.Start()
        Else
            RunSettings.WriteLog("No network connection.")
            ' Without a network, the user is told and the process exits.
            MessageBox.Show(My.Resources.NotConnectedInternet, My.Resources.ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End If

    End Sub

    ''' <summary>
    ''' Runs on a worker thread. On success it hands off to doWork on another thread, and every
    ''' failure path ends the application.
    ''' </summary>
    Private Sub doLogin()
        RunSettings.WriteLog("Entering doLogin.")
        Dim ls As Login
        Try
            ' The Login is created inside the Try, so failures in its constructor reach the same
            ' handlers as failures in the login itself.
            ls = New Login
            If (ls.DoLogin) Then
                RunSettings.WriteLog("Successfully logged in.")
                ' The settings in the login response are parsed before doWork starts the save.
                RunSettings.ParseConfig(ls.ResponseText)
                ' The label is set through Invoke because this method runs off the UI thread, and
                ' controls must be updated on the thread that owns them.
                Me.Invoke(New MethodInvoker(Sub() lblStatus.Text = My.Resources.SavingMessage))
                RunSettings.WriteLog("About to perform message sending activity.")

                ' doLogin returns after starting doWork without exiting, so ending the application
                ' on success is left to doWork.
                Dim th As New Threading.Thread(AddressOf doWork)
                th.Start()

            Else
                RunSettings.WriteLog("Login failed.")
                MessageBox.Show(My.Resources.UnableToLogIn & vbCrLf & vbCrLf & My.Resources.CheckSettingsTryAgain, My.Resources.Oops, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Application.Exit()

            End If

        Catch wex As Net.WebException
            ' WebException and ManagedException messages are shown to the user as they are. Any
            ' other exception is logged in full, and the user sees only a generic error dialog.
            MessageBox.Show(wex.Message, My.Resources.ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        Catch mex As ManagedException
            MessageBox.Show(mex.Message, My.Resources.ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        Catch ex As Exception
            RunSettings.WriteLog(ex.ToString)
            ErrorAlert.ShowDialog()
            Application.Exit()
        End Try

    End Sub

    ''' <summary>
    ''' The Finally block exits the application on every path, including a failed login.
    ''' </summary>
    Private Sub doReadMail()
        RunSettings.WriteLog("Entering doReadMail.")
        Dim ls As Login
        Try
            ' With DoLogin off, no Login is created and the inbox URL is launched directly.
            If RunSettings.DoLogin Then
                ls = New Login
                If ls.DoLogin Then
                    RunSettings.WriteLog("Successfully logged in.")
                    Dim mailUrl As String
                    If (RunSettings.UseApps) Then
                        RunSettings.WriteLog("Constructing Google Apps URL.")
                        ' The scheme comes from Protocol. For Apps accounts, AppsDomain is
                        ' inserted as the path segment after /a/.
                        mailUrl = String.Format("{0}://mail.google.com/a/{1}/", RunSettings.Protocol, RunSettings.AppsDomain)
                    Else
                        RunSettings.WriteLog("Constructing Gmail URL.")
                        mailUrl = String.Format("{0}://mail.google.com/mail/", RunSettings.Protocol)
                    End If
                    ' Browser cookies are set only after a login here. When DoLogin is off, the
                    ' browser is opened without them.
                    CookieManager.SetBrowserCookies(mailUrl)
                    RunSettings.WriteLog("URL: " & mailUrl)
                    RunSettings.LaunchProcess(mailUrl)
                Else
                    RunSettings.WriteLog("Login failed.")
                    MessageBox.Show(My.Resources.UnableToLogIn & vbCrLf & vbCrLf & My.Resources.CheckSettingsTryAgain, My.Resources.Oops, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                ' This builds the URL the same way as the logged-in branch above, so a change to
                ' either URL form has to be made in both places.
                Dim mailUrl As String
                If (RunSettings.UseApps) Then
                    RunSettings.WriteLog("Constructing Google Apps URL.")
                    mailUrl = String.Format("{0}://mail.google.com/a/{1}/", RunSettings.Protocol, RunSettings.AppsDomain)
                Else
                    RunSettings.WriteLog("Constructing Gmail URL.")
                    mailUrl = String.Format("{0}://mail.google.com/mail/", RunSettings.Protocol)
                End If
                RunSettings.WriteLog("URL: " & mailUrl)
                RunSettings.LaunchProcess(mailUrl)
            End If 'doLogin
        Catch wex As Net.WebException
            MessageBox.Show(wex.Message, My.Resources.ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch mex As ManagedException
            MessageBox.Show(mex.Message, My.Resources.ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            RunSettings.WriteLog(ex.ToString)
            ErrorAlert.ShowDialog()
        Finally
            Application.Exit()
        End Try

    End Sub

    ''' <summary>
    ''' The argument checks match Browser_Load. A /MAILTO pair uses the second argument, a bare
    ''' mailto: link uses the first, and anything else builds an empty Message.
    ''' </summary>
    Private Sub doWork()
        RunSettings.WriteLog("Entering doWork.")

        Try
            Dim msg As Message
            If My.Application.CommandLineArgs.Count = 2 AndAlso My.Application.CommandLineArgs(0).ToUpper = "/MAILTO" Then
                msg = New Message(My.Application.CommandLineArgs(1))
            ElseIf My.Application.CommandLineArgs.Count = 1 AndAlso My.Application.CommandLineArgs(0).ToLower.StartsWith("mailto:") Then
                msg = New Message(My.Application.CommandLineArgs(0))
            Else
                msg = New Message
            End If
            ' MessageID is read only after Send returns, and every destination URL below embeds
            ' it, so Send must come before the URLs are built.
            msg.Send()
            RunSettings.WriteLog("Finished sending message.")

            ' UseApps chooses the base path, /a/{domain}/ or /mail/. BasicHTML chooses the draft
            ' form: a query with draft={id} for the basic view, or a #drafts/{id} fragment
            ' otherwise. For example, a non-Apps account in the standard view with MessageID 123
            ' gets a URL ending in /mail/#drafts/123.
            Dim destUrl As String = ""
            If RunSettings.UseApps Then
                If RunSettings.BasicHTML Then
                    destUrl = String.Format("{0}://mail.google.com/a/{1}/h/?v=b&draft={2}&s=d&pv=tl&cs=wd", RunSettings.Protocol, RunSettings.AppsDomain, msg.MessageID)
                Else
                    destUrl = String.Format("{0}://mail.google.com/a/{1}/#drafts/{2}", RunSettings.Protocol, RunSettings.AppsDomain, msg.MessageID)
                End If
            Else
                If RunSettings.BasicHTML Then
                    destUrl = String.Format("{0}://mail.google.com/mail/h/?v=b&draft={1}&s=d&pv=tl&cs=wd", RunSettings.Protocol, msg.MessageID)
                Else
                    destUrl = String.Format("{0}://mail.google.com/mail/#drafts/{1}", RunSettings.Protocol, msg.MessageID)
                End If
            End If
            RunSettings.WriteLog("Launch URL: " & destUrl)

            ' Cookies are set for the URL before any scheme change below.
            CookieManager.SetBrowserCookies(destUrl)

            If (RunSettings.LaunchMail) Then
                RunSettings.WriteLog("RunSettings.LaunchMail is true.")
                ' The extension check, the scheme rewrite and the explicit Firefox launch happen
                ' only when the default browser is Firefox3 and login is on. Every other
                ' combination launches destUrl unchanged.
                If RunSettings.DefaultBrowser = RunSettings.BrowsersEnum.Firefox3 Then
                    If RunSettings.DoLogin Then
                        RunSettings.EnsureFirefoxExtension()
                        If RunSettings.UseHTTPS Then
                            destUrl = destUrl.Replace("https", "rcbn")
                        Else
                            destUrl = destUrl.Replace("http", "rcbn")
                        End If
                        RunSettings.WriteLog("Changed Launch URL: " & destUrl)
                        ' The URL is passed as an argument to the executable at FirefoxPath rather
                        ' than opened through the default handler, so the rewritten rcbn URL goes
                        ' straight to Firefox.
                        Dim psi As New ProcessStartInfo(RunSettings.FirefoxPath, destUrl)
                        RunSettings.LaunchProcess(psi)
                    Else
                        RunSettings.LaunchProcess(destUrl)
                    End If
                Else
                    RunSettings.LaunchProcess(destUrl)
                End If
            Else
                ' The draft is already saved at this point. Only the browser launch is skipped.
                RunSettings.WriteLog("RunSettings.LaunchMail is false. Showing message.")
                MessageBox.Show(My.Resources.MessageSaved & vbCrLf & vbCrLf & My.Resources.GmailAlreadyOpen, My.Resources.Done, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' This is reached after either a launch or the confirmation box, so the process ends
            ' once the draft has been handled.
            Application.Exit()
        Catch wex As Net.WebException
            ' doWork handles errors at the same three levels as doLogin. There is no Finally here,
            ' so each handler exits the application itself.
            MessageBox.Show(wex.Message, My.Resources.ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        Catch mex As ManagedException
            MessageBox.Show(mex.Message, My.Resources.ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        Catch ex As Exception
            RunSettings.WriteLog(ex.ToString)
            ErrorAlert.ShowDialog()
            Application.Exit()
        End Try
    End Sub

End Class
