Imports System.Reflection
Imports Clt = ValriFen

' The users window's desk devices against their stand-ins: the PC fingerprint scanner (stubs/Suprema) and the
' USB desk card reader (stubs/Hid, set up by DeskReader.txt beside the exe), logged in to the server process.
<Trait("Part", "Client")>
Public Class DeskDeviceTests
    Inherits ClientSession
    Implements IClassFixture(Of ServerProcessFixture), IDisposable

    ''' <summary>
    ''' Fixture shared by every test in the class; its port is written into the client's server
    ''' settings in fnOpenUsers.
    ''' </summary>
    Private ReadOnly srv As ServerProcessFixture
    ''' <summary>
    ''' Set only by fnOpenUsers, so every other helper here expects a test to have called it first.
    ''' </summary>
    Private frmU As Clt.frmUsers
    ''' <summary>
    ''' Product number written into DeskReader.txt and used in the reader's tree node key, for
    ''' example 5 gives "USBDeskReader_5"; fnOpenUsers sets it, default 5.
    ''' </summary>
    Private intProduct As Integer = 5
    ''' <summary>
    ''' Replaced on each fnCardDetails call; the current instance is disposed with the test.
    ''' </summary>
    Private tmrDialog As New Timer

    Public Sub New(ByVal fixture As ServerProcessFixture)
        srv = fixture
    End Sub

    ''' <summary>
    ''' Removes DeskReader.txt so the next test does not start with this test's card and product,
    ''' then lets the base class close the client.
    ''' </summary>
    Private Sub subDispose() Implements IDisposable.Dispose
        tmrDialog.Dispose()
        IO.File.Delete(fnPath("DeskReader.txt"))
        MyBase.Dispose()
    End Sub

    ' the desk reader with this MIFARE card (and product) plugged in, then the users window (card type MIFARE); True
    ' once it found the reader
    Private Function fnOpenUsers(ByVal strCard As String, Optional ByVal intProductX As Integer = 5) As Boolean
        ' Must be set before subCard, which writes the current intProduct into the file.
        intProduct = intProductX
        subCard(strCard)
        ' Points the client at the fixture's server port before it starts.
        subWriteServer("Test", srv.intPort, "admin", True)
        Dim frmM As Clt.frmMain = fnStartClient()
        ' The project's default frmUsers instance, the same one the client itself refers to.
        frmU = Clt.My.MyProject.Forms.frmUsers
        frmU.Show(frmM)
        frmU.rbMIFARE.Checked = True
        ' True once the tree shows My_PC with the reader node for this product, for example
        ' "USBDeskReader_4" when intProductX is 4; False if that does not happen within the wait.
        Return fnWaitFor(Function() frmU.tvEnroll.Nodes.ContainsKey("My_PC") AndAlso frmU.tvEnroll.Nodes("My_PC").Nodes.ContainsKey("USBDeskReader_" & intProduct), 10)
    End Function

    Private Sub subCard(ByVal strCard As String)
        ' Two lines, "Card=<id>" and "Product=<n>"; calling it again mid-test, as
        ' CardDetailsReadAgainReadsTheCardAgain does, changes the card that the next read sees.
        IO.File.WriteAllText(fnPath("DeskReader.txt"), "Card=" & strCard & vbLf & "Product=" & intProduct & vbLf)
    End Sub

    ' the mouse over a finger's label, as before its context menu opens
    Private Sub subFinger(ByVal intFinger As Integer)
        ' The finger context menu items (Enroll, Write F1, Write F2) act on the finger under the
        ' mouse, so this must come before their PerformClick.
        subPointAtFinger(fnLabel(intFinger))
    End Sub

    Private Function fnLabel(ByVal intFinger As Integer) As Label
        ' Searches nested controls for "lblF<n>"; Single throws if there is no such label or more
        ' than one.
        Return frmU.Controls.Find("lblF" & intFinger, True).OfType(Of Label).Single
    End Function

    Private Sub subEnroll(ByVal strNode As String, ByVal intFinger As Integer)
        ' Order matters: the selected node picks the device, the pointed finger picks the slot,
        ' then Enroll acts on both.
        frmU.tvEnroll.SelectedNode = frmU.tvEnroll.Nodes("My_PC").Nodes(strNode)
        subFinger(intFinger)
        frmU.tsmiEnroll.PerformClick()
    End Sub

    ' Read card details: what each card details dialog shows, then the button fnButton picks is clicked
    Private Function fnCardDetails(ByVal fnButton As Func(Of Clt.frmCardDetailsUSB, Button)) As List(Of String)
        Dim listShown As New List(Of String)
        ' The previous call's timer is stopped and disposed so its handler, bound to its own list,
        ' stops reading dialogs.
        tmrDialog.Stop()
        tmrDialog.Dispose()
        tmrDialog = New Timer With {.Interval = 100}
        AddHandler tmrDialog.Tick, Sub()
                                       ' Polls every 100 ms for the visible card details dialog.
                                       Dim frm As Clt.frmCardDetailsUSB = Application.OpenForms.OfType(Of Clt.frmCardDetailsUSB).FirstOrDefault(Function(f) f.Visible)
                                       ' Tag marks a dialog that was already read, so later ticks
                                       ' skip it; a new dialog opened by Read Card has no Tag and
                                       ' gets read.
                                       If IsNothing(frm) OrElse frm.Tag IsNot Nothing Then Exit Sub
                                       frm.Tag = "read"
                                       ' Eight values per dialog in a fixed order, so the second
                                       ' dialog starts at index 8, index 4 is the user name and
                                       ' index 6 is the Finger 2 box.
                                       listShown.AddRange({frm.txtID.Text, frm.txtSiteCode.Text, frm.txtUserCode.Text, frm.txtCardType.Text, frm.txtUserName.Text, frm.chbFinger1.Checked.ToString, frm.chbFinger2.Checked.ToString, frm.btnGoToUser.Visible.ToString})
                                       ' The chosen button may open another dialog, so the
                                       ' returned list can keep growing after this function
                                       ' returns.
                                       fnButton(frm).PerformClick()
                                   End Sub
        ' Started before the click because the click may not return until the dialog is closed,
        ' and only the timer closes it.
        tmrDialog.Start()
        frmU.btnReadCardDetails.PerformClick()
        ' Waits only for the first dialog's eight values.
        fnWaitFor(Function() listShown.Count > 0, 10)
        Return listShown
    End Function

    Private Function fnAddUser(ByVal strName As String, ByVal strID As String) As Boolean
        ' First click starts a blank user; the second, after name and ID are typed, stores it,
        ' which the wait checks in the grid's first column.
        frmU.btnNew.PerformClick()
        frmU.txtName.Text = strName
        frmU.txtId.Text = strID
        frmU.btnNew.PerformClick()
        Return fnWaitFor(Function() frmU.dgvUsers.Rows.Cast(Of DataGridViewRow).Any(Function(r) CStr(r.Cells(0).Value) = strName), 10)
    End Function

    ' new user, a finger enrolled on the PC scanner, the user's ID typed in
    Private Sub subNewUserWithFinger(ByVal strID As String)
        frmU.btnNew.PerformClick()
        ' Enrolled before the ID is typed, into finger slot 0 from the PC scanner.
        subEnroll("BioDesk", 0)
        frmU.txtId.Text = strID
    End Sub

    <Fact>
    Public Sub EnrollOnThePcScannerFillsTheFinger()
        Assert.True(fnOpenUsers(""))
        frmU.btnNew.PerformClick()
        subEnroll("BioDesk", 3)
        ' The label shows the captured quality as text.
        Assert.Equal("FingerON", fnLabel(3).ImageKey)
        Assert.Equal(frmU.arrFingersQuality(3).ToString, fnLabel(3).Text)
        Assert.True(frmU.arrFingersQuality(3) > 1)
        ' Only the template's length and first byte are compared, not its content.
        Assert.Equal(384, frmU.arrFingers(3).Length)
        Assert.Equal(&H45, frmU.arrFingers(3)(0))
    End Sub

    <Fact>
    Public Sub ReadCardIdOfNoUserFillsTheId()
        Assert.True(fnOpenUsers("4012345"))
        frmU.btnNew.PerformClick()
        frmU.btnReadCardID.PerformClick()
        Assert.True(fnWaitFor(Function() frmU.txtId.Text = "4012345"))
        ' Site code is the ID's upper 16 bits: 4012345 \ 65536 = 61, and the user code is 4012345
        ' And &HFFFF = 14649.
        Assert.Equal("61", frmU.txtSiteCode.Text)
        Assert.Equal((4012345 And &HFFFF).ToString, frmU.txtUserCode.Text)
    End Sub

    <Fact>
    Public Sub ReadCardIdOfAnotherUserIsRefused()
        Assert.True(fnOpenUsers("4012346"))
        Assert.True(fnAddUser("Owner", "4012346"))
        frmU.btnNew.PerformClick()
        frmU.btnReadCardID.PerformClick()
        Assert.True(fnNotice(Clt.My.Resources.IDAlreadyBelongsTo & " Owner"))
        ' The ID is left at "0" when the card already belongs to someone.
        Assert.Equal("0", frmU.txtId.Text)
    End Sub

    <Fact>
    Public Sub CardDetailsShowTheCardAndGoToItsUser()
        Assert.True(fnOpenUsers("4012347"))
        Assert.True(fnAddUser("Marko", "4012347"))
        Assert.True(fnAddUser("Other", "5"))
        ' "Other" is selected first so Go To User has to move the selection to "Marko".
        frmU.dgvUsers.CurrentCell = frmU.dgvUsers.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "Other").Cells(0)
        ' Slot 1 of the card gets the same first byte as an enrolled template, so the dialog ticks
        ' Finger 1 and not Finger 2.
        Clt.DeskReader.dicCards(4012347UI)(1)(0) = &H45
        Dim listShown As List(Of String) = fnCardDetails(Function(f) f.btnGoToUser)
        Assert.Equal({"4012347", "61", (4012347 And &HFFFF).ToString, Clt.My.Resources.ResourceManager.GetString("CardType_Mifare8"), "Marko", "True", "False", "True"}, listShown)
        Assert.True(fnWaitFor(Function() CStr(frmU.dgvUsers.CurrentRow.Cells(0).Value) = "Marko"))
    End Sub

    <Fact>
    Public Sub CardDetailsReadAgainReadsTheCardAgain()
        Assert.True(fnOpenUsers("4012350"))
        Dim intShown As Integer = 0
        Dim listShown As List(Of String) = fnCardDetails(Function(f)
                                                             intShown += 1
                                                             ' The first dialog swaps the card to 4012351 and
                                                             ' clicks Read Card, which opens a second dialog;
                                                             ' that one is closed.
                                                             If intShown = 1 Then subCard("4012351") : Return f.btnReadCard
                                                             Return f.btnClose
                                                         End Function)
        ' 16 values, eight from each of the two dialogs.
        Assert.True(fnWaitFor(Function() listShown.Count = 16))
        Assert.Equal({"4012350", "4012351"}, {listShown(0), listShown(8)})
        ' Index 12 is the second dialog's user name; no user has 4012351.
        Assert.Equal(Clt.My.Resources.IDNotExist, listShown(12))
    End Sub

    <Fact>
    Public Sub FormatOnCardDetailsClearsTheFingers()
        Assert.True(fnOpenUsers("4012352"))
        subNewUserWithFinger("4012352")
        subFinger(0)
        frmU.tsmiWriteF2.PerformClick()
        Assert.True(fnNotice(Clt.My.Resources.Succes))
        ' Closed so the notice checked after Format is a new one.
        Application.OpenForms.OfType(Of Clt.frmNotification).Single.Close()
        ' Index 6 is Finger 2, which was just written, before Format.
        Assert.Equal("True", fnCardDetails(Function(f) f.btnFormat)(6))
        Assert.True(fnNotice(Clt.My.Resources.Succes))
        Assert.Equal("False", fnCardDetails(Function(f) f.btnClose)(6))
    End Sub

    <Fact>
    Public Sub WriteFingerToTheUsersCard()
        Assert.True(fnOpenUsers("4012348"))
        subNewUserWithFinger("4012348")
        subFinger(0)
        frmU.tsmiWriteF1.PerformClick()
        Assert.True(fnNotice(Clt.My.Resources.Succes))
        ' Write F1 puts the whole template in the card's slot 1.
        Assert.Equal(frmU.arrFingers(0), Clt.DeskReader.dicCards(4012348UI)(1))
    End Sub

    <Fact>
    Public Sub EnrollFromTheDeskReader()
        Assert.True(fnOpenUsers(""))
        frmU.btnNew.PerformClick()
        subEnroll("USBDeskReader_5", 2)
        ' Capture on the desk reader completes later, so the finger is waited for, not read at
        ' once.
        Assert.True(fnWaitFor(Function() fnLabel(2).ImageKey = "FingerON", 10))
        Assert.Equal(frmU.arrFingersQuality(2).ToString, fnLabel(2).Text)
        Assert.Equal(384, frmU.arrFingers(2).Length)
        Assert.Equal(&H45, frmU.arrFingers(2)(0))
    End Sub

    <Fact>
    Public Sub CancelEnrollmentOnTheDeskReader()
        Assert.True(fnOpenUsers("", 4))
        frmU.btnNew.PerformClick()
        subEnroll("USBDeskReader_4", 1)
        ' lblTime appears while the reader is waiting for a finger.
        Assert.True(fnWaitFor(Function() frmU.lblTime.Visible))
        frmU.btnCancel.PerformClick()
        Assert.True(fnWaitFor(Function() frmU.btnCancel.Visible AndAlso frmU.btnReadCardID.Enabled))
        ' A condition that is never true just waits out the full time, so a capture finishing late
        ' would show as FingerON.
        fnWaitFor(Function() False, 4)
        Assert.Equal("FingerOFF", fnLabel(1).ImageKey)
    End Sub

    <Fact>
    Public Sub DeskReaderInfoShowsItsNameAndFirmware()
        Assert.True(fnOpenUsers(""))
        ' PictureBox has no PerformClick, so the protected Control.OnClick is called by
        ' reflection.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmU.pbDesktopReader, {EventArgs.Empty})
        Assert.True(fnNotice("USB Finger Card Reader Mifare" & vbCrLf & "Firmware: 2.10"))
    End Sub

    ' a finger goes only to the card whose ID is the user's
    <Fact>
    Public Sub WriteFingerIsRefusedWhenTheCardIsNotTheUsers()
        Assert.True(fnOpenUsers("4012349"))
        subNewUserWithFinger("1234")
        subFinger(0)
        frmU.tsmiWriteF1.PerformClick()
        Assert.True(fnNotice(Clt.My.Resources.CardIsNoUser & ControlChars.NewLine & Clt.My.Resources.SaveTheChangesMade))
        ' Slot 1 is still 384 zero bytes, as New Byte(383) {} is, so nothing was written.
        Assert.Equal(New Byte(383) {}, Clt.DeskReader.dicCards(4012349UI)(1))
    End Sub

End Class
