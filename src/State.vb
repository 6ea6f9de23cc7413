''' <summary>
''' Keeps the main window in a shared field once Initialize has run.
''' </summary>
Public Class State
    Public Shared MainWindow As WADfrmMainWindow

    Shared Sub Initialize(window As WADfrmMainWindow)
        MainWindow = window
    End Sub
End Class
