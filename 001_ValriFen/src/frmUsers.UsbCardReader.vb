' Drives a USB desktop card reader from the users form and manages the form's button,
' enrollment-countdown and photo states. Each reader command hides or disables the reader controls
' and arms the one-shot timer tmrUSB as a timeout. It then records the pending command in
' intUserCommand, fills outputReportBuffer with a frame and hands it to ReadAndWriteToDevice.
' subSetCardDetails_CardID and subSetCardDetails_Fingers fill the frmCardDetails instance that
' btnReadCardDetails_Click creates before sending, from a byte array passed in.
' subShowFrmCardDetails then turns the dialog result into the next command. subButtonsVisibility
' is the single switch for which buttons and groups the user can reach, and tmrEnroll_Tick uses it
' to end the enrollment countdown.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports System.IO
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Linq

#End Region


Partial Public Class frmUsers
    Inherits System.Windows.Forms.Form

#Region " USB Card Reader "

    ''' <summary>
    ''' Hides and disables the reader controls, arms a 10 s timeout and sends a format frame. The
    ''' frame's length byte is 5, but only bytes 1 to 5 are filled here and no CalcChecksum call is
    ''' made.
    ''' </summary>
    Private Sub subFormatCard()

        Try

            Dim blnTemp As Boolean

            blnTemp = False
            Call subSetUSBControlsVisibility(blnTemp)

            blnTemp = False
            Call subSetUSBControlsEnabled(blnTemp)

            ' The timer is stopped before the interval changes and then restarted, so the timeout
            ' counts from this command rather than from any earlier one. gintUSBWaitTime is kept
            ' equal to the interval.
            tmrUSB.Enabled = False
            gintUSBWaitTime = 10000
            tmrUSB.Interval = 10000
            tmrUSB.Enabled = True

            intUserCommand = UserCommand.FormatCard

            outputReportBuffer(1) = &HED
            outputReportBuffer(2) = 5
            outputReportBuffer(3) = USBcommand.FormatCard
            outputReportBuffer(4) = &HFF
            outputReportBuffer(5) = 0
            Call ReadAndWriteToDevice(True)
        Catch ex As Exception
            ' Errors are reported by setting the shared notification globals first and then
            ' showing a non-modal frmNotification owned by this form; the same pattern recurs
            ' below.
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = "subFormatCard" & vbCrLf & ex.Message
            NotificationStyle = 3
            Dim frmNot As New frmNotification
            frmNot.Show(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Same sequence as subFormatCard, but with a 20 s timeout and a 12-byte frame whose last byte
    ''' is a checksum over bytes 1 to 11.
    ''' </summary>
    Private Sub subUninstall_FOC()

        Try

            Dim blnTemp As Boolean

            blnTemp = False
            Call subSetUSBControlsVisibility(blnTemp)

            blnTemp = False
            Call subSetUSBControlsEnabled(blnTemp)

            tmrUSB.Enabled = False
            gintUSBWaitTime = 20000
            tmrUSB.Interval = 20000
            tmrUSB.Enabled = True

            intUserCommand = UserCommand.Uninstall_FOC

            outputReportBuffer(1) = &HED
            outputReportBuffer(2) = 12
            outputReportBuffer(3) = USBcommand.Uninstal_FOC
            outputReportBuffer(4) = 1
            outputReportBuffer(5) = &H60
            outputReportBuffer(6) = &HFF
            outputReportBuffer(7) = &HFF
            outputReportBuffer(8) = &HFF
            outputReportBuffer(9) = &HFF
            outputReportBuffer(10) = &HFF
            outputReportBuffer(11) = &HFF
            ' The length byte at index 2 is 12, so CalcChecksum sums indices 1 to 11 and the
            ' result goes into the final slot at index 12.
            outputReportBuffer(12) = CalcChecksum(outputReportBuffer(2) - 1, outputReportBuffer)
            Call ReadAndWriteToDevice(True)
        Catch ex As Exception
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = "subUninstall_FOC" & vbCrLf & ex.Message
            NotificationStyle = 3
            Dim frmNot As New frmNotification
            frmNot.Show(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Reads only the card ID for the card type chosen by the radio buttons. Controls are hidden
    ''' but not disabled, and no timeout is armed here.
    ''' </summary>
    Private Sub btnReadCardID_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReadCardID.Click

        Try

            Dim bytType As Byte = fnGetCardType()

            Dim blnTemp As Boolean = False
            Call subSetUSBControlsVisibility(blnTemp)

            intUserCommand = UserCommand.GetCardID
            outputReportBuffer(1) = 1
            outputReportBuffer(2) = 6
            outputReportBuffer(3) = USBcommand.GetCard
            outputReportBuffer(4) = bytType
            outputReportBuffer(5) = 0
            ' For a length of 6, this sums bytes 1 to 5 (start byte, length, command, type, 0)
            ' modulo 256.
            outputReportBuffer(6) = CalcChecksum(outputReportBuffer(2) - 1, outputReportBuffer)
            Call ReadAndWriteToDevice(True)

        Catch ex As Exception
            ' On failure the controls hidden above are shown again, so the user is not left
            ' without the read buttons.
            Dim blnVisible As Boolean = True
            Call subSetUSBControlsVisibility(blnVisible)
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = "btnReadCardID_Click" & vbCrLf & ex.Message
            NotificationStyle = 3
            Dim frmNot As New frmNotification
            frmNot.Show(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Starts writing the template of the finger last hovered (intFinger, set by lblF_MouseEnter)
    ''' to a card. It proceeds only when that finger's quality exceeds 1 and its template has
    ''' exactly MAX_TEMPLATE_SIZE bytes; otherwise it returns silently with the controls untouched.
    ''' </summary>
    Private Sub WriteFingerToUSB()

        Dim intTemp As Integer

        intTemp = intFinger
        If arrFingersQuality(intTemp) > 1 Then

            TemplateForCard = arrFingers(intTemp)
            If TemplateForCard.Count = MAX_TEMPLATE_SIZE Then

                ' The first step is a GetCard request tagged WriteFinger_CheckID, so the card is
                ' read before anything is written.
                intUserCommand = UserCommand.WriteFinger_CheckID

                Dim blnTemp As Boolean

                blnTemp = False
                Call subSetUSBControlsVisibility(blnTemp)

                blnTemp = False
                Call subSetUSBControlsEnabled(blnTemp)

                tmrUSB.Enabled = False
                tmrUSB.Interval = 5000
                tmrUSB.Enabled = True

                outputReportBuffer(1) = 1
                outputReportBuffer(2) = 6
                outputReportBuffer(3) = USBcommand.GetCard
                ' This frame uses a fixed card-type byte of 3 instead of fnGetCardType, and a
                ' fixed checksum byte of &H11 instead of calling CalcChecksum.
                outputReportBuffer(4) = 3
                outputReportBuffer(5) = 0
                outputReportBuffer(6) = &H11
                Call ReadAndWriteToDevice(True)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Has no error handling of its own, unlike the other senders. It arms a 4 s timeout.
    ''' </summary>
    Private Sub btnReadCardDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReadCardDetails.Click

        Dim bytType As Byte = fnGetCardType()

        Dim blnTemp As Boolean
        blnTemp = False
        Call subSetUSBControlsVisibility(blnTemp)

        blnTemp = False
        Call subSetUSBControlsEnabled(blnTemp)

        tmrUSB.Enabled = False
        tmrUSB.Interval = 4000
        tmrUSB.Enabled = True

        ' A fresh details form is created before the request goes out, because
        ' subSetCardDetails_CardID does nothing while frmCardDetails is Nothing.
        frmCardDetails = New frmCardDetailsUSB

        intUserCommand = UserCommand.GetCardDetails_ID
        outputReportBuffer(1) = 1
        outputReportBuffer(2) = 6
        outputReportBuffer(3) = USBcommand.GetCard
        outputReportBuffer(4) = bytType
        outputReportBuffer(5) = 0
        outputReportBuffer(6) = CalcChecksum(outputReportBuffer(2) - 1, outputReportBuffer)
        Call ReadAndWriteToDevice(True)

    End Sub

#Region " USB reader works only for other operations "

    ''' <summary>
    ''' Starts a finger enrollment by swipe on the desk reader with a 31 s timeout, then starts the
    ''' on-screen countdown. byteReader is not read.
    ''' </summary>
    Private Sub subEnrollFingerFromUSBDeskReader(ByRef byteReader As Byte)

        Try

            ' Locks the form into the enrolling state first, so the grid and editing groups are
            ' disabled while the reader waits.
            subButtonsVisibility(stButtonPressed.EnrollFinger)

            Dim blnTemp As Boolean
            blnTemp = False
            Call subSetUSBControlsVisibility(blnTemp)
            blnTemp = False
            Call subSetUSBControlsEnabled(blnTemp)

            tmrUSB.Enabled = False
            gintUSBWaitTime = 31000
            tmrUSB.Interval = 31000
            tmrUSB.Enabled = True

            intUserCommand = UserCommand.EnrollFinger
            outputReportBuffer(1) = 1
            outputReportBuffer(2) = 6
            outputReportBuffer(3) = USBcommand.GetTemplateBySwipe
            outputReportBuffer(4) = 0
            outputReportBuffer(5) = 0
            outputReportBuffer(6) = CalcChecksum(outputReportBuffer(2) - 1, outputReportBuffer)
            Call ReadAndWriteToDevice(True)

            ' The countdown starts at 9. The first tmrEnroll tick shows 9, later ticks show 8 down
            ' to 1, and the tick that reaches 0 ends enrollment.
            tmrEnroll.Tag = 9
            tmrEnroll.Enabled = True

        Catch ex As Exception
            ' Failures here are logged as a new top row in the main form's events grid instead of
            ' raising a notification.
            frmMain.dgvEvents.Rows.Insert(0, Now(), "frmUsers", "subEnrollFingerFromUSBDeskReader", ex.Message, "", "", "", "", frmMain.ilIkoni.Images("Exception"), "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Sends a 4-byte cancel frame with leading byte 5. No timeout is armed and no checksum is
    ''' computed.
    ''' </summary>
    Private Sub subCancelEnroll()

        intUserCommand = UserCommand.CancelEnroll
        outputReportBuffer(1) = 5
        outputReportBuffer(2) = 4
        outputReportBuffer(3) = USBcommand.CancellAllJobs
        outputReportBuffer(4) = 17
        Call ReadAndWriteToDevice(True)

    End Sub

#End Region

    ''' <summary>
    ''' Shows the card-details dialog modally and routes its result. OK selects the card's user in
    ''' the grid, Yes uninstalls, and Retry reads the details again. Any other result only stops the
    ''' timeout and re-enables the read buttons.
    ''' </summary>
    Private Sub subShowFrmCardDetails()

        ' Cancel is visible while a user is being added, edited or enrolled, and the grid is
        ' disabled in those states, so jumping to another user is not offered.
        If btnCancel.Visible Then
            frmCardDetails.btnGoToUser.Visible = False
        End If

        Select Case frmCardDetails.ShowDialog()
            Case DialogResult.OK
                For intTemp As Integer = 0 To dgvUsers.Rows.Count - 1
                    ' Matches the grid row's Tag against intCardUserRedBr, which
                    ' subSetCardDetails_CardID stored from the user table's RedBr column.
                    If CInt(dgvUsers.Rows(intTemp).Tag) = intCardUserRedBr Then
                        dgvUsers.CurrentCell = dgvUsers.Item(0, intTemp)
                        Exit For
                    End If
                Next
                Dim blnTemp As Boolean = True
                Call subSetUSBControlsEnabled(blnTemp)
                tmrUSB.Enabled = False
            Case DialogResult.Yes
                tmrUSB.Enabled = False
                ' subUninstall_FOC disables the controls again and arms its own 20 s timeout, so
                ' they are not re-enabled here.
                Call subUninstall_FOC()
            Case DialogResult.Retry
                tmrUSB.Enabled = False
                ' Passing Nothing is fine because the handler ignores its arguments. It creates a
                ' new details form and sends a new request.
                btnReadCardDetails_Click(Nothing, Nothing)
            Case Else
                tmrUSB.Enabled = False
                Dim blnTemp As Boolean = True
                Call subSetUSBControlsEnabled(blnTemp)
        End Select

    End Sub

    ''' <summary>
    ''' Fills the details form from a card-ID message. It looks up the owner by the full 32-bit ID
    ''' and falls back to the low 24 bits. It then shows the ID split into site and user codes and
    ''' sets the card-type text and the visibility of the format and finger options by the type byte
    ''' at index 4.
    ''' </summary>
    Private Sub subSetCardDetails_CardID(ByVal bytesInput() As Byte)

        Try

            If Not IsNothing(frmCardDetails) Then

                Dim ID_USB As UInt32 = fnGetIDFromUSBMessage(bytesInput)
                Dim rowUser As DataRow = gdtUsers.Select("ID = " & ID_USB.ToString).FirstOrDefault
                If IsNothing(rowUser) Then
                    ' Fallback match on the Wiegand-26 part. Example: ID 19088743 (&H01234567) has
                    ' no row, so ID 2311527 (&H234567) is tried.
                    rowUser = gdtUsers.Select("ID =" & (ID_USB And &HFFFFFF).ToString).FirstOrDefault
                End If
                If Not IsNothing(rowUser) Then
                    frmCardDetails.txtUserName.Text = rowUser.Item("Name").ToString
                    ' Stored for subShowFrmCardDetails, which uses it to select this user's row
                    ' when the dialog returns OK.
                    intCardUserRedBr = CInt(rowUser.Item("RedBr"))
                Else
                    frmCardDetails.txtUserName.Text = My.Resources.IDNotExist
                    frmCardDetails.btnGoToUser.Visible = False
                End If

                frmCardDetails.txtID.Text = ID_USB.ToString

                If ID_USB > CType(UInt32.MaxValue, Int64) Then
                    Exit Sub
                End If

                Try

                    ' Example for &H01234567: site code 291 (&H0123), user code 17767 (&H4567),
                    ' Wiegand-26 ID 2311527 and Wiegand-26 site code 35 (&H23).
                    frmCardDetails.txtSiteCode.Text = (ID_USB >> 16).ToString
                    frmCardDetails.txtUserCode.Text = (ID_USB And &HFFFF).ToString
                    frmCardDetails.txtID_Wiegand26.Text = (ID_USB And &HFFFFFF).ToString
                    frmCardDetails.txtSiteCode_Wiegand26.Text = ((ID_USB >> 16) And &HFF).ToString
                    frmCardDetails.txtUserCode_Wiegand26.Text = (ID_USB And &HFFFF).ToString

                Catch ex As Exception
                    frmCardDetails.txtSiteCode.Text = "0"
                    frmCardDetails.txtUserCode.Text = "0"
                    frmCardDetails.txtID_Wiegand26.Text = "0"
                    frmCardDetails.txtSiteCode_Wiegand26.Text = "0"
                    frmCardDetails.txtUserCode_Wiegand26.Text = "0"
                End Try

                ' The type codes 1, 2, 4, 8 and 16 are the same values fnGetCardType sends, so the
                ' shown type matches the requested one.
                Select Case bytesInput(4)
                    Case 1
                        frmCardDetails.txtCardType.Text = My.Resources.CardType_EM
                        frmCardDetails.btnFormat.Visible = False
                        frmCardDetails.gbFingers.Visible = False
                    Case 2
                        ' The resource name is built from the subtype byte in hexadecimal; for
                        ' example, subtype 24 looks up "CardType_Mifare18".
                        frmCardDetails.txtCardType.Text = My.Resources.ResourceManager.GetString("CardType_Mifare" & Hex(bytesInput(6)).ToString)
                        Select Case bytesInput(6)
                            ' Only MIFARE subtypes 8, 24 and 32 show the format button. For other
                            ' MIFARE subtypes its visibility is not changed here.
                            Case 8, 24, 32
                                frmCardDetails.btnFormat.Visible = True
                        End Select
                        frmCardDetails.gbFingers.Visible = True
                    Case 4
                        frmCardDetails.txtCardType.Text = My.Resources.CardType_HID
                        frmCardDetails.gbFingers.Visible = False
                        frmCardDetails.btnFormat.Visible = False
                    Case 8
                        frmCardDetails.txtCardType.Text = My.Resources.CardType_AWID
                        frmCardDetails.gbFingers.Visible = False
                        frmCardDetails.btnFormat.Visible = False
                    Case 16
                        frmCardDetails.txtCardType.Text = My.Resources.CardType_NXT
                        frmCardDetails.gbFingers.Visible = False
                        frmCardDetails.btnFormat.Visible = False
                    Case Else
                        frmCardDetails.txtCardType.Text = My.Resources.Unknown
                        frmCardDetails.gbFingers.Visible = False
                        frmCardDetails.btnFormat.Visible = False
                End Select

            End If

        Catch ex As Exception
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = "subSetCardDetails_CardID" & vbCrLf & ex.Message
            NotificationStyle = 3
            Dim frmNot As New frmNotification
            frmNot.Show(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Ticks finger box 1 or 2 on the details form only when byte 2 is &amp;H36 and byte 6 is
    ''' &amp;H44, &amp;H45 or &amp;H46. Any other message or finger index leaves the boxes as they
    ''' are.
    ''' </summary>
    Private Sub subSetCardDetails_Fingers(ByVal bytesInput() As Byte, ByVal intFinger As Integer)

        Try

            Select Case bytesInput(2)
                Case &H36
                    Select Case bytesInput(6)
                        Case &H44, &H45, &H46
                            Select Case intFinger
                                Case 1
                                    frmCardDetails.chbFinger1.Checked = True
                                Case 2
                                    frmCardDetails.chbFinger2.Checked = True
                            End Select
                    End Select
            End Select

        Catch ex As Exception
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = "subSetCardDetails_Fingers" & vbCrLf & ex.Message
            NotificationStyle = 3
            Dim frmNot As New frmNotification
            frmNot.Show(Me)
        End Try

    End Sub

    ''' <summary>
    ''' Extracts the 32-bit card ID from a reader message, choosing the byte offset by card type.
    ''' BitConverter reads the four bytes in machine order, which is little-endian on the usual
    ''' Windows platforms.
    ''' </summary>
    Private Function fnGetIDFromUSBMessage(ByVal bytesInput() As Byte) As UInt32

        Try

            Select Case bytesInput(4)
                Case 1, 4, 8
                    fnGetIDFromUSBMessage = BitConverter.ToUInt32(bytesInput, 7)
                Case 2
                    ' For MIFARE, a byte-5 value of 4 always reads from offset 11. Any other value
                    ' reads from offset 7 or 11 depending on the gblnConvertMifare7Bytes setting.
                    Select Case bytesInput(5)
                        Case 4
                            fnGetIDFromUSBMessage = BitConverter.ToUInt32(bytesInput, 11)
                        Case Else
                            If gblnConvertMifare7Bytes Then
                                fnGetIDFromUSBMessage = BitConverter.ToUInt32(bytesInput, 7)
                            Else
                                fnGetIDFromUSBMessage = BitConverter.ToUInt32(bytesInput, 11)
                            End If
                    End Select
                Case 16
                    fnGetIDFromUSBMessage = BitConverter.ToUInt32(bytesInput, 7)
                ' Unknown card types, and any failure such as a message too short for offset plus
                ' 4 bytes, give 0.
                Case Else
                    fnGetIDFromUSBMessage = 0
            End Select

        Catch
            fnGetIDFromUSBMessage = 0
        End Try

    End Function

#Region " General procedures and functions "

    ''' <summary>
    ''' Returns the low byte of the sum of arrByte(1) through arrByte(intSize); index 0 is never
    ''' included. Example: bytes 200, 100, 10 sum to 310, and 310 And &amp;HFF gives 54. The longest
    ''' frame here sums 11 bytes, at most 2805, which fits in UInt16.
    ''' </summary>
    Function CalcChecksum(ByVal intSize As Integer, ByVal arrByte() As Byte) As Byte

        Dim shChksum As UInt16 = 0

        For i As Integer = 1 To intSize
            shChksum = shChksum + arrByte(i)
        Next
        CalcChecksum = shChksum And &HFF

    End Function

    ''' <summary>
    ''' Timeout handler. The timer stops itself so it fires only once per arming and re-enables the
    ''' two read buttons. It does not restore the visibility of controls hidden by the sender.
    ''' </summary>
    Private Sub tmrUSB_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrUSB.Tick

        tmrUSB.Enabled = False

        Dim blnTemp As Boolean = True
        Call subSetUSBControlsEnabled(blnTemp)

    End Sub

    ''' <summary>
    ''' The parameter is ByRef, which is why callers pass a local Boolean rather than a literal.
    ''' </summary>
    Private Sub subSetUSBControlsVisibility(ByRef blnVisible As Boolean)

        btnReadCardID.Visible = blnVisible
        tsmiWriteF1.Visible = blnVisible
        tsmiWriteF2.Visible = blnVisible
        btnReadCardDetails.Visible = blnVisible
        pbDesktopReader.Visible = blnVisible
        gbReadCard.Visible = blnVisible

    End Sub

    Private Sub subSetUSBControlsEnabled(ByRef blnEnabled As Boolean)

        btnReadCardDetails.Enabled = blnEnabled
        btnReadCardID.Enabled = blnEnabled

    End Sub

    ''' <summary>
    ''' Removes the desk-reader nodes with keys "USBDeskReader_5" and "USBDeskReader_4" under
    ''' "My_PC" from the enrollment tree. Any error is ignored.
    ''' </summary>
    Private Sub subRemoveUSBDeskReadersFromBiometryTreeView()

        Try

            If tvEnroll.Nodes.ContainsKey("My_PC") Then

                If tvEnroll.Nodes("My_PC").Nodes.ContainsKey("USBDeskReader_" & CByte(5)) Then
                    tvEnroll.Nodes("My_PC").Nodes.RemoveByKey("USBDeskReader_" & CByte(5))
                End If

                If tvEnroll.Nodes("My_PC").Nodes.ContainsKey("USBDeskReader_" & CByte(4)) Then
                    tvEnroll.Nodes("My_PC").Nodes.RemoveByKey("USBDeskReader_" & CByte(4))
                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Function fnGetCardType() As Byte

        ' The first checked radio button wins; with none checked, the EM code 1 is returned.
        Select Case True
            Case rbEM.Checked
                fnGetCardType = 1
            Case rbMIFARE.Checked
                fnGetCardType = 2
            Case rbHID.Checked
                fnGetCardType = 4
            Case rbAWID.Checked
                fnGetCardType = 8
            Case rbNXT.Checked
                fnGetCardType = 16
            Case Else
                fnGetCardType = 1
        End Select

    End Function

#End Region

#End Region


    ''' <summary>
    ''' Shows the Wiegand-26 breakdown of the typed ID as it is entered. Empty, non-numeric or
    ''' above-UInt32 input shows zeros. Example: 19088743 shows ID 2311527, site 35 and user 17767.
    ''' </summary>
    Private Sub txtId_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtId.TextChanged

        On Error Resume Next

        If txtId.TextLength = 0 OrElse Not IsNumeric(txtId.Text) OrElse CULng(txtId.Text) > UInt32.MaxValue Then
            lblID.Text = "0"
            lblSCode.Text = "0"
            lblUCode.Text = "0"
        Else
            Dim shortib As UInt32 = CType(txtId.Text, UInt32)
            lblID.Text = (shortib And &HFFFFFF).ToString
            lblSCode.Text = ((shortib >> 16) And &HFF).ToString
            lblUCode.Text = (shortib And &HFFFF).ToString
        End If

    End Sub

    Private Sub txtName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress

        ' Setting Handled to True discards the key, so fnCheckNameBoxKeypress decides which
        ' characters reach the name box.
        e.Handled = fnCheckNameBoxKeypress(e.KeyChar)

    End Sub

    Private Sub lblF_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblF0.MouseEnter, lblF6.MouseEnter, lblF9.MouseEnter, lblF8.MouseEnter, lblF7.MouseEnter, lblF5.MouseEnter, lblF4.MouseEnter, lblF3.MouseEnter, lblF2.MouseEnter, lblF1.MouseEnter

        ' Hovering a finger label records its index from the label's Tag. The finger context menu
        ' and WriteFingerToUSB act on this index, so it must be set before they run.
        Dim sndr As Label = TryCast(sender, Label)
        intFinger = CType(sndr.Tag, Integer)

    End Sub

    Private Sub tsmiWriteF1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiWriteF1.Click

        ' Records card slot 1 as the target before the template write starts.
        intPrstForCard = 1
        WriteFingerToUSB()

    End Sub

    Private Sub tsmiWriteF2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiWriteF2.Click

        intPrstForCard = 2
        WriteFingerToUSB()

    End Sub

    Private Sub cmsFinger_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsFinger.Opening

        ' Finds the hovered finger's label by the name "lblF" plus its index. First throws if no
        ' such label exists.
        Dim lblTemp As Label = gbTabBiometry.Controls.Find("lblF" & intFinger.ToString, True).OfType(Of Label).First

        ' Delete is offered only for a finger whose label image is "FingerON".
        tsmiDelete.Visible = (lblTemp.ImageKey = "FingerON")
        ' The check only narrows visibility: once hidden here, the slot-2 item stays hidden until
        ' subSetUSBControlsVisibility shows it again.
        If tsmiWriteF2.Visible Then
            tsmiWriteF2.Visible = (lblTemp.Text <> "201")
        End If

    End Sub

    ''' <summary>
    ''' Drives the enrollment countdown in lblTime. The first tick after a start shows the Tag value
    ''' and switches to 1 s ticks. Later ticks decrement the Tag until it reaches 0 or until Cancel
    ''' marks the label "Stopped". Either way the form returns to the editing state.
    ''' </summary>
    Private Sub tmrEnroll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrEnroll.Tick

        ' The timer is stopped on entry and re-enabled only at the end, so the exits at 0 or on
        ' cancel leave it stopped.
        tmrEnroll.Enabled = False
        Select Case lblTime.Visible
            Case True
                Select Case lblTime.Tag.ToString
                    Case "Started"
                        tmrEnroll.Tag = CInt(tmrEnroll.Tag) - 1
                        Select Case tmrEnroll.Tag.ToString
                            Case "0"
                                lblTime.Visible = False
                                subButtonsVisibility(stButtonPressed.EnrollFingerFinished)
                                If blnAddingUser Then
                                    btnChange.Visible = False
                                    btnDelete.Visible = False
                                End If
                                ' The interval is reset to 1 ms so that the first tick of the next
                                ' enrollment, which only shows the starting number, arrives at
                                ' once.
                                tmrEnroll.Interval = 1
                                Exit Sub
                            Case Else
                                lblTime.Text = tmrEnroll.Tag.ToString
                                lblTime.Refresh()
                        End Select
                    ' Any tag other than "Started" means subButtonsVisibility(stButtonPressed.Cancel) set "Stopped"
                    ' during the count. The countdown then ends early and Cancel stays available.
                    Case Else
                        lblTime.Visible = False
                        subButtonsVisibility(stButtonPressed.EnrollFingerFinished)
                        If blnAddingUser Then
                            btnChange.Visible = False
                            btnDelete.Visible = False
                        End If
                        btnCancel.Visible = True
                        tmrEnroll.Interval = 1
                        Exit Sub
                End Select
            Case False
                lblTime.Visible = True
                lblTime.Tag = "Started"
                lblTime.Text = tmrEnroll.Tag.ToString
                lblTime.Refresh()
                tmrEnroll.Interval = 1000
        End Select
        tmrEnroll.Enabled = True

    End Sub

    ''' <summary>
    ''' Central state switch for the form's buttons and groups, keyed by a stButtonPressed value.
    ''' NewUser and EditExistingUser record PreviousState, and EnrollFingerFinished reads it to
    ''' restore the right button. Errors on any assignment are skipped by On Error Resume Next.
    ''' </summary>
    Private Sub subButtonsVisibility(ByRef ButtonPressed As Byte)

        Dim blnTemp As Boolean = True

        On Error Resume Next

        Select Case ButtonPressed
            Case stButtonPressed.formLoad
                btnNew.Visible = True
                btnCancel.Visible = False
                ' Change and Delete are offered only when the grid has at least one user.
                btnChange.Visible = dgvUsers.RowCount > 0
                btnDelete.Visible = dgvUsers.RowCount > 0
                gbParameters.Enabled = False
                gbTabBasic.Enabled = False
                btnSetFoto.Enabled = False
                btnUnsetFoto.Enabled = False
                btnWebcam.Enabled = False
                gbTabBiometry.Enabled = False
                gbUsersGrid.Enabled = True
                btnFilter.Enabled = True
                ' A red Filter caption marks an active filter, so Clear Filters is enabled only
                ' then.
                btnClearFilters.Enabled = (btnFilter.ForeColor = Color.Red)
            Case stButtonPressed.NewUser
                PreviousState = ButtonPressed
                btnCancel.Visible = True
                btnChange.Visible = False
                btnDelete.Visible = False
                gbParameters.Enabled = True
                gbTabBasic.Enabled = True
                btnSetFoto.Enabled = True
                btnUnsetFoto.Enabled = True
                btnWebcam.Enabled = True
                gbTabBiometry.Enabled = True
                gbUsersGrid.Enabled = False
                btnFilter.Enabled = False
                btnClearFilters.Enabled = False
            Case stButtonPressed.SaveNewUser
                btnCancel.Visible = False
                btnChange.Visible = dgvUsers.RowCount > 0
                btnDelete.Visible = dgvUsers.RowCount > 0
                gbParameters.Enabled = False
                gbTabBasic.Enabled = False
                btnSetFoto.Enabled = False
                btnUnsetFoto.Enabled = False
                btnWebcam.Enabled = False
                gbTabBiometry.Enabled = False
                gbUsersGrid.Enabled = True
                btnFilter.Enabled = True
                btnClearFilters.Enabled = (btnFilter.ForeColor = Color.Red)
            Case stButtonPressed.EditExistingUser
                PreviousState = ButtonPressed
                btnNew.Visible = False
                btnCancel.Visible = True
                btnDelete.Visible = False
                gbParameters.Enabled = True
                gbTabBasic.Enabled = True
                btnSetFoto.Enabled = True
                btnUnsetFoto.Enabled = True
                btnWebcam.Enabled = True
                gbTabBiometry.Enabled = True
                gbUsersGrid.Enabled = False
                btnFilter.Enabled = False
                btnClearFilters.Enabled = False
            Case stButtonPressed.SaveExistingUser
                btnNew.Visible = True
                btnCancel.Visible = False
                btnDelete.Visible = dgvUsers.RowCount > 0
                gbParameters.Enabled = False
                gbTabBasic.Enabled = False
                btnSetFoto.Enabled = False
                btnUnsetFoto.Enabled = False
                btnWebcam.Enabled = False
                gbTabBiometry.Enabled = False
                gbUsersGrid.Enabled = True
                btnFilter.Enabled = True
                btnClearFilters.Enabled = (btnFilter.ForeColor = Color.Red)
            Case stButtonPressed.DeleteUser
                btnDelete.Visible = dgvUsers.RowCount > 0
            ' While the countdown label is visible, Cancel only marks it "Stopped" and restores
            ' the editing state. tmrEnroll_Tick sees the mark on its next tick and ends the
            ' countdown. Otherwise the form returns to browsing.
            Case stButtonPressed.Cancel
                Select Case lblTime.Visible
                    Case blnTemp
                        lblTime.Tag = "Stopped"
                        subButtonsVisibility(stButtonPressed.EnrollFingerFinished)
                    Case Else
                        btnCancel.Visible = False
                        btnNew.Visible = True
                        btnChange.Visible = dgvUsers.RowCount > 0
                        btnDelete.Visible = dgvUsers.RowCount > 0
                        gbParameters.Enabled = False
                        gbTabBasic.Enabled = False
                        btnSetFoto.Enabled = False
                        btnUnsetFoto.Enabled = False
                        btnWebcam.Enabled = False
                        gbTabBiometry.Enabled = False
                        gbUsersGrid.Enabled = True
                        btnFilter.Enabled = True
                        btnClearFilters.Enabled = (btnFilter.ForeColor = Color.Red)
                End Select
            ' During a swipe every editing group and the grid are disabled. Delete and Cancel are
            ' not changed here.
            Case stButtonPressed.EnrollFinger
                btnNew.Visible = False
                btnChange.Visible = False
                gbParameters.Enabled = False
                gbTabBasic.Enabled = False
                btnSetFoto.Enabled = False
                btnUnsetFoto.Enabled = False
                btnWebcam.Enabled = False
                gbTabBiometry.Enabled = False
                gbUsersGrid.Enabled = False
                btnFilter.Enabled = False
                btnClearFilters.Enabled = False
            Case stButtonPressed.EnrollFingerFinished
                ' Restores btnNew or btnChange according to the value PreviousState holds; any
                ' other value restores neither.
                Select Case PreviousState
                    Case 1
                        btnNew.Visible = True
                    Case 4
                        btnChange.Visible = True
                End Select
                btnCancel.Visible = True
                gbParameters.Enabled = True
                gbParameters.Enabled = True
                gbTabBasic.Enabled = True
                btnSetFoto.Enabled = True
                btnUnsetFoto.Enabled = True
                btnWebcam.Enabled = True
                gbTabBiometry.Enabled = True
                gbUsersGrid.Enabled = False
                btnFilter.Enabled = False
                btnClearFilters.Enabled = False
            ' Grid row changes update Change and Delete only while no add or edit is in progress
            ' (Cancel hidden).
            Case stButtonPressed.dgvUsersRowsAddedOrRemoved
                If Not btnCancel.Visible Then
                    btnDelete.Visible = dgvUsers.RowCount > 0
                    btnChange.Visible = dgvUsers.RowCount > 0
                End If
        End Select

    End Sub

    Private Sub pbDesktopReader_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbDesktopReader.Click

        ' The picture box's Tag holds the reader status text; clicking shows it as an info
        ' notification when set.
        If Not IsNothing(pbDesktopReader.Tag) Then
            gimgIcon = My.Resources.Client_Icon_Info
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = pbDesktopReader.Tag.ToString
            NotificationStyle = 3
            Dim frmNot As New frmNotification
            frmNot.Show(Me)
        End If

    End Sub

#Region " Slika od web-kamera "

    Private Sub btnWebcam_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnWebcam.Click

        Dim frmTemp As New frmCamera
        ' Opens the camera form modally, so this form waits until it closes.
        frmTemp.ShowDialog()

    End Sub

#End Region

#Region " picFoto Context Menu "


    ''' <summary>
    ''' Copy and Save need a photo. Paste also needs editing to be enabled (btnSetFoto enabled) and
    ''' an image on the clipboard.
    ''' </summary>
    Private Sub cmsImage_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsImage.Opening

        Dim blnImageExists As Boolean = (picFoto.Image IsNot Nothing)
        tsmiCopyImage.Enabled = blnImageExists
        tsmiSaveImageToFile.Enabled = blnImageExists
        tsmiPasteImage.Enabled = (btnSetFoto.Enabled AndAlso Clipboard.ContainsImage())

    End Sub

    Private Sub tsmiCopyImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiCopyImage.Click

        Try
            ' Clipboard errors are ignored, so a failed copy is silent.
            Clipboard.SetImage(picFoto.Image)
        Catch

        End Try

    End Sub

    Private Sub tsmiPasteImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiPasteImage.Click

        Try
            If Clipboard.ContainsImage Then
                ' subInsertImageToUser receives the clipboard image; errors are shown in a message
                ' box.
                Call subInsertImageToUser(Clipboard.GetImage)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub tsmiSaveImageToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSaveImageToFile.Click

        Try
            If Not IsNothing(picFoto.Image) Then
                ' The user's name is offered as the default file name.
                sfdSaveImage.FileName = txtName.Text
                If sfdSaveImage.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Using outStream As New FileStream(sfdSaveImage.FileName, FileMode.Create, FileAccess.Write, FileShare.Read)
                        ' The image is always written as JPEG, whatever extension the user picks;
                        ' FileShare.Read lets other readers open the file while it is written.
                        picFoto.Image.Save(outStream, Imaging.ImageFormat.Jpeg)
                    End Using
                End If
                ' This runs even when the dialog is cancelled, so the next dialog opens in the
                ' folder of the last chosen or default name.
                sfdSaveImage.InitialDirectory = Path.GetDirectoryName(sfdSaveImage.FileName)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

#End Region


End Class
