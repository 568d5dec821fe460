Namespace My

    ' frmMain is the main form; the start-up initialisation runs before it loads.
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            ' Windows authentication is used. IsSingleInstance False allows more than one running
            ' copy. SaveMySettingsOnExit False means My.Settings is not written back on exit. With
            ' AfterMainFormCloses, closing frmMain ends the application even if other forms are
            ' still open.
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            ' Uses the default instance of frmMain. The Startup event is raised before this form
            ' is created, so subStartupInitialization has finished before frmMain loads.
            Me.MainForm = Global.Valralix_Server.frmMain
        End Sub

        ''' <summary>
        ''' Any exception thrown in subStartupInitialization comes out of the Startup event, before
        ''' the main form exists.
        ''' </summary>
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            Call subStartupInitialization()
        End Sub

    End Class

End Namespace

Module modStartup

    ''' <summary>
    ''' Returns Value1 of the Sistem row whose Parameter matches. The name is put between quotes in
    ''' the filter. If no row matches, First throws InvalidOperationException, which nothing in
    ''' subStartupInitialization catches.
    ''' </summary>
    Private Function fnSistem(ByVal strParameter As String) As String
        Return gdtSistem.Select("Parameter = '" & strParameter & "'").First.Item("Value1").ToString
    End Function

    ''' <summary>
    ''' Takes up a restore left by command 30/91, reads the Sistem table of Database\BMSistem.accdb
    ''' (database type, SQL settings, client ports), makes the session key and reads Tables.tmr.
    ''' </summary>
    Friend Sub subStartupInitialization()
        gstrDatabasePath = My.Application.Info.DirectoryPath & "\Database\"
        strBackupRestoreFile = gstrDatabasePath & "BM_Restore.accdb"
        ' A pending restore file overwrites BMSistem.accdb and is then deleted. This happens
        ' before any connection is opened, so the restored database is the one read below, and
        ' only once.
        If IO.File.Exists(strBackupRestoreFile) Then
            IO.File.Copy(strBackupRestoreFile, gstrDatabasePath & "BMSistem.accdb", True)
            IO.File.Delete(strBackupRestoreFile)
        End If

        ' Starts as "Access" so the first connection string and adapter read the Sistem table of
        ' the Access file. That table then says which database type to use from here on.
        gstrDBType = "Access"
        subSetirajConnectionString()
        subSetdaSistem()
        gdtSistem = New DataTable
        gaccdaSistem.Fill(gdtSistem)
        gstrDBType = fnSistem("DBType")
        ' For SQL, every setting is copied in both its plain form and its _S form. The connection
        ' string and the Sistem adapter are then rebuilt and gdtSistem is refilled from the SQL
        ' database.
        If gstrDBType = "SQL" Then
            gstSQLDatabase.DataSource = fnSistem("DataSource")
            gstSQLDatabase.Port = fnSistem("SQLServerPort")
            gstSQLDatabase.InitialCatalog = fnSistem("InitialCatalog")
            gstSQLDatabase.IntegratedSecurity = fnSistem("IntegratedSecurity")
            gstSQLDatabase.UserInstance = fnSistem("UserInstance")
            gstSQLDatabase.ConnectTimeout = fnSistem("ConnectTimeout")
            gstSQLDatabase.Trusted_Connection = fnSistem("Trusted_Connection")
            gstSQLDatabase.DBUser = fnSistem("DBUser")
            gstSQLDatabase.DBPassword = fnSistem("DBPassword")
            gstSQLDatabase.AttachDbFilename = fnSistem("AttachDbFilename")
            gstSQLDatabase.DataSource_STRING = fnSistem("DataSource_S")
            gstSQLDatabase.Port_STRING = fnSistem("SQLServerPort_S")
            gstSQLDatabase.InitialCatalog_STRING = fnSistem("InitialCatalog_S")
            gstSQLDatabase.IntegratedSecurity_STRING = fnSistem("IntegratedSecurity_S")
            gstSQLDatabase.UserInstance_STRING = fnSistem("UserInstance_S")
            gstSQLDatabase.ConnectTimeout_STRING = fnSistem("ConnectTimeout_S")
            gstSQLDatabase.Trusted_Connection_STRING = fnSistem("Trusted_Connection_S")
            gstSQLDatabase.DBUser_STRING = fnSistem("DBUser_S")
            gstSQLDatabase.DBPassword_STRING = fnSistem("DBPassword_S")
            gstSQLDatabase.AttachDbFilename_STRING = fnSistem("AttachDbFilename_S")
            subSetirajConnectionString()
            ' the SQL database holds its own Sistem table
            subSetdaSistem()
            gdtSistem = New DataTable
            gsqldaSistem.Fill(gdtSistem)
        End If
        ' Reads from whichever Sistem table was loaded last. CInt throws on an empty or
        ' non-numeric value.
        gintPortEvents = CInt(fnSistem("ServerPortClients"))
        gintPortLargeData = CInt(fnSistem("ServerPortClientsLD"))

        ' Fills AESKEY with cryptographically random bytes, so every server start makes a new
        ' session key.
        Call New Security.Cryptography.RNGCryptoServiceProvider().GetBytes(AESKEY)

        Try
            ' Tables.tmr holds a Double array written with BinaryFormatter. At most
            ' garrTablesDate.Length entries are copied. A longer file is cut short, and a shorter
            ' one leaves the remaining slots as they were.
            Using fs As New IO.FileStream(My.Application.Info.DirectoryPath & "\Tables.tmr", IO.FileMode.Open)
                Dim arrDates() As Double = New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(fs)
                Array.Copy(arrDates, garrTablesDate, Math.Min(arrDates.Length, garrTablesDate.Length))
            End Using
        Catch ex As Exception
            ' no Tables.tmr yet: every table counts as changed now
            For i As Integer = 0 To garrTablesDate.Length - 1
                ' Reached on any failure, not only a missing file: a corrupt or unreadable
                ' Tables.tmr also resets every date to now and rewrites the file.
                garrTablesDate(i) = Now.ToOADate
            Next
            fnWriteTableChangeDateToFile()
        End Try

        ' Keeps only names of the form "COM" plus a number and stores that number. For example,
        ' "COM12" is added as 12.
        For Each strPort As String In IO.Ports.SerialPort.GetPortNames
            If strPort.StartsWith("COM") AndAlso IsNumeric(strPort.Substring(3)) Then glistCOMPorts.Add(CByte(strPort.Substring(3)))
        Next
    End Sub

End Module
