''' <summary>
''' Error window that shows, on load, the path of the program's log.
''' </summary>
Public Class ErrorAlert

    Private Sub ErrorAlert_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblLogFile.Text = RunSettings.LogFile
    End Sub
End Class
