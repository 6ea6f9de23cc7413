Public Class WADfrmMainWindow
    Inherits Form
    Public AppTerminated As Boolean

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        AppTerminated = True
        MyBase.OnFormClosed(e)
    End Sub
End Class
