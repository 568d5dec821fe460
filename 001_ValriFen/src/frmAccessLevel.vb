''' <summary>
''' Edits one access level, meaning a name plus the set of readers it grants. On load the form lists
''' every reader from gdtReaders in dgvTZ, keeps each reader's RedBr in the grid row's Tag, and
''' ticks column 1 when that number appears in the access level's comma-separated Tabela. On save it
''' rejects a name that another row already uses. It then copies the row, rebuilds Tabela from the
''' ticked tags and sends the serialized copy to the server with command 110. gblnNew must be set
''' before loading, and the users tree on frmMain stays disabled while the form is open.
''' </summary>
Public Class frmAccessLevel
    Private listX As New List(Of Byte)
    ''' <summary>
    ''' X and row are form-level counters that load and save both reuse; intR holds the parsed Tag
    ''' of each grid row during save.
    ''' </summary>
    Private X, Y, row, intR As Integer
    Private Q As String
    ''' <summary>
    ''' Either a fresh, unattached row (new mode) or the existing row found by key. Save only copies
    ''' its values and never writes to it.
    ''' </summary>
    Private rowAL As DataRow

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(CObj(components), 7, Me.Name)
    End Sub

    Private Sub frmAccessLevel_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Undoes the disabling done in Load, whether the form closes after saving or is simply
        ' dismissed.
        frmMain.tvUsers.Enabled = True
    End Sub

    Private Sub frmAccessLevel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any runtime error here skips to the next statement instead of aborting, so the grid can
        ' end up partly filled.
        On Error Resume Next
        frmMain.tvUsers.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        dgvTZ.Rows.Clear()

        If gblnNew Then
            txtName.Clear()
            rowAL = gdtAL.NewRow
        Else
            txtName.Text = frmMain.tvUsers.SelectedNode.Text
            Me.Text = txtName.Text
            ' The tree node's Name carries the key as text. Rows.Find only works if gdtAL has a
            ' primary key.
            rowAL = gdtAL.Rows.Find(CInt(frmMain.tvUsers.SelectedNode.Name))
        End If

        For Each rowR As DataRow In gdtReaders.Rows
            dgvTZ.Rows.Add(rowR.Item("Name").ToString)
            row = dgvTZ.Rows.Count - 1
            ' The Tag holds RedBr as a string; save reads it back with CInt.
            dgvTZ.Rows(row).Tag = rowR.Item("RedBr").ToString
            If Not gblnNew Then
                If rowAL.Item("Tabela").ToString.Length > 0 Then
                    ' Tabela is parsed again for every reader. For example, "3,7,12" becomes
                    ' {3,7,12}, so the reader whose RedBr is 7 gets ticked.
                    Dim arByte() As Integer = Array.ConvertAll(Split(rowAL.Item("Tabela").ToString, ","), AddressOf ConvertStringToInt)
                    For X = 0 To arByte.Count - 1
                        If arByte(X) = CInt(rowR!RedBr) Then
                            dgvTZ.Item(1, row).Value = True
                        End If
                    Next
                End If
            End If
        Next

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        On Error Resume Next
        btnChange.Enabled = False
        If txtName.TextLength = 0 Then
            Me.ActiveControl = txtName
            btnChange.Enabled = True
            Exit Sub
        Else
            If gblnNew Then
                ' Doubling single quotes keeps a name such as O'Neil valid inside the Select
                ' filter. Any match shows the duplicate-name notice and exits, so this loop body
                ' runs at most once.
                For Each rowS In gdtAL.Select("Name = '" & txtName.Text.Replace("'", "''") & "'")
                    btnChange.Enabled = True
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.Poraka113
                    NotificationStyle = 3
                    Dim frmNot As New frmNotification
                    frmNot.Show()
                    Me.ActiveControl = txtName
                    Exit Sub
                Next
            Else
                ' Excluding the edited row's own RedBr lets a row keep its current name without
                ' being flagged as a duplicate.
                For Each rowS In gdtAL.Select("Name = '" & txtName.Text.Replace("'", "''") & "' and RedBr <> " & rowAL.Item("RedBr").ToString)
                    btnChange.Enabled = True
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.Poraka113
                    NotificationStyle = 3
                    Dim frmNot As New frmNotification
                    frmNot.Show()
                    Me.ActiveControl = txtName
                    Exit Sub
                Next
            End If

            Dim rowNew As DataRow = gdtAL.NewRow
            ' Copying every value carries the unchanged columns over and gives the comparison in
            ' edit mode a baseline.
            rowNew.ItemArray = rowAL.ItemArray
            rowNew.Item("Name") = txtName.Text
            Dim listS As New List(Of String)
            For row = 0 To dgvTZ.Rows.Count - 1
                intR = CInt(dgvTZ.Rows(row).Tag)
                If CBool(dgvTZ.Item(1, row).Value) Then
                    listS.Add(intR.ToString)
                End If
            Next
            ' Joins the Tags of the ticked rows. For example, ticked readers tagged 3 and 12 give
            ' "3,12".
            Q = Join(listS.ToArray, ",")
            If Not IsNothing(Q) Then
                rowNew.Item("Tabela") = Q
            Else
                rowNew.Item("Tabela") = ""
            End If
            If gblnNew Then
                ' New rows are sent with RedBr 0.
                rowNew.Item("RedBr") = 0
                glistMessageForServer.Clear()
                ' The message layout is 110, then subcode 1 (new) or 2 (edit), then the payload
                ' length as two bytes, low byte first, then the payload.
                glistMessageForServer.Add(110)
                glistMessageForServer.Add(1)
                Dim ar() As Byte = fnSerializeAndCompressDATAROW(rowNew)
                If Not IsNothing(ar) Then
                    ' A 300-byte payload gives 44 then 1. Bits above 16 are masked away.
                    glistMessageForServer.Add(CInt(ar.Count) And 255)
                    glistMessageForServer.Add((CInt(ar.Count) >> 8) And 255)
                    glistMessageForServer.AddRange(ar)
                    ' On a failed send the form stays open with the button re-enabled, so the user
                    ' can retry.
                    If Not frmKomunikacija.fnSendCommandToServer Then
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                        NotificationStyle = 3
                        Dim frmNot As New frmNotification
                        frmNot.Show()
                        btnChange.Enabled = True
                        Exit Sub
                    End If
                Else
                    btnChange.Enabled = True
                    Exit Sub
                End If
            Else
                ' The row is sent only when this reports a difference; otherwise an auto-closing
                ' "no changes" notice appears and the form still closes.
                If fnHasChangesInDATAROW_PutNULLs(rowAL, rowNew) Then
                    glistMessageForServer.Clear()
                    glistMessageForServer.Add(110)
                    glistMessageForServer.Add(2)
                    Dim ar() As Byte = fnSerializeAndCompressDATAROW(rowNew)
                    If Not IsNothing(ar) Then
                        glistMessageForServer.Add(CInt(ar.Count) And 255)
                        glistMessageForServer.Add((CInt(ar.Count) >> 8) And 255)
                        glistMessageForServer.AddRange(ar)
                        If Not frmKomunikacija.fnSendCommandToServer Then
                            gimgIcon = My.Resources.Client_Icon_Exclamation
                            gblnNotificationAutomaticallyCloses = False
                            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                            NotificationStyle = 3
                            Dim frmNot As New frmNotification
                            frmNot.Show()
                            btnChange.Enabled = True
                            Exit Sub
                        End If
                    Else
                        btnChange.Enabled = True
                        Exit Sub
                    End If
                Else
                    gimgIcon = My.Resources.Client_Icon_Info
                    gblnNotificationAutomaticallyCloses = True
                    gstrNotificationText = My.Resources.NoChangesDone
                    NotificationStyle = 0
                    Dim frmNot As New frmNotification
                    frmNot.Show()
                End If
            End If

            ' Reached only after a successful send or when nothing changed.
            Me.Close()
        End If
    End Sub

    Private Sub txtName_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress
        ' Setting Handled to True discards the typed character.
        e.Handled = fnCheckNameBoxKeypress(e.KeyChar)
    End Sub

End Class
