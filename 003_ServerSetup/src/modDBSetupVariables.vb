' Holds the shared database state for the setup program: the chosen engine type, folder paths, one
' Access and one SQL Server connection, and adapters for the Sistem table. subSetdaSistem builds
' only the adapter that matches gstrDBType, so gstrDBType must be set before it is called.
' subSetirajConnectionString builds the SQL Server connection string from gstSQLDatabase, so it
' has to run before gsqlConnection is opened.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Module modDBSetupVariables

    Friend gstrDBType As String
    Friend gstrPROSVersion As String

    ''' <summary>
    ''' Both folder paths end in a backslash, so callers can append a file name directly.
    ''' </summary>
    Friend gstrDatabasePath As String = My.Application.Info.DirectoryPath & "\Database\"


    Friend gstrBlankDatabasePath As String = My.Application.Info.DirectoryPath & "\Blank Database\"
    Friend gstrLanguage() As String = {"en", "en", "it", "es", "nl", "fr", "de", "mk", "cs", "pl", "pt"} ' 0 na slucaj be empty or something else

    Friend dbpassword As String = "<db-password>"

    ''' <summary>
    ''' Both connections are created when the module loads, and the adapters below are bound to
    ''' these same objects; callers set the connection strings and open them.
    ''' </summary>
    Friend gaccConnection As New OleDbConnection()
    Friend gsqlConnection As New SqlConnection()

    Friend gaccdaSistem As OleDbDataAdapter
    Friend gsqldaSistem As SqlDataAdapter
    Friend gdtSistem As DataTable

    Friend gstSQLDatabase As stSQLDatabase
    Friend blnLogin As Boolean = False


    ''' <summary>
    ''' Each value field is paired with a _STRING field that holds the text placed before it in the
    ''' connection string, so an option drops out when both fields are empty.
    ''' </summary>
    Friend Structure stSQLDatabase
        Public AttachDbFilename As String
        Public ConnectTimeout As String
        Public DataSource As String
        Public Port As String
        Public DBPassword As String
        Public DBUser As String
        Public InitialCatalog As String
        Public IntegratedSecurity As String
        Public SQLDBLocation As String
        Public Trusted_Connection As String
        Public UserInstance As String

        Public AttachDbFilename_STRING As String
        Public ConnectTimeout_STRING As String
        Public DataSource_STRING As String
        Public Port_STRING As String
        Public DBPassword_STRING As String
        Public DBUser_STRING As String
        Public InitialCatalog_STRING As String
        Public IntegratedSecurity_STRING As String
        Public SQLDBLocation_STRING As String
        Public Trusted_Connection_STRING As String
        Public UserInstance_STRING As String

    End Structure


    ''' <summary>
    ''' Any gstrDBType other than "Access" or "SQL" leaves both adapters unchanged.
    ''' </summary>
    Friend Sub subSetdaSistem()

        Select Case gstrDBType
            Case "Access"


                gaccdaSistem = New OleDbDataAdapter("SELECT * FROM Sistem", gaccConnection)

                gaccdaSistem.UpdateCommand = New OleDbCommand("UPDATE Sistem SET Value1 = ? WHERE RedBr = ?", gaccConnection)

                ' OleDb parameters are matched by position, so Value1 must be added before RedBr
                ' to fit the order of the ? marks.
                gaccdaSistem.UpdateCommand.Parameters.Add("@Value1", OleDbType.VarWChar, 255, "Value1")

                Dim UpdateParam As System.Data.OleDb.OleDbParameter
                UpdateParam = gaccdaSistem.UpdateCommand.Parameters.Add("@RedBr", OleDbType.Integer)
                UpdateParam.SourceColumn = "RedBr"
                ' Matching on the original RedBr means a row whose key was edited in the DataTable
                ' still updates the database row it was loaded from.
                UpdateParam.SourceVersion = DataRowVersion.Original

                ' The insert sets only Parameter and Value1, and no value is sent for RedBr.
                gaccdaSistem.InsertCommand = New OleDbCommand("INSERT INTO Sistem (Parameter, Value1) VALUES (?, ?)", gaccConnection)


                gaccdaSistem.InsertCommand.Parameters.Add("@Parameter", OleDbType.VarWChar, 20, "Parameter")
                gaccdaSistem.InsertCommand.Parameters.Add("@Value1", OleDbType.VarWChar, -1, "Value1")


            Case "SQL"

                gsqldaSistem = New SqlDataAdapter("SELECT * FROM Sistem", gsqlConnection)

                gsqldaSistem.UpdateCommand = New SqlCommand("UPDATE Sistem SET Value1 = @Value1 WHERE RedBr = @RedBr", gsqlConnection)

                gsqldaSistem.UpdateCommand.Parameters.Add("@Value1", SqlDbType.NVarChar, -1, "Value1")


                Dim UpdateParam As System.Data.SqlClient.SqlParameter
                UpdateParam = gsqldaSistem.UpdateCommand.Parameters.Add("@RedBr", SqlDbType.Int)
                UpdateParam.SourceColumn = "RedBr"
                ' As in the Access branch, the WHERE clause uses the key value the row had when it
                ' was loaded.
                UpdateParam.SourceVersion = DataRowVersion.Original

                gsqldaSistem.InsertCommand = New SqlCommand("INSERT INTO Sistem (Parameter, Value1) VALUES (@Parameter, @Value1)", gsqlConnection)

                gsqldaSistem.InsertCommand.Parameters.Add("@Parameter", SqlDbType.NVarChar, 20, "Parameter")
                gsqldaSistem.InsertCommand.Parameters.Add("@Value1", SqlDbType.NVarChar, -1, "Value1")


        End Select


    End Sub

    Friend Sub subSetirajConnectionString()
        With gsqlConnection
            ' The pairs are joined in a fixed order with no separator between them, and a single
            ' ";" is added at the end. For example, "Data Source=" followed by "srv" gives "Data
            ' Source=srv". Any ";" between options must therefore come from the stored prefixes or
            ' values themselves.
            .ConnectionString = gstSQLDatabase.DataSource_STRING & gstSQLDatabase.DataSource & _
                                gstSQLDatabase.Port_STRING & gstSQLDatabase.Port & _
                                gstSQLDatabase.AttachDbFilename_STRING & gstSQLDatabase.AttachDbFilename & _
                                gstSQLDatabase.InitialCatalog_STRING & gstSQLDatabase.InitialCatalog & _
                                gstSQLDatabase.IntegratedSecurity_STRING & gstSQLDatabase.IntegratedSecurity & _
                                gstSQLDatabase.ConnectTimeout_STRING & gstSQLDatabase.ConnectTimeout & _
                                gstSQLDatabase.UserInstance_STRING & gstSQLDatabase.UserInstance & _
                                gstSQLDatabase.Trusted_Connection_STRING & gstSQLDatabase.Trusted_Connection & _
                                gstSQLDatabase.DBUser_STRING & gstSQLDatabase.DBUser & _
                                gstSQLDatabase.DBPassword_STRING & gstSQLDatabase.DBPassword & ";"

        End With

    End Sub

End Module
