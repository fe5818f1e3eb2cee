'An error whose message is meant for the user, and is shown as it is
Public Class ManagedException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
