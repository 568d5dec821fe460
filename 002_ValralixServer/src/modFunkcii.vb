Partial Module modFunkcii

    ''' <summary>
    ''' Fills dt through the adapter that matches gstrDBType; any other value leaves dt untouched,
    ''' and the adapter not chosen is never used, so it may be Nothing.
    ''' </summary>
    Friend Sub subDatabaseFill(ByRef dt As DataTable, ByRef adapterAccess As OleDb.OleDbDataAdapter, ByRef adapterSQL As SqlClient.SqlDataAdapter)
        Select Case gstrDBType
            Case "Access"
                adapterAccess.Fill(dt)
            Case "SQL"
                adapterSQL.Fill(dt)
        End Select
    End Sub

    'Access inserts return no row: each new row is written alone and gets the RedBr the database gave it
    Friend Sub subDatabaseUpdate(ByRef dt As DataTable, ByRef adapterAccess As OleDb.OleDbDataAdapter, ByRef adapterSQL As SqlClient.SqlDataAdapter)
        Select Case gstrDBType
            Case "Access"
                ' The Added filter returns the new rows as an array, so accepting each row inside
                ' the loop does not disturb the loop.
                For Each dr As DataRow In dt.Select("", "", DataViewRowState.Added)
                    adapterAccess.Update(New DataRow() {dr})
                    ' Splitting the insert text on spaces and taking the third word as the table
                    ' name expects text shaped like "INSERT INTO Table ..."; MAX(RedBr) is then
                    ' read as the key of the row just written.
                    Dim cmd As New OleDb.OleDbCommand("SELECT MAX(RedBr) FROM " & Split(adapterAccess.InsertCommand.CommandText)(2), adapterAccess.InsertCommand.Connection)
                    ' The connection is opened only if the adapter left it closed, and closed only
                    ' in that case, so a connection the caller holds open stays open.
                    Dim blnOpen As Boolean = cmd.Connection.State = ConnectionState.Open
                    If Not blnOpen Then cmd.Connection.Open()
                    dr("RedBr") = cmd.ExecuteScalar
                    If Not blnOpen Then cmd.Connection.Close()
                    ' Marking the row Unchanged keeps the full Update after the loop from
                    ' inserting it a second time.
                    dr.AcceptChanges()
                Next
                ' This writes the remaining modified and deleted rows, because the added rows were
                ' already accepted.
                adapterAccess.Update(dt)
            Case "SQL"
                adapterSQL.Update(dt)
        End Select
        'a table but Users gets a new date, so the clients take it again rather than their cache
        Dim intTable As Integer = Array.IndexOf(garrTableNames, Split(If(gstrDBType = "Access", CType(adapterAccess.SelectCommand, IDbCommand), adapterSQL.SelectCommand).CommandText)(3))
        If intTable >= 0 AndAlso intTable <> 6 Then
            garrTablesDate(intTable) = Now.ToOADate
            ' The Boolean result is ignored, so a failed write leaves the new date only in memory.
            fnWriteTableChangeDateToFile()
        End If
    End Sub

    'the columns first (DateTime columns as UTC), then the rows; dt.TableName is the database table
    Friend Sub subDatabaseFill_With_UTC_DateTime(ByRef dt As DataTable, ByRef adapterAccess As OleDb.OleDbDataAdapter, ByRef adapterSQL As SqlClient.SqlDataAdapter)
        ' The schema is loaded only while dt has no columns, through a query whose filter is meant
        ' to return no rows. DateTimeMode is set while the table is still empty, because the
        ' library restricts changing it once rows exist.
        If dt.Columns.Count = 0 Then
            Dim cmdSelect As IDbCommand = If(gstrDBType = "Access", CType(adapterAccess.SelectCommand, IDbCommand), adapterSQL.SelectCommand)
            Dim strCommandText As String = cmdSelect.CommandText
            cmdSelect.CommandText = "SELECT * FROM " & dt.TableName & " WHERE RedBr = -1"
            subDatabaseFill(dt, adapterAccess, adapterSQL)
            ' The adapter's own query is put back before the real fill, so this and later fills
            ' run it unchanged.
            cmdSelect.CommandText = strCommandText
            For Each col As DataColumn In dt.Columns
                If col.DataType Is GetType(DateTime) Then col.DateTimeMode = DataSetDateTime.Utc
            Next
        End If
        subDatabaseFill(dt, adapterAccess, adapterSQL)
    End Sub

    'into SystemEvents of the month's events database (gaccConnectionSystemEventsWrite) or the SQL database
    Friend Sub subWriteSistemEvent(ByVal intItemRedBr As Integer, ByVal intEvent As Integer, ByVal intOperator As Integer, ByVal strDetail1 As String, ByVal strOperatorName As String)
        ' Every exception is swallowed, so a failed event write never reaches the caller.
        Try
            Dim dt As New DataTable("SystemEvents")
            dt.Columns.Add("ItemRedBr", GetType(Integer))
            dt.Columns.Add("Event", GetType(Integer))
            dt.Columns.Add("Operator", GetType(Integer))
            dt.Columns.Add("Detail1", GetType(String))
            dt.Columns.Add("OperatorName", GetType(String))
            ' The row is in the Added state, so Update sends it through the write adapter's insert
            ' command.
            dt.Rows.Add(intItemRedBr, intEvent, intOperator, strDetail1, strOperatorName)
            Select Case gstrDBType
                Case "Access"
                    gaccdaSystemEventsWrite.Update(dt)
                Case "SQL"
                    gsqldaSystemEventsWrite.Update(dt)
            End Select
        Catch ex As Exception
        End Try
    End Sub

    'Tables.tmr beside the exe: garrTablesDate as the setup writes it (BinaryFormatter, Double())
    Friend Function fnWriteTableChangeDateToFile() As Boolean
        Try
            ' FileMode.Create truncates any existing file, so the file holds only the latest
            ' array.
            Using fs As New IO.FileStream(My.Application.Info.DirectoryPath & "\Tables.tmr", IO.FileMode.Create)
                Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(fs, garrTablesDate)
            End Using
            ' True only when serialising finished; any exception, such as a locked or read-only
            ' file, gives False.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'compacts Database\strSource into Database\strDestination through the JRO engine
    Friend Function fnCopy_CompactAndRepairDB(ByVal strSource As String, ByVal strDestination As String) As Boolean
        Try
            ' The object is late-bound, so a missing JRO component fails here and ends in False.
            Dim jro As Object = CreateObject("JRO.JetEngine")
            ' Both paths are gstrDatabasePath plus the given name, so strSource and strDestination
            ' are file names inside that folder.
            jro.CompactDatabase("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & gstrDatabasePath & strSource & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD",
                                "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & gstrDatabasePath & strDestination & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
            ' Success is judged only by the destination file existing afterwards.
            Return IO.File.Exists(gstrDatabasePath & strDestination)
        Catch ex As Exception
            Return False
        End Try
    End Function

    'the PC's watchdog card: 30 = restart the PC unless told again within 30 minutes, 255 = off
    Friend Sub subWatchDog(ByVal intValue As Integer)
        Try
            ' A fresh card object is made on each call; any failure is ignored, so the caller
            ' cannot tell whether the timer was set.
            CreateObject("WatchDog.Card").SetTimer(intValue)
        Catch ex As Exception
        End Try
    End Sub

End Module
