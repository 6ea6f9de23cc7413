Public Class State
    Public Shared MainWindow As WADfrmMainWindow

    Public Shared Sub Initialize(window As WADfrmMainWindow)
        MainWindow = window
    End Sub
End Class
