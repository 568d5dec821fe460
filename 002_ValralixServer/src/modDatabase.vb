Imports System.Data.SqlClient
Imports System.Data.OleDb

''' <summary>
''' Holds the shared tables, connections and adapters for both database types. Only the adapters
''' matching gstrDBType are created, and the rest stay Nothing.
''' </summary>
Module modDatabase
    ''' <summary>
    ''' These settings must be filled before subSetirajConnectionString runs.
    ''' </summary>
    Friend gstSQLDatabase As New stSQLDatabase
    ''' <summary>
    ''' Shared Users table. subSetdaUsers names it garrTableNames(6), fills it through the Users
    ''' adapter and keys it on RedBr. It is created once with the module, so every later call works
    ''' on this same instance.
    ''' </summary>
    Friend gdtUsers As New DataTable
    ''' <summary>
    ''' Department rows, named garrTableNames(1). Its adapter's SELECT sorts by Name, so a fresh
    ''' fill comes back in name order.
    ''' </summary>
    Friend gdtDepartments As New DataTable
    ''' <summary>
    ''' Readers table, named garrTableNames(4). After the fill it also gets the in-memory Boolean
    ''' column LastTimeFailed, which none of the Readers commands read or write.
    ''' </summary>
    Friend gdtReaders As New DataTable
    ''' <summary>
    ''' Wiegand rows, named garrTableNames(7) and keyed on RedBr once subSetdaWiegand has run.
    ''' </summary>
    Friend gdtWiegand As New DataTable
    ''' <summary>
    ''' Access level rows, named garrTableNames(0) and keyed on RedBr by subSetdaAccessLevels.
    ''' </summary>
    Friend gdtAL As New DataTable
    ''' <summary>
    ''' Operator rows, named garrTableNames(2) and keyed on RedBr by subSetdaOperators.
    ''' </summary>
    Friend gdtOperators As New DataTable
    ''' <summary>
    ''' Reader type table. It is not read from the database. subSetdaReaderTypes builds its four
    ''' columns and rows from pipe-separated strings and names it "RType".
    ''' </summary>
    Friend gdtRType As New DataTable
    ''' <summary>
    ''' Holds Sistem rows. subSetdaSistem only builds the adapters for this table and does not fill,
    ''' name or key it.
    ''' </summary>
    Friend gdtSistem As New DataTable
    ''' <summary>
    ''' Event list loaded from NEvents.accdb by subSetdaEvents. It is keyed on Event and named
    ''' "Events1", and no command writes it back.
    ''' </summary>
    Friend gdtEvents As New DataTable
    ''' <summary>
    ''' UsersShadow rows. subSetdaUsersShadow only gives it the fixed name "UsersShadow" and builds
    ''' an update-only adapter for it.
    ''' </summary>
    Friend gdtUsersShadow As New DataTable
    ''' <summary>
    ''' Same four-column layout as gdtRType, built in memory by subSetdaDesktopReaderTypes and named
    ''' garrTableNames(10).
    ''' </summary>
    Friend gdtDesktopRType As New DataTable

    ''' <summary>
    ''' Connections start with empty strings. subSetirajConnectionString must run before any fill
    ''' uses them.
    ''' </summary>
    Friend gsqlConnection As New SqlConnection
    ''' <summary>
    ''' subSetirajConnectionString gives this the same text as gsqlConnection. None of the adapters
    ''' built in this module is bound to it.
    ''' </summary>
    Friend gsqlConnectionWrite As New SqlConnection
    Friend gsqlConnectionNastani As New OleDbConnection
    ''' <summary>
    ''' Every Access adapter here for the main database file is bound to this connection:
    ''' AccessLevels, Department, Operators, Portals, Readers, Sistem, Users, Wiegand and
    ''' UsersShadow. It is the only connection that the Access branch of subSetirajConnectionString
    ''' sets.
    ''' </summary>
    Friend gaccConnection As New OleDbConnection
    ''' <summary>
    ''' The Access Nastani adapter uses this connection. subSetirajConnectionString does not set its
    ''' string, so it must get one before that adapter opens it.
    ''' </summary>
    Friend gaccConnectionNastani As New OleDbConnection
    ''' <summary>
    ''' The Access SystemEvents insert adapter uses this connection instead of gaccConnection.
    ''' subSetirajConnectionString does not give it a string.
    ''' </summary>
    Friend gaccConnectionSystemEventsWrite As New OleDbConnection


    ''' <summary>
    ''' Each adapter stays Nothing until its subSetda sub runs with a matching gstrDBType.
    ''' </summary>
    Friend gsqldaAccessLevels As SqlDataAdapter
    ''' <summary>
    ''' Set by subSetdaDepartment when gstrDBType is "SQL".
    ''' </summary>
    Friend gsqldaDepartment As SqlDataAdapter
    Friend gsqldaEvents As SqlDataAdapter
    ''' <summary>
    ''' subSetdaNastani replaces this on each call, using the caller's SELECT text and an update
    ''' that writes only TAEvent.
    ''' </summary>
    Friend gsqldaNastani As SqlDataAdapter
    Friend gsqldaNastaniWrite As SqlDataAdapter
    Friend gsqldaOperators As SqlDataAdapter
    Friend gsqldaPortals As SqlDataAdapter
    Friend gsqldaReaders As SqlDataAdapter
    Friend gsqldaReaderTypes As SqlDataAdapter
    Friend gsqldaSistem As SqlDataAdapter
    Friend gsqldaUsers As SqlDataAdapter
    Friend gsqldaWiegand As SqlDataAdapter
    ''' <summary>
    ''' Update-only SQL adapter for UsersShadow. Rows are matched on UniqueRedBr instead of RedBr.
    ''' </summary>
    Friend gsqldaUsersShadow As SqlDataAdapter

    ''' <summary>
    ''' Set by subSetdaAccessLevels when gstrDBType is "Access". When it is "SQL" this stays Nothing
    ''' and gsqldaAccessLevels is used.
    ''' </summary>
    Friend gaccdaAccessLevels As OleDbDataAdapter
    Friend gaccdaDepartment As OleDbDataAdapter
    ''' <summary>
    ''' subSetdaNastani rebuilds this read-only adapter on each Access call.
    ''' </summary>
    Friend gaccdaNastani As OleDbDataAdapter
    Friend gaccdaNastaniWrite As OleDbDataAdapter
    Friend gaccdaOperators As OleDbDataAdapter
    Friend gaccdaPortals As OleDbDataAdapter
    Friend gaccdaReaders As OleDbDataAdapter
    Friend gaccdaReaderTypes As OleDbDataAdapter
    Friend gaccdaSistem As OleDbDataAdapter
    ''' <summary>
    ''' Users adapter for Access. Its parameters are added in the exact order of the ? marks, with F
    ''' and Q interleaved.
    ''' </summary>
    Friend gaccdaUsers As OleDbDataAdapter
    Friend gaccdaWiegand As OleDbDataAdapter
    ''' <summary>
    ''' Update-only Access adapter for UsersShadow, selecting rows with LastChange below 100.
    ''' </summary>
    Friend gaccdaUsersShadow As OleDbDataAdapter

    ''' <summary>
    ''' Insert-only adapter bound to gaccConnectionSystemEventsWrite, not to gaccConnection.
    ''' </summary>
    Friend gaccdaSystemEventsWrite As OleDbDataAdapter
    ''' <summary>
    ''' Insert-only SQL adapter for SystemEvents. Unlike the Access one, it shares gsqlConnection
    ''' with the other SQL adapters.
    ''' </summary>
    Friend gsqldaSystemEventsWrite As SqlDataAdapter

    ''' <summary>
    ''' Holds SQL Server connection settings as pairs. Each value has a matching _STRING field with
    ''' the text written before it. Nothing is quoted, so a value containing ";" starts another
    ''' setting.
    ''' </summary>
    Friend Structure stSQLDatabase
        ''' <summary>
        ''' Value placed third in the string, after DataSource and Port and before InitialCatalog.
        ''' </summary>
        Dim AttachDbFilename As String
        ''' <summary>
        ''' Placed after IntegratedSecurity. Its _STRING prefix must supply the ";" and key text
        ''' before it.
        ''' </summary>
        Dim ConnectTimeout As String
        ''' <summary>
        ''' First value in the built string. Its prefix DataSource_STRING is the only one that needs
        ''' no leading ";".
        ''' </summary>
        Dim DataSource As String
        ''' <summary>
        ''' Appended directly after DataSource with no separator of its own. For example,
        ''' Port_STRING "," and Port "1433" after "Data Source=srv" give "Data Source=srv,1433".
        ''' </summary>
        Dim Port As String
        ''' <summary>
        ''' Last value in the string, followed by the single closing ";".
        ''' </summary>
        Dim DBPassword As String
        ''' <summary>
        ''' Placed just before DBPassword, after Trusted_Connection.
        ''' </summary>
        Dim DBUser As String
        Dim InitialCatalog As String
        Dim IntegratedSecurity As String
        Dim SQLDBLocation As String
        Dim Trusted_Connection As String
        Dim UserInstance As String

        ''' <summary>
        ''' Each _STRING field holds everything written before its value: the key, the "=" and, for
        ''' every pair after the first, the ";" that ends the previous pair.
        ''' </summary>
        Dim AttachDbFilename_STRING As String
        Dim ConnectTimeout_STRING As String
        Dim DataSource_STRING As String
        Dim Port_STRING As String
        Dim DBPassword_STRING As String
        Dim DBUser_STRING As String
        Dim InitialCatalog_STRING As String
        Dim IntegratedSecurity_STRING As String
        Dim SQLDBLocation_STRING As String
        Dim Trusted_Connection_STRING As String
        Dim UserInstance_STRING As String

    End Structure

    ''' <summary>
    ''' An exact "Access" builds the OleDb string, and any other value builds the SQL Server
    ''' strings. The adapter setup subs only act on "Access" or "SQL", so any other value leaves
    ''' every adapter Nothing.
    ''' </summary>
    Friend Sub subSetirajConnectionString()
        ' gstrDBType is read once into a local, so the branch taken depends only on its value at
        ' the moment of the call.
        Dim strDBType As String = gstrDBType
        ' An empty or misspelled gstrDBType falls to Case Else and builds the SQL Server strings,
        ' even though no adapter sub will then build an adapter.
        Select Case strDBType
            Case "Access"
                ' gstrDatabasePath is joined straight to the file name, so it must end with a path
                ' separator. Only gaccConnection gets a string in this branch.
                gaccConnection.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                "Data Source=" & _
                gstrDatabasePath & _
                "BMSistem.accdb;" & _
                "Jet OLEDB:Database Password=" & _
                "YOUR_DB_PASSWORD" ' psw
            ' The Access connections are not touched in this branch, so gaccConnection keeps
            ' whatever string it had before.
            Case Else
                ' Each _STRING field holds the text placed before its value. Every separator must
                ' come from these fields, because only one ";" is added at the end. Leaving both
                ' parts of a pair empty drops that setting. Example: "Data Source=" & "srv" &
                ' ";Initial Catalog=" & "BM" & ";" gives "Data Source=srv;Initial Catalog=BM;".
                gsqlConnection.ConnectionString = gstSQLDatabase.DataSource_STRING & gstSQLDatabase.DataSource & _
                                                  gstSQLDatabase.Port_STRING & gstSQLDatabase.Port & _
                                                  gstSQLDatabase.AttachDbFilename_STRING & gstSQLDatabase.AttachDbFilename & _
                                                   gstSQLDatabase.InitialCatalog_STRING & gstSQLDatabase.InitialCatalog & _
                                                   gstSQLDatabase.IntegratedSecurity_STRING & gstSQLDatabase.IntegratedSecurity & _
                                                   gstSQLDatabase.ConnectTimeout_STRING & gstSQLDatabase.ConnectTimeout & _
                                                   gstSQLDatabase.UserInstance_STRING & gstSQLDatabase.UserInstance & _
                                                   gstSQLDatabase.Trusted_Connection_STRING & gstSQLDatabase.Trusted_Connection & _
                                                   gstSQLDatabase.DBUser_STRING & gstSQLDatabase.DBUser & _
                                                   gstSQLDatabase.DBPassword_STRING & gstSQLDatabase.DBPassword & ";"

                ' This gets the same string as gsqlConnection. It is a separate object, so opening
                ' or closing one does not change the state of the other.
                gsqlConnectionWrite.ConnectionString = gstSQLDatabase.DataSource_STRING & gstSQLDatabase.DataSource & _
                                                  gstSQLDatabase.Port_STRING & gstSQLDatabase.Port & _
                                                  gstSQLDatabase.AttachDbFilename_STRING & gstSQLDatabase.AttachDbFilename & _
                                                   gstSQLDatabase.InitialCatalog_STRING & gstSQLDatabase.InitialCatalog & _
                                                   gstSQLDatabase.IntegratedSecurity_STRING & gstSQLDatabase.IntegratedSecurity & _
                                                   gstSQLDatabase.ConnectTimeout_STRING & gstSQLDatabase.ConnectTimeout & _
                                                   gstSQLDatabase.UserInstance_STRING & gstSQLDatabase.UserInstance & _
                                                   gstSQLDatabase.Trusted_Connection_STRING & gstSQLDatabase.Trusted_Connection & _
                                                   gstSQLDatabase.DBUser_STRING & gstSQLDatabase.DBUser & _
                                                   gstSQLDatabase.DBPassword_STRING & gstSQLDatabase.DBPassword & ";"

        End Select
    End Sub

    ''' <summary>
    ''' Builds the AccessLevels adapter for the current gstrDBType, fills gdtAL and keys it on
    ''' RedBr. Each call replaces the adapter.
    ''' </summary>
    Friend Sub subSetdaAccessLevels()


        ' Only "Access" and "SQL" build an adapter. For any other value both adapter variables
        ' keep their earlier values, while the naming, fill call and key setting below still run.
        Select Case gstrDBType

            Case "Access"
                ' SELECT * loads every column of AccessLevels, so the table's columns follow the
                ' database layout.
                gaccdaAccessLevels = New OleDbDataAdapter("SELECT * FROM AccessLevels", gaccConnection)

                ' OleDb binds parameters by position and ignores their names, so the Add calls
                ' must follow the order of the ? marks in the statement.
                gaccdaAccessLevels.UpdateCommand = New OleDbCommand("UPDATE AccessLevels SET Name = ?, Tabela = ? WHERE RedBr = ?", gaccConnection)
                ' At most 50 characters of Name are sent. This is the first ? mark, so it must
                ' stay the first Add.
                gaccdaAccessLevels.UpdateCommand.Parameters.Add("@Name", OleDbType.VarWChar, 50, "Name")
                ' Size -1 leaves Tabela unbounded. On SqlClient, -1 sends nvarchar(max).
                gaccdaAccessLevels.UpdateCommand.Parameters.Add("@Tabela", OleDbType.VarWChar, -1, "Tabela")
                ' Parameters.Add returns the new parameter, which lets its source column and row
                ' version be set on the next lines. RedBr is the third ? mark, so this Add comes
                ' last.
                Dim paramAccRedBr As OleDbParameter = gaccdaAccessLevels.UpdateCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBr.SourceColumn = "RedBr"
                ' With the Original version, the WHERE uses RedBr as it was loaded. A row whose
                ' RedBr was edited in memory still updates the database row it came from.
                paramAccRedBr.SourceVersion = DataRowVersion.Original

                ' A deleted DataRow still holds its Original values, which is where the RedBr for
                ' this WHERE comes from.
                gaccdaAccessLevels.DeleteCommand = New OleDbCommand("DELETE FROM AccessLevels WHERE RedBr = ?", gaccConnection)
                Dim paramAccRedBrD As OleDbParameter = gaccdaAccessLevels.DeleteCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBrD.SourceColumn = "RedBr"
                paramAccRedBrD.SourceVersion = DataRowVersion.Original

                ' This insert returns no row, so the RedBr that Access assigns is not copied back
                ' into the DataRow.
                gaccdaAccessLevels.InsertCommand = New OleDbCommand("INSERT INTO AccessLevels (Name, Tabela) VALUES (?, ?)", gaccConnection)
                ' Only Name and Tabela are sent. RedBr is left for the database to assign.
                gaccdaAccessLevels.InsertCommand.Parameters.Add("@Name", OleDbType.VarWChar, 50, "Name")
                gaccdaAccessLevels.InsertCommand.Parameters.Add("@Tabela", OleDbType.VarWChar, -1, "Tabela")

            ' SqlClient binds @ names, so in this branch the parameter order need not follow the
            ' statement.
            Case "SQL"
                gsqldaAccessLevels = New SqlDataAdapter("SELECT * FROM AccessLevels", gsqlConnection)

                ' Same shape as the Access update. @RedBr takes the loaded value through its
                ' Original version, set below.
                gsqldaAccessLevels.UpdateCommand = New SqlCommand("UPDATE AccessLevels SET Name = @Name, Tabela = @Tabela WHERE RedBr = @RedBr", gsqlConnection)
                gsqldaAccessLevels.UpdateCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 50, "Name")
                gsqldaAccessLevels.UpdateCommand.Parameters.Add("@Tabela", SqlDbType.NVarChar, -1, "Tabela")
                Dim paramSqlRedBr As SqlParameter = gsqldaAccessLevels.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBr.SourceColumn = "RedBr"
                paramSqlRedBr.SourceVersion = DataRowVersion.Original

                ' Deletes by the RedBr the row had when it was loaded.
                gsqldaAccessLevels.DeleteCommand = New SqlCommand("DELETE FROM AccessLevels WHERE RedBr = @RedBr", gsqlConnection)
                Dim paramSqlRedBrD As SqlParameter = gsqldaAccessLevels.DeleteCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBrD.SourceColumn = "RedBr"
                paramSqlRedBrD.SourceVersion = DataRowVersion.Original

                ' The trailing SELECT returns the inserted row. The adapter copies it back into
                ' the DataRow, so the row picks up the RedBr and defaults that the database
                ' assigned.
                gsqldaAccessLevels.InsertCommand = New SqlCommand("INSERT INTO AccessLevels (Name, Tabela) " & _
                    "VALUES (@Name, @Tabela); " & _
                    "SELECT * FROM AccessLevels WHERE (RedBr = SCOPE_IDENTITY())", gsqlConnection)
                ' Name is limited to 50 characters here too, matching the Access branch.
                gsqldaAccessLevels.InsertCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 50, "Name")
                gsqldaAccessLevels.InsertCommand.Parameters.Add("@Tabela", SqlDbType.NVarChar, -1, "Tabela")

        End Select

        ' Table names come from garrTableNames. This sub uses index 0, and the other subs here use
        ' 1, 2, 4, 6, 7 and 10. The name is set before the fill call.
        gdtAL.TableName = garrTableNames(0)

      ' Both adapters are passed in. The one not built for gstrDBType is still Nothing.
      Call  subDatabaseFill_With_UTC_DateTime(gdtAL, gaccdaAccessLevels, gsqldaAccessLevels)

        ' This must follow the fill. gdtAL starts with no columns, so Columns("RedBr") would be
        ' Nothing before it.
        gdtAL.PrimaryKey = New DataColumn() {gdtAL.Columns("RedBr")}
    End Sub

    ''' <summary>
    ''' Builds the Department adapter, fills gdtDepartments and keys it on RedBr.
    ''' </summary>
    Friend Sub subSetdaDepartment()

        ' Same pattern as subSetdaAccessLevels: build the adapter for the current gstrDBType, name
        ' the table, fill it, then key it.
        Select Case gstrDBType
            Case "Access"
                ' ORDER BY only sets the order of the fill. Rows added later go to the end of the
                ' table.
                gaccdaDepartment = New OleDbDataAdapter("SELECT * FROM Department ORDER BY Name", gaccConnection)

                ' Two ? marks: Name first, RedBr second, matching the two Adds below.
                gaccdaDepartment.UpdateCommand = New OleDbCommand("UPDATE Department SET Name = ? WHERE RedBr = ?", gaccConnection)
                ' Department names are limited to 30 characters in update and insert alike.
                gaccdaDepartment.UpdateCommand.Parameters.Add("@Name", OleDbType.VarWChar, 30, "Name")
                ' RedBr binds to the second ? mark, so its Add must follow Name.
                Dim paramAccRedBr As OleDbParameter = gaccdaDepartment.UpdateCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBr.SourceColumn = "RedBr"
                paramAccRedBr.SourceVersion = DataRowVersion.Original

                ' Matches on the RedBr value as it was loaded.
                gaccdaDepartment.DeleteCommand = New OleDbCommand("DELETE FROM Department WHERE RedBr = ?", gaccConnection)
                Dim paramAccRedBrD As OleDbParameter = gaccdaDepartment.DeleteCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBrD.SourceColumn = "RedBr"
                paramAccRedBrD.SourceVersion = DataRowVersion.Original

                ' No trailing SELECT, so after an Access insert the DataRow keeps the RedBr it had
                ' in memory.
                gaccdaDepartment.InsertCommand = New OleDbCommand("INSERT INTO Department (Name) VALUES (?)", gaccConnection)
                gaccdaDepartment.InsertCommand.Parameters.Add("@Name", OleDbType.VarWChar, 30, "Name")


            ' The SQL branch uses the same sort and the same 30-character Name limit.
            Case "SQL"
                gsqldaDepartment = New SqlDataAdapter("SELECT * FROM Department ORDER BY Name", gsqlConnection)

                ' Only Name can change. RedBr is used just to find the row.
                gsqldaDepartment.UpdateCommand = New SqlCommand("UPDATE Department SET Name = @Name WHERE RedBr = @RedBr", gsqlConnection)
                gsqldaDepartment.UpdateCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 30, "Name")
                Dim paramSqlRedBr As SqlParameter = gsqldaDepartment.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBr.SourceColumn = "RedBr"
                paramSqlRedBr.SourceVersion = DataRowVersion.Original

                gsqldaDepartment.DeleteCommand = New SqlCommand("DELETE FROM Department WHERE RedBr = @RedBr", gsqlConnection)
                Dim paramSqlRedBrD As SqlParameter = gsqldaDepartment.DeleteCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBrD.SourceColumn = "RedBr"
                paramSqlRedBrD.SourceVersion = DataRowVersion.Original

                ' The trailing SELECT after SCOPE_IDENTITY returns the new row, and its RedBr is
                ' copied back into the DataRow.
                gsqldaDepartment.InsertCommand = New SqlCommand("INSERT INTO Department (Name) " & _
                    "VALUES (@Name); " & _
                    "SELECT * FROM Department WHERE (RedBr = SCOPE_IDENTITY())", gsqlConnection)
                gsqldaDepartment.InsertCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 30, "Name")

        End Select

        ' Index 1 of garrTableNames.
        gdtDepartments.TableName = garrTableNames(1)
        
        ' Both adapters are passed. The one not built for gstrDBType is still Nothing unless an
        ' earlier call set it.
        Call  subDatabaseFill_With_UTC_DateTime(gdtDepartments, gaccdaDepartment, gsqldaDepartment)

        ' Set after the fill, since the table has no RedBr column until then.
        gdtDepartments.PrimaryKey = New DataColumn() {gdtDepartments.Columns("RedBr")}
    End Sub

    ''' <summary>
    ''' Loads the event list from NEvents.accdb in the Database folder beside the executable. This
    ''' is apart from the main database and opened without a password. There are no commands, so the
    ''' table is read only.
    ''' </summary>
    Friend Sub subSetdaEvents()
        ' Local objects only. This sub does not use any of the module's shared connections.
        Dim EventsConnection As OleDbConnection
        Dim EventsDataAdapter As OleDbDataAdapter
        ' The path is the executable's folder plus "\Database\NEvents.accdb". It does not depend
        ' on gstrDatabasePath or gstrDBType, so this sub reads the same file under both database
        ' types.
        EventsConnection = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;" & _
                                               "Data Source=" & My.Application.Info.DirectoryPath & _
                                               "\Database\NEvents.accdb;")

       
        ' No commands are set, so the adapter can only fill. On a later call the table already has
        ' a key on Event, and Fill then refreshes rows with a matching Event instead of adding
        ' copies.
        EventsDataAdapter = New OleDbDataAdapter("SELECT * FROM Events", EventsConnection)

        ' Fill opens the closed connection and closes it again afterwards.
        EventsDataAdapter.Fill(gdtEvents)

        ' Event values must be unique. If the file holds a duplicate, setting this key throws.
        gdtEvents.PrimaryKey = New DataColumn() {gdtEvents.Columns("Event")}
        ' Named after the fill, unlike the other tables.
        gdtEvents.TableName = "Events1"

        ' Drops the local reference. The loaded rows stay in gdtEvents.
        EventsConnection = Nothing
    End Sub

    ''' <summary>
    ''' Sets up insert-only adapters for SystemEvents. Update with modified or deleted rows fails,
    ''' since only InsertCommand exists. Access uses its own gaccConnectionSystemEventsWrite, and
    ''' SQL shares gsqlConnection.
    ''' </summary>
    Friend Sub subSetdaSystemEventsWrite()
        ' Any exception while building the commands goes to the empty Catch, and the sub returns
        ' without building the rest.
        Try
            ' Other values of gstrDBType build nothing and leave both adapter variables unchanged.
            Select Case gstrDBType

                Case "Access"
                    ' The SELECT gives the adapter a command, but nothing is filled here.
                    gaccdaSystemEventsWrite = New OleDbDataAdapter("SELECT * FROM SystemEvents", gaccConnectionSystemEventsWrite)
                    ' Five ? marks in the order ItemRedBr, Event, Operator, Detail1 and
                    ' OperatorName. The Adds below follow that order.
                    gaccdaSystemEventsWrite.InsertCommand = New OleDbCommand("INSERT INTO SystemEvents (ItemRedBr, Event, Operator, Detail1, OperatorName) " & _
                                                                                    "VALUES (?, ?, ?, ?, ?)", gaccConnectionSystemEventsWrite)
                    ' Size is ignored for Integer, so the 4 has no effect on the value sent.
                    gaccdaSystemEventsWrite.InsertCommand.Parameters.Add("@ItemRedBr", OleDbType.Integer, 4, "ItemRedBr")
                    gaccdaSystemEventsWrite.InsertCommand.Parameters.Add("@Event", OleDbType.Integer, 4, "Event")
                    gaccdaSystemEventsWrite.InsertCommand.Parameters.Add("@Operator", OleDbType.Integer, 4, "Operator")
                    ' The sizes limit Detail1 to 50 characters and OperatorName to 20.
                    gaccdaSystemEventsWrite.InsertCommand.Parameters.Add("@Detail1", OleDbType.VarWChar, 50, "Detail1")
                    ' OperatorName is the fifth ? mark and must stay the last Add.
                    gaccdaSystemEventsWrite.InsertCommand.Parameters.Add("@OperatorName", OleDbType.VarWChar, 20, "OperatorName")

                ' The SQL branch binds by name. It has the same five columns and the same 50 and
                ' 20 character limits.
                Case "SQL"
                    ' Bound to gsqlConnection, the connection that the other SQL adapters use too.
                    gsqldaSystemEventsWrite = New SqlDataAdapter("SELECT * FROM SystemEvents", gsqlConnection)

                    gsqldaSystemEventsWrite.InsertCommand = New SqlCommand("INSERT INTO SystemEvents (ItemRedBr, Event, Operator, Detail1, OperatorName)" & _
                                                                                "VALUES (@ItemRedBr, @Event, @Operator, @Detail1, @OperatorName)", gsqlConnection)
                    ' The three integer columns are added first, matching the Access branch,
                    ' though order does not matter here.
                    gsqldaSystemEventsWrite.InsertCommand.Parameters.Add("@ItemRedBr", SqlDbType.Int, 4, "ItemRedBr")
                    gsqldaSystemEventsWrite.InsertCommand.Parameters.Add("@Event", SqlDbType.Int, 4, "Event")
                    gsqldaSystemEventsWrite.InsertCommand.Parameters.Add("@Operator", SqlDbType.Int, 4, "Operator")
                    gsqldaSystemEventsWrite.InsertCommand.Parameters.Add("@Detail1", SqlDbType.NVarChar, 50, "Detail1")
                    gsqldaSystemEventsWrite.InsertCommand.Parameters.Add("@OperatorName", SqlDbType.NVarChar, 20, "OperatorName")

            End Select

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' strFilter is the complete SELECT text handed to the adapter, not just a condition. Each call
    ''' replaces the previous adapter, and nothing is filled here.
    ''' </summary>
    Friend Sub subSetdaNastani(ByVal strFilter As String)
        ' Other values of gstrDBType leave both Nastani adapters as they were.
        Select Case gstrDBType
            Case "Access"
                ' The Access adapter gets no UpdateCommand, so it can only read.
                gaccdaNastani = New OleDbDataAdapter(strFilter, gaccConnectionNastani)

            Case "SQL"
                ' The caller's text becomes the select command as given. Any WHERE or ORDER BY
                ' must already be in it.
                gsqldaNastani = New SqlDataAdapter(strFilter, gsqlConnection)

                ' Only TAEvent is written back. Changes to other columns of these rows are not
                ' saved.
                gsqldaNastani.UpdateCommand = New SqlCommand("UPDATE Nastani SET TAEvent = @TAEvent WHERE RedBr = @RedBr", gsqlConnection)
                ' TAEvent must fit a SmallInt, -32768 to 32767.
                gsqldaNastani.UpdateCommand.Parameters.Add("@TAEvent", SqlDbType.SmallInt, 2, "TAEvent")
                ' RedBr locates the row to change, using the value loaded by the caller's SELECT.
                ' That SELECT must therefore return RedBr and TAEvent.
                Dim paramSqlRedBr As SqlParameter = gsqldaNastani.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBr.SourceColumn = "RedBr"
                paramSqlRedBr.SourceVersion = DataRowVersion.Original

        End Select
    End Sub

    ''' <summary>
    ''' Builds the Operators adapter, fills gdtOperators and keys it on RedBr.
    ''' </summary>
    Friend Sub subSetdaOperators()

        ' Same build, name, fill and key pattern as the other table subs.
        Select Case gstrDBType
            Case "Access"
                ' The whole Operators table is loaded, with every column.
                gaccdaOperators = New OleDbDataAdapter("SELECT * FROM Operators", gaccConnection)

                ' Five ? marks: Name, Lozinka, Style, Shadow and then RedBr. The Adds follow that
                ' order.
                gaccdaOperators.UpdateCommand = New OleDbCommand("UPDATE Operators SET Name = ?, Lozinka = ?, Style = ?, Shadow = ? WHERE RedBr = ?", gaccConnection)
                ' Name is limited to 20 characters on update and insert.
                gaccdaOperators.UpdateCommand.Parameters.Add("@Name", OleDbType.VarWChar, 20, "Name")
                ' Lozinka is limited to 8 characters.
                gaccdaOperators.UpdateCommand.Parameters.Add("@Lozinka", OleDbType.VarWChar, 8, "Lozinka")
                ' Style takes up to 250 characters.
                gaccdaOperators.UpdateCommand.Parameters.Add("@Style", OleDbType.VarWChar, 250, "Style")
                ' Shadow is a byte, 0 to 255.
                gaccdaOperators.UpdateCommand.Parameters.Add("@Shadow", OleDbType.UnsignedTinyInt, 1, "Shadow")
                ' RedBr is the fifth ? mark and binds to the value loaded from the database.
                Dim paramAccRedBr As OleDbParameter = gaccdaOperators.UpdateCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBr.SourceColumn = "RedBr"
                paramAccRedBr.SourceVersion = DataRowVersion.Original

                ' Deletes by the original RedBr.
                gaccdaOperators.DeleteCommand = New OleDbCommand("DELETE FROM Operators WHERE RedBr = ?", gaccConnection)
                Dim paramAccRedBrD As OleDbParameter = gaccdaOperators.DeleteCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBrD.SourceColumn = "RedBr"
                paramAccRedBrD.SourceVersion = DataRowVersion.Original

                ' A new operator gets only Name and Lozinka. Style and Shadow keep database
                ' defaults until a later update.
                gaccdaOperators.InsertCommand = New OleDbCommand("INSERT INTO Operators (Name, Lozinka) VALUES (?, ?)", gaccConnection)
                ' Two ? marks, Name then Lozinka, with the same lengths as the update.
                gaccdaOperators.InsertCommand.Parameters.Add("@Name", OleDbType.VarWChar, 20, "Name")
                gaccdaOperators.InsertCommand.Parameters.Add("@Lozinka", OleDbType.VarWChar, 8, "Lozinka")

            ' The SQL branch mirrors the Access columns and lengths. TinyInt matches the Access
            ' Shadow range of 0 to 255.
            Case "SQL"
                ' Loads every column of Operators through gsqlConnection.
                gsqldaOperators = New SqlDataAdapter("SELECT * FROM Operators", gsqlConnection)

                ' All four editable columns are written on each update. RedBr only selects the
                ' row.
                gsqldaOperators.UpdateCommand = New SqlCommand("UPDATE Operators SET Name = @Name, Lozinka = @Lozinka, Style = @Style, Shadow = @Shadow WHERE RedBr = @RedBr", gsqlConnection)
                gsqldaOperators.UpdateCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 20, "Name")
                gsqldaOperators.UpdateCommand.Parameters.Add("@Lozinka", SqlDbType.NVarChar, 8, "Lozinka")
                gsqldaOperators.UpdateCommand.Parameters.Add("@Style", SqlDbType.NVarChar, 250, "Style")
                ' TinyInt, so a Shadow value outside 0 to 255 cannot be sent.
                gsqldaOperators.UpdateCommand.Parameters.Add("@Shadow", SqlDbType.TinyInt, 1, "Shadow")
                Dim paramSqlRedBr As SqlParameter = gsqldaOperators.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBr.SourceColumn = "RedBr"
                paramSqlRedBr.SourceVersion = DataRowVersion.Original

                gsqldaOperators.DeleteCommand = New SqlCommand("DELETE FROM Operators WHERE RedBr = @RedBr", gsqlConnection)
                Dim paramSqlRedBrD As SqlParameter = gsqldaOperators.DeleteCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBrD.SourceColumn = "RedBr"
                paramSqlRedBrD.SourceVersion = DataRowVersion.Original

                ' The trailing SELECT copies the new RedBr and the database defaults for Style and
                ' Shadow back into the DataRow.
                gsqldaOperators.InsertCommand = New SqlCommand("INSERT INTO Operators (Name, Lozinka) " & _
                    "VALUES (@Name, @Lozinka); " & _
                    "SELECT * FROM Operators WHERE (RedBr = SCOPE_IDENTITY())", gsqlConnection)
                gsqldaOperators.InsertCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 20, "Name")
                gsqldaOperators.InsertCommand.Parameters.Add("@Lozinka", SqlDbType.NVarChar, 8, "Lozinka")

        End Select

        ' Index 2 of garrTableNames.
        gdtOperators.TableName = garrTableNames(2)

      ' Both adapters go to the fill call, as in the other table subs.
      Call  subDatabaseFill_With_UTC_DateTime(gdtOperators, gaccdaOperators, gsqldaOperators)

        ' Set after the fill, when the RedBr column is present.
        gdtOperators.PrimaryKey = New DataColumn() {gdtOperators.Columns("RedBr")}
    End Sub

    ''' <summary>
    ''' Builds the Portals adapter only. No fill, table name or key is set here.
    ''' </summary>
    Friend Sub subSetdaPortals()

        ' Any other gstrDBType leaves both Portals adapters unchanged.
        Select Case gstrDBType
            Case "Access"
                ' Loads every column of Portals. The caller must fill a table with this adapter
                ' itself.
                gaccdaPortals = New OleDbDataAdapter("SELECT * FROM Portals", gaccConnection)

                ' Seven ? marks: six SET fields and RedBr. The Adds below follow that order.
                gaccdaPortals.UpdateCommand = New OleDbCommand("UPDATE Portals SET Name = ?, Network = ?, Com = ?, IP = ?, Port = ?, ResponseTime = ? WHERE RedBr = ?", gaccConnection)
                gaccdaPortals.UpdateCommand.Parameters.Add("@Name", OleDbType.VarWChar, 30, "Name")
                ' Network is a yes/no value.
                gaccdaPortals.UpdateCommand.Parameters.Add("@Network", OleDbType.Boolean, 1, "Network")
                ' Com is limited to 5 characters.
                gaccdaPortals.UpdateCommand.Parameters.Add("@Com", OleDbType.VarWChar, 5, "Com")
                ' IP takes up to 40 characters.
                gaccdaPortals.UpdateCommand.Parameters.Add("@IP", OleDbType.VarWChar, 40, "IP")
                ' Port and ResponseTime are 32-bit integers.
                gaccdaPortals.UpdateCommand.Parameters.Add("@Port", OleDbType.Integer, 4, "Port")
                gaccdaPortals.UpdateCommand.Parameters.Add("@ResponseTime", OleDbType.Integer, 4, "ResponseTime")

                ' RedBr is the seventh ? mark and uses the loaded value.
                Dim paramAccRedBr As OleDbParameter = gaccdaPortals.UpdateCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBr.SourceColumn = "RedBr"
                paramAccRedBr.SourceVersion = DataRowVersion.Original

                ' Deletes by the original RedBr.
                gaccdaPortals.DeleteCommand = New OleDbCommand("DELETE FROM Portals WHERE RedBr = ?", gaccConnection)
                Dim paramAccRedBrD As OleDbParameter = gaccdaPortals.DeleteCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBrD.SourceColumn = "RedBr"
                paramAccRedBrD.SourceVersion = DataRowVersion.Original

                ' Six ? marks in the same order as the SET list, without RedBr, which the database
                ' assigns.
                gaccdaPortals.InsertCommand = New OleDbCommand("INSERT INTO Portals (Name, Network, Com, IP, Port, ResponseTime) VALUES (?, ?, ?, ?, ?, ?)", gaccConnection)
                gaccdaPortals.InsertCommand.Parameters.Add("@Name", OleDbType.VarWChar, 30, "Name")
                gaccdaPortals.InsertCommand.Parameters.Add("@Network", OleDbType.Boolean, 1, "Network")
                gaccdaPortals.InsertCommand.Parameters.Add("@Com", OleDbType.VarWChar, 5, "Com")
                gaccdaPortals.InsertCommand.Parameters.Add("@IP", OleDbType.VarWChar, 40, "IP")
                gaccdaPortals.InsertCommand.Parameters.Add("@Port", OleDbType.Integer, 4, "Port")
                gaccdaPortals.InsertCommand.Parameters.Add("@ResponseTime", OleDbType.Integer, 4, "ResponseTime")

            ' Same columns and lengths as Access. Bit replaces Boolean for Network.
            Case "SQL"
                ' Bound to gsqlConnection like the other SQL adapters.
                gsqldaPortals = New SqlDataAdapter("SELECT * FROM Portals", gsqlConnection)

                ' RedBr selects the row, and the six other columns are always overwritten.
                gsqldaPortals.UpdateCommand = New SqlCommand("UPDATE Portals SET Name = @Name, Network = @Network, Com = @Com, IP = @IP, Port = @Port, ResponseTime = @ResponseTime WHERE RedBr = @RedBr", gsqlConnection)
                gsqldaPortals.UpdateCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 30, "Name")
                ' Bit takes the yes/no value of Network.
                gsqldaPortals.UpdateCommand.Parameters.Add("@Network", SqlDbType.Bit, 1, "Network")
                gsqldaPortals.UpdateCommand.Parameters.Add("@Com", SqlDbType.NVarChar, 5, "Com")
                gsqldaPortals.UpdateCommand.Parameters.Add("@IP", SqlDbType.NVarChar, 40, "IP")
                gsqldaPortals.UpdateCommand.Parameters.Add("@Port", SqlDbType.Int, 4, "Port")
                gsqldaPortals.UpdateCommand.Parameters.Add("@ResponseTime", SqlDbType.Int, 4, "ResponseTime")
                Dim paramSqlRedBr As SqlParameter = gsqldaPortals.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBr.SourceColumn = "RedBr"
                paramSqlRedBr.SourceVersion = DataRowVersion.Original

                gsqldaPortals.DeleteCommand = New SqlCommand("DELETE FROM Portals WHERE RedBr = @RedBr", gsqlConnection)
                Dim paramSqlRedBrD As SqlParameter = gsqldaPortals.DeleteCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBrD.SourceColumn = "RedBr"
                paramSqlRedBrD.SourceVersion = DataRowVersion.Original

                ' The trailing SELECT returns the new row, so its RedBr is copied back into the
                ' DataRow.
                gsqldaPortals.InsertCommand = New SqlCommand("INSERT INTO Portals (Name, Network, Com, IP, Port, ResponseTime) " & _
                    "VALUES (@Name, @Network, @Com, @IP, @Port, @ResponseTime); " & _
                    "SELECT * FROM Portals WHERE (RedBr = SCOPE_IDENTITY())", gsqlConnection)
                gsqldaPortals.InsertCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 30, "Name")
                gsqldaPortals.InsertCommand.Parameters.Add("@Network", SqlDbType.Bit, 1, "Network")
                gsqldaPortals.InsertCommand.Parameters.Add("@Com", SqlDbType.NVarChar, 5, "Com")
                gsqldaPortals.InsertCommand.Parameters.Add("@IP", SqlDbType.NVarChar, 40, "IP")
                gsqldaPortals.InsertCommand.Parameters.Add("@Port", SqlDbType.Int, 4, "Port")
                gsqldaPortals.InsertCommand.Parameters.Add("@ResponseTime", SqlDbType.Int, 4, "ResponseTime")

        End Select

        
    End Sub

    ''' <summary>
    ''' Builds the Readers adapter, fills gdtReaders, keys it on RedBr and adds the in-memory
    ''' LastTimeFailed column.
    ''' </summary>
    Friend Sub subSetdaReaders()

        ' Same build, name, fill and key pattern, plus an extra in-memory column at the end.
        Select Case gstrDBType
            Case "Access"
                ' Loads every column of Readers.
                gaccdaReaders = New OleDbDataAdapter("SELECT * FROM Readers", gaccConnection)

                ' There are 19 SET fields plus RedBr, all positional. Any column added to the
                ' statement needs its Add call in the same place.
                gaccdaReaders.UpdateCommand = New OleDbCommand("UPDATE Readers SET Serial = ?, Name = ?,  WType = ?, Type = ?, BuzzerLevel = ?, SendWrongFinger = ?, WrongFingerID = ?, SendWrongKeycode = ?, WrongKeycodeID = ?, ASendWiegand = ?, BSendWiegand = ?, AID = ?, BID = ?, EntryMode = ?, Portal = ?, SecurityLevel = ?, Sensitivity = ?, Backlight = ?, WiegandOutput = ? WHERE RedBr = ?", gaccConnection)
                ' Serial is limited to 9 characters.
                gaccdaReaders.UpdateCommand.Parameters.Add("@Serial", OleDbType.VarWChar, 9, "Serial")
                gaccdaReaders.UpdateCommand.Parameters.Add("@Name", OleDbType.VarWChar, 30, "Name")
                ' WType and Portal are 32-bit integers, not bytes.
                gaccdaReaders.UpdateCommand.Parameters.Add("@WType", OleDbType.Integer, 4, "WType")
                ' UnsignedTinyInt fields take 0 to 255.
                gaccdaReaders.UpdateCommand.Parameters.Add("@Type", OleDbType.UnsignedTinyInt, 1, "Type")
                gaccdaReaders.UpdateCommand.Parameters.Add("@BuzzerLevel", OleDbType.UnsignedTinyInt, 1, "BuzzerLevel")
                ' The Send flags are yes/no values.
                gaccdaReaders.UpdateCommand.Parameters.Add("@SendWrongFinger", OleDbType.Boolean, 1, "SendWrongFinger")
                ' WrongFingerID, WrongKeycodeID, AID and BID are limited to 10 characters each.
                gaccdaReaders.UpdateCommand.Parameters.Add("@WrongFingerID", OleDbType.VarWChar, 10, "WrongFingerID")
                gaccdaReaders.UpdateCommand.Parameters.Add("@SendWrongKeycode", OleDbType.Boolean, 1, "SendWrongKeycode")
                gaccdaReaders.UpdateCommand.Parameters.Add("@WrongKeycodeID", OleDbType.VarWChar, 10, "WrongKeycodeID")
                gaccdaReaders.UpdateCommand.Parameters.Add("@ASendWiegand", OleDbType.Boolean, 1, "ASendWiegand")
                gaccdaReaders.UpdateCommand.Parameters.Add("@BSendWiegand", OleDbType.Boolean, 1, "BSendWiegand")
                gaccdaReaders.UpdateCommand.Parameters.Add("@AID", OleDbType.VarWChar, 10, "AID")
                gaccdaReaders.UpdateCommand.Parameters.Add("@BID", OleDbType.VarWChar, 10, "BID")
                gaccdaReaders.UpdateCommand.Parameters.Add("@EntryMode", OleDbType.UnsignedTinyInt, 1, "EntryMode")
                ' Portal is an Integer, so it can hold values above the byte range of the other
                ' settings.
                gaccdaReaders.UpdateCommand.Parameters.Add("@Portal", OleDbType.Integer, 4, "Portal")
                gaccdaReaders.UpdateCommand.Parameters.Add("@SecurityLevel", OleDbType.UnsignedTinyInt, 1, "SecurityLevel")
                gaccdaReaders.UpdateCommand.Parameters.Add("@Sensitivity", OleDbType.UnsignedTinyInt, 1, "Sensitivity")
                gaccdaReaders.UpdateCommand.Parameters.Add("@Backlight", OleDbType.UnsignedTinyInt, 1, "Backlight")
                gaccdaReaders.UpdateCommand.Parameters.Add("@WiegandOutput", OleDbType.UnsignedTinyInt, 1, "WiegandOutput")
              
                ' RedBr is the 20th ? mark and binds to the loaded value.
                Dim paramAccRedBr As OleDbParameter = gaccdaReaders.UpdateCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBr.SourceColumn = "RedBr"
                paramAccRedBr.SourceVersion = DataRowVersion.Original

                ' Deletes by the original RedBr.
                gaccdaReaders.DeleteCommand = New OleDbCommand("DELETE FROM Readers WHERE RedBr = ?", gaccConnection)
                Dim paramAccRedBrD As OleDbParameter = gaccdaReaders.DeleteCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBrD.SourceColumn = "RedBr"
                paramAccRedBrD.SourceVersion = DataRowVersion.Original

                ' This statement has 19 ? marks, and the Add calls below must follow the same
                ' column order.
                gaccdaReaders.InsertCommand = New OleDbCommand("INSERT INTO Readers (Serial, Name,  WType, Type, BuzzerLevel, SendWrongFinger, WrongFingerID, SendWrongKeycode, WrongKeycodeID, ASendWiegand, BSendWiegand, AID, BID, EntryMode, Portal, SecurityLevel, Sensitivity, Backlight, WiegandOutput) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ? ,?, ?, ?, ?, ?, ?, ?, ?, ?)", gaccConnection)
                ' The first Add fills the first ? mark. Each following Add must keep the column
                ' order of the INSERT list.
                gaccdaReaders.InsertCommand.Parameters.Add("@Serial", OleDbType.VarWChar, 9, "Serial")
                gaccdaReaders.InsertCommand.Parameters.Add("@Name", OleDbType.VarWChar, 30, "Name")
                gaccdaReaders.InsertCommand.Parameters.Add("@WType", OleDbType.Integer, 4, "WType")
                gaccdaReaders.InsertCommand.Parameters.Add("@Type", OleDbType.UnsignedTinyInt, 1, "Type")
                gaccdaReaders.InsertCommand.Parameters.Add("@BuzzerLevel", OleDbType.UnsignedTinyInt, 1, "BuzzerLevel")
                gaccdaReaders.InsertCommand.Parameters.Add("@SendWrongFinger", OleDbType.Boolean, 1, "SendWrongFinger")
                gaccdaReaders.InsertCommand.Parameters.Add("@WrongFingerID", OleDbType.VarWChar, 10, "WrongFingerID")
                gaccdaReaders.InsertCommand.Parameters.Add("@SendWrongKeycode", OleDbType.Boolean, 1, "SendWrongKeycode")
                gaccdaReaders.InsertCommand.Parameters.Add("@WrongKeycodeID", OleDbType.VarWChar, 10, "WrongKeycodeID")
                gaccdaReaders.InsertCommand.Parameters.Add("@ASendWiegand", OleDbType.Boolean, 1, "ASendWiegand")
                gaccdaReaders.InsertCommand.Parameters.Add("@BSendWiegand", OleDbType.Boolean, 1, "BSendWiegand")
                gaccdaReaders.InsertCommand.Parameters.Add("@AID", OleDbType.VarWChar, 10, "AID")
                gaccdaReaders.InsertCommand.Parameters.Add("@BID", OleDbType.VarWChar, 10, "BID")
                gaccdaReaders.InsertCommand.Parameters.Add("@EntryMode", OleDbType.UnsignedTinyInt, 1, "EntryMode")
                gaccdaReaders.InsertCommand.Parameters.Add("@Portal", OleDbType.Integer, 4, "Portal")
                gaccdaReaders.InsertCommand.Parameters.Add("@SecurityLevel", OleDbType.UnsignedTinyInt, 1, "SecurityLevel")
                gaccdaReaders.InsertCommand.Parameters.Add("@Sensitivity", OleDbType.UnsignedTinyInt, 1, "Sensitivity")
                gaccdaReaders.InsertCommand.Parameters.Add("@Backlight", OleDbType.UnsignedTinyInt, 1, "Backlight")
                gaccdaReaders.InsertCommand.Parameters.Add("@WiegandOutput", OleDbType.UnsignedTinyInt, 1, "WiegandOutput")

            ' The SQL branch uses the same column set, with TinyInt for the byte fields and Bit
            ' for the flags.
            Case "SQL"
                ' Loads every Readers column through gsqlConnection.
                gsqldaReaders = New SqlDataAdapter("SELECT * FROM Readers", gsqlConnection)

                ' The 19 named parameters below can be added in any order. RedBr only locates the
                ' row.
                gsqldaReaders.UpdateCommand = New SqlCommand("UPDATE Readers SET Serial = @Serial, Name = @Name, WType = @WType, Type = @Type, BuzzerLevel = @BuzzerLevel, SendWrongFinger = @SendWrongFinger, WrongFingerID = @WrongFingerID, SendWrongKeycode = @SendWrongKeycode, WrongKeycodeID = @WrongKeycodeID, ASendWiegand = @ASendWiegand, BSendWiegand = @BSendWiegand, AID = @AID, BID = @BID, EntryMode = @EntryMode, Portal = @Portal, SecurityLevel = @SecurityLevel, Sensitivity = @Sensitivity, Backlight = @Backlight, WiegandOutput = @WiegandOutput WHERE RedBr = @RedBr", gsqlConnection)
                gsqldaReaders.UpdateCommand.Parameters.Add("@Serial", SqlDbType.NVarChar, 9, "Serial")
                gsqldaReaders.UpdateCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 30, "Name")
                gsqldaReaders.UpdateCommand.Parameters.Add("@WType", SqlDbType.Int, 4, "WType")
                gsqldaReaders.UpdateCommand.Parameters.Add("@Type", SqlDbType.TinyInt, 1, "Type")
                gsqldaReaders.UpdateCommand.Parameters.Add("@BuzzerLevel", SqlDbType.TinyInt, 1, "BuzzerLevel")
                gsqldaReaders.UpdateCommand.Parameters.Add("@SendWrongFinger", SqlDbType.Bit, 1, "SendWrongFinger")
                gsqldaReaders.UpdateCommand.Parameters.Add("@WrongFingerID", SqlDbType.NVarChar, 10, "WrongFingerID")
                gsqldaReaders.UpdateCommand.Parameters.Add("@SendWrongKeycode", SqlDbType.Bit, 1, "SendWrongKeycode")
                gsqldaReaders.UpdateCommand.Parameters.Add("@WrongKeycodeID", SqlDbType.NVarChar, 10, "WrongKeycodeID")
                gsqldaReaders.UpdateCommand.Parameters.Add("@ASendWiegand", SqlDbType.Bit, 1, "ASendWiegand")
                gsqldaReaders.UpdateCommand.Parameters.Add("@BSendWiegand", SqlDbType.Bit, 1, "BSendWiegand")
                gsqldaReaders.UpdateCommand.Parameters.Add("@AID", SqlDbType.NVarChar, 10, "AID")
                gsqldaReaders.UpdateCommand.Parameters.Add("@BID", SqlDbType.NVarChar, 10, "BID")
                gsqldaReaders.UpdateCommand.Parameters.Add("@EntryMode", SqlDbType.TinyInt, 1, "EntryMode")
                gsqldaReaders.UpdateCommand.Parameters.Add("@Portal", SqlDbType.Int, 4, "Portal")
                gsqldaReaders.UpdateCommand.Parameters.Add("@SecurityLevel", SqlDbType.TinyInt, 1, "SecurityLevel")
                gsqldaReaders.UpdateCommand.Parameters.Add("@Sensitivity", SqlDbType.TinyInt, 1, "Sensitivity")
                gsqldaReaders.UpdateCommand.Parameters.Add("@Backlight", SqlDbType.TinyInt, 1, "Backlight")
                gsqldaReaders.UpdateCommand.Parameters.Add("@WiegandOutput", SqlDbType.TinyInt, 1, "WiegandOutput")

                ' Binds the WHERE to the RedBr value as loaded.
                Dim paramSqlRedBr As SqlParameter = gsqldaReaders.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBr.SourceColumn = "RedBr"
                paramSqlRedBr.SourceVersion = DataRowVersion.Original

                gsqldaReaders.DeleteCommand = New SqlCommand("DELETE FROM Readers WHERE RedBr = @RedBr", gsqlConnection)
                Dim paramSqlRedBrD As SqlParameter = gsqldaReaders.DeleteCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBrD.SourceColumn = "RedBr"
                paramSqlRedBrD.SourceVersion = DataRowVersion.Original

                ' The trailing SELECT copies the database-assigned RedBr back into the new
                ' DataRow.
                gsqldaReaders.InsertCommand = New SqlCommand("INSERT INTO Readers (Serial, Name,  WType, Type, BuzzerLevel, SendWrongFinger, WrongFingerID, SendWrongKeycode, WrongKeycodeID, ASendWiegand, BSendWiegand, AID, BID, EntryMode, Portal, SecurityLevel, Sensitivity, Backlight, WiegandOutput) " & _
                    "VALUES (@Serial, @Name,  @WType, @Type, @BuzzerLevel, @SendWrongFinger, @WrongFingerID, @SendWrongKeycode, @WrongKeycodeID, @ASendWiegand, @BSendWiegand, @AID, @BID, @EntryMode, @Portal, @SecurityLevel, @Sensitivity, @Backlight, @WiegandOutput); " & _
                    "SELECT * FROM Readers WHERE (RedBr = SCOPE_IDENTITY())", gsqlConnection)
                gsqldaReaders.InsertCommand.Parameters.Add("@Serial", SqlDbType.NVarChar, 9, "Serial")
                gsqldaReaders.InsertCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 30, "Name")
                gsqldaReaders.InsertCommand.Parameters.Add("@WType", SqlDbType.Int, 4, "WType")
                gsqldaReaders.InsertCommand.Parameters.Add("@Type", SqlDbType.TinyInt, 1, "Type")
                gsqldaReaders.InsertCommand.Parameters.Add("@BuzzerLevel", SqlDbType.TinyInt, 1, "BuzzerLevel")
                gsqldaReaders.InsertCommand.Parameters.Add("@SendWrongFinger", SqlDbType.Bit, 1, "SendWrongFinger")
                gsqldaReaders.InsertCommand.Parameters.Add("@WrongFingerID", SqlDbType.NVarChar, 10, "WrongFingerID")
                gsqldaReaders.InsertCommand.Parameters.Add("@SendWrongKeycode", SqlDbType.Bit, 1, "SendWrongKeycode")
                gsqldaReaders.InsertCommand.Parameters.Add("@WrongKeycodeID", SqlDbType.NVarChar, 10, "WrongKeycodeID")
                gsqldaReaders.InsertCommand.Parameters.Add("@ASendWiegand", SqlDbType.Bit, 1, "ASendWiegand")
                gsqldaReaders.InsertCommand.Parameters.Add("@BSendWiegand", SqlDbType.Bit, 1, "BSendWiegand")
                gsqldaReaders.InsertCommand.Parameters.Add("@AID", SqlDbType.NVarChar, 10, "AID")
                gsqldaReaders.InsertCommand.Parameters.Add("@BID", SqlDbType.NVarChar, 10, "BID")
                gsqldaReaders.InsertCommand.Parameters.Add("@EntryMode", SqlDbType.TinyInt, 1, "EntryMode")
                gsqldaReaders.InsertCommand.Parameters.Add("@Portal", SqlDbType.Int, 4, "Portal")
                gsqldaReaders.InsertCommand.Parameters.Add("@SecurityLevel", SqlDbType.TinyInt, 1, "SecurityLevel")
                gsqldaReaders.InsertCommand.Parameters.Add("@Sensitivity", SqlDbType.TinyInt, 1, "Sensitivity")
                gsqldaReaders.InsertCommand.Parameters.Add("@Backlight", SqlDbType.TinyInt, 1, "Backlight")
                gsqldaReaders.InsertCommand.Parameters.Add("@WiegandOutput", SqlDbType.TinyInt, 1, "WiegandOutput")

        End Select

        ' Index 4 of garrTableNames.
        gdtReaders.TableName = garrTableNames(4)

        ' Fills gdtReaders before the key and the extra column are added.
        Call  subDatabaseFill_With_UTC_DateTime(gdtReaders, gaccdaReaders, gsqldaReaders)

        ' Keyed after the fill, when the RedBr column exists. LastTimeFailed is added after the
        ' key.
        gdtReaders.PrimaryKey = New DataColumn() {gdtReaders.Columns("RedBr")}

        ' LastTimeFailed exists only in memory. No command reads it, so it is never saved. A
        ' second call to this sub fails here, because the shared table already has the column.
        gdtReaders.Columns.Add("LastTimeFailed", Type.GetType("System.Boolean"))

        ' Only rows loaded by the fill get False. Rows added later hold DBNull until set.
        For Each dr As DataRow In gdtReaders.Rows
            ' Assigning a value marks each row Modified. A later Update would then send these rows
            ' back unchanged in their database columns.
            dr.Item("LastTimeFailed") = False
        Next
    End Sub

    ''' <summary>
    ''' The list is only read and never reassigned, so ByRef leaves the caller's variable unchanged.
    ''' </summary>
    Friend Sub subSetdaReaderTypes(ByRef listReaderNames As List(Of String))
        ' Under On Error Resume Next a failing statement is skipped. A non-numeric, empty or
        ' duplicate RedBr makes Rows.Add fail, so that entry is dropped. A non-numeric PCode only
        ' leaves PCode as DBNull and the row is still added.
        On Error Resume Next
        ' Despite the name, this holds each whole entry string from the list, not just its RedBr.
        Dim RedbrTemp As String
        Dim arrReaderTypes() As String

        ' The name is the fixed text "RType", unlike the desktop version, which takes it from
        ' garrTableNames.
        gdtRType.TableName = "RType"
        ' On a second call these Adds fail and are skipped. Rows are then appended to the existing
        ' table, and entries whose RedBr is already present are dropped.
        gdtRType.Columns.Add("RedBr", Type.GetType("System.Int32"))
        ' Name and WebLink are strings, and RedBr and PCode are Int32.
        gdtRType.Columns.Add("Name", Type.GetType("System.String"))
        gdtRType.Columns.Add("PCode", Type.GetType("System.Int32"))
        gdtRType.Columns.Add("WebLink", Type.GetType("System.String"))
        ' With RedBr as the key, Rows.Add rejects a second entry with the same RedBr, and under
        ' Resume Next that entry is dropped.
        gdtRType.PrimaryKey = New System.Data.DataColumn() {gdtRType.Columns("RedBr")}

        ' An empty list leaves the table with its columns and no rows.
        For Each RedbrTemp In listReaderNames

            ' Each entry has the form RedBr|Name|PCode, optionally followed by |WebLink. For
            ' example, "3|R2|12|x" gives RedBr 3, Name "R2", PCode 12 and WebLink "x".
            arrReaderTypes = Split(RedbrTemp, "|")

          
            ' Entries with fewer than three fields are skipped, including an empty string, which
            ' splits into one field. Fields after the fourth are ignored.
            If arrReaderTypes.Count > 2 Then

                Dim drReaderType As DataRow
                ' NewRow makes a detached row with the table's columns. It joins the table only at
                ' Rows.Add.
                drReaderType = gdtRType.NewRow
                ' CInt rounds half to even, so "2.5" gives 2 and "3.5" gives 4.
                drReaderType.Item("RedBr") = CInt(arrReaderTypes(0))
                ' Name is stored as given, including an empty string.
                drReaderType.Item("Name") = arrReaderTypes(1)
                drReaderType.Item("PCode") = CInt(arrReaderTypes(2))
                If arrReaderTypes.Count > 3 Then
                    ' With only three fields, WebLink stays DBNull.
                    drReaderType.Item("WebLink") = arrReaderTypes(3)
                End If
                ' If RedBr was not set or is a duplicate, this Add fails and is skipped, so the
                ' row is discarded.
                gdtRType.Rows.Add(drReaderType)

            End If

        Next

        ' Clears the locals before returning. The table keeps every row that was added.
        RedbrTemp = Nothing
        arrReaderTypes = Nothing
    End Sub

    ''' <summary>
    ''' The Sistem adapter has no DeleteCommand, so a deleted row makes Update fail. It is not
    ''' filled or named here.
    ''' </summary>
    Friend Sub subSetdaSistem()

        ' Any other gstrDBType leaves both Sistem adapters unchanged.
        Select Case gstrDBType
            Case "Access"
                ' Loads every column of Sistem through gaccConnection.
                gaccdaSistem = New OleDbDataAdapter("SELECT * FROM Sistem", gaccConnection)

                ' Only Value1 can change. Parameter is written on insert only.
                gaccdaSistem.UpdateCommand = New OleDbCommand("UPDATE Sistem SET Value1 = ? WHERE RedBr = ?", gaccConnection)
                ' Size -1 leaves Value1 without a length limit.
                gaccdaSistem.UpdateCommand.Parameters.Add("@Value1", OleDbType.VarWChar, -1, "Value1")
                ' RedBr, the second ? mark, uses the loaded value.
                Dim paramAccRedBr As OleDbParameter = gaccdaSistem.UpdateCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBr.SourceColumn = "RedBr"
                paramAccRedBr.SourceVersion = DataRowVersion.Original

                ' A new setting sends only Parameter and Value1. RedBr comes from the database and
                ' is not read back.
                gaccdaSistem.InsertCommand = New OleDbCommand("INSERT INTO Sistem (Parameter, Value1) VALUES (?, ?)", gaccConnection)
                ' Parameter is limited to 20 characters. It is the first ? mark.
                gaccdaSistem.InsertCommand.Parameters.Add("@Parameter", OleDbType.VarWChar, 20, "Parameter")
                gaccdaSistem.InsertCommand.Parameters.Add("@Value1", OleDbType.VarWChar, -1, "Value1")

            ' Same columns as Access, with no DeleteCommand in this branch either.
            Case "SQL"
                ' Loads every Sistem column through gsqlConnection.
                gsqldaSistem = New SqlDataAdapter("SELECT * FROM Sistem", gsqlConnection)

                ' Only Value1 is written. Rows are found by their original RedBr.
                gsqldaSistem.UpdateCommand = New SqlCommand("UPDATE Sistem SET Value1 = @Value1 WHERE RedBr = @RedBr", gsqlConnection)
                gsqldaSistem.UpdateCommand.Parameters.Add("@Value1", SqlDbType.NVarChar, -1, "Value1")
                Dim paramSqlRedBr As SqlParameter = gsqldaSistem.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBr.SourceColumn = "RedBr"
                paramSqlRedBr.SourceVersion = DataRowVersion.Original

                ' This insert has no trailing SELECT, so as in Access the new RedBr is not copied
                ' back into the DataRow.
                gsqldaSistem.InsertCommand = New SqlCommand("INSERT INTO Sistem (Parameter, Value1) VALUES (@Parameter, @Value1)", gsqlConnection)
                ' Parameter is limited to 20 characters in this branch too.
                gsqldaSistem.InsertCommand.Parameters.Add("@Parameter", SqlDbType.NVarChar, 20, "Parameter")
                gsqldaSistem.InsertCommand.Parameters.Add("@Value1", SqlDbType.NVarChar, -1, "Value1")

        End Select

    End Sub

    ''' <summary>
    ''' Builds the Users adapter, fills gdtUsers and keys it on RedBr. Each user carries up to ten
    ''' F/Q pairs.
    ''' </summary>
    Friend Sub subSetdaUsers()
        ' Reused as the text of the loop index in each of the loops below.
        Dim stringi As String

        ' Any other gstrDBType leaves both Users adapters unchanged.
        Select Case gstrDBType
            Case "Access"
                ' Loads every column of Users through gaccConnection.
                gaccdaUsers = New OleDbDataAdapter("SELECT * FROM Users", gaccConnection)

                ' 30 ? marks in total. The Adds below must keep this column order exactly.
                gaccdaUsers.UpdateCommand = New OleDbCommand("UPDATE Users SET Name = ?, AccessLevel = ?, Start = ?, Stop = ?, Foto = ?, Department = ?, ID = ?,  Key_Code = ?, F0 = ?, Q0 = ?, F1 = ?, Q1 = ?, F2 = ?, Q2 = ?, F3 = ?, Q3 = ?, F4 = ?, Q4 = ?, F5 = ?, Q5 = ?, F6 = ?, Q6 = ?, F7 = ?, Q7 = ?, F8 = ?, Q8 = ?, F9 = ?, Q9 = ?, LastChange = ? WHERE RedBr = ?", gaccConnection)
                ' Name is limited to 40 characters on update and insert.
                gaccdaUsers.UpdateCommand.Parameters.Add("@Name", OleDbType.VarWChar, 40, "Name")
                gaccdaUsers.UpdateCommand.Parameters.Add("@AccessLevel", OleDbType.Integer, 4, "AccessLevel")
                ' DBDate carries a date with no time of day.
                gaccdaUsers.UpdateCommand.Parameters.Add("@Start", OleDbType.DBDate, 8, "Start")
                gaccdaUsers.UpdateCommand.Parameters.Add("@Stop", OleDbType.DBDate, 8, "Stop")
                ' Size -1 leaves the Foto bytes without a length limit.
                gaccdaUsers.UpdateCommand.Parameters.Add("@Foto", OleDbType.VarBinary, -1, "Foto")
                gaccdaUsers.UpdateCommand.Parameters.Add("@Department", OleDbType.Integer, 4, "Department")
                ' ID is a 64-bit integer.
                gaccdaUsers.UpdateCommand.Parameters.Add("@ID", OleDbType.BigInt, 8, "ID")
                ' Key_Code is the eighth ? mark, just before F0.
                gaccdaUsers.UpdateCommand.Parameters.Add("@Key_Code", OleDbType.Integer, 4, "Key_Code")

                ' F and Q are added in pairs inside one loop because the statement lists F0, Q0,
                ' F1, Q1 and so on, and OleDb matches parameters by position. For example, F0 is
                ' the 9th parameter, Q0 the 10th, Q9 the 28th, LastChange the 29th and RedBr the
                ' 30th.
                For i As Integer = 0 To 9
                    ' Each pass adds F then Q for the same index, giving F0, Q0, F1, Q1 and so on
                    ' up to Q9.
                    stringi = i.ToString
                    ' Each F value is binary data with no length limit.
                    gaccdaUsers.UpdateCommand.Parameters.Add("@F" & stringi, OleDbType.VarBinary, -1, "F" & stringi)
                    ' Each Q value is a byte, 0 to 255.
                    gaccdaUsers.UpdateCommand.Parameters.Add("@Q" & stringi, OleDbType.UnsignedTinyInt, 1, "Q" & stringi)
                Next
                ' LastChange is sent as an 8-byte floating-point value.
                gaccdaUsers.UpdateCommand.Parameters.Add("@LastChange", OleDbType.Double, 8, "LastChange")

                ' RedBr is the last ? mark and binds to the loaded value.
                Dim paramAccRedBr As OleDbParameter = gaccdaUsers.UpdateCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBr.SourceColumn = "RedBr"
                paramAccRedBr.SourceVersion = DataRowVersion.Original

                ' Deletes by the original RedBr.
                gaccdaUsers.DeleteCommand = New OleDbCommand("DELETE FROM Users WHERE RedBr = ?", gaccConnection)
                Dim paramAccRedBrD As OleDbParameter = gaccdaUsers.DeleteCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBrD.SourceColumn = "RedBr"
                paramAccRedBrD.SourceVersion = DataRowVersion.Original

                ' 29 ? marks, the same order as the update without RedBr.
                gaccdaUsers.InsertCommand = New OleDbCommand("INSERT INTO Users (Name, AccessLevel, Start, Stop, Foto, Department, ID, Key_Code, F0, Q0, F1, Q1, F2, Q2, F3, Q3, F4, Q4, F5, Q5, F6, Q6, F7, Q7, F8, Q8, F9, Q9, LastChange) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", gaccConnection)
                gaccdaUsers.InsertCommand.Parameters.Add("@Name", OleDbType.VarWChar, 40, "Name")
                gaccdaUsers.InsertCommand.Parameters.Add("@AccessLevel", OleDbType.Integer, 4, "AccessLevel")
                gaccdaUsers.InsertCommand.Parameters.Add("@Start", OleDbType.DBDate, 8, "Start")
                gaccdaUsers.InsertCommand.Parameters.Add("@Stop", OleDbType.DBDate, 8, "Stop")
                gaccdaUsers.InsertCommand.Parameters.Add("@Foto", OleDbType.VarBinary, -1, "Foto")
                gaccdaUsers.InsertCommand.Parameters.Add("@Department", OleDbType.Integer, 4, "Department")
                gaccdaUsers.InsertCommand.Parameters.Add("@ID", OleDbType.BigInt, 8, "ID")
                gaccdaUsers.InsertCommand.Parameters.Add("@Key_Code", OleDbType.Integer, 4, "Key_Code")

                ' The same interleaved F and Q order as the update, so F0 is the 9th ? mark of the
                ' insert.
                For i As Integer = 0 To 9
                    stringi = i.ToString
                    gaccdaUsers.InsertCommand.Parameters.Add("@F" & stringi, OleDbType.VarBinary, -1, "F" & stringi)
                    gaccdaUsers.InsertCommand.Parameters.Add("@Q" & stringi, OleDbType.UnsignedTinyInt, 1, "Q" & stringi)
                Next
                ' LastChange is the 29th and last ? mark.
                gaccdaUsers.InsertCommand.Parameters.Add("@LastChange", OleDbType.Double, 8, "LastChange")

            ' SqlClient binds by @ name, so the parameter order in this branch does not need to
            ' follow the statement.
            Case "SQL"
                ' Loads every Users column through gsqlConnection.
                gsqldaUsers = New SqlDataAdapter("SELECT * FROM Users", gsqlConnection)

                ' The SET list puts F0 to F9 before Q0 to Q9. The named binding makes that order
                ' irrelevant.
                gsqldaUsers.UpdateCommand = New SqlCommand("UPDATE Users SET Name = @Name, AccessLevel = @AccessLevel, Start = @Start, Stop = @Stop, Foto = @Foto, Department = @Department, ID = @ID, Key_Code = @Key_Code, F0 = @F0, F1 = @F1, F2 = @F2, F3 = @F3, F4 = @F4, F5 = @F5, F6 = @F6, F7 = @F7, F8 = @F8, F9 = @F9, Q0 = @Q0, Q1 = @Q1, Q2 = @Q2, Q3 = @Q3, Q4 = @Q4, Q5 = @Q5, Q6 = @Q6, Q7 = @Q7, Q8 = @Q8, Q9 = @Q9, LastChange = @LastChange WHERE RedBr = @RedBr", gsqlConnection)
                ' Name is limited to 40 characters, as in Access.
                gsqldaUsers.UpdateCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 40, "Name")
                gsqldaUsers.UpdateCommand.Parameters.Add("@AccessLevel", SqlDbType.Int, 4, "AccessLevel")
                ' Size is ignored for fixed-size types such as DateTime, so 3 here and 8 elsewhere
                ' behave alike.
                gsqldaUsers.UpdateCommand.Parameters.Add("@Start", SqlDbType.DateTime, 3, "Start")
                gsqldaUsers.UpdateCommand.Parameters.Add("@Stop", SqlDbType.DateTime, 3, "Stop")
                gsqldaUsers.UpdateCommand.Parameters.Add("@Foto", SqlDbType.VarBinary, -1, "Foto")
                gsqldaUsers.UpdateCommand.Parameters.Add("@Department", SqlDbType.Int, 4, "Department")
                gsqldaUsers.UpdateCommand.Parameters.Add("@LastArea", SqlDbType.Int, 4, "LastArea")
                gsqldaUsers.UpdateCommand.Parameters.Add("@EventTime", SqlDbType.DateTime, 8, "EventTime")
                ' ID is BigInt, a 64-bit integer, matching the Access branch.
                gsqldaUsers.UpdateCommand.Parameters.Add("@ID", SqlDbType.BigInt, 8, "ID")
                gsqldaUsers.UpdateCommand.Parameters.Add("@Key_Code", SqlDbType.Int, 4, "Key_Code")

                ' SqlClient matches parameters by name. That is why all F parameters can be added
                ' in one loop and all Q parameters in another, even though the INSERT lists them
                ' interleaved.
                For i As Integer = 0 To 9
                    stringi = i.ToString
                    gsqldaUsers.UpdateCommand.Parameters.Add("@F" & stringi, SqlDbType.VarBinary, -1, "F" & stringi)
                Next

                For i As Integer = 0 To 9
                    stringi = i.ToString
                    gsqldaUsers.UpdateCommand.Parameters.Add("@Q" & stringi, SqlDbType.TinyInt, 1, "Q" & stringi)
                Next

                ' Float with size 8 is a double, matching OleDbType.Double in the Access branch.
                gsqldaUsers.UpdateCommand.Parameters.Add("@LastChange", SqlDbType.Float, 8, "LastChange")

                ' Binds the WHERE to the RedBr value as loaded.
                Dim paramSqlRedBr As SqlParameter = gsqldaUsers.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBr.SourceColumn = "RedBr"
                paramSqlRedBr.SourceVersion = DataRowVersion.Original

                ' Deletes by the original RedBr.
                gsqldaUsers.DeleteCommand = New SqlCommand("DELETE FROM Users WHERE RedBr = @RedBr", gsqlConnection)
                Dim paramSqlRedBrD As SqlParameter = gsqldaUsers.DeleteCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBrD.SourceColumn = "RedBr"
                paramSqlRedBrD.SourceVersion = DataRowVersion.Original

                ' The trailing SELECT copies the new RedBr and any database defaults back into the
                ' DataRow.
                gsqldaUsers.InsertCommand = New SqlCommand("INSERT INTO Users (Name, AccessLevel, Start, Stop, Foto, Department, ID, Key_Code, F0, Q0, F1, Q1, F2, Q2, F3, Q3, F4, Q4, F5, Q5, F6, Q6, F7, Q7, F8, Q8, F9, Q9, LastChange) " & _
    "VALUES (@Name, @AccessLevel, @Start, @Stop, @Foto, @Department, @ID, @Key_Code, @F0, @Q0, @F1, @Q1, @F2, @Q2, @F3, @Q3, @F4, @Q4, @F5, @Q5, @F6, @Q6, @F7, @Q7, @F8, @Q8, @F9, @Q9, @LastChange); " & _
    "SELECT * FROM Users WHERE (RedBr = SCOPE_IDENTITY())", gsqlConnection)
                gsqldaUsers.InsertCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 40, "Name")
                gsqldaUsers.InsertCommand.Parameters.Add("@AccessLevel", SqlDbType.Int, 4, "AccessLevel")
                gsqldaUsers.InsertCommand.Parameters.Add("@Start", SqlDbType.DateTime, 3, "Start")
                gsqldaUsers.InsertCommand.Parameters.Add("@Stop", SqlDbType.DateTime, 3, "Stop")
                gsqldaUsers.InsertCommand.Parameters.Add("@Foto", SqlDbType.VarBinary, -1, "Foto")
                gsqldaUsers.InsertCommand.Parameters.Add("@Department", SqlDbType.Int, 4, "Department")
                gsqldaUsers.InsertCommand.Parameters.Add("@ID", SqlDbType.BigInt, 8, "ID")
                gsqldaUsers.InsertCommand.Parameters.Add("@Key_Code", SqlDbType.Int, 4, "Key_Code")

                ' Here F and Q are added in pairs, but named binding would also accept separate
                ' loops.
                For i As Integer = 0 To 9
                    stringi = i.ToString
                    gsqldaUsers.InsertCommand.Parameters.Add("@F" & stringi, SqlDbType.VarBinary, -1, "F" & stringi)
                    gsqldaUsers.InsertCommand.Parameters.Add("@Q" & stringi, SqlDbType.TinyInt, 1, "Q" & stringi)
                Next

                ' LastChange is sent as a double.
                gsqldaUsers.InsertCommand.Parameters.Add("@LastChange", SqlDbType.Float, 8, "LastChange")

        End Select

        ' Index 6 of garrTableNames.
        gdtUsers.TableName = garrTableNames(6)

        ' Both adapters are passed, as in the other table subs.
        Call subDatabaseFill_With_UTC_DateTime(gdtUsers, gaccdaUsers, gsqldaUsers)

        ' Keyed after the fill, once the RedBr column is present.
        gdtUsers.PrimaryKey = New DataColumn() {gdtUsers.Columns("RedBr")}
    End Sub

    ''' <summary>
    ''' Builds the Wiegand adapter, fills gdtWiegand and keys it on RedBr. Inserts carry their own
    ''' RedBr.
    ''' </summary>
    Friend Sub subSetdaWiegand()

        ' Any other gstrDBType leaves both Wiegand adapters unchanged.
        Select Case gstrDBType
            Case "Access"
                ' Loads every column of Wiegand through gaccConnection.
                gaccdaWiegand = New OleDbDataAdapter("SELECT * FROM Wiegand", gaccConnection)

                ' The order here is Name, Data, Fixed and then RedBr, while the insert below uses
                ' RedBr, Name, Fixed and Data. Each set of Adds follows its own statement.
                gaccdaWiegand.UpdateCommand = New OleDbCommand("UPDATE Wiegand SET Name = ?, Data = ?, Fixed = ? WHERE RedBr = ?", gaccConnection)
                ' Name is limited to 30 characters.
                gaccdaWiegand.UpdateCommand.Parameters.Add("@Name", OleDbType.VarWChar, 30, "Name")
                ' Size -1 leaves Data without a length limit.
                gaccdaWiegand.UpdateCommand.Parameters.Add("@Data", OleDbType.VarWChar, -1, "Data")
                ' Fixed is a yes/no value.
                gaccdaWiegand.UpdateCommand.Parameters.Add("@Fixed", OleDbType.Boolean, 1, "Fixed")

                ' RedBr is the fourth ? mark and binds to the loaded value.
                Dim paramAccRedBr As OleDbParameter = gaccdaWiegand.UpdateCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                paramAccRedBr.SourceColumn = "RedBr"
                paramAccRedBr.SourceVersion = DataRowVersion.Original

                
                ' RedBr is written explicitly, so the caller must give each new row a RedBr not
                ' already in the table. There is no DeleteCommand, so deleting a Wiegand row makes
                ' Update fail.
                gaccdaWiegand.InsertCommand = New OleDbCommand("INSERT INTO Wiegand (RedBr, Name, Fixed, Data) VALUES (?, ?, ?, ?)", gaccConnection)
                ' No SourceVersion is set, so the row's current RedBr is written.
                gaccdaWiegand.InsertCommand.Parameters.Add("@RedBr", OleDbType.Integer, 4, "RedBr")
                gaccdaWiegand.InsertCommand.Parameters.Add("@Name", OleDbType.VarWChar, 30, "Name")
                gaccdaWiegand.InsertCommand.Parameters.Add("@Fixed", OleDbType.Boolean, 1, "Fixed")
                gaccdaWiegand.InsertCommand.Parameters.Add("@Data", OleDbType.VarWChar, -1, "Data")

            ' Same columns and limits as Access, bound by name.
            Case "SQL"
                ' Loads every Wiegand column through gsqlConnection.
                gsqldaWiegand = New SqlDataAdapter("SELECT * FROM Wiegand", gsqlConnection)

                ' RedBr only locates the row. Name, Data and Fixed are always overwritten.
                gsqldaWiegand.UpdateCommand = New SqlCommand("UPDATE Wiegand SET Name = @Name, Data = @Data, Fixed = @Fixed WHERE RedBr = @RedBr", gsqlConnection)
                gsqldaWiegand.UpdateCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 30, "Name")
                gsqldaWiegand.UpdateCommand.Parameters.Add("@Data", SqlDbType.NVarChar, -1, "Data")
                gsqldaWiegand.UpdateCommand.Parameters.Add("@Fixed", SqlDbType.Bit, 1, "Fixed")

                ' Binds the WHERE to the RedBr value as loaded.
                Dim paramSqlRedBr As SqlParameter = gsqldaWiegand.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                paramSqlRedBr.SourceColumn = "RedBr"
                paramSqlRedBr.SourceVersion = DataRowVersion.Original

                
                gsqldaWiegand.InsertCommand = New SqlCommand("INSERT INTO Wiegand (RedBr, Name, Fixed, Data) " & _
                     "VALUES (@RedBr, @Name, @Fixed, @Data); " & _
                     "SELECT * FROM Wiegand WHERE (RedBr = SCOPE_IDENTITY())", gsqlConnection)
                ' Like Access, the insert sends the row's own RedBr.
                gsqldaWiegand.InsertCommand.Parameters.Add("@RedBr", SqlDbType.Int, 4, "RedBr")
                gsqldaWiegand.InsertCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 30, "Name")
                gsqldaWiegand.InsertCommand.Parameters.Add("@Fixed", SqlDbType.Bit, 1, "Fixed")
                gsqldaWiegand.InsertCommand.Parameters.Add("@Data", SqlDbType.NVarChar, -1, "Data")

        End Select

        ' Index 7 of garrTableNames.
        gdtWiegand.TableName = garrTableNames(7)
        ' Both adapters are passed to the fill call.
        Call subDatabaseFill_With_UTC_DateTime(gdtWiegand, gaccdaWiegand, gsqldaWiegand)

        ' Keyed after the fill, on RedBr.
        gdtWiegand.PrimaryKey = New DataColumn() {gdtWiegand.Columns("RedBr")}
    End Sub

    ''' <summary>
    ''' Builds only the update side for UsersShadow. There is no fill, key, InsertCommand or
    ''' DeleteCommand here, so added or deleted rows make Update fail.
    ''' </summary>
    Friend Sub subSetdaUsersShadow()
        ' Reused as the text of the loop index in the loops below.
        Dim stringi As String

        ' Any other gstrDBType leaves both UsersShadow adapters unchanged.
        Select Case gstrDBType
            ' The Access branch binds by position, so every Add below follows the ? order of the
            ' statement.
            Case "Access"

                ' Only rows with LastChange below 100 are selected.
                gaccdaUsersShadow = New OleDbDataAdapter("SELECT * FROM UsersShadow WHERE LastChange < 100", gaccConnection)

                ' Rows are matched on UniqueRedBr, so RedBr is written like any other column.
                gaccdaUsersShadow.UpdateCommand = New OleDbCommand("UPDATE UsersShadow SET RedBr = ?, Name = ?, AccessLevel = ?, Start = ?, Stop = ?, APB = ?, Foto = ?, FO = ?, Department = ?, Workgroup = ?, FCard = ?, LastArea = ?, EventTime = ?, ID = ?,  Key_Code = ?, F0 = ?, Q0 = ?, F1 = ?, Q1 = ?, F2 = ?, Q2 = ?, F3 = ?, Q3 = ?, F4 = ?, Q4 = ?, F5 = ?, Q5 = ?, F6 = ?, Q6 = ?, F7 = ?, Q7 = ?, F8 = ?, Q8 = ?, F9 = ?, Q9 = ?, Detail1 = ?, Detail2 = ?, Detail3 = ?, Detail4 = ?, Detail5 = ?, Detail6 = ?, Detail7 = ?, Detail8 = ?, Detail9 = ?, Detail10 = ?, Detail11 = ?, Detail12 = ?, Detail13 = ?, Detail14 = ?, Detail15 = ?, Detail16 = ?, Detail17 = ?, Detail18 = ?, LastChange = ? WHERE UniqueRedBr = ?", gaccConnection)
                ' RedBr is the first ? mark. It uses the row's current value, since rows are found
                ' by UniqueRedBr.
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@RedBr", OleDbType.Integer, 4, "RedBr")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Name", OleDbType.VarWChar, 40, "Name")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@AccessLevel", OleDbType.Integer, 4, "AccessLevel")
                ' Start and Stop go as dates with no time of day, as in the Users adapter.
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Start", OleDbType.DBDate, 8, "Start")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Stop", OleDbType.DBDate, 8, "Stop")
                ' APB is a yes/no value.
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@APB", OleDbType.Boolean, 1, "APB")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Foto", OleDbType.VarBinary, -1, "Foto")
                ' Size -1 leaves FO, a text value, without a length limit.
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@FO", OleDbType.VarWChar, -1, "FO")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Department", OleDbType.Integer, 4, "Department")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Workgroup", OleDbType.Integer, 4, "Workgroup")
                ' FCard is a byte, 0 to 255.
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@FCard", OleDbType.UnsignedTinyInt, 1, "FCard")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@LastArea", OleDbType.Integer, 4, "LastArea")
                ' Unlike DBDate for Start and Stop, OleDbType.Date carries both date and time, so
                ' EventTime keeps its time of day.
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@EventTime", OleDbType.Date, 8, "EventTime")
                ' ID is a 64-bit integer, the 14th ? mark.
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@ID", OleDbType.BigInt, 8, "ID")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Key_Code", OleDbType.Integer, 4, "Key_Code")

                ' F and Q must stay interleaved in one loop to match the ? order. Key_Code is the
                ' 15th parameter, so F0 is the 16th and Q9 the 35th. Detail1 to Detail18 fill 36
                ' to 53, LastChange is 54 and UniqueRedBr is 55.
                For i As Integer = 0 To 9
                    stringi = i.ToString
                    gaccdaUsersShadow.UpdateCommand.Parameters.Add("@F" & stringi, OleDbType.VarBinary, -1, "F" & stringi)
                    gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Q" & stringi, OleDbType.UnsignedTinyInt, 1, "Q" & stringi)
                Next

                ' The Detail lengths differ: most are 30 or 50 characters, Detail7 and Detail12
                ' take 250 and Detail8 takes 10. Each must match its place in the statement.
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail1", OleDbType.VarWChar, 30, "Detail1")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail2", OleDbType.VarWChar, 30, "Detail2")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail3", OleDbType.VarWChar, 50, "Detail3")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail4", OleDbType.VarWChar, 30, "Detail4")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail5", OleDbType.VarWChar, 30, "Detail5")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail6", OleDbType.VarWChar, 30, "Detail6")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail7", OleDbType.VarWChar, 250, "Detail7")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail8", OleDbType.VarWChar, 10, "Detail8")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail9", OleDbType.VarWChar, 50, "Detail9")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail10", OleDbType.VarWChar, 30, "Detail10")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail11", OleDbType.VarWChar, 30, "Detail11")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail12", OleDbType.VarWChar, 250, "Detail12")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail13", OleDbType.VarWChar, 50, "Detail13")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail14", OleDbType.VarWChar, 50, "Detail14")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail15", OleDbType.VarWChar, 50, "Detail15")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail16", OleDbType.VarWChar, 50, "Detail16")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail17", OleDbType.VarWChar, 50, "Detail17")
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@Detail18", OleDbType.VarWChar, 30, "Detail18")

                ' LastChange is sent as a double. It is the value that the SELECT compares against
                ' 100.
                gaccdaUsersShadow.UpdateCommand.Parameters.Add("@LastChange", OleDbType.Double, 8, "LastChange")

                ' UniqueRedBr is the 55th and last ? mark, after LastChange.
                Dim paramAccUniqueRedBr As OleDbParameter = gaccdaUsersShadow.UpdateCommand.Parameters.Add("@UniqueRedBr", OleDbType.Integer)
                paramAccUniqueRedBr.SourceColumn = "UniqueRedBr"
                ' The original UniqueRedBr locates the row even if it was changed in memory.
                paramAccUniqueRedBr.SourceVersion = DataRowVersion.Original

            ' The SQL branch has the same columns, lengths and filter, bound by name.
            Case "SQL"
                ' Selects the same LastChange < 100 rows as Access, through gsqlConnection.
                gsqldaUsersShadow = New SqlDataAdapter("SELECT * FROM UsersShadow WHERE LastChange < 100", gsqlConnection)

                ' The SET list puts F0 to F9 before Q0 to Q9. Named binding makes the loop order
                ' below irrelevant.
                gsqldaUsersShadow.UpdateCommand = New SqlCommand("UPDATE UsersShadow SET RedBr = @RedBr, Name = @Name, AccessLevel = @AccessLevel, Start = @Start, Stop = @Stop, APB = @APB, Foto = @Foto, FO = @FO, Department = @Department, Workgroup = @Workgroup, FCard = @FCard, LastArea = @LastArea, EventTime = @EventTime, ID = @ID, Key_Code = @Key_Code, F0 = @F0, F1 = @F1, F2 = @F2, F3 = @F3, F4 = @F4, F5 = @F5, F6 = @F6, F7 = @F7, F8 = @F8, F9 = @F9, Q0 = @Q0, Q1 = @Q1, Q2 = @Q2, Q3 = @Q3, Q4 = @Q4, Q5 = @Q5, Q6 = @Q6, Q7 = @Q7, Q8 = @Q8, Q9 = @Q9, Detail1 = @Detail1, Detail2 = @Detail2, Detail3 = @Detail3, Detail4 = @Detail4, Detail5 = @Detail5, Detail6 = @Detail6, Detail7 = @Detail7, Detail8 = @Detail8, Detail9 = @Detail9, Detail10 = @Detail10, Detail11 = @Detail11, Detail12 = @Detail12, Detail13 = @Detail13, Detail14 = @Detail14, Detail15 = @Detail15, Detail16 = @Detail16, Detail17 = @Detail17, Detail18 = @Detail18, LastChange = @LastChange WHERE UniqueRedBr = @UniqueRedBr", gsqlConnection)
                ' RedBr uses the current row value, as in Access.
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int, 4, "RedBr")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Name", SqlDbType.NVarChar, 40, "Name")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@AccessLevel", SqlDbType.Int, 4, "AccessLevel")
                ' Size is ignored for DateTime, so Start and Stop behave the same with 3 or 8.
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Start", SqlDbType.DateTime, 3, "Start")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Stop", SqlDbType.DateTime, 3, "Stop")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@APB", SqlDbType.Bit, 1, "APB")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Foto", SqlDbType.VarBinary, -1, "Foto")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@FO", SqlDbType.NVarChar, -1, "FO")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Department", SqlDbType.Int, 4, "Department")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Workgroup", SqlDbType.Int, 4, "Workgroup")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@FCard", SqlDbType.TinyInt, 1, "FCard")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@LastArea", SqlDbType.Int, 4, "LastArea")
                ' EventTime carries date and time.
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@EventTime", SqlDbType.DateTime, 8, "EventTime")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@ID", SqlDbType.BigInt, 8, "ID")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Key_Code", SqlDbType.Int, 4, "Key_Code")

                ' These are bound by name, so this F loop and the Q loop below need not follow the
                ' column order of the statement.
                For i As Integer = 0 To 9
                    stringi = i.ToString
                    gsqldaUsersShadow.UpdateCommand.Parameters.Add("@F" & stringi, SqlDbType.VarBinary, -1, "F" & stringi)
                Next

                For i As Integer = 0 To 9
                    stringi = i.ToString
                    gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Q" & stringi, SqlDbType.TinyInt, 1, "Q" & stringi)
                Next

                ' The same Detail lengths as the Access branch, from 10 to 250 characters.
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail1", SqlDbType.NVarChar, 30, "Detail1")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail2", SqlDbType.NVarChar, 30, "Detail2")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail3", SqlDbType.NVarChar, 50, "Detail3")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail4", SqlDbType.NVarChar, 30, "Detail4")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail5", SqlDbType.NVarChar, 30, "Detail5")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail6", SqlDbType.NVarChar, 30, "Detail6")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail7", SqlDbType.NVarChar, 250, "Detail7")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail8", SqlDbType.NVarChar, 10, "Detail8")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail9", SqlDbType.NVarChar, 50, "Detail9")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail10", SqlDbType.NVarChar, 30, "Detail10")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail11", SqlDbType.NVarChar, 30, "Detail11")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail12", SqlDbType.NVarChar, 250, "Detail12")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail13", SqlDbType.NVarChar, 50, "Detail13")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail14", SqlDbType.NVarChar, 50, "Detail14")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail15", SqlDbType.NVarChar, 50, "Detail15")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail16", SqlDbType.NVarChar, 50, "Detail16")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail17", SqlDbType.NVarChar, 50, "Detail17")
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@Detail18", SqlDbType.NVarChar, 30, "Detail18")

                ' Float with size 8 is a double, like OleDbType.Double.
                gsqldaUsersShadow.UpdateCommand.Parameters.Add("@LastChange", SqlDbType.Float, 8, "LastChange")

                ' Binds the WHERE to the UniqueRedBr value as loaded.
                Dim paramSqlUniqueRedBr As SqlParameter = gsqldaUsersShadow.UpdateCommand.Parameters.Add("@UniqueRedBr", SqlDbType.Int)
                paramSqlUniqueRedBr.SourceColumn = "UniqueRedBr"
                paramSqlUniqueRedBr.SourceVersion = DataRowVersion.Original


        End Select

        ' The fixed name "UsersShadow" is used here, not an entry from garrTableNames. It is set
        ' even when no adapter was built.
        gdtUsersShadow.TableName = "UsersShadow"

    End Sub

    ''' <summary>
    ''' Works like subSetdaReaderTypes, including skipping failed entries, but fills gdtDesktopRType
    ''' under the name garrTableNames(10).
    ''' </summary>
    Friend Sub subSetdaDesktopReaderTypes(ByRef listReaderNames As List(Of String))
        ' Failed statements are skipped, as in subSetdaReaderTypes. A duplicate or non-numeric
        ' RedBr drops its entry.
        On Error Resume Next
        ' Holds each whole entry string, not just its RedBr.
        Dim RedbrTemp As String
        Dim arrReaderTypes() As String

        ' Index 10 of garrTableNames.
        gdtDesktopRType.TableName = garrTableNames(10)
        ' On a second call these Adds fail and are skipped, so new rows are appended to the
        ' existing table.
        gdtDesktopRType.Columns.Add("RedBr", Type.GetType("System.Int32"))
        gdtDesktopRType.Columns.Add("Name", Type.GetType("System.String"))
        gdtDesktopRType.Columns.Add("PCode", Type.GetType("System.Int32"))
        gdtDesktopRType.Columns.Add("WebLink", Type.GetType("System.String"))
        ' With RedBr as the key, duplicate RedBr entries fail at Rows.Add and are dropped.
        gdtDesktopRType.PrimaryKey = New System.Data.DataColumn() {gdtDesktopRType.Columns("RedBr")}


        ' An empty list leaves the table with columns and no rows.
        For Each RedbrTemp In listReaderNames

            ' For example, "5|D1|7" gives RedBr 5, Name "D1", PCode 7, and WebLink left as DBNull.
            arrReaderTypes = Split(RedbrTemp, "|")

          
            ' Entries with fewer than three fields are skipped. Fields after the fourth are
            ' ignored.
            If arrReaderTypes.Count > 2 Then

                ' The row stays detached until Rows.Add, so a failed entry leaves no trace in the
                ' table.
                Dim drReaderType As DataRow
                drReaderType = gdtDesktopRType.NewRow
                ' CInt rounds half to even here too. A non-numeric value fails and leaves RedBr
                ' unset.
                drReaderType.Item("RedBr") = CInt(arrReaderTypes(0))
                drReaderType.Item("Name") = arrReaderTypes(1)
                drReaderType.Item("PCode") = CInt(arrReaderTypes(2))
                If arrReaderTypes.Count > 3 Then
                    drReaderType.Item("WebLink") = arrReaderTypes(3)
                End If
                ' This Add fails when RedBr is DBNull or already present, and under Resume Next
                ' the row is discarded.
                gdtDesktopRType.Rows.Add(drReaderType)

            End If

        Next

        ' Clears the locals. The table keeps all rows that were added.
        RedbrTemp = Nothing
        arrReaderTypes = Nothing
    End Sub

End Module
