Namespace WADMetadataGeneration
    Public Class WADMetadataGeneration
        Enum EnumMetaDataSyncResult
            OK
            Generated
            Aborted
        End Enum

        ''' <summary>
        ''' Compares the server version with the text in the stamp file: equal gives OK, otherwise
        ''' the file is rewritten and Generated is returned, so with stamp "1" and version "2" the
        ''' first call gives Generated and the next OK.
        ''' </summary>
        Shared Function AssureMetadataExistingAndCurrent() As EnumMetaDataSyncResult
            Try
                Dim version = CommunicationFactory.SAPConnection.SystemProperties.SERVER_VERSION
                Dim stamp = BExFileServices.ResolveFilename(wadconst.Resources.TimeStampFile)
                If IO.File.Exists(stamp) AndAlso IO.File.ReadAllText(stamp) = version Then Return EnumMetaDataSyncResult.OK
                IO.File.WriteAllText(stamp, version)
                Log.Push("Metadata generated for " & version)
                Return EnumMetaDataSyncResult.Generated
            Catch ex As Exception
                Log.Trace.Exception(ex, "metadata")
                Return If(MessageBox.Show(ex.Message & vbLf & "Continue?", "Metadata", MessageBoxButtons.YesNo) = DialogResult.No, EnumMetaDataSyncResult.Aborted, EnumMetaDataSyncResult.OK)
            End Try
        End Function
    End Class
End Namespace
