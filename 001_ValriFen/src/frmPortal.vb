''' <summary>
''' Adds a portal (gblnNew) or changes the selected one. The server reads 1, 1 or 1, 2 [RedBr], then
''' Network (0/255), Port Int32, COM number byte, ResponseTime Int32, name and IP each with a
''' one-byte length.
''' </summary>
Public Class frmPortal
    ''' <summary>
    ''' Holds the default values for a new portal or the entry found in glistPortals; btnNew_Click
    ''' reads RedBr from it when the portal is changed.
    ''' </summary>
    Private stPortalX As stPortal

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)
    End Sub

    Private Sub frmPortal_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Load disables the tree and this re-enables it on every close, including the early
        ' Me.Close in Load, so the selected node cannot change while the form is open.
        frmMain.tvSystem.Enabled = True
    End Sub

    Private Sub frmPortal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        frmMain.tvSystem.Enabled = False
        ' the server's COM list (20/84) comes back into glistCOMPorts, read when the list opens
        glistMessageForServer.Clear()
        glistMessageForServer.Add(20)
        glistMessageForServer.Add(84)
        ' The result is not checked, so the form opens even when the request fails.
        frmKomunikacija.fnSendCommandToServer()

        btnNew.Visible = gblnNew
        btnChange.Visible = Not gblnNew
        If gblnNew Then
            stPortalX = New stPortal With {.Network = True, .Com = "COM1", .Port = "4001", .ResponseTime = 2000, .IP = "", .Name = ""}
        Else
            ' The selected node's Name holds the portal number; CInt throws if it is not numeric.
            gintPortal = CInt(frmMain.tvSystem.SelectedNode.Name)
            Dim intIndex As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
            If intIndex < 0 Then
                Me.Close()
                Exit Sub
            End If
            stPortalX = glistPortals(intIndex)
        End If
        txtName.Text = stPortalX.Name
        chkNetwork.Checked = stPortalX.Network
        txtIP.Text = stPortalX.IP
        ' Port is stored as text; NumericUpDown.Value throws if the number is outside nudPort's
        ' Minimum–Maximum range.
        nudPort.Value = CInt(stPortalX.Port)
        ' At first only the portal's own COM port is listed, so index 0 selects it; cbCom_DropDown
        ' adds the rest.
        cbCom.Items.Add(stPortalX.Com)
        cbCom.SelectedIndex = 0
        nudResponseTime.Value = stPortalX.ResponseTime
        ' Called directly because CheckedChanged fires only when the value changes, and the
        ' enabled states must match the loaded value.
        chkNetwork_CheckedChanged(Nothing, Nothing)
    End Sub

    Private Sub chkNetwork_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNetwork.CheckedChanged
        txtIP.Enabled = chkNetwork.Checked
        nudPort.Enabled = chkNetwork.Checked
        cbCom.Enabled = Not chkNetwork.Checked
    End Sub

    Private Sub cbCom_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbCom.DropDown
        For Each bytCom As Byte In glistCOMPorts
            ' The Contains check stops duplicates, including the entry added in Load.
            If Not cbCom.Items.Contains("COM" & bytCom) Then cbCom.Items.Add("COM" & bytCom)
        Next
    End Sub

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click, btnChange.Click
        ' An empty name, or an empty IP for a network portal, only moves the focus.
        If txtName.TextLength = 0 Then
            Me.ActiveControl = txtName
            Exit Sub
        ElseIf chkNetwork.Checked AndAlso txtIP.TextLength = 0 Then
            Me.ActiveControl = txtIP
            Exit Sub
        End If

        glistMessageForServer.Clear()
        glistMessageForServer.Add(1)
        If gblnNew Then
            glistMessageForServer.Add(1)
        Else
            glistMessageForServer.Add(2)
            glistMessageForServer.AddRange(BitConverter.GetBytes(stPortalX.RedBr))
        End If
        glistMessageForServer.Add(If(chkNetwork.Checked, CByte(255), CByte(0)))
        glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(nudPort.Value)))
        ' Mid from position 4 drops "COM"; "COM12" gives 12. CByte throws above 255.
        glistMessageForServer.Add(CByte(Mid(cbCom.Text, 4)))
        glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(nudResponseTime.Value)))
        ' A non-network portal still sends the IP field, as a zero length byte.
        For Each strText As String In {txtName.Text, If(chkNetwork.Checked, txtIP.Text, "")}
            Dim arrText() As Byte = System.Text.Encoding.UTF8.GetBytes(strText)
            ' "Gate" gives 4 followed by its 4 bytes; text over 255 UTF-8 bytes makes CByte throw.
            glistMessageForServer.Add(CByte(arrText.Length))
            glistMessageForServer.AddRange(arrText)
        Next

        If frmKomunikacija.fnSendCommandToServer() = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim E1 As New frmNotification : E1.Show()
            Exit Sub
        End If
        ' On a failed send the form stays open with its values.
        Me.Close()
    End Sub

    Private Sub txtName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress
        e.Handled = fnCheckNameBoxKeypress(e.KeyChar)
    End Sub

End Class
