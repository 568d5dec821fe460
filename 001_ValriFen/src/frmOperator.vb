Public Class frmOperator

    ' Variables

    ' Datarows
    Private rowOperator As DataRow              ' data row from the dtOperators data table

    ' Flags
    Private blnFormLoaded As Boolean

    ''' <summary>
    ''' The tree is re-enabled here so that every way of closing unlocks it, including Me.Close from
    ''' the Load handler.
    ''' </summary>
    Private Sub frmOperator_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' unlock the Users TreeView when the form closes
        frmMain.tvUsers.Enabled = True
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Subroutine for setting resources
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)

        ' Getting icons from icons folder
        Dim strPath As String = My.Application.Info.DirectoryPath & "\Ikoni"
        ' The name starts two characters past the folder path, because Mid is 1-based and a
        ' backslash comes between. For "C:\A\ok.ico", intLen is 4 + 2 = 6, and the length is 11 -
        ' 6 - 3 = 2, which gives "ok".
        Dim intLen As Integer = strPath.Length + 2
        Dim strFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = FileIO.FileSystem.GetFiles(strPath, FileIO.SearchOption.SearchTopLevelOnly, "*.ico")
        For Each strFile As String In strFiles
            Using imgFile As Image = Image.FromFile(strFile)
                Dim imgNova As Image = New Bitmap(imgFile)
                ' Each image is keyed by its file name without the ".ico" extension.
                Me.ilIkoni.Images.Add(Mid(strFile, intLen, Len(strFile) - intLen - 3), imgNova)
            End Using
        Next
    End Sub

    Private Sub frmOperator_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        ' initialization
        blnFormLoaded = False

        ' lock the Users TreeView
        frmMain.tvUsers.Enabled = False

        ' gblnNew picks the mode: only a new operator may type a name, and only one of the two
        ' buttons is shown.
        txtName.Enabled = gblnNew
        btnNew.Visible = gblnNew

        txtName.Clear()
        txtPassword.Clear()

        btnChange.Visible = Not gblnNew

        If gblnNew = True Then
            ' if it is a new operator, focus the name textbox
            Me.ActiveControl = txtName
        Else
            ' if it is an existing operator which's data has to be changed,
            ' find his datarow in the dtOperators datatable and display his data
            rowOperator = gdtOperators.Rows.Find(CInt(frmMain.tvUsers.SelectedNode.Name))
            ' Me.Close does not leave this handler, so the lines after it still run, and any error
            ' there is passed over by On Error Resume Next.
            If rowOperator Is Nothing Then
                Me.Close()
            End If
            txtName.Text = rowOperator("Name").ToString
            Me.ActiveControl = txtPassword
        End If

        blnFormLoaded = True
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        On Error Resume Next

        ' An empty name or password only moves the focus, with no message.
        If txtName.TextLength = 0 Then
            Me.ActiveControl = txtName
        ElseIf txtPassword.TextLength = 0 Then
            Me.ActiveControl = txtPassword
        ElseIf txtPassword.Text <> txtPasswordConfirm.Text Then
            'not same password
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.poraka107
            NotificationStyle = 3
            Dim E1 As New frmNotification : E1.Show()

            txtPassword.Clear()
            txtPasswordConfirm.Clear()
            Me.ActiveControl = txtPassword
        Else
            ' new operator
            ' checking if this operator already exists in the dtOperators data table, 
            ' because it is possible that database was updated externaly from another program

            ' finding the operator datarow in the existing dtOperators data table
            rowOperator = gdtOperators.Select("Name = '" & txtName.Text.Replace("'", "''") & "'").FirstOrDefault

            If IsNothing(rowOperator) Then

                ' creating new datarow for a new operator
                rowOperator = gdtOperators.NewRow()
                rowOperator("Name") = txtName.Text
                rowOperator("Lozinka") = txtPassword.Text
                rowOperator("RedBr") = 0

                ' sending a packet with the new Operator
                glistMessageForServer.Clear()
                ' Packet layout is code 130, then subcode 1 for a new operator (a change uses 2),
                ' then the 2-byte length, then the serialized row.
                glistMessageForServer.Add(130)
                glistMessageForServer.Add(1)

                ' adding the serialized datarow
                Dim bytFiles() As Byte = fnSerializeAndCompressDATAROW(rowOperator)

                ' sending the serialized datarow to the server
                If IsNothing(bytFiles) = False Then
                    ' send the length of serialized table. The length is 16-bit integer so we need 2 bytes
                    glistMessageForServer.Add(bytFiles.Count And &HFFS)         ' first byte is low byte
                    ' The length goes low byte first and keeps only 16 bits. A 300-byte row
                    ' (&H012C) is sent as &H2C, &H01, and anything over 65535 loses its upper
                    ' bits.
                    glistMessageForServer.Add((bytFiles.Count >> 8) And &HFFS)  ' second byte is high byte

                    ' the length was sent so we can send the serialized datarow
                    glistMessageForServer.AddRange(bytFiles)

                    ' send the packet to the server
                    If frmKomunikacija.fnSendCommandToServer() = False Then
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                        NotificationStyle = 3
                        Dim E1 As New frmNotification : E1.Show()
                        ' connection error, so we do nothing
                    End If
                End If
            Else
                ' an operator with the same name already exists
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.Poraka106
                NotificationStyle = 3
                Dim E1 As New frmNotification : E1.Show()
            End If
            ' The window closes whether the row was sent, the send failed or the name was a
            ' duplicate.
            Me.Close()
        End If
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        On Error Resume Next

        ' An empty password is allowed here, because it keeps the stored password.
        If txtName.TextLength = 0 Then
            Me.ActiveControl = txtName
        ElseIf txtPassword.Text <> txtPasswordConfirm.Text Then
            ' not same password
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.poraka107
            NotificationStyle = 3
            Dim E1 As New frmNotification : E1.Show()

            txtPassword.Clear()
            txtPasswordConfirm.Clear()
            Me.ActiveControl = txtPassword
        Else
            ' updating existing operator
            Dim strSelekcija As String = "Name = '" & txtName.Text.Replace("'", "''") & "' AND RedBr <> " & rowOperator("RedBr").ToString

            ' checking if this operator already exists in the dtOperators data table, 
            ' because it is possible that database was updated externaly from another program

            ' finding the operator datarow in the existing dtOperators data table
            Dim rowPronajdenOperator As DataRow = gdtOperators.Select(strSelekcija).FirstOrDefault

            ' The filter leaves out the edited operator's own row by RedBr, so keeping the same
            ' name is not counted as a duplicate.
            If IsNothing(rowPronajdenOperator) Then
                ' if it is NOT found in the data table, then we apply the changes

                ' creating new datarow for this operator
                rowPronajdenOperator = gdtOperators.NewRow
                ' The copy goes into a new detached row, so rowOperator stays unchanged as the
                ' before-image that the change check compares against.
                rowPronajdenOperator.ItemArray = rowOperator.ItemArray

                ' merging the old data with the new one
                ' if the Password is not changed, we leave the old password
                If txtPassword.TextLength > 0 Then
                    rowPronajdenOperator("Lozinka") = txtPassword.Text
                End If

                rowPronajdenOperator("Name") = txtName.Text

                ' sending changes to the server
                If fnHasChangesInDATAROW_PutNULLs(rowOperator, rowPronajdenOperator) = True Then
                    ' packet
                    glistMessageForServer.Clear()

                    ' packet code
                    glistMessageForServer.Add(130)

                    ' packet subCode
                    glistMessageForServer.Add(2)

                    ' adding the serialized datarow with the modifications
                    Dim bytFiles() As Byte = fnSerializeAndCompressDATAROW(rowPronajdenOperator)

                    ' sending the serialized datarow to the server
                    If IsNothing(bytFiles) = False Then
                        ' send the length of serialized table. The length is 16-bit integer so we need 2 bytes
                        glistMessageForServer.Add(bytFiles.Count And &HFFS)         ' first byte is low byte
                        glistMessageForServer.Add((bytFiles.Count >> 8) And &HFFS)  ' second byte is high byte

                        ' the length was sent so we can send the serialized datarow
                        glistMessageForServer.AddRange(bytFiles)

                        ' send the packet to the server
                        If frmKomunikacija.fnSendCommandToServer() = False Then
                            gimgIcon = My.Resources.Client_Icon_Exclamation
                            gblnNotificationAutomaticallyCloses = False
                            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                            NotificationStyle = 3
                            Dim E1 As New frmNotification : E1.Show()
                            ' connection error, so we do nothing
                        End If
                    End If
                Else
                    ' The "no changes" notice closes by itself and uses style 0, while the errors
                    ' stay open with style 3.
                    gimgIcon = My.Resources.Client_Icon_Info
                    gblnNotificationAutomaticallyCloses = True
                    gstrNotificationText = My.Resources.NoChangesDone
                    NotificationStyle = 0
                    Dim E1 As New frmNotification : E1.Show()
                End If
            Else
                ' an operator with the same name already exists
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.Poraka106
                NotificationStyle = 3
                Dim E1 As New frmNotification : E1.Show()
                Me.ActiveControl = txtName
                Exit Sub
            End If

            ' A name clash in change mode shows a notification and keeps the window open.
            Me.Close()
        End If     ' names are checked
    End Sub

    ''' <summary>
    ''' One handler filters keys for the name and both password boxes.
    ''' </summary>
    Private Sub txtName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress, txtPassword.KeyPress, txtPasswordConfirm.KeyPress
        e.Handled = fnCheckNameBoxKeypress(e.KeyChar)
    End Sub

End Class
