<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Options
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblUsername = New System.Windows.Forms.Label
        Me.txtUsername = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.chkDoLogin = New System.Windows.Forms.CheckBox
        Me.chkUseApps = New System.Windows.Forms.CheckBox
        Me.txtAppsDomain = New System.Windows.Forms.TextBox
        Me.chkUseHTTPS = New System.Windows.Forms.CheckBox
        Me.chkBasicHTML = New System.Windows.Forms.CheckBox
        Me.chkLaunchMail = New System.Windows.Forms.CheckBox
        Me.chkRichFormatting = New System.Windows.Forms.CheckBox
        Me.chkSuppressWindowsContent = New System.Windows.Forms.CheckBox
        Me.lblDefaultBrowser = New System.Windows.Forms.Label
        Me.cboDefaultBrowser = New System.Windows.Forms.ComboBox
        Me.lblFirefoxPath = New System.Windows.Forms.Label
        Me.txtFirefoxPath = New System.Windows.Forms.TextBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblUsername
        '
        Me.lblUsername.Location = New System.Drawing.Point(12, 15)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(100, 13)
        Me.lblUsername.Text = "Gmail account:"
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(120, 12)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(200, 20)
        '
        'lblPassword
        '
        Me.lblPassword.Location = New System.Drawing.Point(12, 41)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(100, 13)
        Me.lblPassword.Text = "Password:"
        '
        'txtPassword
        '
        Me.txtPassword.UseSystemPasswordChar = True
        Me.txtPassword.Location = New System.Drawing.Point(120, 38)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(200, 20)
        '
        'chkDoLogin
        '
        Me.chkDoLogin.Location = New System.Drawing.Point(12, 64)
        Me.chkDoLogin.Name = "chkDoLogin"
        Me.chkDoLogin.Size = New System.Drawing.Size(308, 20)
        Me.chkDoLogin.Text = "Sign in before opening mail"
        '
        'chkUseApps
        '
        Me.chkUseApps.Location = New System.Drawing.Point(12, 90)
        Me.chkUseApps.Name = "chkUseApps"
        Me.chkUseApps.Size = New System.Drawing.Size(100, 20)
        Me.chkUseApps.Text = "Apps domain:"
        '
        'txtAppsDomain
        '
        Me.txtAppsDomain.Location = New System.Drawing.Point(120, 90)
        Me.txtAppsDomain.Name = "txtAppsDomain"
        Me.txtAppsDomain.Size = New System.Drawing.Size(200, 20)
        '
        'chkUseHTTPS
        '
        Me.chkUseHTTPS.Location = New System.Drawing.Point(12, 116)
        Me.chkUseHTTPS.Name = "chkUseHTTPS"
        Me.chkUseHTTPS.Size = New System.Drawing.Size(308, 20)
        Me.chkUseHTTPS.Text = "Use a secure connection (HTTPS)"
        '
        'chkBasicHTML
        '
        Me.chkBasicHTML.Location = New System.Drawing.Point(12, 142)
        Me.chkBasicHTML.Name = "chkBasicHTML"
        Me.chkBasicHTML.Size = New System.Drawing.Size(308, 20)
        Me.chkBasicHTML.Text = "Open drafts in the basic HTML view"
        '
        'chkLaunchMail
        '
        Me.chkLaunchMail.Location = New System.Drawing.Point(12, 168)
        Me.chkLaunchMail.Name = "chkLaunchMail"
        Me.chkLaunchMail.Size = New System.Drawing.Size(308, 20)
        Me.chkLaunchMail.Text = "Open the draft in the browser"
        '
        'chkRichFormatting
        '
        Me.chkRichFormatting.Location = New System.Drawing.Point(12, 194)
        Me.chkRichFormatting.Name = "chkRichFormatting"
        Me.chkRichFormatting.Size = New System.Drawing.Size(308, 20)
        Me.chkRichFormatting.Text = "Rich formatting"
        '
        'chkSuppressWindowsContent
        '
        Me.chkSuppressWindowsContent.Location = New System.Drawing.Point(12, 220)
        Me.chkSuppressWindowsContent.Name = "chkSuppressWindowsContent"
        Me.chkSuppressWindowsContent.Size = New System.Drawing.Size(308, 20)
        Me.chkSuppressWindowsContent.Text = "Leave out Windows' default text"
        '
        'lblDefaultBrowser
        '
        Me.lblDefaultBrowser.Location = New System.Drawing.Point(12, 249)
        Me.lblDefaultBrowser.Name = "lblDefaultBrowser"
        Me.lblDefaultBrowser.Size = New System.Drawing.Size(100, 13)
        Me.lblDefaultBrowser.Text = "Browser:"
        '
        'cboDefaultBrowser
        '
        Me.cboDefaultBrowser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDefaultBrowser.Items.AddRange(New Object() {"System default", "Firefox 3"})
        Me.cboDefaultBrowser.Location = New System.Drawing.Point(120, 246)
        Me.cboDefaultBrowser.Name = "cboDefaultBrowser"
        Me.cboDefaultBrowser.Size = New System.Drawing.Size(200, 21)
        '
        'lblFirefoxPath
        '
        Me.lblFirefoxPath.Location = New System.Drawing.Point(12, 276)
        Me.lblFirefoxPath.Name = "lblFirefoxPath"
        Me.lblFirefoxPath.Size = New System.Drawing.Size(100, 13)
        Me.lblFirefoxPath.Text = "Firefox path:"
        '
        'txtFirefoxPath
        '
        Me.txtFirefoxPath.Location = New System.Drawing.Point(120, 273)
        Me.txtFirefoxPath.Name = "txtFirefoxPath"
        Me.txtFirefoxPath.Size = New System.Drawing.Size(200, 20)
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(164, 305)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(245, 305)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        '
        'Options
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(332, 340)
        Me.Controls.Add(Me.lblUsername)
        Me.Controls.Add(Me.txtUsername)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.chkDoLogin)
        Me.Controls.Add(Me.chkUseApps)
        Me.Controls.Add(Me.txtAppsDomain)
        Me.Controls.Add(Me.chkUseHTTPS)
        Me.Controls.Add(Me.chkBasicHTML)
        Me.Controls.Add(Me.chkLaunchMail)
        Me.Controls.Add(Me.chkRichFormatting)
        Me.Controls.Add(Me.chkSuppressWindowsContent)
        Me.Controls.Add(Me.lblDefaultBrowser)
        Me.Controls.Add(Me.cboDefaultBrowser)
        Me.Controls.Add(Me.lblFirefoxPath)
        Me.Controls.Add(Me.txtFirefoxPath)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Options"
        Me.Text = "Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents chkDoLogin As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseApps As System.Windows.Forms.CheckBox
    Friend WithEvents txtAppsDomain As System.Windows.Forms.TextBox
    Friend WithEvents chkUseHTTPS As System.Windows.Forms.CheckBox
    Friend WithEvents chkBasicHTML As System.Windows.Forms.CheckBox
    Friend WithEvents chkLaunchMail As System.Windows.Forms.CheckBox
    Friend WithEvents chkRichFormatting As System.Windows.Forms.CheckBox
    Friend WithEvents chkSuppressWindowsContent As System.Windows.Forms.CheckBox
    Friend WithEvents lblDefaultBrowser As System.Windows.Forms.Label
    Friend WithEvents cboDefaultBrowser As System.Windows.Forms.ComboBox
    Friend WithEvents lblFirefoxPath As System.Windows.Forms.Label
    Friend WithEvents txtFirefoxPath As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
