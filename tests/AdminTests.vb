' Drives a real client, built anew for each test, against the one server process the fixture
' shares across the class. Menu items are clicked with PerformClick, the forms they open are found
' by type and filled in, and results are checked in the client's tree and event grid, in its
' global tables and in the server's database through srv.fnDb. Server answers arrive later, so
' most checks poll with fnWaitFor, while modal questions and dialogs are armed with
' subAnswerNotice or subAnswerDialog before the click that opens them. Data left in the shared
' server carries from one test to the next, and restore and restart end the server process, which
' subStartServerAgain launches again.
Imports Clt = ValriFen

' The administration jobs from the client's menus and forms against the server process: access levels,
' departments, operators, own password, server list, system parameters, fingerprints, backup, restore, restart.
<Trait("Part", "Client")>
Public Class AdminTests
    Inherits ClientSession
    Implements IClassFixture(Of ServerProcessFixture)

    ''' <summary>
    ''' xUnit shares one fixture across every test of the class, so its port, copy folder and
    ''' database outlive each test; subStartServerAgain replaces its process in prc.
    ''' </summary>
    Private ReadOnly srv As ServerProcessFixture
    ''' <summary>
    ''' The main form of the client started for this test; the helpers below read its tree and its
    ''' event grid.
    ''' </summary>
    Private ReadOnly frmM As Clt.frmMain

    ''' <summary>
    ''' Runs before every test, because xUnit builds a new instance per test. The server entry named
    ''' "Test", with the fixture's port and the admin password, is written before the client starts,
    ''' and it is the entry that ServerListAddsServersUnderConnectTo finds in the grid's first row.
    ''' </summary>
    Public Sub New(ByVal fixture As ServerProcessFixture)
        srv = fixture
        subWriteServer("Test", srv.intPort, "admin", True)
        frmM = fnStartClient()
    End Sub

    ''' <summary>
    ''' Looks the root up by its key, then takes the first child whose text matches. The result is
    ''' Nothing when no child matches, which the deletion checks wait for. An unknown root key makes
    ''' Nodes(strRoot) give Nothing, and the call then throws.
    ''' </summary>
    Private Function fnNode(ByVal strRoot As String, ByVal strText As String) As TreeNode
        Return frmM.tvUsers.Nodes(strRoot).Nodes.Cast(Of TreeNode).FirstOrDefault(Function(n) n.Text = strText)
    End Function

    ''' <summary>
    ''' Single throws unless exactly one form of type T is open, so a missing or duplicate form
    ''' fails the test at once instead of being waited for.
    ''' </summary>
    Private Function fnForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T).Single
    End Function

    ''' <summary>
    ''' Row 0 is taken as the newest event, and its two cells are joined so that a server message
    ''' and the name it concerns compare as one string, e.g. ServerMessage_110001 followed by
    ''' "Night".
    ''' </summary>
    Private Function fnLastEvent() As String
        Return CStr(frmM.dgvEvents.Rows(0).Cells(4).Value) & CStr(frmM.dgvEvents.Rows(0).Cells(5).Value)
    End Function

    ' a user with one finger, added through the server (115/1); its echo puts it in gdtUsers
    Private Function fnAddUser(ByVal strName As String, ByVal intAL As Integer, ByVal intDepartment As Integer, ByVal intCode As Integer) As DataRow
        ' NewRow only takes the columns of gdtUsers and does not add the row to it; the user
        ' reaches gdtUsers solely through the server's echo.
        Dim row As DataRow = Clt.gdtUsers.NewRow
        row("RedBr") = 0 : row("Name") = strName : row("AccessLevel") = intAL : row("Department") = intDepartment
        row("ID") = CLng(intCode) : row("Key_Code") = intCode : row("Start") = Now.Date : row("Stop") = Now.Date.AddYears(1)
        For i As Integer = 0 To 9
            ' Only the first finger slot gets a quality, 60, to go with the three-byte template in
            ' F0; DeleteAllFingerprintsOfAllUsers checks Q0 > 0 to find such users.
            row("Q" & i) = If(i = 0, 60, 0)
        Next
        row("F0") = New Byte() {1, 2, 3}
        Dim ar() As Byte = Clt.fnSerializeAndCompressDATAROW(row)
        ' The outgoing list is shared by the whole client, so it is cleared before this message is
        ' built in it.
        Clt.glistMessageForServer.Clear()
        ' Two command bytes, then the row's length low byte first: a 300-byte row gives 44 (300
        ' And 255) and 1 (300 >> 8).
        Clt.glistMessageForServer.AddRange({115, 1, CByte(ar.Length And 255), CByte(ar.Length >> 8)})
        Clt.glistMessageForServer.AddRange(ar)
        Assert.True(Clt.My.MyProject.Forms.frmKomunikacija.fnSendCommandToServer)
        ' The name is pasted between single quotes into a DataTable filter, so it must not contain
        ' one. Single below fails if two rows carry the same name.
        Assert.True(fnWaitFor(Function() Clt.gdtUsers.Select("Name = '" & strName & "'").Any))
        Return Clt.gdtUsers.Select("Name = '" & strName & "'").Single
    End Function

    ' a department added from the Departments menu, once it shows in the tree
    Private Sub subAddDepartment(ByVal strName As String)
        frmM.tvUsers.SelectedNode = frmM.tvUsers.Nodes("Departments")
        frmM.tsmiDepartments_Add.PerformClick()
        fnForm(Of Clt.frmDepartment).txtName.Text = strName
        fnForm(Of Clt.frmDepartment).btnChange.PerformClick()
        ' The wait is for the server's answer to reach the tree, so callers can query the database
        ' right after this returns.
        Assert.True(fnWaitFor(Function() fnNode("Departments", strName) IsNot Nothing))
    End Sub

    Private Sub subStartServerAgain()
        ' the service manager starts the server again after it ends
        Assert.True(srv.prc.WaitForExit(20000))
        Dim psi As New ProcessStartInfo("mono", """Valralix Server.exe""") With {.WorkingDirectory = srv.strCopy, .UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        srv.prc = Process.Start(psi)
        Assert.True(fnWaitFor(Function()
                                  Try
                                      ' the port listens before the server takes connections up; it closes one that sends no login
                                      Using c As New Net.Sockets.TcpClient("127.0.0.1", srv.intPort) With {.ReceiveTimeout = 60000}
                                          ' Read returns 0 only when the server closes the socket.
                                          ' A received byte also ends the read but gives False,
                                          ' and a read with no answer throws after the 60-second
                                          ' ReceiveTimeout.
                                          Return c.GetStream.Read(New Byte(0) {}, 0, 1) = 0
                                      End Using
                                  Catch
                                      ' A refused connection or a timed-out read counts as not
                                      ' ready, and fnWaitFor tries again until its limit of 60
                                      ' runs out.
                                      Return False
                                  End Try
                              End Function, 60))
    End Sub

    <Fact>
    Public Sub AccessLevelAddChangeDelete()
        ' Adds, renames and deletes one level, checking each step in the tree, in the event grid
        ' and in the AccessLevels table.
        frmM.tsmiAccessLevelAddAL.PerformClick()
        fnForm(Of Clt.frmAccessLevel).txtName.Text = "Night"
        fnForm(Of Clt.frmAccessLevel).btnChange.PerformClick()
        Assert.True(fnWaitFor(Function() fnNode("AccessLevel", "Night") IsNot Nothing))
        Assert.Equal(Clt.My.Resources.ServerMessage_110001 & "Night", fnLastEvent)
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM AccessLevels WHERE Name = 'Night'"))

        frmM.tvUsers.SelectedNode = fnNode("AccessLevel", "Night")
        frmM.tsmiALProperties.PerformClick()
        fnForm(Of Clt.frmAccessLevel).txtName.Text = "Late"
        fnForm(Of Clt.frmAccessLevel).btnChange.PerformClick()
        Assert.True(fnWaitFor(Function() fnNode("AccessLevel", "Late") IsNot Nothing))
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM AccessLevels WHERE Name = 'Late'"))

        frmM.tvUsers.SelectedNode = fnNode("AccessLevel", "Late")
        ' The answer is armed before the click because the question is modal: PerformClick returns
        ' only after it has been answered.
        subAnswerNotice(DialogResult.Yes)
        frmM.tsmiALDelete.PerformClick()
        Assert.True(fnWaitFor(Function() fnNode("AccessLevel", "Late") Is Nothing))
        Assert.Equal(Clt.My.Resources.ServerMessage_110003 & "Late", fnLastEvent)
        Assert.Equal(0L, srv.fnDb("SELECT COUNT(*) FROM AccessLevels WHERE Name = 'Late'"))
    End Sub

    <Fact>
    Public Sub DepartmentAddChangeDelete()
        subAddDepartment("Sales")
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM Department WHERE Name = 'Sales'"))

        frmM.tvUsers.SelectedNode = fnNode("Departments", "Sales")
        frmM.tsmiDepartment_Edit.PerformClick()
        Assert.Equal("Sales", fnForm(Of Clt.frmDepartment).txtName.Text)
        fnForm(Of Clt.frmDepartment).txtName.Text = "Marketing"
        fnForm(Of Clt.frmDepartment).btnChange.PerformClick()
        Assert.True(fnWaitFor(Function() fnNode("Departments", "Marketing") IsNot Nothing))
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM Department WHERE Name = 'Marketing'"))

        frmM.tvUsers.SelectedNode = fnNode("Departments", "Marketing")
        subAnswerNotice(DialogResult.Yes)
        frmM.tsmiDepartment_Delete.PerformClick()
        Assert.True(fnWaitFor(Function() fnNode("Departments", "Marketing") Is Nothing))
        ' Only cell 5 is compared here, so the department's name is not part of this check.
        Assert.Equal(Clt.My.Resources.ServerMessage_120003, CStr(frmM.dgvEvents.Rows(0).Cells(5).Value))
        Assert.Equal(0L, srv.fnDb("SELECT COUNT(*) FROM Department WHERE Name = 'Marketing'"))
    End Sub

    ' the server gives a changed table a new date: the next login takes it again, not the cache
    <Fact>
    Public Sub ADepartmentAddedIsTakenAgainAtTheNextLogin()
        subAddDepartment("Stores")
        subExitClient(frmM)

        ' The global flag is cleared before a second client starts within the same test.
        Clt.gblnKRAJ = False
        Dim frm As Clt.frmMain = fnStartClient()
        ' A "Receiving..." row naming Department shows that the table was fetched from the server,
        ' because the department added above gave it a new date.
        Assert.Contains("Department", fnEventRows(frm, "Receiving..."))
        Assert.Contains("Stores", frm.tvUsers.Nodes("Departments").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
    End Sub

    <Fact>
    Public Sub OperatorAddChangeDelete()
        frmM.tsmiOperatorsAdd.PerformClick()
        With fnForm(Of Clt.frmOperator)()
            .txtName.Text = "Guard" : .txtPassword.Text = "pw1" : .txtPasswordConfirm.Text = "pw1"
            .btnNew.PerformClick()
        End With
        Assert.True(fnWaitFor(Function() fnNode("Operators", "Guard") IsNot Nothing))
        ' Passwords are read back from Lozinka exactly as typed, so the plain value is expected.
        Assert.Equal("pw1", srv.fnDb("SELECT Lozinka FROM Operators WHERE Name = 'Guard'"))

        frmM.tvUsers.SelectedNode = fnNode("Operators", "Guard")
        frmM.tsmiOperatorProperties.PerformClick()
        With fnForm(Of Clt.frmOperator)()
            .txtName.Text = "Guard2" : .txtPassword.Text = "pw2" : .txtPasswordConfirm.Text = "pw2"
            .btnChange.PerformClick()
        End With
        Assert.True(fnWaitFor(Function() fnNode("Operators", "Guard2") IsNot Nothing))
        Assert.Equal("pw2", srv.fnDb("SELECT Lozinka FROM Operators WHERE Name = 'Guard2'"))

        ' the question closed rather than answered deletes nothing
        frmM.tvUsers.SelectedNode = fnNode("Operators", "Guard2")
        subAnswerNotice(DialogResult.Cancel)
        frmM.tsmiDeleteOperator.PerformClick()
        ' With Cancel the node must still be there after the short limit of 3, so fnWaitFor has to
        ' return False.
        Assert.False(fnWaitFor(Function() fnNode("Operators", "Guard2") Is Nothing, 3))

        subAnswerNotice(DialogResult.Yes)
        frmM.tsmiDeleteOperator.PerformClick()
        Assert.True(fnWaitFor(Function() fnNode("Operators", "Guard2") Is Nothing))
        Assert.Equal(0L, srv.fnDb("SELECT COUNT(*) FROM Operators WHERE Name = 'Guard2'"))
    End Sub

    <Fact>
    Public Sub RightClickOpensTheMenuOfTheClickedOperator()
        ' Selecting another node first lets the assert below see the right click move the
        ' selection.
        frmM.tvUsers.SelectedNode = frmM.tvUsers.Nodes("AccessLevel")
        Dim tn As TreeNode = fnNode("Operators", "Admin")
        tn.EnsureVisible()
        ' the right button down and up, as the tree's window gets them (WM_RBUTTONDOWN, WM_RBUTTONUP)
        For Each intMsg As Integer In {&H204, &H205}
            ' Calls the tree's protected WndProc directly, so the control handles the messages
            ' without a real mouse. On the down message wParam is 2 (MK_RBUTTON). lParam puts x in
            ' the low 16 bits and y in the high 16 bits, so a node at (20, 36) gives 25 + (38 <<
            ' 16) = 2490393, a point just inside the node.
            GetType(TreeView).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frmM.tvUsers,
                {Message.Create(frmM.tvUsers.Handle, intMsg, New IntPtr(If(intMsg = &H204, 2, 0)), New IntPtr(tn.Bounds.X + 5 + ((tn.Bounds.Y + 2) << 16)))})
        Next
        ' The operator menu opened, the selection moved to the clicked node, and the password item
        ' is offered there.
        Assert.True(frmM.cmsOperator.Visible)
        Assert.Same(tn, frmM.tvUsers.SelectedNode)
        Assert.True(frmM.tsmiChangeOperatorPassword.Visible)
        frmM.cmsOperator.Close()
    End Sub

    <Fact>
    Public Sub ChangeOwnPassword()
        ' Changes the logged-in operator's password and checks it both in the database and in the
        ' login password the client keeps.
        frmM.tsmiChangeOperatorPassword.PerformClick()
        With fnForm(Of Clt.frmChangeOperatorPassword)()
            Assert.Equal("Admin", .txtName.Text)
            .txtPassword.Text = "new1" : .txtPasswordConfirm.Text = "new1"
            .btnChange.PerformClick()
        End With
        Assert.True(fnWaitFor(Function() CStr(frmM.dgvEvents.Rows(0).Cells(5).Value) = Clt.My.Resources.ServerMessage_130002))
        Assert.Equal("new1", srv.fnDb("SELECT Lozinka FROM Operators WHERE RedBr = 1"))
        Assert.Equal("new1", Clt.gstrLoginPassword)
        ' back to the password the other tests log in with
        frmM.tsmiChangeOperatorPassword.PerformClick()
        With fnForm(Of Clt.frmChangeOperatorPassword)()
            .txtPassword.Text = "admin" : .txtPasswordConfirm.Text = "admin"
            .btnChange.PerformClick()
        End With
        ' The wait is on the database, not on the event grid, whose top row would already show the
        ' same message from the first change.
        Assert.True(fnWaitFor(Function() CStr(srv.fnDb("SELECT Lozinka FROM Operators WHERE RedBr = 1")) = "admin"))
    End Sub

    ' two servers typed cell by cell into the grid's new row, then Save && Exit
    <Fact>
    Public Sub ServerListAddsServersUnderConnectTo()
        frmM.tsmiServers.PerformClick()
        Dim frm As Clt.frmServers = fnForm(Of Clt.frmServers)()
        Assert.Equal("Test", frm.dgvServers.Rows(0).Cells("Name").Value)
        For Each strName As String In {"Second", "Third"}
            ' NewRowIndex is read again for each server, because typing into the new row moves the
            ' new row down.
            Dim intRow As Integer = frm.dgvServers.NewRowIndex
            For intColumn As Integer = 0 To 6
                frm.dgvServers.CurrentCell = frm.dgvServers(intColumn, intRow)
                ' BeginEdit(True) selects the cell's whole text, so the assigned Text replaces it.
                ' Moving CurrentCell to the next cell commits the value just typed.
                frm.dgvServers.BeginEdit(True)
                frm.dgvServers.EditingControl.Text = {strName, "127.0.0.1", "64999", "False", "Guard", "pw", "False"}(intColumn)
            Next
        Next
        frm.btnChange.PerformClick()
        ' The Connect To menu must list the servers in grid order.
        Assert.Equal({"Test", "Second", "Third"}, frmM.tsmiConnectToServer.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray)
        ' The saved file holds a serialized, compressed table. Find("Third") looks a row up by the
        ' primary key, so the name column has to be that key.
        Dim dt As DataTable = Clt.fnDeSerializeAndDeCompressDATATABLE(IO.File.ReadAllBytes(fnPath("srv.txt")))
        Assert.Equal({"Third", "127.0.0.1", "64999", "False", "Guard", "pw", "False"}, dt.Rows.Find("Third").ItemArray.Select(Function(o) CStr(o)).ToArray)
    End Sub

    <Fact>
    Public Sub SystemParametersWithShorterKeyLengthAskAboutDuplicateCodes()
        fnAddUser("Code A", 1, 1, 101234)
        fnAddUser("Code B", 1, 1, 201234)
        frmM.tsmiSystem_Parameters.PerformClick()
        fnForm(Of Clt.frmSistemParameters).cboxKey_Lenght.SelectedItem = 6
        fnForm(Of Clt.frmSistemParameters).btnSave.PerformClick()
        Assert.True(fnWaitFor(Function() CStr(Clt.gdtSistem.Select("Parameter = 'KeyLenght'").Single()("Value1")) = "6"))

        ' a shorter key length makes two codes equal: frmDuplicateAccessCodes lists them, Cancel sends nothing
        Dim blnAnswerContinue As Boolean = False
        ' A Windows Forms Timer ticks on the UI thread even while the duplicate-codes dialog runs
        ' its modal loop inside btnSave's click, so the timer can read that dialog and close it.
        ' It stays armed across both saves below.
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 Dim frmD As Clt.frmDuplicateAccessCodes = Application.OpenForms.OfType(Of Clt.frmDuplicateAccessCodes).FirstOrDefault(Function(f) f.Visible)
                                 If IsNothing(frmD) Then Exit Sub
                                 ' Each sighting records the names from the dialog's first column,
                                 ' and the assert reads the newest one with Last.
                                 listNotices.Add(String.Join(",", frmD.dgvDuplicates.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value))))
                                 If blnAnswerContinue Then frmD.btnContinue.PerformClick() Else frmD.btnCancel.PerformClick()
                             End Sub
        tmr.Start()
        frmM.tsmiSystem_Parameters.PerformClick()
        Dim frm As Clt.frmSistemParameters = fnForm(Of Clt.frmSistemParameters)()
        frm.cboxKey_Lenght.SelectedItem = 4
        frm.btnSave.PerformClick()
        Assert.Equal("Code A,Code B", listNotices.Last)
        ' Cancel sent nothing, so the stored key length is still 6.
        Assert.Equal("6", srv.fnDb("SELECT Value1 FROM Sistem WHERE Parameter = 'KeyLenght'"))

        ' The second save goes past the same dialog, and the other settings go with it to check
        ' that each one reaches the Sistem table.
        blnAnswerContinue = True
        frm.chkNetworkDefault.Checked = False
        frm.chbFOCMode.Checked = True
        frm.rbMIFARE.Checked = True
        frm.chkConvert7Bytes.Checked = False
        frm.btnSave.PerformClick()
        tmr.Stop()
        ' Both the event and the client's FOC flag are awaited, because each changes only when the
        ' server's answer arrives.
        Assert.True(fnWaitFor(Function() CStr(frmM.dgvEvents.Rows(0).Cells(5).Value) = Clt.My.Resources.ServerMessage_SystemParamChanged AndAlso Clt.gblnFOC_Mode))
        Assert.Equal("4", srv.fnDb("SELECT Value1 FROM Sistem WHERE Parameter = 'KeyLenght'"))
        Assert.Equal("False", srv.fnDb("SELECT Value1 FROM Sistem WHERE Parameter = 'DefaultNetworkOnly'"))
        Assert.Equal("True", srv.fnDb("SELECT Value1 FROM Sistem WHERE Parameter = 'FOC_MODE'"))
        Assert.Equal("2", srv.fnDb("SELECT Value1 FROM Sistem WHERE Parameter = 'CardType'"))
        Assert.Equal("False", srv.fnDb("SELECT Value1 FROM Sistem WHERE Parameter = 'MifareConversion'"))
        Assert.False(Clt.gblnConvertMifare7Bytes)
        Assert.Equal("2", Clt.gdtSistem.Select("Parameter = 'CardType'").Single()("Value1"))
    End Sub

    <Fact>
    Public Sub DeleteAllFingerprintsOfAllUsers()
        fnAddUser("Finger A", 1, 1, 2001)
        fnAddUser("Finger B", 1, 1, 2002)
        frmM.tsmiSystem_Parameters.PerformClick()
        ' Two Yes answers are armed before the click, one for each question the deletion asks.
        subAnswerNotice(DialogResult.Yes)
        subAnswerNotice(DialogResult.Yes)
        fnForm(Of Clt.frmSistemParameters).btnDeleteAllFingers.PerformClick()
        Assert.Equal(0L, srv.fnDb("SELECT COUNT(*) FROM Users WHERE Q0 > 0"))
        Assert.Equal(0, Clt.gdtUsers.Select("Q0 > 0").Length)
        ' The progress bar at its Maximum shows that the deletion ran over every user.
        Assert.Equal(fnForm(Of Clt.frmSistemParameters).pbDeleteAllFingers.Maximum, fnForm(Of Clt.frmSistemParameters).pbDeleteAllFingers.Value)
    End Sub

    <Fact>
    Public Sub BackupIsSavedAndItsRestoreIsTakenUpWhenTheServerStartsAgain()
        Dim strBackupDir As String = fnPath("Backup")
        ' Old backups are removed first, so Single below can find only the file this test creates.
        If IO.Directory.Exists(strBackupDir) Then IO.Directory.Delete(strBackupDir, True)
        subAnswerNotice(DialogResult.Yes)
        subAnswerDialog(frmM.tsmiCreateBackup.Text, "")
        frmM.tsmiCreateBackup.PerformClick()
        ' A backup may take a while, so this wait allows 30 instead of the default.
        Assert.True(fnWaitFor(Function() IO.Directory.Exists(strBackupDir) AndAlso IO.Directory.GetFiles(strBackupDir, "*.bmbackup").Any, 30))
        Dim strBackup As String = IO.Directory.GetFiles(strBackupDir, "*.bmbackup").Single

        ' a level added after the backup is gone once the backup is restored
        frmM.tsmiAccessLevelAddAL.PerformClick()
        fnForm(Of Clt.frmAccessLevel).txtName.Text = "After backup"
        fnForm(Of Clt.frmAccessLevel).btnChange.PerformClick()
        Assert.True(fnWaitFor(Function() fnNode("AccessLevel", "After backup") IsNot Nothing))

        ' The armed answer carries the backup's path; the restore ends the server, and
        ' subStartServerAgain launches it again.
        subAnswerDialog(frmM.tsmiRestoreBackup.Text, strBackup)
        frmM.tsmiRestoreBackup.PerformClick()
        subStartServerAgain()
        Assert.Equal(0L, srv.fnDb("SELECT COUNT(*) FROM AccessLevels WHERE Name = 'After backup'"))
        ' BM_Restore.accdb being gone after the relaunch shows that the server took the restore up
        ' at start.
        Assert.False(IO.File.Exists(IO.Path.Combine(srv.strCopy, "Database", "BM_Restore.accdb")))
        IO.Directory.Delete(strBackupDir, True)
    End Sub

    <Fact>
    Public Sub RestartServer()
        subAnswerNotice(DialogResult.Yes)
        frmM.tsmiRestartServer.PerformClick()
        ' The restart notice shows the server got the request before the test waits for its
        ' process to end.
        Assert.True(fnWaitFor(Function() Application.OpenForms.OfType(Of Clt.frmNotification).Any(Function(f) f.lblText.Text = Clt.My.Resources.ServerIsRestarting)))
        subStartServerAgain()
    End Sub

    ' ---- refusals

    <Fact>
    Public Sub AccessLevelWithADuplicateNameIsRefused()
        frmM.tsmiAccessLevelAddAL.PerformClick()
        ' Level 1's name is read from the client's own table, so the duplicate is a name that
        ' surely exists.
        fnForm(Of Clt.frmAccessLevel).txtName.Text = CStr(Clt.gdtAL.Rows.Find(1)("Name"))
        fnForm(Of Clt.frmAccessLevel).btnChange.PerformClick()
        ' The notification is read right after the click without waiting, so the refusal is shown
        ' before any server round trip.
        Assert.Equal(Clt.My.Resources.Poraka113, fnForm(Of Clt.frmNotification).lblText.Text)
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM AccessLevels WHERE Name = '" & CStr(Clt.gdtAL.Rows.Find(1)("Name")) & "'"))
    End Sub

    <Fact>
    Public Sub AccessLevelsOneAndTwoAndLevelsInUseAreNotDeleted()
        ' Levels 1 and 2 have no node in the tree, so they cannot be picked for deletion.
        Assert.DoesNotContain(frmM.tvUsers.Nodes("AccessLevel").Nodes.Cast(Of TreeNode), Function(n) n.Name = "1" OrElse n.Name = "2")
        frmM.tsmiAccessLevelAddAL.PerformClick()
        fnForm(Of Clt.frmAccessLevel).txtName.Text = "Day"
        fnForm(Of Clt.frmAccessLevel).btnChange.PerformClick()
        Assert.True(fnWaitFor(Function() fnNode("AccessLevel", "Day") IsNot Nothing))
        ' The node's Name holds the level's number, which becomes the new user's AccessLevel so
        ' that the level is in use.
        fnAddUser("Day user", CInt(fnNode("AccessLevel", "Day").Name), 1, 3001)
        frmM.tvUsers.SelectedNode = fnNode("AccessLevel", "Day")
        subAnswerNotice(DialogResult.Yes)
        frmM.tsmiALDelete.PerformClick()
        Assert.True(fnWaitFor(Function() Application.OpenForms.OfType(Of Clt.frmNotification).Any(Function(f) f.lblText.Text = Clt.My.Resources.UsersInAL)))
        ' Single shows that exactly one question was asked before the refusal appeared.
        Assert.Equal(Clt.My.Resources.q101, listNotices.Single)
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM AccessLevels WHERE Name = 'Day'"))
    End Sub

    <Fact>
    Public Sub DepartmentOneAndDepartmentsWithUsersAreNotDeleted()
        frmM.tvUsers.SelectedNode = frmM.tvUsers.Nodes("Departments").Nodes("1")
        frmM.tsmiDepartment_Delete.PerformClick()
        ' Department 1 can be selected, but deleting it shows nothing, not even the question.
        Assert.Empty(Application.OpenForms.OfType(Of Clt.frmNotification))

        subAddDepartment("Workshop")
        fnAddUser("Workshop user", 1, CInt(fnNode("Departments", "Workshop").Name), 4001)
        frmM.tvUsers.SelectedNode = fnNode("Departments", "Workshop")
        subAnswerNotice(DialogResult.Yes)
        frmM.tsmiDepartment_Delete.PerformClick()
        Assert.True(fnWaitFor(Function() Application.OpenForms.OfType(Of Clt.frmNotification).Any(Function(f) f.lblText.Text = Clt.My.Resources.UsersInDepartment)))
        Assert.Equal(Clt.My.Resources.q101, listNotices.Single)
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM Department WHERE RedBr = 1"))
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM Department WHERE Name = 'Workshop'"))
    End Sub

    <Fact>
    Public Sub DepartmentWithADuplicateNameIsRefusedByTheServer()
        frmM.tsmiDepartments_Add.PerformClick()
        fnForm(Of Clt.frmDepartment).txtName.Text = CStr(Clt.gdtDepartments.Rows.Find(1)("Name"))
        fnForm(Of Clt.frmDepartment).btnChange.PerformClick()
        Assert.True(fnWaitFor(Function() Application.OpenForms.OfType(Of Clt.frmNotification).Any(Function(f) f.lblText.Text = Clt.My.Resources.ResourceManager.GetString("ServerMessage_120252"))))
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM Department"))
    End Sub

    <Fact>
    Public Sub OperatorPasswordsMustMatch()
        frmM.tsmiOperatorsAdd.PerformClick()
        With fnForm(Of Clt.frmOperator)()
            .txtName.Text = "Clerk" : .txtPassword.Text = "a1" : .txtPasswordConfirm.Text = "a2"
            .btnNew.PerformClick()
        End With
        ' The mismatch is caught in the form before anything is sent, so no operator row is
        ' written.
        Assert.Equal(Clt.My.Resources.poraka107, fnForm(Of Clt.frmNotification).lblText.Text)
        Assert.Equal(0L, srv.fnDb("SELECT COUNT(*) FROM Operators WHERE Name = 'Clerk'"))
    End Sub

    <Fact>
    Public Sub OperatorWithADuplicateNameIsRefused()
        frmM.tsmiOperatorsAdd.PerformClick()
        With fnForm(Of Clt.frmOperator)()
            .txtName.Text = "Admin" : .txtPassword.Text = "x" : .txtPasswordConfirm.Text = "x"
            .btnNew.PerformClick()
        End With
        Assert.Equal(Clt.My.Resources.Poraka106, fnForm(Of Clt.frmNotification).lblText.Text)
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM Operators WHERE Name = 'Admin'"))
    End Sub

    <Fact>
    Public Sub OperatorOneIsNotDeleted()
        frmM.tvUsers.SelectedNode = frmM.tvUsers.Nodes("Operators").Nodes("1")
        frmM.tsmiDeleteOperator.PerformClick()
        Assert.Empty(Application.OpenForms.OfType(Of Clt.frmNotification))
        ' and the server refuses it too (130/249)
        Clt.glistMessageForServer.Clear()
        ' This request is sent past the form's guard to show that the server refuses it by itself.
        Clt.glistMessageForServer.AddRange({130, 3, 1, 0, 0, 0})
        Clt.My.MyProject.Forms.frmKomunikacija.fnSendCommandToServer()
        Assert.True(fnWaitFor(Function() Application.OpenForms.OfType(Of Clt.frmNotification).Any(Function(f) f.lblText.Text = Clt.My.Resources.ResourceManager.GetString("ServerMessage_130249"))))
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM Operators WHERE RedBr = 1"))
    End Sub

    <Fact>
    Public Sub OwnPasswordsMustMatch()
        frmM.tsmiChangeOperatorPassword.PerformClick()
        With fnForm(Of Clt.frmChangeOperatorPassword)()
            .txtPassword.Text = "one" : .txtPasswordConfirm.Text = "two"
            .btnChange.PerformClick()
        End With
        Assert.Equal(Clt.My.Resources.poraka107, fnForm(Of Clt.frmNotification).lblText.Text)
        ' The stored password stays "admin", the value ChangeOwnPassword restores and the other
        ' tests log in with.
        Assert.Equal("admin", srv.fnDb("SELECT Lozinka FROM Operators WHERE RedBr = 1"))
    End Sub

End Class
