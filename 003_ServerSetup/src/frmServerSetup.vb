' Drives a settings form for a background Windows service and its database. The service is
' installed, started, stopped and removed through a helper executable in the application folder
' and a ServiceController, and database and client-port settings are written into the shared
' gdtSistem table. On load, the port rows and the current database type are read back into the
' controls, and the service state is shown in lblRunningStopped, whose TextChanged handler then
' enables Start, Stop and Remove to match. Choosing SQL options disables Save until Test
' Connection has proved a read-write round trip on the TEST row. Save writes everything through
' gaccdaSistem, rewrites the table-timing file and restarts the service if it was running.
Option Explicit On

Imports System.ServiceProcess
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.SqlClient

''' <summary>
''' Installs, starts, stops and removes the VALRALIXCS service through nssm.exe in the application
''' folder. It also edits the client ports and database settings held in gdtSistem.
''' </summary>
Public Class frmServerSetup

    ''' <summary>
    ''' Controller for the VALRALIXCS service; it is set on load or after install only when the
    ''' service is found, so it can still be Nothing when a button handler runs.
    ''' </summary>
    Dim scBMCS As ServiceProcess.ServiceController
    ''' <summary>
    ''' Upper bound for each WaitForStatus call; ServiceController throws a timeout exception when
    ''' the status is not reached within it, which lands in the caller's Catch.
    ''' </summary>
    Dim WaitTime As TimeSpan = TimeSpan.FromSeconds(10)
    ''' <summary>
    ''' Scratch character code shared by the two server-port KeyPress handlers; it holds nothing
    ''' between keystrokes.
    ''' </summary>
    Dim X As Integer   ' editiranje textboxa ports

#Region "DBAdministration"

    ''' <summary>
    ''' Access needs no connection test, so Save is enabled straight away and all SQL panels are
    ''' hidden.
    ''' </summary>
    Private Sub rbAccessDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAccessDB.CheckedChanged
        If rbAccessDB.Checked = True Then
            pnlSQL.Visible = False
            pnlSQL_Server.Visible = False
            pnlSQL_Local.Visible = False
            btnSave.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Switching to SQL always starts on the local option and disables Save, so a connection must
    ''' be tested before SQL settings can be saved.
    ''' </summary>
    Private Sub rbSQLDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSQLDB.CheckedChanged
        If rbSQLDB.Checked = True Then
            pnlSQL.Visible = True
            rbSQL_Local.Checked = True
            rbSQL_Server.Checked = False
            btnSave.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Any change of SQL location disables Save again until btnTestConnection succeeds with the new
    ''' choice.
    ''' </summary>
    Private Sub rbSQL_Local_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSQL_Local.CheckedChanged
        If rbSQL_Local.Checked = True Then
            pnlSQL_Server.Visible = False
            pnlSQL_Local.Visible = True
            btnSave.Enabled = False
        End If
    End Sub

    Private Sub rbSQL_Server_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSQL_Server.CheckedChanged
        If rbSQL_Server.Checked = True Then
            pnlSQL_Local.Visible = False
            pnlSQL_Server.Visible = True
            btnSave.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Builds a trial connection from the form, optionally prepares a login on the local instance,
    ''' then proves reading and writing by flipping the TEST row's Value1 and putting it back. Save
    ''' is enabled only when that round trip completes.
    ''' </summary>
    Private Sub btnTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
        'testira se connection uzima iz forme DBAdministration to je u backupu i saveanu bazu testira i ne upotrebljava
        If rbSQL_Server.Checked = True Then
            If txtSQL_IPAddress.Text = "" Then
                MessageBox.Show("Server's Name/Address must be entered!")
                Exit Sub
            End If
        End If

        ' The button and cursor are restored after the Try block on both success and failure, so
        ' they are never left disabled.
        btnTestConnection.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        ' The global database type is saved here and forced to "SQL" only during the connection
        ' setup calls, then restored on both the success and the failure path.
        Dim strDBType As String = gstrDBType
        Try
            gstrDBType = "SQL"
            Dim sqlCmd As SqlClient.SqlCommand

            ' On the local instance, the first connection attaches the database file with
            ' integrated security so the login and owner can be set up. The connection is then
            ' rebuilt with the login's user ID and password through the True branch.
            If rbSQL_Local.Checked = True Then
                setirajConnectionStringParametri(False)
                subSetirajConnectionString()

                ' The batch creates the login only if sys.sql_logins lacks it and sets it as
                ' database owner. Any "]" in the folder path is doubled so the path stays inside
                ' the bracketed database name, e.g. C:\App]1 becomes
                ' [C:\App]]1\Database\BMSistem.mdf].
                Dim strSQLUserdbCreate As String = "IF NOT EXISTS(SELECT name FROM sys.sql_logins WHERE name = 'PROSLogin')" & _
                "BEGIN " & _
                "CREATE LOGIN PROSLogin WITH PASSWORD = 'PROSLogin' , DEFAULT_DATABASE = " & "[" & My.Application.Info.DirectoryPath.Replace("]", "]]") & "\Database\BMSistem.mdf]" & " , CHECK_POLICY = OFF , CHECK_EXPIRATION = OFF; " & _
                "EXEC sp_changedbowner 'PROSLogin'" & _
                "END; EXEC sp_changedbowner 'PROSLogin'"

                ' Close runs in the Finally, so the shared connection is closed even when the
                ' batch fails.
                gsqlConnection.Open()
                Try
                    sqlCmd = New SqlCommand(strSQLUserdbCreate, gsqlConnection)
                    sqlCmd.CommandType = CommandType.Text
                    sqlCmd.ExecuteScalar()
                Finally
                    gsqlConnection.Close()
                End Try

                setirajConnectionStringParametri(True)
                subSetirajConnectionString()

            Else
                setirajConnectionStringParametri(False)
                subSetirajConnectionString()
            End If
            ' The data adapter is rebuilt from the new connection before Fill, so the test reads
            ' the database just configured rather than the saved one.
            subSetdaSistem()
            gstrDBType = strDBType

            Dim dtSistem As DataTable = New DataTable
            gsqldaSistem.Fill(dtSistem)

            ' If there is no TEST row, First throws and the Catch reports failure. If Value1 is
            ' anything other than "OK", nothing is shown and Save stays disabled.
            If dtSistem.Select("Parameter = 'TEST'").First().Item("Value1").ToString() = "OK" Then
                ' Writing "OK_UPDATED" and then "OK" back, with an Update after each, checks write
                ' access and leaves the row as it was found.
                dtSistem.Select("Parameter = 'TEST'").First().Item("Value1") = "OK_UPDATED"
                gsqldaSistem.Update(dtSistem)
                dtSistem.Select("Parameter = 'TEST'").First().Item("Value1") = "OK"
                gsqldaSistem.Update(dtSistem)
                btnSave.Enabled = True
                MsgBox("Connection OK")
            End If

        Catch ex As Exception
            ' Restored again here because an exception can skip the restore in the Try block.
            gstrDBType = strDBType
            MessageBox.Show("Connection FAILED!" & vbNewLine & ex.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        btnTestConnection.Enabled = True
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shared by the SQL port and timeout boxes. Enter (13), Backspace (8) and characters IsNumeric
    ''' accepts pass; for example "5" is kept and "a" is swallowed.
    ''' </summary>
    Private Sub txtSQL_Port_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSQL_Port.KeyPress, txtSQL_ConnectTimeout.KeyPress
        If Not (Asc(e.KeyChar) = Keys.Enter) And Not (Asc(e.KeyChar) = Keys.Back) And Not IsNumeric(e.KeyChar) Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Loads the saved state into the controls in this order: edition radio, client ports (creating
    ''' default rows if missing), database type and SQL details, then the service status label.
    ''' </summary>
    Private Sub frmDatabaseSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The edition radio always starts on PROS at load and is not read back from gdtSistem.
        rbPROS.Checked = True

        Dim bUpdateFlag As Boolean = False
        ' Missing port rows are added with defaults 64321 and 64322, and the table is saved only
        ' when a row was actually added.
        Dim drRow As DataRow = gdtSistem.Select("Parameter = 'ServerPortClients'").FirstOrDefault
        If Not IsNothing(drRow) Then
            txtServerPort.Text = drRow.Item("Value1").ToString
        Else
            txtServerPort.Text = "64321"
            gdtSistem.Rows.Add(0, "ServerPortClients", "64321")
            bUpdateFlag = True
        End If

        drRow = gdtSistem.Select("Parameter = 'ServerPortClientsLD'").FirstOrDefault
        If Not IsNothing(drRow) Then
            txtServerPortLD.Text = drRow.Item("Value1").ToString
        Else
            txtServerPortLD.Text = "64322"
            gdtSistem.Rows.Add(0, "ServerPortClientsLD", "64322")
            bUpdateFlag = True
        End If

        If bUpdateFlag = True Then
            gaccdaSistem.Update(gdtSistem)
        End If

        ' Checking rbSQLDB fires its handler, which selects the local option first; the server
        ' option is then set below when DataSource is anything other than the local instance or
        ' empty.
        Select Case gstrDBType
            Case "Access"
                rbAccessDB.Checked = True

            Case "SQL"
                rbSQLDB.Checked = True

                ' A saved DataSource of ".\SQLEXPRESS" or empty means the local instance; only the
                ' user-instance flag is restored for it.
                If gstSQLDatabase.DataSource = ".\SQLEXPRESS" Or gstSQLDatabase.DataSource = "" Then
                    rbSQL_Local.Checked = True
                    If gstSQLDatabase.UserInstance = "True" Then
                        chbUserInstance.Checked = True
                    End If

                Else
                    rbSQL_Server.Checked = True
                    txtSQL_IPAddress.Text = gstSQLDatabase.DataSource
                    txtSQL_Port.Text = gstSQLDatabase.Port
                    txtSQL_User.Text = gstSQLDatabase.DBUser
                    txtSQL_Password.Text = gstSQLDatabase.DBPassword
                    txtSQL_ConnectTimeout.Text = gstSQLDatabase.ConnectTimeout

                    ' The saved "True" or "SSPI" selects the matching integrated-security radio;
                    ' otherwise Trusted_Connection "True" selects Trusted Connection, and anything
                    ' else selects None.
                    Dim strIntegratedSecurity As String = gstSQLDatabase.IntegratedSecurity
                    If strIntegratedSecurity = "True" Then
                        rbIntegratedSecurity.Checked = True
                    ElseIf strIntegratedSecurity = "SSPI" Then
                        rbIntegratedSecuritySSPI.Checked = True
                    Else
                        Dim strTrusted_Connection As String = gstSQLDatabase.Trusted_Connection
                        If strTrusted_Connection = "True" Then
                            rbTrustedConnection.Checked = True
                        Else
                            rbNone.Checked = True
                        End If
                    End If
                End If
        End Select

        ' The label text set here fires lblRunningStopped_TextChanged, which enables the buttons
        ' to match the state.
        If fnServiceExist() = True Then
            scBMCS = New ServiceController("VALRALIXCS")
            If scBMCS.Status = ServiceControllerStatus.Running Then
                subSetRunningStatus(True, scBMCS.Status.ToString) 'running
            Else
                subSetRunningStatus(False, scBMCS.Status.ToString) 'stopped
            End If
        Else
            subSetRunningStatus(False, "Removed") 'stopped
        End If

    End Sub

    ''' <summary>
    ''' Saves the edition, the database settings and the client ports into gdtSistem, writes the
    ''' table, refreshes Tables.tmr, then restarts the service if it was running.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' With On Error Resume Next a failing statement is skipped and the next one runs; for
        ' example, a missing parameter row makes First throw and that assignment is skipped.
        On Error Resume Next

        If rbPROS.Checked = True Then
            gdtSistem.Select("Parameter = 'PROSVersion'").First.Item("Value1") = "PROS"
            gstrPROSVersion = "PROS"
        Else
            gdtSistem.Select("Parameter = 'PROSVersion'").First.Item("Value1") = "PROS Lite"
            gstrPROSVersion = "PROS Lite"
        End If

        ' Parameters are rebuilt with True, so a local SQL choice is saved in its login form
        ' (Initial Catalog plus user ID and password), not in the attach-file form.
        If rbSQLDB.Checked = True Then
            setirajConnectionStringParametri(True)

            gstrDBType = "SQL"

            ' Each setting is saved as a value row and a matching "_S" row holding its
            ' connection-string prefix. Example: a server port 1433 saves SQLServerPort "1433" and
            ' SQLServerPort_S ",".
            gdtSistem.Select("Parameter = 'DBType'").First.Item("Value1") = "SQL"
            gdtSistem.Select("Parameter = 'DataSource'").First.Item("Value1") = gstSQLDatabase.DataSource
            gdtSistem.Select("Parameter = 'SQLServerPort'").First.Item("Value1") = gstSQLDatabase.Port
            gdtSistem.Select("Parameter = 'InitialCatalog'").First.Item("Value1") = gstSQLDatabase.InitialCatalog
            gdtSistem.Select("Parameter = 'IntegratedSecurity'").First.Item("Value1") = gstSQLDatabase.IntegratedSecurity
            gdtSistem.Select("Parameter = 'UserInstance'").First.Item("Value1") = gstSQLDatabase.UserInstance
            gdtSistem.Select("Parameter = 'ConnectTimeout'").First.Item("Value1") = gstSQLDatabase.ConnectTimeout
            gdtSistem.Select("Parameter = 'Trusted_Connection'").First.Item("Value1") = gstSQLDatabase.Trusted_Connection
            gdtSistem.Select("Parameter = 'DBUser'").First.Item("Value1") = gstSQLDatabase.DBUser
            gdtSistem.Select("Parameter = 'DBPassword'").First.Item("Value1") = gstSQLDatabase.DBPassword
            gdtSistem.Select("Parameter = 'AttachDbFilename'").First.Item("Value1") = gstSQLDatabase.AttachDbFilename

            gdtSistem.Select("Parameter = 'DataSource_S'").First.Item("Value1") = gstSQLDatabase.DataSource_STRING
            gdtSistem.Select("Parameter = 'SQLServerPort_S'").First.Item("Value1") = gstSQLDatabase.Port_STRING
            gdtSistem.Select("Parameter = 'InitialCatalog_S'").First.Item("Value1") = gstSQLDatabase.InitialCatalog_STRING
            gdtSistem.Select("Parameter = 'IntegratedSecurity_S'").First.Item("Value1") = gstSQLDatabase.IntegratedSecurity_STRING
            gdtSistem.Select("Parameter = 'UserInstance_S'").First.Item("Value1") = gstSQLDatabase.UserInstance_STRING
            gdtSistem.Select("Parameter = 'ConnectTimeout_S'").First.Item("Value1") = gstSQLDatabase.ConnectTimeout_STRING
            gdtSistem.Select("Parameter = 'Trusted_Connection_S'").First.Item("Value1") = gstSQLDatabase.Trusted_Connection_STRING
            gdtSistem.Select("Parameter = 'DBUser_S'").First.Item("Value1") = gstSQLDatabase.DBUser_STRING
            gdtSistem.Select("Parameter = 'DBPassword_S'").First.Item("Value1") = gstSQLDatabase.DBPassword_STRING
            gdtSistem.Select("Parameter = 'AttachDbFilename_S'").First.Item("Value1") = gstSQLDatabase.AttachDbFilename_STRING

        ElseIf rbAccessDB.Checked = True Then
            gstrDBType = "Access"

            ' For Access, every SQL value and prefix row is blanked, so a later load sees no SQL
            ' settings left over.
            gdtSistem.Select("Parameter = 'DBType'").First.Item("Value1") = "Access"
            gdtSistem.Select("Parameter = 'DataSource'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'SQLServerPort'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'InitialCatalog'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'IntegratedSecurity'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'UserInstance'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'ConnectTimeout'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'Trusted_Connection'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'DBUser'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'DBPassword'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'AttachDbFilename'").First.Item("Value1") = ""

            gdtSistem.Select("Parameter = 'DataSource_S'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'SQLServerPort_S'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'InitialCatalog_S'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'IntegratedSecurity_S'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'UserInstance_S'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'ConnectTimeout_S'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'Trusted_Connection_S'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'DBUser_S'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'DBPassword_S'").First.Item("Value1") = ""
            gdtSistem.Select("Parameter = 'AttachDbFilename_S'").First.Item("Value1") = ""

        End If
        ' Called for its side effect of copying the port boxes into gdtSistem; its result is not
        ' needed because the whole table is updated next anyway.
        fnServerPortsNeedUpdate()
        ' Err is cleared first so that the check below reports only a failure of the table update
        ' itself.
        Err.Clear()
        gaccdaSistem.Update(gdtSistem)
        If Err.Number <> 0 Then
            MsgBox("Settings are not saved!" & vbNewLine & Err.Description, MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' Runs only after a successful save, since a failed update exits above.
        ResetTablesUpdateTimes()

        'restart boosterserver if should
        Dim bWasRunning As Boolean = Not btnStart.Enabled
        ' The service counts as running when Start is disabled, which the label handler does for
        ' Running and StartPending. Stop is then called only if Stop is enabled, and Start only if
        ' it was running, so a stopped service stays stopped.
        If btnStop.Enabled = True Then
            btnStop_Click(Nothing, Nothing)
        End If
        If bWasRunning = True Then
            btnStart_Click(Nothing, Nothing)
        End If


    End Sub

    ''' <summary>
    ''' Fills gstSQLDatabase with pairs of connection-string prefix and value from the form. Each
    ''' pair is set together, and both parts are cleared when an option is unused. Nothing changes
    ''' unless SQL is the chosen database type.
    ''' </summary>
    Private Sub setirajConnectionStringParametri(ByVal SQL_LOCAL_SETTING As Boolean)
        ' Used as the second Case label, so that Case matches when the argument is True.
        Dim SQL_LOCAL_SETTING_DEFAULT As Boolean = True
        'REMEMBER!
        'If you change value of variables for 'SQL Express (Default database location) you need to restart BMSa
        'Else it won't work!

        If rbSQLDB.Checked Then
            With gstSQLDatabase
                If rbSQL_Local.Checked Then
                    Select Case SQL_LOCAL_SETTING
                        ' False gives the setup form: the database file is attached under
                        ' integrated security. The value ends with a quote that closes the one the
                        ' prefix opens.
                        Case False
                            .DataSource_STRING = "Data Source="
                            .DataSource = ".\SQLEXPRESS"
                            .Port_STRING = ""
                            .Port = ""
                            .AttachDbFilename_STRING = ";AttachDbFilename='"
                            .AttachDbFilename = My.Application.Info.DirectoryPath & "\Database\BMSistem.mdf'"
                            .InitialCatalog_STRING = ""
                            .InitialCatalog = ""
                            .IntegratedSecurity_STRING = ";Integrated Security="
                            .IntegratedSecurity = "True"
                            If chbUserInstance.Checked Then
                                .UserInstance_STRING = ";User Instance="
                                .UserInstance = "True"
                            Else
                                .UserInstance_STRING = ""
                                .UserInstance = ""
                            End If

                            .ConnectTimeout_STRING = ";Connect Timeout="
                            .ConnectTimeout = "30"
                            .Trusted_Connection_STRING = ""
                            .Trusted_Connection = ""
                            .DBUser_STRING = ""
                            .DBUser = ""
                            .DBPassword_STRING = ""
                            .DBPassword = ""

                        ' True gives the login form: the database file path becomes the Initial
                        ' Catalog and the PROSLogin user ID and password replace integrated
                        ' security.
                        Case SQL_LOCAL_SETTING_DEFAULT
                            .DataSource_STRING = "Data Source="
                            .DataSource = ".\SQLEXPRESS"
                            .Port_STRING = ""
                            .Port = ""
                            .AttachDbFilename_STRING = ""
                            .AttachDbFilename = ""
                            .InitialCatalog_STRING = ";Initial Catalog="
                            .InitialCatalog = My.Application.Info.DirectoryPath & "\Database\BMSistem.mdf"
                            .IntegratedSecurity_STRING = ""
                            .IntegratedSecurity = ""
                            If chbUserInstance.Checked Then
                                .UserInstance_STRING = ";User Instance="
                                .UserInstance = "True"
                            Else
                                .UserInstance_STRING = ""
                                .UserInstance = ""
                            End If
                            .ConnectTimeout_STRING = ";Connect Timeout="
                            .ConnectTimeout = "30"
                            .Trusted_Connection_STRING = ""
                            .Trusted_Connection = ""
                            .DBUser_STRING = ";User ID="
                            .DBUser = "PROSLogin"
                            .DBPassword_STRING = ";Password="
                            .DBPassword = "PROSLogin"
                    End Select

                ElseIf rbSQL_Server.Checked Then
                    ' A blank port leaves both port parts empty; a port such as 1433 sets the
                    ' prefix "," and value "1433".
                    If txtSQL_Port.Text = "" Then
                        .DataSource_STRING = "Data Source="
                        .DataSource = txtSQL_IPAddress.Text
                        .Port_STRING = ""
                        .Port = ""
                    Else
                        .DataSource_STRING = "Data Source="
                        .DataSource = txtSQL_IPAddress.Text
                        .Port_STRING = ","
                        .Port = txtSQL_Port.Text
                    End If
                    .AttachDbFilename_STRING = ""
                    .AttachDbFilename = ""
                    .InitialCatalog_STRING = ";Initial Catalog="
                    .InitialCatalog = "BMSistem"
                    ' When Trusted Connection is the chosen radio, none of these three branches
                    ' runs and the integrated-security parts keep whatever they held before.
                    If rbNone.Checked Then
                        .IntegratedSecurity_STRING = ""
                        .IntegratedSecurity = ""
                    ElseIf rbIntegratedSecurity.Checked Then
                        .IntegratedSecurity_STRING = ";Integrated Security="
                        .IntegratedSecurity = "True"
                    ElseIf rbIntegratedSecuritySSPI.Checked Then
                        .IntegratedSecurity_STRING = ";Integrated Security="
                        .IntegratedSecurity = "SSPI"
                    End If
                    If rbTrustedConnection.Checked Then
                        .Trusted_Connection_STRING = ";Trusted_Connection="
                        .Trusted_Connection = "True"
                    Else
                        .Trusted_Connection_STRING = ""
                        .Trusted_Connection = ""
                    End If
                    .UserInstance_STRING = ""
                    .UserInstance = ""

                    ' A blank timeout, user or password clears both the prefix and the value, so
                    ' that option is left out of the settings.
                    If txtSQL_ConnectTimeout.Text = "" Then
                        .ConnectTimeout_STRING = ""
                        .ConnectTimeout = ""
                    Else
                        .ConnectTimeout_STRING = ";Connect Timeout="
                        .ConnectTimeout = txtSQL_ConnectTimeout.Text
                    End If
                    If txtSQL_User.Text = "" Then
                        .DBUser_STRING = ""
                        .DBUser = ""
                    Else
                        .DBUser_STRING = ";User ID="
                        .DBUser = txtSQL_User.Text
                    End If
                    If txtSQL_Password.Text = "" Then
                        .DBPassword_STRING = ""
                        .DBPassword = ""
                    Else
                        .DBPassword_STRING = ";Password="
                        .DBPassword = txtSQL_Password.Text
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Lists all services on the machine and returns True when one has the display name VALRALIXCS.
    ''' </summary>
    Private Function fnServiceExist() As Boolean
        Try
            Dim serviceControllerList As ServiceProcess.ServiceController()
            serviceControllerList = ServiceController.GetServices()

            Dim scService As ServiceController
            For Each scService In serviceControllerList
                ' Existence is judged by DisplayName, while ServiceController is opened by the
                ' name VALRALIXCS. Any error while listing services counts as not found.
                If scService.DisplayName = "VALRALIXCS" Then
                    Return True
                End If
            Next scService
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' If the service exists and is stopped, it is started in place. Otherwise the helper installs
    ''' it, this method polls until it appears or tmrService ticks, and then starts it. Both group
    ''' boxes are disabled for the whole operation and re-enabled on every exit.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click

        Try
            Me.Cursor = Cursors.WaitCursor
            gbServer.Enabled = False
            gbDatabaseSetup.Enabled = False

            ' A service that exists but is not Stopped, or has no controller yet, falls through to
            ' the install step below.
            If fnServiceExist() = True AndAlso Not IsNothing(scBMCS) Then
                If scBMCS.Status = ServiceControllerStatus.Stopped Then
                    scBMCS.Start()
                    scBMCS.WaitForStatus(ServiceControllerStatus.Running, WaitTime)

                    If scBMCS.Status = ServiceControllerStatus.Running Then
                        subSetRunningStatus(True, scBMCS.Status.ToString)
                        ' Once the service is running, changed port boxes are saved so the stored
                        ' ports match what the running service is paired with.
                        If fnServerPortsNeedUpdate() = True Then
                            gaccdaSistem.Update(gdtSistem)
                        End If
                    Else
                        subSetRunningStatus(False, scBMCS.Status.ToString)
                    End If


                    gbServer.Enabled = True
                    gbDatabaseSetup.Enabled = True
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If

            ' The server's path is wrapped in quotes so an install directory with spaces stays one
            ' argument.
            System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath & "\nssm.exe" _
                    , "install VALRALIXCS """ & My.Application.Info.DirectoryPath & "\Valralix Server.exe""")

            ' Process.Start returns without waiting, so the loop pumps messages and polls for the
            ' service until it appears or tmrService's Tick disables the timer.
            Dim bProcEnd As Boolean = False
            tmrService.Enabled = True
            Do Until (bProcEnd = True OrElse tmrService.Enabled = False)
                System.Windows.Forms.Application.DoEvents()
                bProcEnd = fnServiceExist()
            Loop

            ' Checked again because the loop can end on the timer without the service ever
            ' appearing; in that case nothing is started and no message is shown.
            If fnServiceExist() = True Then
                scBMCS = New ServiceController("VALRALIXCS")

                scBMCS.Start()
                scBMCS.WaitForStatus(ServiceControllerStatus.Running, WaitTime)
                If scBMCS.Status = ServiceControllerStatus.Running Then
                    subSetRunningStatus(True, scBMCS.Status.ToString)
                    If fnServerPortsNeedUpdate() = True Then
                        gaccdaSistem.Update(gdtSistem)
                    End If
                Else
                    subSetRunningStatus(False, scBMCS.Status.ToString)
                End If

            End If

            gbServer.Enabled = True
            gbDatabaseSetup.Enabled = True
            Me.Cursor = Cursors.Default

        Catch ex As Exception
            gbServer.Enabled = True
            gbDatabaseSetup.Enabled = True
            Me.Cursor = Cursors.Default
            MsgBox("Cannot start the service!" & vbNewLine & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Does nothing when no controller is held or the service is already Stopped or StopPending.
    ''' Otherwise it stops the service, waits up to WaitTime and shows the resulting status.
    ''' </summary>
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        Try

            gbServer.Enabled = False
            gbDatabaseSetup.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            If Not IsNothing(scBMCS) Then
                If scBMCS.Status = ServiceControllerStatus.Stopped OrElse scBMCS.Status = ServiceControllerStatus.StopPending Then
                Else
                    scBMCS.Stop()
                    scBMCS.WaitForStatus(ServiceControllerStatus.Stopped, WaitTime)

                    ' Any status other than Running is shown in the stopped colours.
                    If Not scBMCS.Status = ServiceControllerStatus.Running Then
                        subSetRunningStatus(False, scBMCS.Status.ToString)
                    Else
                        subSetRunningStatus(True, scBMCS.Status.ToString)
                    End If
                End If

            End If

            gbServer.Enabled = True
            gbDatabaseSetup.Enabled = True
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            gbServer.Enabled = True
            gbDatabaseSetup.Enabled = True
            Me.Cursor = Cursors.Default
            MsgBox("Cannot stop the service!" & vbNewLine & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Only the label's text and colours are set here; the button states follow from the label's
    ''' TextChanged handler.
    ''' </summary>
    Private Sub subSetRunningStatus(ByRef Running As Boolean, ByVal scStatus As String)
        If Running = True Then
            lblRunningStopped.Text = scStatus
            lblRunningStopped.BackColor = Color.Green
            lblRunningStopped.ForeColor = Color.White
        Else
            lblRunningStopped.Text = scStatus
            lblRunningStopped.BackColor = Color.Red
            lblRunningStopped.ForeColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' After a Yes confirmation, stops the service if needed, runs the helper's remove command and
    ''' polls until the service no longer exists or tmrService ticks.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click

        ' Thrown with Source "MANUAL_EX" for the two known failure cases. The Catch below binds to
        ' this same variable, so the Source check separates those cases from unexpected
        ' exceptions, which are shown in full.
        Dim exTerminator As New Exception

        Try
            If MessageBox.Show("Are you sure?", "Remove Service", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                Me.Cursor = Cursors.WaitCursor
                gbDatabaseSetup.Enabled = False
                gbServer.Enabled = False

                ' Removal goes ahead only after the service reports Stopped; otherwise it is
                ' aborted through the manual exception.
                If Not scBMCS.Status = ServiceControllerStatus.Stopped Then
                    scBMCS.Stop()
                    scBMCS.WaitForStatus(ServiceControllerStatus.Stopped, WaitTime)
                    If scBMCS.Status = ServiceControllerStatus.Stopped Then
                        subSetRunningStatus(False, scBMCS.Status.ToString)
                    Else
                        exTerminator.Source = "MANUAL_EX"
                        Throw exTerminator
                    End If
                End If

                System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath & "\nssm.exe" _
                        , "remove VALRALIXCS confirm")

                Dim bProcEnd As Boolean = False
                ' Polling starts immediately after Process.Start, so the first checks may still
                ' see the service before the helper has finished.
                tmrService.Enabled = True
                Do
                    bProcEnd = Not fnServiceExist()
                    System.Windows.Forms.Application.DoEvents()
                Loop Until bProcEnd = True Or tmrService.Enabled = False

                ' bProcEnd is False here only when the timer ended the loop with the service still
                ' present.
                If bProcEnd = True Then
                    subSetRunningStatus(False, "Removed")
                Else
                    exTerminator.Source = "MANUAL_EX"
                    Throw exTerminator
                End If


                Me.Cursor = Cursors.Default
                gbDatabaseSetup.Enabled = True
                gbServer.Enabled = True
            End If
        Catch exTerminator
            Me.Cursor = Cursors.Default
            gbDatabaseSetup.Enabled = True
            gbServer.Enabled = True

            If exTerminator.Source = "MANUAL_EX" Then
                MsgBox("Service is not removed!")
            Else
                MsgBox("Service is not removed!" & vbNewLine & exTerminator.ToString, MsgBoxStyle.Exclamation)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Disables itself on its first tick; the install and remove loops treat the disabled timer as
    ''' their timeout.
    ''' </summary>
    Private Sub tmrService_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrService.Tick
        tmrService.Enabled = False
    End Sub

    ''' <summary>
    ''' Derives every button state from the label text. Example: "Paused" enables Stop, Start and
    ''' Remove, while "Removed" disables Stop and Remove and leaves Start enabled for a reinstall.
    ''' </summary>
    Private Sub lblRunningStopped_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRunningStopped.TextChanged
        btnStop.Enabled = Not (lblRunningStopped.Text = ServiceControllerStatus.Stopped.ToString OrElse lblRunningStopped.Text = ServiceControllerStatus.StopPending.ToString OrElse lblRunningStopped.Text = "Removed")

        btnStart.Enabled = Not (lblRunningStopped.Text = ServiceControllerStatus.Running.ToString OrElse lblRunningStopped.Text = ServiceControllerStatus.StartPending.ToString)

        btnRemove.Enabled = Not (lblRunningStopped.Text = "Removed")
    End Sub
#End Region

#Region "Server_Ports"
    ''' <summary>
    ''' Accepts digits by code, 48 to 57, plus Backspace (8); for example "7" (55) is kept and "-"
    ''' (45) is swallowed.
    ''' </summary>
    Private Sub txtServerPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtServerPort.KeyPress
        'allow only numbers to have entry into textfield for port numbers
        X = AscW(e.KeyChar)
        e.Handled = Not ((X > 47 And X < 58) OrElse X = 8)
    End Sub

    Private Sub txtServerPortLD_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtServerPortLD.KeyPress
        'allow only numbers to have entry into textfield for port numbers
        X = AscW(e.KeyChar)
        e.Handled = Not ((X > 47 And X < 58) OrElse X = 8)
    End Sub

#End Region
#Region "Biometric Server Private Sub Procedures And Functions"

    ''' <summary>
    ''' Rewrites Tables.tmr as a serialized array of 17 doubles, indexes 0 to 16, all set to the
    ''' current time as an OLE Automation date. Any failure is shown in a message box and the method
    ''' carries on.
    ''' </summary>
    Private Sub ResetTablesUpdateTimes()
        Dim arr(16) As Double
        Dim currTime As Double = Now.ToOADate
        For i As Integer = 0 To 16
            arr(i) = currTime
        Next

        Try
            Dim strInfoFilePath As String = My.Application.Info.DirectoryPath & "\" & "Tables.tmr"
            ' The old file is deleted first, so OpenOrCreate always writes into an empty file.
            If File.Exists(strInfoFilePath) = True Then
                File.Delete(strInfoFilePath)
            End If
            Using stStream As New FileStream( _
                    strInfoFilePath, FileMode.OpenOrCreate)
                Dim bfBinaryF As New BinaryFormatter
                bfBinaryF.Serialize(stStream, arr)
                bfBinaryF = Nothing
            End Using
        Catch ex As Exception
            MsgBox("CheckTablesUpdateTimes" & vbNewLine & ex.Message)
        Finally
            GC.Collect()
        End Try
    End Sub


    ''' <summary>
    ''' Copies the two port boxes into their gdtSistem rows, adding a row when one is missing, and
    ''' returns True if any row changed or was added. Empty boxes are first reset to 64321 and
    ''' 64322.
    ''' </summary>
    Private Function fnServerPortsNeedUpdate() As Boolean
        fnServerPortsNeedUpdate = False
        If txtServerPort.TextLength = 0 Then txtServerPort.Text = "64321"
        If txtServerPortLD.TextLength = 0 Then txtServerPortLD.Text = "64322"

        Dim drRow As DataRow = gdtSistem.Select("Parameter = 'ServerPortClients'").FirstOrDefault
        If Not IsNothing(drRow) Then
            If Not txtServerPort.Text = drRow.Item("Value1").ToString Then
                drRow.Item("Value1") = txtServerPort.Text
                fnServerPortsNeedUpdate = True
            End If
        Else
            ' New rows use the same three-column layout as the rows added at form load: 0, the
            ' parameter name, then the value.
            gdtSistem.Rows.Add(0, "ServerPortClients", txtServerPort.Text)
            fnServerPortsNeedUpdate = True
        End If

        drRow = gdtSistem.Select("Parameter = 'ServerPortClientsLD'").FirstOrDefault
        If Not IsNothing(drRow) Then
            If Not txtServerPortLD.Text = drRow.Item("Value1").ToString Then
                drRow.Item("Value1") = txtServerPortLD.Text
                fnServerPortsNeedUpdate = True
            End If
        Else
            gdtSistem.Rows.Add(0, "ServerPortClientsLD", txtServerPortLD.Text)
            fnServerPortsNeedUpdate = True
        End If

        Return fnServerPortsNeedUpdate
    End Function

#End Region

End Class
