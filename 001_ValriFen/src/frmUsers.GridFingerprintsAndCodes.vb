' Handles the users form's grid selection, photo, fingerprint, ID and USB reader events. Selecting
' a grid row copies that user's DataRow into rowUserSelected and rowShadow and fills the text
' boxes, photo and the ten finger labels; arrFingers and arrFingersQuality carry the templates and
' qualities that the other handlers edit. Server requests are built in the shared
' glistMessageForServer list and sent with frmKomunikacija.fnSendCommandToServer, and results are
' shown through notification globals set before frmNotification is created. The desk reader is
' found by polling with tmrFindHid until FindTheHid succeeds, and OnDeviceChange tears the handles
' down on removal so that polling starts again.
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.Text

Partial Public Class frmUsers
    Inherits System.Windows.Forms.Form

#Region "Buttons"
    Private Sub btnRenewAccess_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'SEND USER TO SEVER FOR PERMIT RENEWAL

        On Error Resume Next

        ' The shared list is cleared first so that no bytes from an earlier command lead this
        ' message.
        glistMessageForServer.Clear()
        glistMessageForServer.Add(115)
        glistMessageForServer.Add(ProtokolServera.RenewAccess_SendUserForRenewal)

        ' rowShadow is replaced by a blank row of the users table carrying only RedBr and
        ' AccessLevel, so the server receives just what renewal needs and every other column goes
        ' as DBNull; dgvUsers_CellEnter later overwrites this same row with the full selection.
        rowShadow = gdtUsers.NewRow

        For Each coloumn As DataColumn In gdtUsers.Columns
            Select Case coloumn.ColumnName
                Case "RedBr", "AccessLevel"
                    rowShadow(coloumn.ColumnName) = rowUserSelected(coloumn.ColumnName)
                Case Else
                    rowShadow(coloumn.ColumnName) = System.DBNull.Value
            End Select
        Next

        Dim bNewBuffer() As Byte
        bNewBuffer = fnSerializeAndCompressDATAROW(rowShadow)

        ' If serialization yields Nothing, nothing is sent and no notification appears.
        If IsNothing(bNewBuffer) = False Then
            ' The payload length is written as two bytes, low byte first: a 300-byte buffer gives
            ' 44 then 1.
            glistMessageForServer.Add(bNewBuffer.Count And 255)
            glistMessageForServer.Add((bNewBuffer.Count >> 8) And 255)
            glistMessageForServer.AddRange(bNewBuffer)

            ' On success the notification closes by itself and offers only a close button; on
            ' failure it stays open with no buttons.
            If frmKomunikacija.fnSendCommandToServer() Then
                gimgIcon = My.Resources.Client_Icon_Info
                gblnNotificationAutomaticallyCloses = True
                gstrNotificationText = My.Resources.RequestSent
                NotificationStyle = frmNotification.eNotificationStyle.OnlyClose
                Dim frm = New frmNotification()
                frm.Show()
            Else
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                NotificationStyle = frmNotification.eNotificationStyle.NoButtons
                Dim frm = New frmNotification()
                frm.Show()
            End If
        End If

    End Sub
    Private Sub btnSetFoto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetFoto.Click
        Try
            If ofdFoto.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Using disposes the loaded image once it has been scaled into a new bitmap, so
                ' the file is released and picFoto keeps only the copy; any error is swallowed.
                Using imgSource As Image = Image.FromFile(ofdFoto.FileName)
                    subInsertImageToUser(imgSource)
                End Using
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Scales the image to fit a 124 by 148 box, keeping its aspect ratio and never enlarging it.
    ''' For 400x200 the height branch gives 296x148, the width still exceeds 124, so it rescales to
    ''' 124x62; a 296x296 image ends as 124x124.
    ''' </summary>
    Friend Sub subInsertImageToUser(ByVal bm As Image)
        Try
            Dim wLock As Double
            Dim hLock As Double

            If bm.Height > 148 Then
                hLock = bm.Height / 148
                wLock = bm.Width / hLock
                hLock = 148
                If wLock > 124 Then
                    wLock = bm.Width / 124
                    hLock = bm.Height / wLock
                    wLock = 124
                End If
            ElseIf bm.Width > 124 Then
                wLock = bm.Width / 124
                hLock = bm.Height / wLock
                wLock = 124
                If hLock > 148 Then
                    hLock = bm.Height / 148
                    wLock = bm.Width / hLock
                    hLock = 148
                End If
            Else
                wLock = bm.Width
                hLock = bm.Height
            End If

            ' Integer rounding of the scaled sizes happens here; a source under 124x148 is copied
            ' at its own size.
            Dim bmLocked = New Bitmap(CInt(wLock), CInt(hLock))
            Dim grLocked As Graphics = Graphics.FromImage(bmLocked)
            grLocked.DrawImage(bm, 0, 0, bmLocked.Width, bmLocked.Height)
            grLocked.Dispose()

            Me.picFoto.Image = bmLocked
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

#Region "DataGridView"

    ''' <summary>
    ''' Loads the current grid row into the detail controls and fingerprint arrays; it ignores
    ''' sender and e, so btnCancel_Click calls it directly to discard edits. On Error Resume Next
    ''' means a failing step is skipped and the rest still runs.
    ''' </summary>
    Private Sub dgvUsers_CellEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUsers.CellEnter
        On Error Resume Next
        If blnFormLoaded = False Then Exit Sub
        ' With an empty grid only the visible fields are cleared; arrays and rowShadow keep their
        ' previous contents.
        If dgvUsers.Rows.Count = 0 Then
            cbDepartment.Text = ""
            picFoto.Image = Nothing
            cbAL.Text = ""
            txtName.Clear()
            Exit Sub
        End If

        ' Each grid row's Tag holds the user's primary key, which Rows.Find needs.
        rowUserSelected = gdtUsers.Rows.Find(CInt(dgvUsers.CurrentRow.Tag))
        ' rowShadow must already exist; its values are replaced, not the row object.
        rowShadow.ItemArray = rowUserSelected.ItemArray

        Dim rowAL As DataRow = gdtAL.Rows.Find(CInt(rowUserSelected("AccessLevel")))
        Dim rowOdj As DataRow = gdtDepartments.Rows.Find(CInt(rowUserSelected("Department")))

        'ACCESS LEVEL, DEPARTMENT
        txtName.Text = rowUserSelected("Name").ToString
        txtId.Text = rowUserSelected("ID").ToString
        ' Pads the key code to eight digits and keeps the last KeyLenght of them: 12345 with
        ' KeyLenght 5 gives "00012345", taken from position 4 as "12345"; with KeyLenght 4 it
        ' gives "2345".
        txtKeycode.Text = Mid(Format(CInt(rowUserSelected("Key_Code")), "00000000"), 9 - CInt(gdtSistem.Select("Parameter = 'KeyLenght'").First.Item("Value1")))

        If txtId.Text.Length = 0 Then txtId.Text = "0"

        ' The ID splits into a high 16-bit site code and low 16-bit user code: 131077 gives site 2
        ' and user 5.
        txtSiteCode.Text = (CUInt(txtId.Text) >> 16).ToString
        txtUserCode.Text = (CUInt(txtId.Text) And &HFFFF).ToString

        If rowOdj Is Nothing Then
            cbDepartment.Text = ""
        Else
            cbDepartment.Text = rowOdj.Item("Name").ToString
        End If

        ' Access levels 1 and 2 get fixed captions from resources; any other value is looked up in
        ' gdtAL and shows empty when not found.
        Select Case CInt(rowUserSelected("AccessLevel"))
            Case 1
                cbAL.Text = My.Resources.ALUnlimited
            Case 2
                cbAL.Text = My.Resources.ALNoAccess
            Case Else
                If rowAL Is Nothing Then
                    cbAL.Text = ""
                Else
                    cbAL.Text = rowAL.Item("Name").ToString
                End If
        End Select

        dtpStart.Value = rowUserSelected("Start")
        dtpEnd.Value = rowUserSelected("Stop")

        'FOTO
        If IsNothing(rowUserSelected("Foto")) OrElse IsDBNull(rowUserSelected("Foto")) Then
            picFoto.Image = Nothing
        Else
            picFoto.Image = fnImageFromBytes(rowUserSelected("Foto"))
        End If

        'FINGERPRINTS
        If btnNew.Text = My.Resources.Save Then Exit Sub
        ' Both search boxes stay disabled while the ten finger slots are reloaded and are turned
        ' back on afterwards.
        cboxSearch.Enabled = False
        cboxSearchByID.Enabled = False
        subClearFingerprints()

        For X = 0 To 9
            Q = "lblF" + X.ToString
            With gbTabBiometry.Controls.Find(Q, True).OfType(Of Label).First
                .Text = rowUserSelected("Q" + X.ToString).ToString
                ' A stored quality of "0" marks an empty slot, which gets garrNoFinger instead of
                ' the row's F column.
                If .Text = "0" Then
                    .ImageKey = "FingerOFF"
                    arrFingersQuality(X) = 0
                    arrFingers(X) = garrNoFinger
                Else
                    .ImageKey = "FingerON"
                    arrFingersQuality(X) = CByte(CInt(.Text))
                    arrFingers(X) = rowUserSelected("F" + X.ToString)
                End If
            End With
        Next
        cboxSearch.Enabled = True
        cboxSearchByID.Enabled = True

    End Sub

    Private Sub dgvUsers_RowsAdded(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles dgvUsers.RowsAdded
        If blnFormLoaded Then subButtonsVisibility(stButtonPressed.dgvUsersRowsAddedOrRemoved)
    End Sub

    Private Sub dgvUsers_RowsRemoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles dgvUsers.RowsRemoved
        If blnFormLoaded Then subButtonsVisibility(stButtonPressed.dgvUsersRowsAddedOrRemoved)
    End Sub

#End Region

    ''' <summary>
    ''' When lblTime is visible, the behaviour depends on the selected reader node: reader 4 also
    ''' cancels the running enrollment, reader 5 only hides the button, and any other node restores
    ''' the buttons and re-enables the USB controls.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Select Case lblTime.Visible
            Case True
                Select Case tvEnroll.SelectedNode.Name
                    Case "USBDeskReader_" & CByte(4)
                        btnCancel.Visible = False
                        Application.DoEvents()
                        subCancelEnroll()
                    Case "USBDeskReader_" & CByte(5)
                        btnCancel.Visible = False
                    Case Else
                        subButtonsVisibility(stButtonPressed.Cancel)
                        subSetUSBControlsEnabled(True)
                End Select
            Case False
                ' Otherwise an add or edit is abandoned: captions revert, all qualities go to 0,
                ' and the selected user is reloaded from the table.
                blnAddingUser = False
                If btnNew.Text = My.Resources.SaveUser Then
                    btnNew.Text = My.Resources.NewUser
                ElseIf btnChange.Text = My.Resources.Save Then
                    btnChange.Text = My.Resources.Edit
                End If
                subButtonsVisibility(stButtonPressed.Cancel)
                For X = 0 To 9 : arrFingersQuality(X) = 0 : Next
                dgvUsers_CellEnter(Nothing, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Selects the first grid row whose first column equals the chosen text.
    ''' </summary>
    Private Sub cboxSearch_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboxSearch.SelectedIndexChanged
        If dgvUsers.Rows.Count > 0 Then
            For X = 0 To dgvUsers.Rows.Count - 1
                If dgvUsers(0, X).Value.ToString = cboxSearch.Text Then
                    dgvUsers.CurrentCell = dgvUsers(0, X)
                    Exit Sub
                End If
            Next
        End If
    End Sub

    Private Sub cboxSearchByID_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboxSearchByID.SelectedIndexChanged
        If dgvUsers.Rows.Count = 0 Then Exit Sub

        ' The user is found by ID, but the grid is matched by name, so if names repeat the first
        ' grid row with that name is selected.
        Dim dr As DataRow = gdtUsers.Select("ID = " & cboxSearchByID.Text).FirstOrDefault
        If IsNothing(dr) Then Exit Sub

        For X = 0 To dgvUsers.Rows.Count - 1
            If dgvUsers(0, X).Value.ToString = dr.Item("Name").ToString Then
                dgvUsers.CurrentCell = dgvUsers(0, X)
                Exit Sub
            End If
        Next

    End Sub

    Private Sub btnUnsetFoto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnsetFoto.Click
        picFoto.Image = Nothing
    End Sub

#Region "FINGERPRINTS"
    Private Sub tsmiDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDelete.Click
        subDeleteFinger(intFinger)
    End Sub

    Private Sub tsmiDelete_All_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDelete_All.Click
        For X = 0 To 9
            subDeleteFinger(X)
        Next
    End Sub

    ''' <summary>
    ''' The quality entry is set to 1 while the label shows "0" with the off image; arrFingers is
    ''' not changed here.
    ''' </summary>
    Private Sub subDeleteFinger(ByVal finger As Integer)
        arrFingersQuality(finger) = 1
        Q = "lblF" + finger.ToString

        With gbTabBiometry.Controls.Find(Q, True).OfType(Of Label).First
            .Text = "0"
            .ImageKey = "FingerOFF"
        End With
    End Sub
    ''' <summary>
    ''' The selected tree node decides where a template comes from: the BioDesk scanner in-process,
    ''' a USB desk reader, or a reader known to the server.
    ''' </summary>
    Private Sub tsmiEnroll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiEnroll.Click

        On Error Resume Next

        If IsNothing(tvEnroll.SelectedNode) Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.SelectReaderToEnroll
            NotificationStyle = frmNotification.eNotificationStyle.NoButtons
            Dim frm = New frmNotification()
            frm.Show()
            Exit Sub
        End If

        Dim msg(MAX_TEMPLATE_SIZE - 1) As Byte

        Select Case tvEnroll.SelectedNode.Name
            Case "BioDesk"
                subButtonsVisibility(stButtonPressed.EnrollFinger)
                ' The capture buffer is cleared before a single image is taken and a template is
                ' extracted into msg.
                ufs_res = Scanner.ClearCaptureImageBuffer()
                ufs_res = Scanner.CaptureSingleImage()

                Dim num_tries As Integer = 0
                Dim FingerQuality As Integer = 0

                ufs_res = Scanner.Extract(msg, num_tries, FingerQuality)

                If ufs_res = 0 Then 'ufs_res = UFS_OK
                    ' A result of 0 is success; even then the template is kept only when its first
                    ' byte is one of the three values listed.
                    Select Case msg(0)
                        Case &H44, &H45, &H46
                            arrFingers(intFinger) = msg
                            arrFingersQuality(intFinger) = FingerQuality
                            With Me.Controls.Find("lblF" + intFinger.ToString, True).OfType(Of Label).First
                                .Text = FingerQuality.ToString
                                If FingerQuality = 0 Then
                                    .ImageKey = "FingerOFF"
                                Else
                                    .ImageKey = "FingerON"
                                End If
                            End With
                    End Select
                End If
                subButtonsVisibility(stButtonPressed.EnrollFingerFinished)
            Case "USBDeskReader_" & CByte(5)
                subEnrollFingerFromUSBDeskReader(CByte(5))
            Case "USBDeskReader_" & CByte(4)
                subEnrollFingerFromUSBDeskReader(CByte(4))
            Case Else

                ' Top-level nodes are not readers, so a reader at level 1 or deeper must be
                ' chosen.
                If tvEnroll.SelectedNode.Level < 1 Then
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.SelectReaderToEnroll
                    NotificationStyle = frmNotification.eNotificationStyle.NoButtons
                    Dim frm = New frmNotification()
                    frm.Show()
                    Exit Sub
                End If

                subButtonsVisibility(stButtonPressed.EnrollFinger)

                ' The node name is the reader's key in gdtReaders and its parent's name is sent as
                ' a second integer.
                Dim drTemp As DataRow = gdtReaders.Rows.Find(CInt(tvEnroll.SelectedNode.Name))
                If drTemp IsNot Nothing Then
                    ' Message layout: a lead byte of 4, the Bio_Enroll command, four bytes of
                    ' RedBr, four bytes of the parent id, four bytes of the user id (all zeros
                    ' when the grid is empty), and one byte for the finger index, with integers in
                    ' BitConverter machine byte order.
                    glistMessageForServer.Clear()
                    glistMessageForServer.Add(4)
                    glistMessageForServer.Add(ProtokolClienta.Bio_Enroll)
                    glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(drTemp.Item("RedBr"))))
                    glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(tvEnroll.SelectedNode.Parent.Name)))
                    If dgvUsers.RowCount = 0 Then
                        glistMessageForServer.Add(0)
                        glistMessageForServer.Add(0)
                        glistMessageForServer.Add(0)
                        glistMessageForServer.Add(0)
                    Else
                        glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(dgvUsers.CurrentRow.Tag)))
                    End If
                    glistMessageForServer.Add(intFinger)

                    If frmKomunikacija.fnSendCommandToServer() = False Then
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                        NotificationStyle = frmNotification.eNotificationStyle.NoButtons
                        Dim frm = New frmNotification()
                        frm.Show()
                        Exit Sub
                    End If

                    ' The request only starts enrollment; the handler ends after storing 30 in
                    ' tmrEnroll's Tag and enabling the timer.
                    tmrEnroll.Tag = 30
                    tmrEnroll.Enabled = True
                End If

                lblMessage.Text = ""
        End Select

    End Sub


    ''' <summary>
    ''' Column 1 of the grid holds the check box that this handler and btnClear_All set for every
    ''' row.
    ''' </summary>
    Private Sub btnSelect_All_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect_All.Click
        If dgvUsers.Rows.Count = 0 Then Exit Sub
        For intRow As Integer = 0 To dgvUsers.Rows.Count - 1
            dgvUsers(1, intRow).Value = True
        Next
    End Sub


    Private Sub btnClear_All_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear_All.Click
        If dgvUsers.Rows.Count = 0 Then Exit Sub
        For intRow As Integer = 0 To dgvUsers.Rows.Count - 1
            dgvUsers(1, intRow).Value = False
        Next
    End Sub

#End Region

#Region "ID-Keycode-Site-User"

    ''' <summary>
    ''' Only the digits 0 to 9 (codes 48 to 57) and backspace (8) reach the four numeric boxes;
    ''' every other key is swallowed.
    ''' </summary>
    Private Sub txtId_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtId.KeyPress, txtKeycode.KeyPress, txtSiteCode.KeyPress, txtUserCode.KeyPress
        X = AscW(e.KeyChar)
        e.Handled = Not (X > 47 And X < 58) AndAlso Not (X = 8)
    End Sub

    Private Sub txtId_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtId.KeyUp
        If txtId.TextLength = 0 Then Exit Sub
        ' Values above the UInt32 maximum leave the site and user boxes unchanged; a failed
        ' conversion drops the last typed character.
        If CLng(txtId.Text) > 4294967295UL Then Exit Sub
        Try
            txtSiteCode.Text = (CUInt(txtId.Text) >> 16).ToString
            txtUserCode.Text = (CUInt(txtId.Text) And &HFFFF).ToString
        Catch ex As Exception
            txtId.Text = Mid(txtId.Text, 1, txtId.TextLength - 1)
        End Try
    End Sub

    Private Sub txtSiteCode_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSiteCode.KeyUp
        If txtSiteCode.TextLength = 0 Then Exit Sub
        ' A site code above 65535 resets to 0, and an empty user code counts as 0, before the ID
        ' is rebuilt as site times 65536 plus user: site 2, user 5 gives 131077.
        If CInt(txtSiteCode.Text) > &HFFFF Then txtSiteCode.Text = "0"
        If txtUserCode.TextLength = 0 Then txtUserCode.Text = "0"
        txtId.Text = (CUInt(txtSiteCode.Text) * 65536 + CUInt(txtUserCode.Text)).ToString
    End Sub

    Private Sub txtUserCode_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtUserCode.KeyUp
        If txtUserCode.TextLength = 0 Then Exit Sub
        If CInt(txtUserCode.Text) > &HFFFF Then txtUserCode.Text = "0"
        If txtSiteCode.TextLength = 0 Then txtSiteCode.Text = "0"
        txtId.Text = (CUInt(txtSiteCode.Text) * 65536 + CUInt(txtUserCode.Text)).ToString
    End Sub

    Private Sub txtId_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtId.Leave
        ' On leaving, an empty, non-numeric or out-of-range ID becomes 0 and the site and user
        ' boxes are derived from it again.
        If txtId.TextLength = 0 OrElse Not IsNumeric(txtId.Text) OrElse CLng(txtId.Text) > 4294967295UL Then txtId.Text = "0"
        txtSiteCode.Text = (CUInt(txtId.Text) >> 16).ToString
        txtUserCode.Text = (CUInt(txtId.Text) And &HFFFF).ToString
    End Sub

    Private Sub txtSiteCode_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSiteCode.Leave
        ' Non-numeric or too large site codes fall back to 0 before the ID is recomposed from both
        ' halves.
        If txtSiteCode.TextLength = 0 Or Not IsNumeric(txtSiteCode.Text) Then txtSiteCode.Text = "0"
        If CInt(txtSiteCode.Text) > &HFFFF Then txtSiteCode.Text = "0"
        txtId.Text = (CUInt(txtSiteCode.Text) * 65536 + CUInt(txtUserCode.Text)).ToString
    End Sub

    Private Sub txtUserCode_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUserCode.Leave
        ' The user code is normalised to the range 0 to 65535 the same way before the ID is
        ' rebuilt.
        If txtUserCode.TextLength = 0 Or Not IsNumeric(txtUserCode.Text) Then txtUserCode.Text = "0"
        If CInt(txtUserCode.Text) > &HFFFF Then txtUserCode.Text = "0"
        txtId.Text = (CUInt(txtSiteCode.Text) * 65536 + CUInt(txtUserCode.Text)).ToString
    End Sub

#End Region

#Region "USB Reader"

    ''' <summary>
    ''' Reacts only to notifications for the stored device path: one code shows the USB controls,
    ''' the other hides them, removes the desk reader nodes, closes the three handles, stops
    ''' notifications and restarts tmrFindHid to search again.
    ''' </summary>
    Friend Sub OnDeviceChange(ByVal m As Message)
        Try
            If (m.WParam.ToInt32() = &H8000) Then
                If MyDeviceManagement.DeviceNameMatch(m, myDevicePathName) Then
                    subSetUSBControlsVisibility(True)
                End If
            ElseIf (m.WParam.ToInt32() = &H8004) Then
                If MyDeviceManagement.DeviceNameMatch(m, myDevicePathName) Then
                    subSetUSBControlsVisibility(False)
                    subRemoveUSBDeskReadersFromBiometryTreeView()
                    myDeviceDetected = False
                    If Not (hidHandle Is Nothing) Then
                        If Not (hidHandle.IsInvalid) Then
                            hidHandle.Close()
                        End If
                    End If
                    If Not (readHandle Is Nothing) Then
                        If Not (readHandle.IsInvalid) Then
                            readHandle.Close()
                        End If
                    End If
                    If Not (writeHandle Is Nothing) Then
                        If Not (writeHandle.IsInvalid) Then
                            writeHandle.Close()
                        End If
                    End If
                    MyDeviceManagement.StopReceivingDeviceNotifications(deviceNotificationHandle)
                    tmrFindHid.Enabled = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Walks up to 128 HID device paths, opening each with no access just to read its attributes,
    ''' and stops at the first one whose vendor and product IDs equal the constants below.
    ''' Non-matching devices are closed and hide the USB controls.
    ''' </summary>
    Private Function FindTheHid() As Boolean
        Dim devicePathName(127) As String
        Dim hidGuid As Guid
        Dim deviceIndex As Integer
        Dim MY_PID As Integer = 63895
        Dim MY_VID As Integer = 1240

        Try
            myDeviceDetected = False

            HidD_GetHidGuid(hidGuid)

            If MyDeviceManagement.FindDeviceFromGuid(hidGuid, devicePathName) Then

                deviceIndex = 0

                Do
                    hidHandle = HID_FileIO.CreateFile(devicePathName(deviceIndex), 0UI, FileShare.Read Or FileShare.Write, System.IntPtr.Zero, System.IO.FileMode.Open, 0, 0)

                    If Not (hidHandle.IsInvalid) Then
                        hidUSBCSN.DeviceAttributes.Size = Marshal.SizeOf(hidUSBCSN.DeviceAttributes)

                        If (HidD_GetAttributes(hidHandle, hidUSBCSN.DeviceAttributes)) Then
                            If hidUSBCSN.DeviceAttributes.VendorID = MY_VID And hidUSBCSN.DeviceAttributes.ProductID = MY_PID Then
                                myDeviceDetected = True
                                myDevicePathName = devicePathName(deviceIndex)
                            Else
                                subSetUSBControlsVisibility(False)
                                myDeviceDetected = False
                                hidHandle.Close()
                            End If
                        Else
                            myDeviceDetected = False
                            myDeviceDetected = False
                            hidHandle.Close()
                        End If
                    End If
                    deviceIndex = deviceIndex + 1
                Loop Until myDeviceDetected Or deviceIndex = devicePathName.Length
            End If

            If myDeviceDetected Then

                ' Device notifications are registered for the matched path so that OnDeviceChange
                ' can later detect its removal.
                Dim result As Boolean = MyDeviceManagement.RegisterForDeviceNotifications(myDevicePathName,
                                                                                          Handle,
                                                                                          hidGuid,
                                                                                          deviceNotificationHandle)

                hidUSBCSN.Capabilities = hidUSBCSN.GetDeviceCapabilities(hidHandle)

                If (result) Then
                    hidUsage = hidUSBCSN.GetHidUsage(hidUSBCSN.Capabilities)

                    ' A separate read handle and write handle are opened on the matched path; if
                    ' the read handle cannot be opened, exclusiveAccess is set and no write handle
                    ' is made, otherwise pending input is flushed.
                    readHandle = HID_FileIO.CreateFile(myDevicePathName, &H80000000UI, FileShare.Read Or FileShare.Write, IntPtr.Zero, FileMode.Open, &H40000000, 0)

                    If (readHandle.IsInvalid) Then
                        exclusiveAccess = True
                    Else
                        writeHandle = HID_FileIO.CreateFile(myDevicePathName, &H40000000UI, FileShare.Read Or FileShare.Write, IntPtr.Zero, FileMode.Open, 0, 0)
                        hidUSBCSN.FlushQueue(readHandle)
                    End If
                End If
                subGetProductCode()

            Else
                subSetUSBControlsVisibility(False)
            End If

            ' An exception skips the return, so the function yields False and polling continues.
            Return myDeviceDetected

        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' The timer is stopped during the search and re-enabled only when no device was found, so
    ''' ticks cannot overlap.
    ''' </summary>
    Private Sub tmrFindHid_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrFindHid.Tick
        tmrFindHid.Enabled = False
        Try
            tmrFindHid.Enabled = Not FindTheHid()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stops notifications only when a device had been registered, then marks it missing.
    ''' </summary>
    Private Sub DeviceHasChanged()
        Try
            If (myDeviceDetected) Then
                MyDeviceManagement.StopReceivingDeviceNotifications(deviceNotificationHandle)
            End If
            myDeviceDetected = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Completes an asynchronous read through the delegate kept in AsyncState; a filled buffer goes
    ''' to MyMarshalToForm as "Input", and "EnableCmdOnce" is sent whether or not data arrived.
    ''' </summary>
    Private Sub GetInputReportData(ByVal ar As IAsyncResult)
        Dim inputReportBuffer As Byte() = Nothing
        Dim asyncDelegate As ReadInputReportDelegate
        Dim bytesRead As Boolean = False
        Try
            asyncDelegate = DirectCast(ar.AsyncState, ReadInputReportDelegate)
            asyncDelegate.EndInvoke(myDeviceDetected, inputReportBuffer, bytesRead, ar)

            If ar.IsCompleted And bytesRead Then
                MyMarshalToForm("Input", inputReportBuffer)
            End If
            MyMarshalToForm("EnableCmdOnce", Nothing)
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
