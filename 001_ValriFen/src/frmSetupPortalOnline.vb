''' <summary>
''' The network setup a portal answered to "READ?" (1, 46), shown from dtPortalSettings' Data:
''' "READ:" | IP(4) | mask(4) | gateway(4) | TCP port(2, low first) | setup port(2) | password(8
''' digits) | name(19). Save writes the same record headed "WRITE" back through the server (1, 47).
''' </summary>
Public Class frmSetupPortalOnline
    ''' <summary>
    ''' Must be set before the form is shown. Load reads row 0's Data, IP and Name, and Save
    ''' replaces that same Data before serializing the whole table.
    ''' </summary>
    Friend dtPortalSettings As DataTable

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)
    End Sub

    Private Sub frmSetupPortalOnline_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim arrData() As Byte = DirectCast(dtPortalSettings.Rows(0)("Data"), Byte())
        Me.Text &= " " & dtPortalSettings.Rows(0)("IP").ToString & " " & dtPortalSettings.Rows(0)("Name").ToString
        ' Offsets start at 5 because the "READ:" header takes bytes 0-4. The record ends at byte
        ' 47, so Data needs at least 48 bytes.
        txtIP.Text = New Net.IPAddress(arrData.Skip(5).Take(4).ToArray).ToString
        txtMask.Text = New Net.IPAddress(arrData.Skip(9).Take(4).ToArray).ToString
        txtGateway.Text = New Net.IPAddress(arrData.Skip(13).Take(4).ToArray).ToString
        ' BitConverter reads the low byte first on little-endian machines. For example, bytes 144,
        ' 31 give 8080.
        nudPort.Value = BitConverter.ToUInt16(arrData, 17)
        nudSetupPort.Value = BitConverter.ToUInt16(arrData, 19)
        txtPassword.Text = System.Text.Encoding.ASCII.GetString(arrData, 21, 8)
        ' TrimEnd drops the spaces that Save adds to fill 19 bytes.
        txtName.Text = System.Text.Encoding.ASCII.GetString(arrData, 29, 19).TrimEnd
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        ' "WRITE" is also 5 bytes, so the fields appended after it land at the offsets Load reads.
        Dim listData As New List(Of Byte)(System.Text.Encoding.ASCII.GetBytes("WRITE"))
        Dim ipX As Net.IPAddress = Nothing
        For Each txtX As TextBox In {txtIP, txtMask, txtGateway}
            ' An IPv6 address parses but gives 16 bytes, so it is refused too. Focus goes to the
            ' bad box and nothing is sent.
            If Not Net.IPAddress.TryParse(txtX.Text, ipX) OrElse ipX.GetAddressBytes.Length <> 4 Then
                Me.ActiveControl = txtX
                Exit Sub
            End If
            listData.AddRange(ipX.GetAddressBytes)
        Next
        ' KeyPress filtering does not stop pasted text, so the length and digit test is repeated
        ' here.
        If txtPassword.TextLength <> 8 OrElse Not IsNumeric(txtPassword.Text) Then
            Me.ActiveControl = txtPassword
            Exit Sub
        End If
        listData.AddRange(BitConverter.GetBytes(CUShort(nudPort.Value)))
        listData.AddRange(BitConverter.GetBytes(CUShort(nudSetupPort.Value)))
        listData.AddRange(System.Text.Encoding.ASCII.GetBytes(txtPassword.Text & txtName.Text.PadRight(19)))
        dtPortalSettings.Rows(0)("Data") = listData.ToArray

        Dim byteData() As Byte = fnSerializeAndCompressDATATABLE(dtPortalSettings)
        glistMessageForServer.Clear()
        glistMessageForServer.Add(1)
        glistMessageForServer.Add(47)
        ' The Int32 length takes four bytes. For example, 300 bytes goes out as 44, 1, 0, 0.
        glistMessageForServer.AddRange(BitConverter.GetBytes(byteData.Length))
        glistMessageForServer.AddRange(byteData)
        ' On a failed send the form stays open with the edited Data already stored, so Save can be
        ' pressed again.
        If frmKomunikacija.fnSendCommandToServer() = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frmN As New frmNotification
            frmN.Show()
            Exit Sub
        End If
        Me.Close()
    End Sub

    Private Sub txtPassword_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPassword.KeyPress
        e.Handled = Not (Char.IsDigit(e.KeyChar) OrElse e.KeyChar = ControlChars.Back)
    End Sub

End Class
