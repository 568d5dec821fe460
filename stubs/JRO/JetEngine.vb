' Stands in for the JRO.JetEngine COM object (Jet and Replication Objects) that the server reaches
' through CreateObject to compact a copy of the database for a backup. Compiled into the server.
' Here a database file is compacted by copying it whole.
<System.Runtime.InteropServices.ProgId("JRO.JetEngine")>
Public Class JetEngine

    Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal DestConnection As String)
        System.IO.File.Copy(fnDataSource(SourceConnection), fnDataSource(DestConnection), False)
    End Sub

    Private Shared Function fnDataSource(ByVal strConnection As String) As String
        For Each strPart As String In strConnection.Split(";"c)
            If strPart.Trim.StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase) Then Return strPart.Trim.Substring(12)
        Next
        Throw New ArgumentException("no Data Source: " & strConnection)
    End Function

End Class
