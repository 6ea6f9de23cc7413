' Stand-in for the SAP.Connector library and the system it logs on to.
Namespace Global.SAP.Connector
    Public Class Destination
        Property SAPSystemName As String
        Property MsgServerHost As String
        Property LogonGroup As String
        Property Client As Integer
        Property Username As String
        <ComponentModel.PasswordPropertyText(True)> Property Password As String
        Property Language As String
    End Class

    Public Class SAPConnection
        ReadOnly Dest As Destination

        Sub New(destination As Destination)
            Dest = destination
        End Sub

        Sub Open()
            ' This stub reaches no server and only checks for non-empty fields, unlike a real
            ' logon.
            If Dest.SAPSystemName = "" OrElse Dest.Username = "" OrElse Dest.Password = "" Then Throw New Exception("Logon needs a system, a user and a password")
        End Sub
    End Class
End Namespace
