''' <summary>
''' Lets the user ask the server for the devices under the node selected in the main tree, then open
''' a new-reader form for a listed device. The search button sends a six-byte command and starts a
''' timer. The timer drives a 15-second countdown label that re-enables the button. The main tree
''' stays disabled from Load until FormClosing.
''' </summary>
Public Class frmSearchDevices
    Public Sub New()

        ' Ovaj poziv je potreban designeru.
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)
        ' Dodajte kod za inicijalizaciju nakon poziva funkcije InitializeComponent().

    End Sub

    Dim X As Integer
    Private Sub frmSearchDevices_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        frmMain.tvSystem.Enabled = True
    End Sub

    Private Sub frmSearchDevices_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        frmMain.tvSystem.Enabled = False
        dgvDevices.Columns("Type").DefaultCellStyle.WrapMode = DataGridViewTriState.True
    End Sub

    Private Sub btnSaerch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaerch.Click
        ' If SelectedNode is Nothing or its Name is not an integer, the AddRange fails and is
        ' skipped, so the list holds only 2 bytes and the count check exits.
        On Error Resume Next
        dgvDevices.Rows.Clear()
        glistMessageForServer.Clear()
        glistMessageForServer.Add(4)
        glistMessageForServer.Add(48)
        ' On a little-endian machine, node name "12" adds bytes 12,0,0,0, giving the six bytes
        ' 4,48,12,0,0,0.
        glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(frmMain.tvSystem.SelectedNode.Name)))
        If glistMessageForServer.Count <> 6 Then Exit Sub
        If frmKomunikacija.fnSendCommandToServer() = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim instance As New frmNotification()
            instance.Show()
            Exit Sub
        End If
        btnSaerch.Enabled = False
        ' On the first tick the label is hidden, so the tick shows it, sets "15" and switches to
        ' one-second ticks.
        tmrTimeOut.Enabled = True
    End Sub

    Private Sub tmrTimeOut_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrTimeOut.Tick
        tmrTimeOut.Enabled = False
        ' Each tick decrements the label until it reads "1". A "Stopped" tag ends the countdown
        ' early. Both exits leave the timer disabled.
        Select Case lblTimeOut.Visible
            Case True
                Select Case lblTimeOut.Tag.ToString
                    Case "Started"
                        Select Case lblTimeOut.Text
                            Case "1"
                                lblTimeOut.Visible = False
                                btnSaerch.Enabled = True
                                ' Resetting the interval to 1 makes the next search's first tick
                                ' fire almost at once.
                                tmrTimeOut.Interval = 1
                                Exit Sub
                            Case Else
                                lblTimeOut.Text = (CInt(lblTimeOut.Text) - 1).ToString
                        End Select
                    Case "Stopped"
                        lblTimeOut.Visible = False
                        btnSaerch.Enabled = True
                        tmrTimeOut.Interval = 1
                        Exit Sub
                End Select
            Case False
                lblTimeOut.Visible = True
                tmrTimeOut.Interval = 1000
                lblTimeOut.Text = "15"
                lblTimeOut.Tag = "Started"
        End Select
        tmrTimeOut.Enabled = True
    End Sub


    Private Sub dgvDevices_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvDevices.CellContentClick
        Select Case e.ColumnIndex
            Case 4
                ' Dashes are removed and the serial is compared unquoted, so "12-34" becomes
                ' Serial = 1234.
                If IsNothing(gdtReaders.Select("Serial = " & Replace(dgvDevices.Item(0, e.RowIndex).Value.ToString, "-", "")).FirstOrDefault) Then
                    gblnNew = True
                    gstrNewDeviceSerial = dgvDevices.Item(0, e.RowIndex).Value.ToString
                    gintNewDevicePCode = 0
                    Try
                        Dim strType As String = dgvDevices.Item(1, e.RowIndex).Value.ToString
                        ' Only the first line of the wrapped type cell is the type name.
                        strType = Split(strType, vbCrLf)(0)
                        ' Quotes are doubled for the filter. If no type matches, First throws and
                        ' PCode stays 0.
                        gintNewDevicePCode = CInt(gdtRType.Select("Name = '" & Replace(strType, "'", "''") & "'").First()("PCode"))
                    Catch
                    End Try
                    Dim instance As New frmReader()
                    instance.Show(Me)
                End If
        End Select
    End Sub

End Class
