Namespace Global.com.sap.bi.et.wad.man
    Public Class WADConnectionManager
        Shared Function AssureLoggedOn() As Boolean
            ' The grid edits this one Destination, so what the user typed is still there when the
            ' dialog opens again after a failure.
            Dim dest As New Global.SAP.Connector.Destination
            Dim dialog As New Form With {.Text = "Logon"}
            dialog.Controls.Add(New PropertyGrid With {.SelectedObject = dest, .Dock = DockStyle.Fill})
            dialog.Controls.Add(New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom})
            ' If a connection is already stored the dialog is never shown and the result is True.
            Do Until CommunicationFactory.Connected
                ' Closing or cancelling the dialog gives False; a failed logon shows its message
                ' and the loop opens the dialog again.
                If dialog.ShowDialog() <> DialogResult.OK Then Return False
                Try
                    CommunicationFactory.Logon(dest)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                End Try
            Loop
            Return True
        End Function
    End Class

    Public Class WADExtendedSettings
        Shared Sub InitSettings()
            ' Parsing ignores case and also takes numeric text, so "1" gives Error; a value that
            ' is not a TraceLevel throws.
            appl.PubSettings.AppSettings.TraceLevel = [Enum].Parse(GetType(TraceLevel), BExRegistryServices.RegistryGet("WAD", "TraceLevel", "Info"), True)
            ' Only the exact text "YES" turns cleanup on; a missing value reads as "NO".
            appl.PubSettings.AppSettings.CleanUpTrace = BExRegistryServices.RegistryGet("WAD", "CleanUpTrace", "NO") = "YES"
            appl.PubSettings.AppSettings.CleanUpScratch = BExRegistryServices.RegistryGet("WAD", "CleanUpScratch", "NO") = "YES"
        End Sub
    End Class
End Namespace
