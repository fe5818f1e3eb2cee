''' <summary>
''' Dialog that edits the user's options held in RunSettings. On load each control is filled from
''' the matching RunSettings field, so it shows what the registry held at start or what was last set
''' in memory. OK copies every control back into RunSettings and calls Save, writing them to the
''' registry for the next start, then closes. Cancel only closes, so edits are lost and RunSettings
''' is untouched. The browser list maps by index onto BrowsersEnum, so its order must follow the
''' enum: 0 is the system default, 1 is Firefox3.
''' </summary>
Public Class Options

    Private Sub Options_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtUsername.Text = RunSettings.Username
        txtPassword.Text = RunSettings.Password
        chkDoLogin.Checked = RunSettings.DoLogin
        chkUseApps.Checked = RunSettings.UseApps
        txtAppsDomain.Text = RunSettings.AppsDomain
        chkUseHTTPS.Checked = RunSettings.UseHTTPS
        chkBasicHTML.Checked = RunSettings.BasicHTML
        chkLaunchMail.Checked = RunSettings.LaunchMail
        chkRichFormatting.Checked = RunSettings.RichFormatting
        chkSuppressWindowsContent.Checked = RunSettings.SuppressWindowsContent
        cboDefaultBrowser.SelectedIndex = RunSettings.DefaultBrowser
        txtFirefoxPath.Text = RunSettings.FirefoxPath
    End Sub

    'OK keeps the options for the next start; Cancel leaves them as they were
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        RunSettings.Username = txtUsername.Text
        RunSettings.Password = txtPassword.Text
        RunSettings.DoLogin = chkDoLogin.Checked
        RunSettings.UseApps = chkUseApps.Checked
        RunSettings.AppsDomain = txtAppsDomain.Text
        RunSettings.UseHTTPS = chkUseHTTPS.Checked
        RunSettings.BasicHTML = chkBasicHTML.Checked
        RunSettings.LaunchMail = chkLaunchMail.Checked
        RunSettings.RichFormatting = chkRichFormatting.Checked
        RunSettings.SuppressWindowsContent = chkSuppressWindowsContent.Checked
        RunSettings.DefaultBrowser = cboDefaultBrowser.SelectedIndex
        RunSettings.FirefoxPath = txtFirefoxPath.Text
        RunSettings.Save()
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
