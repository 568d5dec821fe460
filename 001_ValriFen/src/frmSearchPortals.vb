''' <summary>
''' A search form for portals that sends server requests and keeps the main window's tvSystem tree
''' disabled while the form is open. btnSearch sends a short request through
''' frmKomunikacija.fnSendCommandToServer, then disables itself and starts tmrTimeOut. The timer
''' runs a ten-step countdown in lblTimeOut before the button is re-enabled. Grid buttons in dgvIP
''' send an add-portal request or a setup request built from the row and the port and password
''' boxes. Every request is assembled in the shared glistMessageForServer, and a notification form
''' reports whether the send succeeded.
''' </summary>
Public Class frmSearchPortals

    Private Sub frmSearchPortals_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        frmMain.tvSystem.Enabled = True

    End Sub

    Private Sub frmSearchPortals_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        frmMain.tvSystem.Enabled = False

    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click

        ' Any runtime error skips to the next statement instead of stopping the handler.
        On Error Resume Next

        ' The shared list is cleared so that bytes from an earlier request are not sent again.
        glistMessageForServer.Clear()
        glistMessageForServer.Add(1)
        glistMessageForServer.Add(45)

        'Send this message to server
        If frmKomunikacija.fnSendCommandToServer() = False Then

            ' On a failed send this shows a notification that stays open, and Exit Sub leaves
            ' btnSearch enabled so the user can retry.
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frmNotificationLocal As New frmNotification
            frmNotificationLocal.Show()
            Exit Sub
        End If

        ' The button stays disabled until tmrTimeOut finishes its countdown.
        btnSearch.Enabled = False
        tmrTimeOut.Enabled = True

    End Sub

    Private Sub dgvIP_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvIP.CellContentClick

        On Error Resume Next

        Select Case e.ColumnIndex

            Case 4 'Add Portal

                ' Only rows whose Tag is True send a request, and a successful send sets Tag to
                ' False, so repeated clicks on the same row do not resend.
                If CBool(dgvIP.Rows(e.RowIndex).Tag) = True Then

                    glistMessageForServer.Clear()
                    glistMessageForServer.Add(1)
                    glistMessageForServer.Add(1)
                    glistMessageForServer.Add(255)
                    glistMessageForServer.Add(161)
                    glistMessageForServer.Add(15)
                    glistMessageForServer.Add(0)
                    glistMessageForServer.Add(0)
                    glistMessageForServer.Add(0)

                    ' The number 2000 is added as four bytes in the machine's byte order.
                    glistMessageForServer.AddRange(BitConverter.GetBytes(CInt("2000")))

                    Dim bytebyteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(dgvIP(0, e.RowIndex).Value.ToString)
                    glistMessageForServer.Add(CByte(bytebyteArray.Length))
                    For Each element As Byte In bytebyteArray
                        glistMessageForServer.Add(element)
                    Next

                    ' The same column 0 value is written again with the same one-byte length
                    ' layout.
                    Dim bytestrArray() As Byte = System.Text.Encoding.UTF8.GetBytes(dgvIP(0, e.RowIndex).Value.ToString)
                    glistMessageForServer.Add(CByte(bytestrArray.Length))
                    For Each element As Byte In bytestrArray
                        glistMessageForServer.Add(element)
                    Next

                    'Send this message to server
                    If frmKomunikacija.fnSendCommandToServer() = False Then

                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                        NotificationStyle = 3
                        Dim frmNotificationLocal As New frmNotification
                        frmNotificationLocal.Show()
                        Exit Sub
                    Else

                        gimgIcon = My.Resources.Client_Icon_Info
                        gblnNotificationAutomaticallyCloses = True
                        gstrNotificationText = My.Resources.RequestSent
                        NotificationStyle = 0
                        Dim frmNotificationLocal As New frmNotification
                        frmNotificationLocal.Show()
                        dgvIP.Rows(e.RowIndex).Tag = False
                    End If

                End If

            Case 5  'Setup button

                Dim dt As New DataTable
                dt.TableName = "PortalSettings"
                dt.Columns.Add("Name", GetType(String))
                dt.Columns.Add("IP", GetType(String))
                dt.Columns.Add("SetupPort", GetType(Integer))
                dt.Columns.Add("Password", GetType(String))
                dt.Columns.Add("Data", GetType(Byte()))

                'izbrao je celiot red
                dt.Rows.Add(New Object() {dgvIP(1, dgvIP.CurrentRow.Index).Value.ToString, dgvIP(0, dgvIP.CurrentRow.Index).Value.ToString, txtPort.Text, txtPassword.Text, Nothing})

                ' The single row takes its name from column 1 and its IP from column 0 of the
                ' grid's current row, while the port and password come from the text boxes. The
                ' table is then serialized and compressed into one byte array.
                Dim byteData() As Byte = fnSerializeAndCompressDATATABLE(dt)

                ' The request is built and sent only when compression produced data.
                If IsNothing(byteData) = False AndAlso dt.Rows.Count > 0 Then

                    glistMessageForServer.Clear()
                    glistMessageForServer.Add(1)
                    glistMessageForServer.Add(46)

                    ' A four-byte length comes before the payload so the receiver knows how many
                    ' bytes follow.
                    glistMessageForServer.AddRange(BitConverter.GetBytes(byteData.Length))
                    'Add data to message
                    glistMessageForServer.AddRange(byteData)

                    If frmKomunikacija.fnSendCommandToServer = False Then

                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                        NotificationStyle = 3
                        Dim frmNotificationLocal As New frmNotification
                        frmNotificationLocal.Show()

                    Else

                        gimgIcon = My.Resources.Client_Icon_Info
                        gblnNotificationAutomaticallyCloses = True
                        gstrNotificationText = My.Resources.RequestSent
                        NotificationStyle = 0
                        Dim frmNotificationLocal As New frmNotification
                        frmNotificationLocal.Show()

                    End If
                End If

        End Select

    End Sub

    Private Sub txtPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
        ' Only digits (codes 48 to 57), backspace (8) and the period (46) get through. For
        ' example, '5' (53) is kept and 'a' (97) is suppressed.
        X = AscW(e.KeyChar)
        e.Handled = Not ((X > 47 And X < 58) Or X = 8 Or X = 46)
    End Sub

    Private Sub txtPort_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPort.LostFocus
        ' Text that is not numeric, is zero or is above 65535 falls back to "8000"; for example,
        ' "70000" becomes "8000".
        If Not IsNumeric(txtPort.Text) OrElse CInt(txtPort.Text) > 65535 OrElse CInt(txtPort.Text) = 0 Then
            txtPort.Text = "8000"
        End If
    End Sub

    Private Sub txtPassword_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPassword.KeyPress
        X = AscW(e.KeyChar)
        ' The password box uses the same filter, allowing only digits, backspace and the period.
        e.Handled = Not ((X > 47 And X < 58) Or X = 8 Or X = 46)
    End Sub

    Private Sub txtPassword_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.LostFocus
        ' Zeros are added on the left until the text is eight characters long, so "123" becomes
        ' "00000123".
        While txtPassword.TextLength <> 8
            txtPassword.Text = "0" & txtPassword.Text
        End While
    End Sub

    ''' <summary>
    ''' X holds the character code in both KeyPress handlers.
    ''' </summary>
    Dim X As Integer
    Dim Y As Integer
    Dim Z As Integer
    Dim Q As String

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        subResourcesInitialization(Me, 0, Name)
        ' The form and its components container are both passed with the form's name.
        subResourcesInitialization(components, 7, Name)

    End Sub

    Private Sub tmrTimeOut_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTimeOut.Tick

        ' The timer is stopped first so that each early Exit Sub leaves it stopped; only the last
        ' line restarts it.
        tmrTimeOut.Enabled = False

        Select Case lblTimeOut.Visible

            Case True

                ' A Tag of "Stopped" ends the countdown at the next tick, whatever number is
                ' showing.
                Select Case lblTimeOut.Tag.ToString

                    Case "Started"

                        Select Case lblTimeOut.Text

                            ' Starting at "10", nine ticks bring the text down to "1", and the
                            ' tenth tick after that hides the label and re-enables the search
                            ' button.
                            Case "1"

                                lblTimeOut.Visible = False
                                btnSearch.Enabled = True
                                Exit Sub

                            Case Else

                                lblTimeOut.Text = (CInt(lblTimeOut.Text) - 1).ToString

                        End Select

                    Case "Stopped"

                        lblTimeOut.Visible = False
                        btnSearch.Enabled = True
                        Exit Sub

                End Select

            Case False

                ' The first tick after a search shows the label at "10" and switches the timer to
                ' one-second ticks.
                lblTimeOut.Visible = True
                tmrTimeOut.Interval = 1000
                lblTimeOut.Text = "10"
                lblTimeOut.Tag = "Started"

        End Select

        tmrTimeOut.Enabled = True
    End Sub
End Class
