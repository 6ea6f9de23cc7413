Namespace Global.com.sap.bi.et.Communication
    Public Class BExSAPConnection
        Structure MEMBERS
            Public WAD_START_AUTH, SERVER_VERSION As String
        End Structure

        ''' <summary>
        ''' BWSystem reads Destination, so it throws when the connection was built with a Nothing
        ''' destination.
        ''' </summary>
        Public Destination As Global.SAP.Connector.Destination, SystemProperties As MEMBERS

        Function BWSystem() As String
            Return Destination.SAPSystemName
        End Function
    End Class

    Public Class CommunicationFactory
        Public Shared SAPConnection As BExSAPConnection

        Shared Function Connected() As Boolean
            ' Only tells whether a connection object is stored; the server is not asked again.
            Return SAPConnection IsNot Nothing
        End Function

        Shared Sub PrepareWAD()
            ' Clearing the field makes Connected False, so the next AssureLoggedOn shows the logon
            ' dialog again.
            SAPConnection = Nothing
        End Sub

        ''' <summary>
        ''' Stores and returns a connection without opening anything, with the properties the caller
        ''' gives.
        ''' </summary>
        Shared Function SimulateSystem(dest As Global.SAP.Connector.Destination, props As BExSAPConnection.MEMBERS) As BExSAPConnection
            SAPConnection = New BExSAPConnection With {.Destination = dest, .SystemProperties = props}
            Return SAPConnection
        End Function

        Shared Sub Logon(dest As Global.SAP.Connector.Destination)
            ' Open throws when logon fails, so the connection is stored only on success, with
            ' every SystemProperties field left Nothing.
            Call New Global.SAP.Connector.SAPConnection(dest).Open()
            SimulateSystem(dest, Nothing)
        End Sub
    End Class
End Namespace
