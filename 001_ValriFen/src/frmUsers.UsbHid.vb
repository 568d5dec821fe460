' Drives a USB HID desktop card reader from the users form. Requests are built in the shared
' outputReportBuffer and sent through ReadAndWriteToDevice. Each incoming report is marshalled
' onto the UI thread by MyMarshalToForm into AccessForm, which routes it by intUserCommand to one
' handler per command; the request paths here set intUserCommand before sending. Multi-step
' exchanges are state machines: writing a template to a card, reading two fingers, and enrolling a
' finger in 48-byte chunks. In each, a handler reads the reply status in byte 2, advances
' intFingerX or the chunk index, and sends the next request itself. Results reach the user through
' global notification fields and a frmNotification, and exceptions are logged to the top of
' frmMain's event grid.
Partial Public Class frmUsers
    Inherits System.Windows.Forms.Form

    'USB komunikacija Suprema

    Private Sub MyMarshalToForm(action As String, textToDisplay() As Byte)
        ' The action name and reply bytes travel as a two-item argument array matching
        ' AccessForm's parameters. Invoke is synchronous, so the calling thread waits until
        ' AccessForm has returned, including its short wait and the handler.
        Dim Params = New Object() {action, textToDisplay}
        Me.Invoke(New MarshalToForm(AddressOf AccessForm), Params)
    End Sub

#Region "USB HID"


    ''' <summary>
    ''' Sends or receives one report pair. When no device is known yet, it first retries discovery
    ''' through FindTheHid. Handlers pass True after filling outputReportBuffer, and False after an
    ''' intermediate reply when nothing new is sent. Any exception is swallowed, so a failed
    ''' exchange leaves no trace here.
    ''' </summary>
    Private Sub ReadAndWriteToDevice(ByVal blnWrite As Boolean)
        Try
            ' Don't attempt to exchange reports if valid handles aren't available
            ' (as for a device that's connected but not configured).
            If Not myDeviceDetected Then myDeviceDetected = FindTheHid()
            If myDeviceDetected Then
                ExchangeInputAndOutputReports(blnWrite)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Each handle is closed only when it is present and still valid, so a handle that was never
    ''' opened or is already invalid is left alone. Any error during cleanup is swallowed.
    ''' </summary>
    Private Sub Shutdown()
        ' Perform any necessary cleanup prior to exiting the application.

        Try
            ' Close open handles to the device.

            If Not (hidHandle Is Nothing) Then If Not (hidHandle.IsInvalid) Then hidHandle.Close()
            If Not (readHandle Is Nothing) Then If Not (readHandle.IsInvalid) Then readHandle.Close()
            If Not (writeHandle Is Nothing) Then If Not (writeHandle.IsInvalid) Then writeHandle.Close()

            ' If a device notification handle is still present,
            ' unregister to receive Device Notifications.

            MyDeviceManagement.StopReceivingDeviceNotifications(deviceNotificationHandle)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates the HID helper objects and leaves device discovery to tmrFindHid instead of
    ''' searching at once. ReDim(64) gives 65 bytes, indices 0 to 64; the handlers below write
    ''' indices 1 to 54 at most and leave index 0 untouched.
    ''' </summary>
    Private Sub Startup()
        Try
            hidUSBCSN = New modHid
            MyDeviceManagement = New modHIDDeviceManagement
            ' report ID and 64 bytes; the desk reader is looked for every 3 s until it is found
            ReDim outputReportBuffer(64)
            tmrFindHid.Enabled = True
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Device-change messages go to OnDeviceChange before the base handler runs. Every other
    ''' message reaches MyBase.WndProc directly, but if OnDeviceChange throws, the exception is
    ''' swallowed and the base call is skipped for that message.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try
            Const WM_DEVICECHANGE As Integer = &H219            ' 537 - Device Change

            ' A message has been received from the system.
            ' If it is a Device Change Notification, call a subroutine to 
            ' search for connected USB devices.

            If m.Msg = WM_DEVICECHANGE Then
                OnDeviceChange(m)
            End If

            ' Pass the message to the base class for default handling.

            MyBase.WndProc(m)
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' For "Input" it first pauses about 10 ms while pumping messages, then hands the report to the
    ''' handler for the command last sent; a command not listed drops the report. "EnableCmdOnce"
    ''' only makes the USB controls visible.
    ''' </summary>
    Private Sub AccessForm(ByVal [action] As String, ByVal bytesInput() As Byte)
        Try
            Select Case [action]
                Case "Input"
                    ' Ticks are 100 ns, so 10000 * 10 = 100000 ticks = 10 ms. DoEvents keeps the
                    ' form responsive during the wait, which also lets other queued UI events run
                    ' before the handler.
                    Dim endtime As Long = Now.Ticks + (10000 * 10)
                    Dim tm As DateTime = Now
                    Do
                        My.Application.DoEvents()
                        System.Threading.Thread.Sleep(1)
                        tm = Now
                    Loop While tm.Ticks <= endtime
                    ' intUserCommand must already name the request this report answers. The
                    ' WriteFinger chunk loop keeps it unchanged between chunks, while the other
                    ' multi-step handlers set it again before each send.
                    Select Case intUserCommand
                        Case UserCommand.GetProduct
                            subObrabotiUSB_GetProduct(bytesInput)
                        Case UserCommand.GetCardID
                            subObrabotiUSB_GetCardID(bytesInput)
                        Case UserCommand.WriteFinger
                            subObrabotiUSB_WriteFinger(bytesInput)
                        Case UserCommand.WriteFinger_CheckID
                            subObrabotiUSB_WriteFinger_CheckID(bytesInput)
                        Case UserCommand.GetCardDetails_ID
                            subObrabotiUSB_GetCardDetails_ID(bytesInput)
                        Case UserCommand.GetCardDetails_ReadFingers
                            subObrabotiUSB_GetCardDetails_ReadFingers(bytesInput)
                        Case UserCommand.FormatCard
                            subObrabotiUSB_FormatCard(bytesInput)
                        Case UserCommand.Uninstall_FOC
                            subObrabotiUSB_Uninstall_FOC(bytesInput)
                        Case UserCommand.EnrollFinger
                            subObrabotiUSB_EnrollFinger(bytesInput)
                        Case UserCommand.CancelEnroll
                            subObrabotiUSB_CancelEnroll(bytesInput)
                    End Select
                Case "EnableCmdOnce"
                    subSetUSBControlsVisibility(True)
            End Select
        Catch ex As Exception
            ' Errors are inserted at row 0 of frmMain's event grid so the newest is on top; every
            ' handler below logs the same way with its own name.
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "AccessForm", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when byte 3 is 1, takes the product code from byte 4 and looks it up as PCode in
    ''' gdtDesktopRType. No match, or another byte 3, leaves the form unchanged.
    ''' </summary>
    Private Sub subObrabotiUSB_GetProduct(ByRef bytesInput() As Byte)
        Try
            If bytesInput(3) = 1 Then
                Dim redProduct As DataRow = gdtDesktopRType.Select("PCode = " & bytesInput(4).ToString).FirstOrDefault
                If Not IsNothing(redProduct) Then
                    ' Only RedBr 4 and 5 add a tree node, under a My_PC root created on first
                    ' need; 2 and 3 add none. The picture box and controls below are still updated
                    ' for any matched product.
                    Select Case CInt(redProduct("RedBr"))
                        Case 4, 5
                            Dim strNpak As String = redProduct("RedBr").ToString
                            If Not tvEnroll.Nodes.ContainsKey("My_PC") Then tvEnroll.Nodes.Insert(0, "My_PC", My.Resources.My_PC, "My_PC", "My_PC")
                            ' The key check keeps a repeated reply from adding a second node and
                            ' reselecting it.
                            If Not tvEnroll.Nodes.Item("My_PC").Nodes.ContainsKey("USBDeskReader_" & strNpak) Then
                                tvEnroll.Nodes.Item("My_PC").Nodes.Add("USBDeskReader_" & strNpak, redProduct("Name").ToString, "DesktopReader_" & strNpak, "DesktopReader_" & strNpak)
                                tvEnroll.SelectedNode = tvEnroll.Nodes.Item("My_PC").Nodes.Item("USBDeskReader_" & strNpak)
                            End If
                        Case 2
                        Case 3
                    End Select
                    ' The image key comes from RedBr, so ilIkoni needs a DesktopReader_<RedBr>
                    ' image; otherwise the lookup gives Nothing and no picture is shown.
                    pbDesktopReader.Image = ilIkoni.Images.Item("DesktopReader_" & redProduct("RedBr").ToString)
                    ' Firmware is shown as major.minor from bytes 5 and 6; for example, 2 and 11
                    ' give "Firmware: 2.11".
                    pbDesktopReader.Tag = redProduct("Name").ToString & ControlChars.CrLf & "Firmware: " & bytesInput(5).ToString & "." & bytesInput(6).ToString
                    Call subSetUSBControlsVisibility(True)
                End If
            End If
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "subObrabotiUSB_GetProduct", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Status byte 2 is 36 on a successful card read. The ID is then checked against gdtUsers so
    ''' that an ID already held by another user is reported rather than filled in.
    ''' </summary>
    Private Sub subObrabotiUSB_GetCardID(ByRef bytesInput() As Byte)
        Try
            Select Case bytesInput(2)
                Case 36
                    Dim lngID As UInteger = fnGetIDFromUSBMessage(bytesInput)
                    Dim rowClickUser As DataRow = gdtUsers.Select("ID = " & lngID.ToString).FirstOrDefault
                    If IsNothing(rowClickUser) Then
                        ' Falls back to the low 24 bits: 0x01ABCDEF (28036591) becomes 0xABCDEF
                        ' (11259375), so a user stored with the shorter ID still matches. The text
                        ' box is still filled with the full, unmasked value.
                        rowClickUser = gdtUsers.Select("ID = " & (lngID And &HFFFFFF).ToString).FirstOrDefault
                    End If

                    ' An ID not found in gdtUsers is written into txtId, and the key-up handler is
                    ' called directly with Nothing arguments to run its processing.
                    If IsNothing(rowClickUser) Then
                        txtId.Text = lngID.ToString
                        txtId_KeyUp(Nothing, Nothing)
                    Else
                        If blnAddingUser Then
                            gimgIcon = My.Resources.Client_Icon_Exclamation
                            gblnNotificationAutomaticallyCloses = False
                            gstrNotificationText = My.Resources.IDAlreadyBelongsTo & " " & rowClickUser("Name").ToString
                            NotificationStyle = 3
                            Dim frm3 As New frmNotification
                            frm3.Show(Me)
                        Else
                            ' When editing, a found row is accepted only if its RedBr equals the
                            ' Tag of the grid's current row; otherwise the owner's name is
                            ' reported.
                            If CInt(dgvUsers.CurrentRow.Tag) <> CInt(rowClickUser("RedBr")) Then
                                gimgIcon = My.Resources.Client_Icon_Exclamation
                                gblnNotificationAutomaticallyCloses = False
                                gstrNotificationText = My.Resources.IDAlreadyBelongsTo & " " & rowClickUser("Name").ToString
                                NotificationStyle = 3
                                Dim frm3 As New frmNotification
                                frm3.Show(Me)
                            Else
                                txtId.Text = lngID.ToString
                                txtId_KeyUp(Nothing, Nothing)
                            End If
                        End If
                    End If

                Case Else
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    ' The error text comes from a resource named after the status; for example,
                    ' status 5 reads "USBError5".
                    gstrNotificationText = My.Resources.ResourceManager.GetString("USBError" & bytesInput(2).ToString)
                    NotificationStyle = 3
                    Dim frm3 As New frmNotification
                    frm3.Show(Me)
            End Select
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "subObrabotiUSB_GetCardID", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Card writes send the template in eight 48-byte chunks numbered 0 to 7 by intFingerX. CheckID
    ''' sends chunk 0, and each 255 acknowledgement here sends the next. The reply handled with
    ''' intFingerX = 7 therefore answers the last chunk and ends the write.
    ''' </summary>
    Private Sub subObrabotiUSB_WriteFinger(ByRef bytesInput() As Byte)
        Try
            Select Case intFingerX
                Case 7
                    Call subSetUSBControlsEnabled(True)
                    tmrUSB.Enabled = False
                    If bytesInput(2) = 255 Then
                        gimgIcon = My.Resources.Client_Icon_Info
                        gblnNotificationAutomaticallyCloses = True
                        gstrNotificationText = My.Resources.Succes
                        NotificationStyle = 0
                        Dim frm3 As New frmNotification
                        frm3.Show(Me)
                    Else
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ResourceManager.GetString("USBError" & bytesInput(2).ToString)
                        NotificationStyle = 3
                        Dim frm3 As New frmNotification
                        frm3.Show(Me)
                    End If
                Case Else
                    ' Packet layout: bytes 1 and 5 carry the chunk number, byte 2 the length 54,
                    ' byte 3 the command and byte 4 intPrstForCard. Bytes 6 to 53 hold the chunk
                    ' taken from TemplateForCard at intFingerX * 48 (chunk 3 uses 144 to 191), and
                    ' byte 54 holds a checksum.
                    If bytesInput(2) = 255 Then
                        intFingerX += 1
                        outputReportBuffer(1) = intFingerX
                        outputReportBuffer(2) = 54
                        outputReportBuffer(3) = USBcommand.WriteFinger
                        outputReportBuffer(4) = intPrstForCard
                        outputReportBuffer(5) = intFingerX
                        For X = 0 To 47
                            outputReportBuffer(6 + X) = TemplateForCard(X + (intFingerX * 48))
                        Next
                        Y = 0
                        For X = 1 To 53
                            Y += outputReportBuffer(X)
                        Next
                        ' The checksum is the low byte of the sum of bytes 1 to 53; for example, a
                        ' sum of 5000 gives 5000 And 255 = 136.
                        outputReportBuffer(54) = Y And 255
                        ReadAndWriteToDevice(True)
                    Else
                        ' Any status other than 255 abandons the remaining chunks and gives the
                        ' controls back.
                        Call subSetUSBControlsEnabled(True)
                        tmrUSB.Enabled = False
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ResourceManager.GetString("USBError" & bytesInput(2).ToString)
                        NotificationStyle = 3
                        Dim frm3 As New frmNotification
                        frm3.Show(Me)
                    End If
            End Select
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "subObrabotiUSB_WriteFinger", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Before writing, the card is read and its ID compared as text with the user's ID: txtId while
    ''' adding, otherwise the selected row's ID. Only an exact string match starts the chunked
    ''' write, so "0123" in txtId does not match a card ID of 123.
    ''' </summary>
    Private Sub subObrabotiUSB_WriteFinger_CheckID(ByRef bytesInput() As Byte)
        Try
            Select Case bytesInput(2)
                Case 36
                    Dim strLastCardID As String = fnGetIDFromUSBMessage(bytesInput).ToString
                    Dim strUserID As String
                    If blnAddingUser = True Then
                        strUserID = txtId.Text
                    Else
                        strUserID = rowUserSelected("ID").ToString
                    End If
                    If strLastCardID = strUserID Then
                        intUserCommand = UserCommand.WriteFinger
                        ' Resetting intFingerX to 0 and setting intUserCommand before sending
                        ' routes the acknowledgement into the chunk loop of
                        ' subObrabotiUSB_WriteFinger.
                        intFingerX = 0
                        outputReportBuffer(1) = intFingerX
                        outputReportBuffer(2) = 54
                        outputReportBuffer(3) = USBcommand.WriteFinger
                        outputReportBuffer(4) = intPrstForCard
                        outputReportBuffer(5) = intFingerX
                        For X = 0 To 47
                            outputReportBuffer(6 + X) = TemplateForCard(X + (intFingerX * 48))
                        Next
                        Y = 0
                        For X = 1 To 53
                            Y += outputReportBuffer(X)
                        Next
                        outputReportBuffer(54) = Y And 255
                        ReadAndWriteToDevice(True)
                    Else
                        Call subSetUSBControlsEnabled(True)
                        tmrUSB.Enabled = False

                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.CardIsNoUser & ControlChars.NewLine & My.Resources.SaveTheChangesMade
                        NotificationStyle = 3
                        Dim frm3 As New frmNotification
                        frm3.Show()
                    End If
                Case Else
                    Call subSetUSBControlsEnabled(True)
                    tmrUSB.Enabled = False
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ResourceManager.GetString("USBError" & bytesInput(2).ToString)
                    NotificationStyle = 3
                    Dim frm3 As New frmNotification
                    frm3.Show()
            End Select
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "subObrabotiUSB_WriteFinger_CheckID", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub
    ''' <summary>
    ''' After the card ID reply fills the details, byte 4 decides whether fingers are read too. A
    ''' value of 2 starts reading finger 1; any other value shows the details at once.
    ''' </summary>
    Private Sub subObrabotiUSB_GetCardDetails_ID(ByRef bytesInput() As Byte)
        Try
            Select Case bytesInput(2)
                Case 36
                    Call subSetCardDetails_CardID(bytesInput)
                    If bytesInput(4) = 2 Then
                        intUserCommand = UserCommand.GetCardDetails_ReadFingers
                        intFingerX = 1
                        ' Read request: byte 1 is 253, byte 2 the length 6, byte 4 the finger
                        ' number and byte 5 zero. Byte 6 is a checksum from CalcChecksum, given 6
                        ' - 1 = 5.
                        outputReportBuffer(1) = 253
                        outputReportBuffer(2) = 6
                        outputReportBuffer(3) = USBcommand.ReadFinger
                        outputReportBuffer(4) = intFingerX
                        outputReportBuffer(5) = 0
                        outputReportBuffer(6) = CalcChecksum(outputReportBuffer(2) - 1, outputReportBuffer)
                        ReadAndWriteToDevice(True)
                    Else
                        Call subShowFrmCardDetails()
                    End If
                Case Else
                    Call subSetUSBControlsEnabled(True)
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ResourceManager.GetString("USBError" & bytesInput(2).ToString)
                    NotificationStyle = 3
                    Dim frm3 As New frmNotification
                    frm3.Show(Me)
            End Select
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "subObrabotiUSB_GetCardDetails_ID", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Reads fingers 1 and 2 in turn, keyed on intFingerX. A reply whose byte 2 is not 54 is
    ''' skipped without error, and the sequence still moves on to finger 2 and then shows the
    ''' details; other intFingerX values do nothing.
    ''' </summary>
    Private Sub subObrabotiUSB_GetCardDetails_ReadFingers(ByRef bytesInput() As Byte)
        Try
            Select Case intFingerX
                Case 1
                    If bytesInput(2) = 54 Then
                        Call subSetCardDetails_Fingers(bytesInput, intFingerX)
                    End If
                    intUserCommand = UserCommand.GetCardDetails_ReadFingers
                    intFingerX = 2
                    outputReportBuffer(1) = 253
                    outputReportBuffer(2) = 6
                    outputReportBuffer(3) = USBcommand.ReadFinger
                    outputReportBuffer(4) = intFingerX
                    outputReportBuffer(5) = 0
                    outputReportBuffer(6) = CalcChecksum(outputReportBuffer(2) - 1, outputReportBuffer)
                    ReadAndWriteToDevice(True)
                Case 2
                    If bytesInput(2) = 54 Then
                        Call subSetCardDetails_Fingers(bytesInput, intFingerX)
                    End If
                    Call subShowFrmCardDetails()
            End Select
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "subObrabotiUSB_GetCardDetails_ReadFingers", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Status 255 is success. Both outcomes re-enable the controls and stop tmrUSB before the
    ''' notification is shown.
    ''' </summary>
    Private Sub subObrabotiUSB_FormatCard(ByRef bytesInput() As Byte)
        Try
            Select Case bytesInput(2)
                Case 255
                    Call subSetUSBControlsEnabled(True)
                    tmrUSB.Enabled = False
                    gimgIcon = My.Resources.Client_Icon_Info
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.Succes
                    NotificationStyle = 3
                    Dim frm3 As New frmNotification
                    frm3.Show(Me)
                Case Else
                    Call subSetUSBControlsEnabled(True)
                    tmrUSB.Enabled = False
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ResourceManager.GetString("USBError" & bytesInput(2).ToString)
                    NotificationStyle = 3
                    Dim frm3 As New frmNotification
                    frm3.Show(Me)
            End Select
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "subObrabotiUSB_FormatCard", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub
    Private Sub subObrabotiUSB_Uninstall_FOC(ByRef bytesInput() As Byte)
        Try
            Select Case bytesInput(2)
                Case 255
                    Call subSetUSBControlsEnabled(True)
                    tmrUSB.Enabled = False
                    gimgIcon = My.Resources.Client_Icon_Info
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.Succes
                    NotificationStyle = 3
                    Dim frm3 As New frmNotification
                    frm3.Show(Me)
                Case Else
                    Call subSetUSBControlsEnabled(True)
                    tmrUSB.Enabled = False
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ResourceManager.GetString("USBError" & bytesInput(2).ToString)
                    ' ResourceManager.GetString returns Nothing for a missing key, and in Visual
                    ' Basic Nothing = "" is True. An unknown status therefore still shows its raw
                    ' code, for example "7".
                    If gstrNotificationText = "" Then gstrNotificationText = bytesInput(2).ToString
                    NotificationStyle = 3
                    Dim frm3 As New frmNotification
                    frm3.Show(Me)
            End Select
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "subObrabotiUSB_Uninstall_FOC", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Handles enrollment replies: 180 extends the wait and listens again without sending, and 54
    ''' delivers one 48-byte template chunk. 243 clears the finger, and any other code clears it and
    ''' shows a message.
    ''' </summary>
    Private Sub subObrabotiUSB_EnrollFinger(ByRef bytesInput() As Byte)
        Try
            Select Case bytesInput(2)
                Case 180
                    tmrUSB.Enabled = False
                    ' The wait is stretched to 31 s (31000 ms), stored in gintUSBWaitTime as well
                    ' as on tmrUSB; tmrEnroll.Tag is set to 10.
                    gintUSBWaitTime = 31000
                    tmrUSB.Interval = 31000
                    tmrUSB.Enabled = True
                    tmrEnroll.Tag = 10
                    Call ReadAndWriteToDevice(False)
                Case 54
                    ' Only template replies with byte 3 = 32 are taken; other 54-length replies
                    ' are ignored. Byte 5 is the chunk number 0 to 7 and byte 4 the quality.
                    If bytesInput(3) = 32 Then
                        If bytesInput(5) = 0 Then
                            ' Chunk 0 starts a fresh MAX_TEMPLATE_SIZE array for this finger, so
                            ' bytes from an earlier template are not kept in the new one.
                            Dim temp(MAX_TEMPLATE_SIZE - 1) As Byte
                            arrFingers(intFinger) = temp
                        End If
                        ' Copies the 48 data bytes from offset 6 to chunk * 48; for example, chunk
                        ' 5 fills 240 to 287. ConstrainedCopy throws if the array is too short,
                        ' which lands in the catch that logs bytes 4 and 5.
                        Array.ConstrainedCopy(bytesInput, 6, arrFingers(intFinger), (bytesInput(5) * 48), 48)
                        arrFingersQuality(intFinger) = bytesInput(4)
                        ' Chunks 0 to 6 request the next one with byte 5 = chunk + 1 and a 3 s
                        ' timer. Chunk 7 is the last of eight, so the finger label then shows the
                        ' quality and the FingerON image.
                        If bytesInput(5) < 7 Then
                            tmrUSB.Enabled = False
                            tmrUSB.Interval = 3000
                            tmrUSB.Enabled = True

                            intUserCommand = UserCommand.EnrollFinger
                            outputReportBuffer(1) = 1
                            outputReportBuffer(2) = 6
                            outputReportBuffer(3) = USBcommand.GetTemplateBySwipe
                            outputReportBuffer(4) = 0
                            outputReportBuffer(5) = bytesInput(5) + 1
                            outputReportBuffer(6) = CalcChecksum(outputReportBuffer(2) - 1, outputReportBuffer)
                            Call ReadAndWriteToDevice(True)
                        Else
                            If lblTime.Visible Then lblTime.Tag = "Stopped"
                            ' The finger label is found by the name lblF plus intFinger, searching
                            ' nested controls too; First throws if no such label exists.
                            Dim lblFX As Label = Me.Controls.Find("lblF" & intFinger.ToString, True).OfType(Of Label).First
                            lblFX.Text = bytesInput(4).ToString
                            lblFX.ImageKey = "FingerON"
                            Call subButtonsVisibility(stButtonPressed.EnrollFingerFinished)
                            Call subSetUSBControlsEnabled(True)
                        End If
                    End If
                ' Status 243 clears the finger the same way as the default branch below, but shows
                ' no message.
                Case 243
                    If lblTime.Visible Then lblTime.Tag = "Stopped"
                    Dim lblFX As Label = Me.Controls.Find("lblF" & intFinger.ToString, True).OfType(Of Label).First
                    lblFX.Text = ""
                    lblFX.ImageKey = "FingerOFF"
                    arrFingers(intFinger) = (New Byte(0) {})
                    Call subButtonsVisibility(stButtonPressed.EnrollFingerFinished)
                Case Else
                    If lblTime.Visible Then lblTime.Tag = "Stopped"
                    Dim lblFX As Label = Me.Controls.Find("lblF" & intFinger.ToString, True).OfType(Of Label).First
                    lblFX.Text = ""
                    lblFX.ImageKey = "FingerOFF"
                    arrFingers(intFinger) = (New Byte(0) {})
                    Call subButtonsVisibility(stButtonPressed.EnrollFingerFinished)
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ResourceManager.GetString("SupremaResponse_" & bytesInput(2).ToString)
                    ' Falls back to the raw code, for example "Response code: 9", when the
                    ' SupremaResponse_ resource is missing or empty.
                    If IsNothing(gstrNotificationText) OrElse gstrNotificationText = "" Then gstrNotificationText = "Response code: " & bytesInput(2).ToString
                    NotificationStyle = 3
                    Dim frm3 As New frmNotification
                    frm3.Show(Me)
            End Select
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "subObrabotiUSB_EnrollFinger", ex.Message, "bytesinput(4)=" & bytesInput(4).ToString, "bytesinput(5)=" & bytesInput(5).ToString, "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Only acknowledgement 255 restores the buttons and controls; any other status leaves the form
    ''' as it is.
    ''' </summary>
    Private Sub subObrabotiUSB_CancelEnroll(ByRef bytesInput() As Byte)
        Try
            If bytesInput(2) = 255 Then
                Call subButtonsVisibility(stButtonPressed.Cancel)
                Call subSetUSBControlsEnabled(True)
            End If
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, Now, "frmUsers", "subObrabotiUSB_CancelEnroll", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Asks the reader for its product. Setting intUserCommand first routes the later reply through
    ''' AccessForm to subObrabotiUSB_GetProduct.
    ''' </summary>
    Private Sub subGetProductCode()
        intUserCommand = UserCommand.GetProduct
        outputReportBuffer(1) = 1
        outputReportBuffer(2) = 4
        outputReportBuffer(3) = USBcommand.GetProduct
        outputReportBuffer(4) = 6
        Call ReadAndWriteToDevice(True)
    End Sub

End Class
