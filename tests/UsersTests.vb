Imports Clt = ValriFen

' The users window (frmUsers) against the server process: add, change, delete, refusals, find, filter, photo, fingers.
<Trait("Part", "Client")>
Public Class UsersTests
    Inherits ClientSession
    Implements IClassFixture(Of ServerProcessFixture)

    ''' <summary>
    ''' Server process shared by the class; fnDb reads its database directly.
    ''' </summary>
    Private ReadOnly srv As ServerProcessFixture
    ''' <summary>
    ''' The users window of the client started for this test instance.
    ''' </summary>
    Private ReadOnly frmU As Clt.frmUsers

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts a client, logs in and shows
    ''' the users window owned by the main window; DoEvents lets the window finish loading before
    ''' the test clicks.
    ''' </summary>
    Public Sub New(ByVal fixture As ServerProcessFixture)
        srv = fixture
        subWriteServer("Test", srv.intPort, "admin", True)
        Dim frmM As Clt.frmMain = fnStartClient()
        frmU = Clt.My.MyProject.Forms.frmUsers
        frmU.Show(frmM)
        Application.DoEvents()
    End Sub

    Private Function fnGridNames() As List(Of String)
        ' Column 0 holds the name, in display order, so filtering and deletion show up here.
        Return frmU.dgvUsers.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToList
    End Function

    ' New user, the form filled, Save user; True once the server's echo (115/1) is in gdtUsers
    Private Function fnAddUser(ByVal strName As String, ByVal strID As String, Optional ByVal strKey As String = "") As Boolean
        ' btnNew is clicked twice: once to enter new-user mode, once to save.
        frmU.btnNew.PerformClick()
        frmU.txtName.Text = strName
        frmU.txtId.Text = strID
        frmU.txtKeycode.Text = strKey
        frmU.btnNew.PerformClick()
        ' Waits for the name in gdtUsers, not in the grid; a name already present returns True at
        ' once, so callers assert only on names that are new.
        Return fnWaitFor(Function() Clt.gdtUsers.Select("Name = '" & strName & "'").Any, 10)
    End Function

    Private Sub subSelect(ByVal strName As String)
        ' Making the row current runs the selection handling that fills the form; First throws if
        ' no row has the name.
        frmU.dgvUsers.CurrentCell = frmU.dgvUsers.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = strName).Cells(0)
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub AddUserWithAllItsData()
        frmU.btnNew.PerformClick()
        frmU.txtName.Text = "Ana Petrova"
        frmU.txtId.Text = "131077"
        frmU.txtKeycode.Text = "4321"
        ' Department index 0 and access level index 1 are stored as 1 and 2, as the database
        ' checks below show.
        frmU.cbDepartment.SelectedIndex = 0
        ' cbAL is reached through Controls.Find rather than a field of the form.
        CType(frmU.Controls.Find("cbAL", True).Single, ComboBox).SelectedIndex = 1
        frmU.dtpStart.Value = New Date(2025, 3, 1)
        frmU.dtpEnd.Value = New Date(2027, 6, 30)
        frmU.btnNew.PerformClick()
        ' After the save the button is back to its NewUser caption.
        Assert.Equal(Clt.My.Resources.NewUser, frmU.btnNew.Text)
        Assert.True(fnWaitFor(Function() fnGridNames.Contains("Ana Petrova")))

        Assert.Equal(131077L, srv.fnDb("SELECT ID FROM Users WHERE Name = 'Ana Petrova'"))
        Assert.Equal(4321L, srv.fnDb("SELECT Key_Code FROM Users WHERE Name = 'Ana Petrova'"))
        Assert.Equal(2L, srv.fnDb("SELECT AccessLevel FROM Users WHERE Name = 'Ana Petrova'"))
        Assert.Equal(1L, srv.fnDb("SELECT Department FROM Users WHERE Name = 'Ana Petrova'"))
        Assert.Equal(New Date(2025, 3, 1), CDate(srv.fnDb("SELECT Start FROM Users WHERE Name = 'Ana Petrova'")).Date)
        Assert.Equal(New Date(2027, 6, 30), CDate(srv.fnDb("SELECT Stop FROM Users WHERE Name = 'Ana Petrova'")).Date)
        Dim n As String = Clt.gdtUsers.Rows.Count.ToString
        ' The title gives the users shown over all users; with no filter, both equal the row count
        ' of gdtUsers.
        Assert.Equal(Clt.My.Resources.UsersTitle & n & " / " & n, frmU.Text)
    End Sub

    <Fact>
    Public Sub ChangeUserSendsItsChanges()
        Assert.True(fnAddUser("Boris", "5001", "1111"))
        subSelect("Boris")
        Assert.Equal("5001", frmU.txtId.Text)
        ' btnChange toggles: the first click enters edit mode with the Save caption, the second
        ' sends the changes and restores Edit.
        frmU.btnChange.PerformClick()
        Assert.Equal(Clt.My.Resources.Save, frmU.btnChange.Text)
        frmU.txtName.Text = "Boris Kolev"
        frmU.txtKeycode.Text = "2222"
        frmU.btnChange.PerformClick()
        Assert.Equal(Clt.My.Resources.Edit, frmU.btnChange.Text)
        Assert.True(fnWaitFor(Function() fnGridNames.Contains("Boris Kolev")))
        Assert.Equal(2222L, srv.fnDb("SELECT Key_Code FROM Users WHERE Name = 'Boris Kolev'"))
        ' The ID was not edited and must stay 5001 while the name and key code change.
        Assert.Equal(5001L, srv.fnDb("SELECT ID FROM Users WHERE Name = 'Boris Kolev'"))
    End Sub

    <Fact>
    Public Sub ChangeWithNothingChangedSendsNothing()
        Assert.True(fnAddUser("Cvetan", "5002"))
        subSelect("Cvetan")
        ' LastChange is read first so that an untouched record can be recognised afterwards.
        Dim dLast As Object = srv.fnDb("SELECT LastChange FROM Users WHERE Name = 'Cvetan'")
        frmU.btnChange.PerformClick()
        frmU.btnChange.PerformClick()
        ' Saving without edits shows the NoChangesDone notification.
        Assert.Equal(Clt.My.Resources.NoChangesDone, Application.OpenForms.OfType(Of Clt.frmNotification).Single.lblText.Text)
        ' The pause gives any message time to reach the server before LastChange is compared.
        Threading.Thread.Sleep(1000)
        Assert.Equal(dLast, srv.fnDb("SELECT LastChange FROM Users WHERE Name = 'Cvetan'"))
    End Sub

    <Fact>
    Public Sub DeleteUserAfterTheQuestion()
        Assert.True(fnAddUser("Dimitar", "5003"))
        subSelect("Dimitar")
        ' The answer is set before the click, because the delete question is asked while the click
        ' is still running.
        subAnswerNotice(DialogResult.Yes)
        frmU.btnDelete.PerformClick()
        ' The question is asked exactly once and shows the user's name, a line break and the q101
        ' text.
        Assert.Equal("Dimitar" & vbNewLine & Clt.My.Resources.q101, listNotices.Single)
        Assert.True(fnWaitFor(Function() Not fnGridNames.Contains("Dimitar")))
        Assert.Equal(0L, srv.fnDb("SELECT COUNT(*) FROM Users WHERE Name = 'Dimitar'"))
        ' Deleting also removes the name from the search list and lowers both counts in the title.
        Assert.DoesNotContain("Dimitar", frmU.cboxSearch.Items.Cast(Of String))
        Dim n As String = Clt.gdtUsers.Rows.Count.ToString
        Assert.Equal(Clt.My.Resources.UsersTitle & n & " / " & n, frmU.Text)
    End Sub

    <Fact>
    Public Sub DeleteAnsweredNoKeepsTheUser()
        Assert.True(fnAddUser("Elena", "5004"))
        subSelect("Elena")
        subAnswerNotice(DialogResult.No)
        frmU.btnDelete.PerformClick()
        ' Nothing is expected to arrive, so a fixed second plus DoEvents is waited instead of a
        ' condition.
        Threading.Thread.Sleep(1000)
        Application.DoEvents()
        Assert.Contains("Elena", fnGridNames)
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM Users WHERE Name = 'Elena'"))
    End Sub

    <Fact>
    Public Sub DuplicateNameOrIDIsRefusedWithItsNotice()
        Assert.True(fnAddUser("Filip", "5005"))
        ' The result is not asserted: Filip is already in gdtUsers, so fnAddUser would return True
        ' either way.
        fnAddUser("Filip", "5006")
        Assert.Equal(Clt.My.Resources.UserNameExists, Application.OpenForms.OfType(Of Clt.frmNotification).Last.lblText.Text)
        ' A refused save leaves the form in new-user mode, so Cancel is needed before the next
        ' attempt.
        Assert.Equal(Clt.My.Resources.SaveUser, frmU.btnNew.Text)
        Assert.Equal(0L, srv.fnDb("SELECT COUNT(*) FROM Users WHERE ID = 5006"))
        frmU.btnCancel.PerformClick()

        ' Goran is refused for the taken ID and never appears, so fnAddUser waits out its limit
        ' and returns False.
        Assert.False(fnAddUser("Goran", "5005"))
        ' The notice names the user who already has the ID.
        Assert.Equal(Clt.My.Resources.IDAlreadyBelongsTo & " Filip", Application.OpenForms.OfType(Of Clt.frmNotification).Last.lblText.Text)
        Assert.Equal(0L, srv.fnDb("SELECT COUNT(*) FROM Users WHERE Name = 'Goran'"))
        frmU.btnCancel.PerformClick()

        ' changing a user to another user's ID
        Assert.True(fnAddUser("Goran", "5007"))
        subSelect("Goran")
        frmU.btnChange.PerformClick()
        frmU.txtId.Text = "5005"
        frmU.btnChange.PerformClick()
        Assert.Equal(Clt.My.Resources.IDAlreadyBelongsTo & " Filip", Application.OpenForms.OfType(Of Clt.frmNotification).Last.lblText.Text)
        ' The refused change leaves Goran's stored ID at 5007.
        Assert.Equal(5007L, srv.fnDb("SELECT ID FROM Users WHERE Name = 'Goran'"))
    End Sub

    <Fact>
    Public Sub FindByNameAndByID()
        Assert.True(fnAddUser("Hristo", "5008"))
        Assert.True(fnAddUser("Ivana", "5009"))
        ' The search list fills after the users are added, so it is waited for before an item is
        ' picked.
        Assert.True(fnWaitFor(Function() frmU.cboxSearch.Items.Contains("Ivana")))
        ' Picking an item moves the grid's current row and fills the form.
        frmU.cboxSearch.SelectedItem = "Hristo"
        Assert.Equal("Hristo", frmU.dgvUsers.CurrentRow.Cells(0).Value)
        Assert.Equal("Hristo", frmU.txtName.Text)
        frmU.cboxSearchByID.SelectedItem = "5009"
        Assert.Equal("Ivana", frmU.dgvUsers.CurrentRow.Cells(0).Value)
    End Sub

    ' Filter, frmUsersFilter answered with its name filter
    Private Sub subFilterByName(ByVal strName As String)
        ' The filter window is answered from a timer, so it can be filled while btnFilter's click
        ' is still running.
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 ' Polls every 100 ms until a visible filter window exists.
                                 Dim frm As Clt.frmUsersFilter = Application.OpenForms.OfType(Of Clt.frmUsersFilter).FirstOrDefault(Function(f) f.Visible)
                                 If IsNothing(frm) Then Exit Sub
                                 ' Stopping first makes the timer act only once.
                                 tmr.Stop()
                                 frm.chkName.Checked = True
                                 frm.txtName.Text = strName
                                 frm.btnApply.PerformClick()
                             End Sub
        tmr.Start()
        frmU.btnFilter.PerformClick()
    End Sub

    <Fact>
    Public Sub FilterByNameAndClearFilters()
        Assert.True(fnAddUser("Jana Filter", "5010"))
        Assert.True(fnAddUser("Kiril", "5011"))
        subFilterByName("filt")
        ' The name filter matches part of a name regardless of case: filt finds Jana Filter and
        ' leaves out Kiril.
        Assert.Equal({"Jana Filter"}, fnGridNames)
        ' An active filter turns the Filter button red, and the title reads 1 shown over all
        ' users.
        Assert.Equal(Drawing.Color.Red, frmU.btnFilter.ForeColor)
        Assert.Equal(Clt.My.Resources.UsersTitle & "1 / " & Clt.gdtUsers.Rows.Count, frmU.Text)

        ' Clear filters shows every user again, clears the name flag, restores the button colour
        ' and disables itself.
        frmU.btnClearFilters.PerformClick()
        Assert.Equal(Clt.gdtUsers.Rows.Count, fnGridNames.Count)
        Assert.False(Clt.stUsersFilter.blnUserName)
        Assert.Equal(Drawing.SystemColors.ControlText, frmU.btnFilter.ForeColor)
        Assert.False(frmU.btnClearFilters.Enabled)
    End Sub

    ' after Filter and after Clear filters the first user shown is the selected one, and Edit edits it
    <Fact>
    Public Sub FilterAndClearFiltersSelectTheFirstUserShown()
        Assert.True(fnAddUser("Zoran Shown", "5020"))
        Assert.True(fnAddUser("Petra Shown", "5021"))
        subSelect("Petra Shown")
        subFilterByName("zoran")
        ' The filter moved the selection from Petra to the first user shown, and Edit then works
        ' on that user.
        Assert.Equal("Zoran Shown", frmU.txtName.Text)
        frmU.btnChange.PerformClick()
        Assert.Equal(Clt.My.Resources.Save, frmU.btnChange.Text)
        frmU.btnCancel.PerformClick()
        frmU.btnClearFilters.PerformClick()
        ' After clearing, the form shows whichever user the grid now lists first.
        Assert.Equal(fnGridNames.First, frmU.txtName.Text)
    End Sub

    ' the filter rules of subLoadUsers: access level, department, validity start and end before/after a date
    <Fact>
    Public Sub FilterRules()
        ' Lazar is added by hand with access level index 1, stored as 2, and a validity period
        ' that ended in 2021; Mila keeps the form's defaults.
        frmU.btnNew.PerformClick()
        frmU.txtName.Text = "Lazar Rules"
        frmU.txtId.Text = "5012"
        CType(frmU.Controls.Find("cbAL", True).Single, ComboBox).SelectedIndex = 1
        frmU.dtpStart.Value = New Date(2020, 1, 1)
        frmU.dtpEnd.Value = New Date(2021, 1, 1)
        frmU.btnNew.PerformClick()
        Assert.True(fnWaitFor(Function() Clt.gdtUsers.Select("Name = 'Lazar Rules'").Any))
        Assert.True(fnAddUser("Mila Rules", "5013"))

        ' Flags are set on the shared stUsersFilter and applied by calling subLoadUsers directly;
        ' subResetUsersFilter clears them between rules so they do not combine.
        Clt.stUsersFilter.blnAccessLevel = True
        Clt.stUsersFilter.intAccessLevel = 2
        Clt.subLoadUsers()
        Assert.Contains("Lazar Rules", fnGridNames)
        Assert.DoesNotContain("Mila Rules", fnGridNames)
        Clt.subResetUsersFilter()

        ' An end before 2022 keeps Lazar, whose validity ended in 2021, and drops Mila; switching
        ' to after swaps them.
        Clt.stUsersFilter.blnValidityEndFilter = True
        Clt.stUsersFilter.blnValidityEndAfter = False
        Clt.stUsersFilter.dateValidityEndDate = New Date(2022, 1, 1)
        Clt.subLoadUsers()
        Assert.Contains("Lazar Rules", fnGridNames)
        Assert.DoesNotContain("Mila Rules", fnGridNames)
        Clt.stUsersFilter.blnValidityEndAfter = True
        Clt.subLoadUsers()
        Assert.DoesNotContain("Lazar Rules", fnGridNames)
        Assert.Contains("Mila Rules", fnGridNames)
        Clt.subResetUsersFilter()

        ' A start after mid-2020 drops Lazar, who starts at the beginning of 2020, and keeps Mila.
        Clt.stUsersFilter.blnValidityStartFilter = True
        Clt.stUsersFilter.blnValidityStartAfter = True
        Clt.stUsersFilter.dateValidStartDate = New Date(2020, 6, 1)
        Clt.subLoadUsers()
        Assert.DoesNotContain("Lazar Rules", fnGridNames)
        Assert.Contains("Mila Rules", fnGridNames)
        Clt.subResetUsersFilter()

        Clt.stUsersFilter.blnDepartment = True
        ' Department 99 matches no user, and the search list empties together with the grid.
        Clt.stUsersFilter.intDepartment = 99
        Clt.subLoadUsers()
        Assert.Empty(fnGridNames)
        Assert.Empty(frmU.cboxSearch.Items)
    End Sub

    ' Webcam (frmCamera, the camera stand-in) → Take photo → the photo saved with the user; then unset
    <Fact>
    Public Sub PhotoFromTheWebcamIsSavedAndUnset()
        Assert.True(fnAddUser("Nikola Foto", "5014"))
        subSelect("Nikola Foto")
        frmU.btnChange.PerformClick()
        ' The camera window is answered from a timer that presses Take photo once it is visible,
        ' while btnWebcam's click is still running.
        Dim tmr As New Timer With {.Interval = 300}
        AddHandler tmr.Tick, Sub()
                                 Dim frm As Clt.frmCamera = Application.OpenForms.OfType(Of Clt.frmCamera).FirstOrDefault(Function(f) f.Visible)
                                 If IsNothing(frm) Then Exit Sub
                                 tmr.Stop()
                                 frm.btnTake.PerformClick()
                             End Sub
        tmr.Start()
        frmU.btnWebcam.PerformClick()
        Assert.NotNull(frmU.picFoto.Image)
        ' The taken photo fits within 124 by 148.
        Assert.True(frmU.picFoto.Image.Width <= 124 AndAlso frmU.picFoto.Image.Height <= 148)
        frmU.btnChange.PerformClick()
        ' The photo reaches the database as bytes; decoded again, they must give the size shown in
        ' the form.
        Assert.True(fnWaitFor(Function() CLng(srv.fnDb("SELECT length(Foto) FROM Users WHERE Name = 'Nikola Foto'")) > 0))
        Using img As Drawing.Image = Clt.fnImageFromBytes(srv.fnDb("SELECT Foto FROM Users WHERE Name = 'Nikola Foto'"))
            Assert.Equal(frmU.picFoto.Image.Size, img.Size)
        End Using

        ' Waits for the server's echo to put the photo into gdtUsers before editing again, so the
        ' next edit starts from the saved row.
        Assert.True(fnWaitFor(Function() CType(Clt.gdtUsers.Select("Name = 'Nikola Foto'").Single()("Foto"), Byte()).Length > 0))
        frmU.btnChange.PerformClick()
        ' Unset clears the picture, and saving must then store a photo of length 0.
        frmU.btnUnsetFoto.PerformClick()
        Assert.Null(frmU.picFoto.Image)
        frmU.btnChange.PerformClick()
        Assert.True(fnWaitFor(Function() 0L.Equals(srv.fnDb("SELECT length(Foto) FROM Users WHERE Name = 'Nikola Foto'"))))
    End Sub

    ' Set photo from a file (scaled to fit 124 x 148), stored with the user
    <Fact>
    Public Sub PhotoFromAFileIsScaledAndSaved()
        Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".png")
        ' A 300 by 200 image on disk, to be loaded through the open dialog.
        Using bm As New Drawing.Bitmap(300, 200)
            bm.Save(strFile, Drawing.Imaging.ImageFormat.Png)
        End Using
        Try
            Assert.True(fnAddUser("Petar Foto", "5015"))
            subSelect("Petar Foto")
            frmU.btnChange.PerformClick()
            ' The open dialog is answered with this file before the button opens it.
            subAnswerDialog("Open", strFile)
            frmU.btnSetFoto.PerformClick()
            ' Scaling keeps the aspect ratio within 124 by 148: the factor is min(124/300,
            ' 148/200) ≈ 0.413, which gives 124 by 82.7, rounded to 83.
            Assert.Equal(New Drawing.Size(124, 83), frmU.picFoto.Image.Size)
            frmU.btnChange.PerformClick()
            ' If turns a Nothing result into 0, so the comparison can run before the photo is
            ' stored.
            Assert.True(fnWaitFor(Function() CLng(If(srv.fnDb("SELECT length(Foto) FROM Users WHERE Name = 'Petar Foto'"), 0L)) > 0))
        Finally
            IO.File.Delete(strFile)
        End Try
    End Sub

    ' The photo's menu: copy and save to a file (JPEG)
    <Fact>
    Public Sub PhotoCopyAndSaveToFile()
        Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName() & ".jpg")
        Assert.True(fnAddUser("Vera Foto", "5016"))
        subSelect("Vera Foto")
        frmU.btnChange.PerformClick()
        ' The image is inserted directly; at 100 by 60 it already fits the frame and keeps its
        ' size.
        frmU.subInsertImageToUser(New Drawing.Bitmap(100, 60))
        frmU.tsmiCopyImage.PerformClick()
        ' (paste is not tried: Mono's X11 clipboard gives no image back to GetImage)
        Assert.True(Clipboard.ContainsImage)
        Try
            ' The save dialog is answered with a .jpg path, and the file written there must be
            ' JPEG at the image's own size.
            subAnswerDialog("Save As", strFile)
            frmU.tsmiSaveImageToFile.PerformClick()
            Using img As Drawing.Image = Drawing.Image.FromFile(strFile)
                Assert.Equal(Drawing.Imaging.ImageFormat.Jpeg, img.RawFormat)
                Assert.Equal(New Drawing.Size(100, 60), img.Size)
            End Using
        Finally
            IO.File.Delete(strFile)
        End Try
    End Sub

    ' a user saved with fingers 2 and 5 (quality 60 and 50), selected again and in edit
    Private Sub subUserWithFingersInEdit(ByVal strName As String, ByVal strID As String)
        ' A second user is added so that the tested one can be left and selected again, which
        ' reloads its fingers from the stored row.
        Assert.True(fnAddUser(strName & " 2", strID & "2"))
        Assert.True(fnAddUser(strName, strID))
        subSelect(strName)
        frmU.btnChange.PerformClick()
        ' Templates of 384 bytes go straight into the form's finger arrays together with their
        ' qualities.
        frmU.arrFingersQuality(2) = 60 : frmU.arrFingers(2) = Enumerable.Repeat(CByte(7), 384).ToArray
        frmU.arrFingersQuality(5) = 50 : frmU.arrFingers(5) = Enumerable.Repeat(CByte(8), 384).ToArray
        frmU.btnChange.PerformClick()
        ' The save is confirmed both in the server's database and in the client's gdtUsers before
        ' the user is selected again.
        Assert.True(fnWaitFor(Function() CInt(srv.fnDb("SELECT Q2 FROM Users WHERE Name = '" & strName & "'")) = 60))
        Assert.True(fnWaitFor(Function() CInt(Clt.gdtUsers.Select("Name = '" & strName & "'").Single()("Q5")) = 50))
        subSelect(strName & " 2")
        subSelect(strName)
        frmU.btnChange.PerformClick()
        ' Finger 2 shows as present after the reload, so the edit starts from the saved fingers.
        Assert.Equal("FingerON", frmU.lblF2.ImageKey)
    End Sub

    <Fact>
    Public Sub DeleteAFingerIsSaved()
        subUserWithFingersInEdit("Finger One", "5017")
        ' Pointing at the label makes the context menu's Delete apply to finger 2.
        subPointAtFinger(frmU.lblF2)
        frmU.tsmiDelete.PerformClick()
        Assert.Equal("FingerOFF", frmU.lblF2.ImageKey)
        frmU.btnChange.PerformClick()
        Assert.True(fnWaitFor(Function() CInt(srv.fnDb("SELECT Q2 FROM Users WHERE Name = 'Finger One'")) = 0))
        ' Only finger 2 is cleared; finger 5 keeps quality 50.
        Assert.Equal(50, CInt(srv.fnDb("SELECT Q5 FROM Users WHERE Name = 'Finger One'")))
    End Sub

    <Fact>
    Public Sub DeleteAllFingersIsSaved()
        subUserWithFingersInEdit("Finger All", "5018")
        ' Delete all clears every finger: finger 5 shows as off, and both qualities are stored as
        ' 0.
        frmU.tsmiDelete_All.PerformClick()
        Assert.Equal("FingerOFF", frmU.lblF5.ImageKey)
        frmU.btnChange.PerformClick()
        Assert.True(fnWaitFor(Function() CInt(srv.fnDb("SELECT Q5 FROM Users WHERE Name = 'Finger All'")) = 0))
        Assert.Equal(0, CInt(srv.fnDb("SELECT Q2 FROM Users WHERE Name = 'Finger All'")))
    End Sub

End Class

' Enrolment on a network reader from the users window, through the server and the portal stand-in
' (PortalServerFixture: reader "Finger 1" on the portal stand-in, "Ghost" on a portal where nothing listens).
<Trait("Part", "Client")>
Public Class UsersEnrolmentTests
    Inherits ClientSession
    Implements IClassFixture(Of PortalServerFixture)

    ''' <summary>
    ''' The class fixture; only its srv member's port is used here.
    ''' </summary>
    Private ReadOnly fx As PortalServerFixture
    Private ReadOnly frmU As Clt.frmUsers

    Public Sub New(ByVal fixture As PortalServerFixture)
        fx = fixture
        subWriteServer("Test", fx.srv.intPort, "admin", True)
        Dim frmM As Clt.frmMain = fnStartClient()
        frmU = Clt.My.MyProject.Forms.frmUsers
        frmU.Show(frmM)
        Application.DoEvents()
        ' Each test starts with the user named Active selected and in edit mode, because enrolment
        ' fills a finger of the user being edited.
        frmU.dgvUsers.CurrentCell = frmU.dgvUsers.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "Active").Cells(0)
        frmU.btnChange.PerformClick()
    End Sub

    ' the finger of this label enrolled from the reader node with this name
    Private Sub subEnrol(ByVal strReader As String, ByVal lblFinger As Label)
        ' Reader nodes sit one level below the top nodes, so that second level is searched for the
        ' reader's text; First throws if none matches.
        frmU.tvEnroll.SelectedNode = frmU.tvEnroll.Nodes.Cast(Of TreeNode).SelectMany(Function(p) p.Nodes.Cast(Of TreeNode)).First(Function(n) n.Text = strReader)
        subPointAtFinger(lblFinger)
        frmU.tsmiEnroll.PerformClick()
    End Sub

    <Fact>
    Public Sub EnrolAFingerOnANetworkReader()
        subEnrol("Finger 1", frmU.lblF3)
        ' Enrolment through the portal may take long, so a limit of 30 is allowed for finger 3 to
        ' show as present.
        Assert.True(fnWaitFor(Function() frmU.lblF3.ImageKey = "FingerON", 30))
        Dim intQuality As Integer = CInt(frmU.lblF3.Text)
        ' The label then shows the quality, which must lie between 40 and 99.
        Assert.InRange(intQuality, 40, 99)
        ' The Save button is waited for before saving, and the saved quality must then appear in
        ' Q3 of gdtUsers.
        Assert.True(fnWaitFor(Function() frmU.btnChange.Visible, 5))
        frmU.btnChange.PerformClick()
        Assert.True(fnWaitFor(Function() CInt(Clt.gdtUsers.Select("Name = 'Active'").Single()("Q3")) = intQuality))
    End Sub

    <Fact>
    Public Sub EnrolOnAPortalThatDoesNotAnswerShowsItsNotice()
        subEnrol("Ghost", frmU.lblF4)
        ' Nothing listens for Ghost, so enrolment ends with the EnrollFailedTryAgain notice and
        ' finger 4 stays off.
        Assert.True(fnWaitFor(Function() Application.OpenForms.OfType(Of Clt.frmNotification).Any(Function(f) f.lblText.Text = Clt.My.Resources.EnrollFailedTryAgain), 30))
        Assert.Equal("FingerOFF", frmU.lblF4.ImageKey)
    End Sub

End Class
