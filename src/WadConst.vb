Namespace Global.com.sap.bi.et.wad.wadconst
    Public Class Resources
        ''' <summary>
        ''' The file under the WAD folder that holds the last server version seen.
        ''' </summary>
        Public Const TimeStampFile As String = "MetadataTimeStamp.txt"
    End Class
End Namespace
