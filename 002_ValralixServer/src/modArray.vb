''' <summary>
''' Reads every row of the Portals table, sorted by Name, into the shared glistPortals list, turning
''' each row into an stPortal whose strRedBr holds RedBr as text. subSetdaPortals prepares the
''' adapters; gstrDBType picks the Access or SQL one, which is then set to Nothing. Rows are
''' appended without clearing the list, and On Error Resume Next skips any failing step.
''' </summary>
Module modArray

    Friend Sub subReadPortals()
        On Error Resume Next
        Dim tabelaPortals As New DataTable
        subSetdaPortals()
        Select Case gstrDBType
            Case "Access"
                gaccdaPortals.SelectCommand.CommandText = "SELECT * FROM Portals ORDER BY Name"
                gaccdaPortals.Fill(tabelaPortals)
                gaccdaPortals = Nothing
            Case "SQL"
                gsqldaPortals.SelectCommand.CommandText = "SELECT * FROM Portals ORDER BY Name"
                gsqldaPortals.Fill(tabelaPortals)
                gsqldaPortals = Nothing
        End Select
        For Each redica As DataRow In tabelaPortals.Rows
            Dim stategijaPort As New stPortal
            stategijaPort.RedBr = redica("RedBr")
            stategijaPort.strRedBr = stategijaPort.RedBr
            stategijaPort.Name = redica("Name")
            stategijaPort.Com = redica("Com")
            stategijaPort.Network = redica("Network")
            stategijaPort.IP = redica("IP")
            stategijaPort.Port = redica("Port")
            stategijaPort.ResponseTime = redica("ResponseTime")
            glistPortals.Add(stategijaPort)
        Next
        tabelaPortals = Nothing
    End Sub
End Module
