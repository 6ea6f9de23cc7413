''' <summary>
''' A form that sets AppTerminated once its FormClosed event has fired.
''' </summary>
Public Class WADfrmMainWindow
    Inherits Form
    Public AppTerminated As Boolean

    Private Sub Terminate() Handles Me.FormClosed
        AppTerminated = True
    End Sub
End Class
