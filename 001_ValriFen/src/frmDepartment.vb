''' <summary>
''' Adds a department or renames the one selected in frmMain's user tree, depending on gblnNew. For
''' a new department it starts from a blank row with RedBr 0; for an edit it finds the row by the
''' selected node's Name. On Change the name is written into a copy of that row, serialised and sent
''' as command 120. The subcommand is 1 for new and 2 for change, and the data is preceded by its
''' two-byte length. The user tree is disabled on load and enabled again when the form closes.
''' </summary>
Public Class frmDepartment
    ''' <summary>
    ''' For a new department this row comes from NewRow and is never added to gdtDepartments; it
    ''' only supplies the columns and RedBr 0.
    ''' </summary>
    Private rowDepartment As DataRow

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(CObj(components), 7, Me.Name)
    End Sub

    Private Sub frmDepartment_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Runs on every close, including the early close when the selected row is not found, so
        ' the tree is never left disabled.
        frmMain.tvUsers.Enabled = True
    End Sub

    Private Sub frmDepartment_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        ' The tree stays disabled while this dialog is open, so the selected node cannot change.
        frmMain.tvUsers.Enabled = False
        If gblnNew Then
            txtName.Clear()
            rowDepartment = gdtDepartments.NewRow
            rowDepartment.Item("RedBr") = 0
        Else
            ' The node's Name holds the department key as text; a non-numeric Name throws, and On
            ' Error Resume Next moves past it.
            rowDepartment = gdtDepartments.Rows.Find(CInt(frmMain.tvUsers.SelectedNode.Name))
            If IsNothing(rowDepartment) Then Me.Close()
            txtName.Text = rowDepartment.Item("Name").ToString
            Me.Text = txtName.Text
        End If
        Me.ActiveControl = txtName
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        On Error Resume Next
        ' An empty name is refused silently, with focus back in the box.
        If txtName.TextLength = 0 Then
            Me.ActiveControl = txtName
            Exit Sub
        End If
        ' A new row for the server; rowDepartment keeps the old values for the change check.
        ' A duplicate name is refused by the server (120/252).
        Dim rowNew As DataRow = gdtDepartments.NewRow
        rowNew.ItemArray = rowDepartment.ItemArray
        rowNew.Item("Name") = txtName.Text
        ' gblnNew skips the change check, so a new department is sent even without comparison.
        If gblnNew OrElse fnHasChangesInDATAROW_PutNULLs(rowDepartment, rowNew) Then
            glistMessageForServer.Clear()
            glistMessageForServer.Add(120)
            glistMessageForServer.Add(If(gblnNew, 1, 2))
            Dim ar() As Byte = fnSerializeAndCompressDATAROW(rowNew)
            ' Same framing as other row commands: length low byte, high byte, then the compressed
            ' row.
            glistMessageForServer.Add(CInt(ar.Count) And 255)
            glistMessageForServer.Add((CInt(ar.Count) >> 8) And 255)
            glistMessageForServer.AddRange(ar)
            ' Only a failed send shows a notice; a successful send just closes the dialog.
            If Not frmKomunikacija.fnSendCommandToServer Then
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
        Me.Close()
    End Sub

    Private Sub txtName_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress
        e.Handled = fnCheckNameBoxKeypress(e.KeyChar)
    End Sub

End Class
