''' <summary>
''' Lets the logged-in operator set a new password. The two password boxes must match. The
''' operator's row in gdtOperators is then copied with the new password in place and sent to the
''' server, but only if it differs from the stored row. An empty password, a mismatch, a failed send
''' and an unchanged password each end differently. All but the empty password show a
''' frmNotification, whose icon, text, style and auto-close flag are set in globals just before it
''' is created.
''' </summary>
Public Class frmChangeOperatorPassword

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(CObj(components), 7, Me.Name)
    End Sub

    Private Sub frmChangeOperatorPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The logged-in operator changes only his own password.
        txtName.Text = gstrLoginName
        Me.ActiveControl = txtPassword
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        On Error Resume Next
        ' An empty password shows no notice; focus goes back to the first box and the dialog stays
        ' open.
        If txtPassword.TextLength = 0 Then
            Me.ActiveControl = txtPassword
            Exit Sub
        ElseIf txtPassword.Text <> txtPasswordConfirm.Text Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.poraka107
            NotificationStyle = 3
            Dim frmNot As New frmNotification
            frmNot.Show()
            ' Both boxes are cleared on a mismatch, so the operator has to retype both.
            txtPassword.Clear()
            txtPasswordConfirm.Clear()
            Me.ActiveControl = txtPassword
            Exit Sub
        End If
        ' Sent as an operator change (130/2) of the logged-in operator's row, only the password changed.
        Dim rowOperator As DataRow = gdtOperators.Rows.Find(gintLogin)
        Dim rowNew As DataRow = gdtOperators.NewRow
        ' Copying ItemArray keeps every other column, so Lozinka is the only column that can
        ' differ from the stored row.
        rowNew.ItemArray = rowOperator.ItemArray
        rowNew.Item("Lozinka") = txtPassword.Text
        ' Entering the current password again sends nothing and shows the self-closing no-changes
        ' notice.
        If fnHasChangesInDATAROW_PutNULLs(rowOperator, rowNew) Then
            glistMessageForServer.Clear()
            glistMessageForServer.Add(130)
            glistMessageForServer.Add(2)
            Dim ar() As Byte = fnSerializeAndCompressDATAROW(rowNew)
            ' The length goes as two bytes, low byte first; e.g. a 300-byte row gives 44 then 1.
            glistMessageForServer.Add(CInt(ar.Count) And 255)
            glistMessageForServer.Add((CInt(ar.Count) >> 8) And 255)
            glistMessageForServer.AddRange(ar)
            If frmKomunikacija.fnSendCommandToServer Then
                ' a reconnect logs in with the new password
                gstrLoginPassword = txtPassword.Text
            Else
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                NotificationStyle = 3
                Dim frmNot As New frmNotification
                frmNot.Show()
            End If
        Else
            gimgIcon = My.Resources.Client_Icon_Info
            gblnNotificationAutomaticallyCloses = True
            gstrNotificationText = My.Resources.NoChangesDone
            NotificationStyle = 0
            Dim frmNot As New frmNotification
            frmNot.Show()
        End If
        ' Reached after a send, a failed send or no change; an empty password or a mismatch keeps
        ' the dialog open.
        Me.Close()
    End Sub

    Private Sub txtPassword_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPassword.KeyPress, txtPasswordConfirm.KeyPress
        ' Both password boxes use the same keypress filter as name boxes.
        e.Handled = fnCheckNameBoxKeypress(e.KeyChar)
    End Sub

End Class
