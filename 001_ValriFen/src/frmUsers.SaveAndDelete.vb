' The users window's own buttons: New/Save user (115/1, the whole row), Edit/Save (115/2, the unchanged columns
' DBNull) and Delete user (115/3, RedBr after the q101 question). The server echoes each to every client
' (frmKomunikacija.subObrabotiUser), which updates gdtUsers, the grid and the title.
Partial Public Class frmUsers
    Inherits System.Windows.Forms.Form

    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        If btnNew.Text <> My.Resources.SaveUser Then
            blnAddingUser = True
            btnNew.Text = My.Resources.SaveUser
            subButtonsVisibility(stButtonPressed.NewUser)
            txtName.Clear()
            txtKeycode.Clear()
            txtId.Text = "0"
            txtId_Leave(Nothing, Nothing)
            If cbAL.Items.Count > 0 Then cbAL.SelectedIndex = 0
            If cbDepartment.Items.Count > 0 Then cbDepartment.SelectedIndex = 0
            dtpStart.Value = Today
            dtpEnd.Value = Today
            picFoto.Image = Nothing
            subClearFingerprints()
            For X = 0 To 9
                arrFingersQuality(X) = 0
                arrFingers(X) = garrNoFinger
            Next
            Me.ActiveControl = txtName
        Else
            Dim rowNew As DataRow = gdtUsers.NewRow
            If Not fnUserFromForm(rowNew, 0) Then Exit Sub
            rowNew("RedBr") = 0
            subSendUser(1, rowNew)
            blnAddingUser = False
            btnNew.Text = My.Resources.NewUser
            subButtonsVisibility(stButtonPressed.SaveNewUser)
        End If
    End Sub

    Private Sub btnChange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChange.Click
        If dgvUsers.RowCount = 0 OrElse IsNothing(rowUserSelected) Then Exit Sub
        If btnChange.Text <> My.Resources.Save Then
            blnAddingUser = False
            btnChange.Text = My.Resources.Save
            subButtonsVisibility(stButtonPressed.EditExistingUser)
            Me.ActiveControl = txtName
        Else
            rowShadow.ItemArray = rowUserSelected.ItemArray
            If Not fnUserFromForm(rowShadow, CInt(rowUserSelected("RedBr"))) Then Exit Sub
            If fnHasChangesInDATAROW_PutNULLs(rowUserSelected, rowShadow) Then
                subSendUser(2, rowShadow)
            Else
                subShowNotice(My.Resources.Client_Icon_Info, My.Resources.NoChangesDone, 0)
            End If
            btnChange.Text = My.Resources.Edit
            subButtonsVisibility(stButtonPressed.SaveExistingUser)
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If dgvUsers.RowCount = 0 Then Exit Sub
        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = dgvUsers.CurrentRow.Cells(0).Value.ToString & vbNewLine & My.Resources.q101
        NotificationStyle = 1
        Dim frmQ As New frmNotification
        If frmQ.ShowDialog(Me) <> Windows.Forms.DialogResult.Yes Then Exit Sub
        glistMessageForServer.Clear()
        glistMessageForServer.Add(115)
        glistMessageForServer.Add(3)
        glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(dgvUsers.CurrentRow.Tag)))
        If Not frmKomunikacija.fnSendCommandToServer() Then
            subShowNotice(My.Resources.Client_Icon_Exclamation, My.Resources.ServerConnection_DisconectedFromServer, 3)
        End If
        subButtonsVisibility(stButtonPressed.DeleteUser)
    End Sub

    ''' <summary>
    ''' Puts what the form shows into rowUser, as frmImport's fnUsers_IMPORT builds a users row. False, after its
    ''' notice, when the name is empty or another user (not intRedBr) has this name or ID: the server would refuse it.
    ''' </summary>
    Private Function fnUserFromForm(ByVal rowUser As DataRow, ByVal intRedBr As Integer) As Boolean
        For Each ctl As Control In New Control() {txtName, cbAL, cbDepartment}
            If ctl.Text.Length = 0 Then
                Me.ActiveControl = ctl
                Return False
            End If
        Next
        txtId_Leave(Nothing, Nothing)
        Dim rowOther As DataRow = gdtUsers.Select("Name = '" & txtName.Text.Replace("'", "''") & "' AND RedBr <> " & intRedBr).FirstOrDefault
        If Not IsNothing(rowOther) Then
            subShowNotice(My.Resources.Client_Icon_Exclamation, My.Resources.UserNameExists, 3)
            Return False
        End If
        rowOther = gdtUsers.Select("ID = " & txtId.Text & " AND RedBr <> " & intRedBr).FirstOrDefault
        If Not IsNothing(rowOther) Then
            subShowNotice(My.Resources.Client_Icon_Exclamation, My.Resources.IDAlreadyBelongsTo & " " & rowOther("Name").ToString, 3)
            Return False
        End If
        rowUser("Name") = txtName.Text
        rowUser("ID") = CUInt(txtId.Text)
        rowUser("Key_Code") = CInt(Val(txtKeycode.Text))
        ' the combo boxes were filled in the tables' row order (frmUsers_Load)
        rowUser("AccessLevel") = gdtAL.Rows(cbAL.SelectedIndex)("RedBr")
        rowUser("Department") = gdtDepartments.Rows(cbDepartment.SelectedIndex)("RedBr")
        rowUser("Start") = dtpStart.Value
        rowUser("Stop") = dtpEnd.Value
        ' a JPEG saved again is not the same bytes: a photo shown as it was loaded keeps its stored bytes
        Dim arrFoto() As Byte = fnFotoBytes(picFoto.Image)
        If intRedBr = 0 OrElse Not StructuralComparisons.StructuralEqualityComparer.Equals(arrFoto, fnFotoBytes(fnImageFromBytes(rowUser("Foto")))) Then
            rowUser("Foto") = arrFoto
        End If
        ' quality 1 marks a finger deleted in the form (subDeleteFinger); 0 none
        For X = 0 To 9
            rowUser("Q" & X.ToString) = If(arrFingersQuality(X) > 1, arrFingersQuality(X), 0)
            rowUser("F" & X.ToString) = If(arrFingersQuality(X) > 1, arrFingers(X), garrNoFinger)
        Next
        Return True
    End Function

    ' no photo is no bytes: DBNull in a 115/2 row would mean "unchanged"
    Private Function fnFotoBytes(ByVal img As Image) As Byte()
        If IsNothing(img) Then Return New Byte() {}
        Using ms As New IO.MemoryStream
            img.Save(ms, Imaging.ImageFormat.Jpeg)
            Return ms.ToArray
        End Using
    End Function

    Private Sub subSendUser(ByVal bytCommand As Byte, ByVal rowUser As DataRow)
        glistMessageForServer.Clear()
        glistMessageForServer.Add(115)
        glistMessageForServer.Add(bytCommand)
        Dim arrRow() As Byte = fnSerializeAndCompressDATAROW(rowUser)
        ' the length goes as two bytes, low byte first
        glistMessageForServer.Add(arrRow.Count And 255)
        glistMessageForServer.Add((arrRow.Count >> 8) And 255)
        glistMessageForServer.AddRange(arrRow)
        If Not frmKomunikacija.fnSendCommandToServer() Then
            subShowNotice(My.Resources.Client_Icon_Exclamation, My.Resources.ServerConnection_DisconectedFromServer, 3)
        End If
    End Sub

    Private Sub subShowNotice(ByVal imgIcon As Image, ByVal strText As String, ByVal intStyle As Integer)
        gimgIcon = imgIcon
        gblnNotificationAutomaticallyCloses = (intStyle = 0)
        gstrNotificationText = strText
        NotificationStyle = intStyle
        Dim frmN As New frmNotification
        frmN.Show(Me)
    End Sub

End Class
