Namespace Global.com.sap.bi.et.Communication
    Public Class BExSAPConnection
        Public Structure MEMBERS
            Public WAD_START_AUTH, SERVER_VERSION As String
        End Structure

        Public Destination As Global.SAP.Connector.Destination
        Public SystemProperties As MEMBERS

        Public Function BWSystem() As String
            Return Destination.SAPSystemName
        End Function
    End Class

    Public Class CommunicationFactory
        Public Shared SAPConnection As BExSAPConnection

        Public Shared Function Connected() As Boolean
            Return SAPConnection IsNot Nothing
        End Function

        Public Shared Sub PrepareWAD()
            SAPConnection = Nothing
        End Sub

        Public Shared Function SimulateSystem(dest As Global.SAP.Connector.Destination, props As BExSAPConnection.MEMBERS) As BExSAPConnection
            SAPConnection = New BExSAPConnection With {.Destination = dest, .SystemProperties = props}
            Return SAPConnection
        End Function

        Public Shared Sub Logon(dest As Global.SAP.Connector.Destination)
            Call New Global.SAP.Connector.SAPConnection(dest).Open()
            SimulateSystem(dest, Nothing)
        End Sub
    End Class
End Namespace
