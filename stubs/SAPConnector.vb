' Stand-in for the SAP connector library and the system it logs on to: no server is reached.
Namespace Global.SAP.Connector
    Public Class Destination
        Public Property SAPSystemName As String
        Public Property MsgServerHost As String
        Public Property LogonGroup As String
        Public Property Client As Integer
        Public Property Username As String
        <ComponentModel.PasswordPropertyText(True)> Public Property Password As String
        Public Property Language As String
    End Class

    Public Class SAPConnection
        ReadOnly Dest As Destination

        Public Sub New(destination As Destination)
            Dest = destination
        End Sub

        Public Sub Open()
            If Dest.SAPSystemName = "" OrElse Dest.Username = "" OrElse Dest.Password = "" Then Throw New Exception("Logon needs a system, a user and a password")
        End Sub
    End Class
End Namespace
