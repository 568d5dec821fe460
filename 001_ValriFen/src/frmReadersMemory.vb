''' <summary>
''' Memory status of all readers: 4, 49 with reader 0. The answer fills dgvReaders (portal, reader,
''' enrolled users) while the countdown label runs; a reader that does not answer is left out.
''' </summary>
Public Class frmReadersMemory

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)
    End Sub

    Private Sub frmReadersMemory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnRefresh_Click(Nothing, Nothing)
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        dgvReaders.Rows.Clear()
        glistMessageForServer.Clear()
        glistMessageForServer.Add(4)
        glistMessageForServer.Add(49)
        glistMessageForServer.AddRange(BitConverter.GetBytes(0))
        If frmKomunikacija.fnSendCommandToServer() = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frmN As New frmNotification
            frmN.Show()
            Exit Sub
        End If
        btnRefresh.Enabled = False
        tmrTimeOut.Enabled = True
    End Sub

    ''' <summary>
    ''' As in frmSearchPortals: the first tick shows the label at 30 and starts one-second ticks;
    ''' the answer sets its Tag to "Stopped", and "1" ends the wait without one.
    ''' </summary>
    Private Sub tmrTimeOut_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrTimeOut.Tick
        tmrTimeOut.Enabled = False
        If lblTimeOut.Visible Then
            If lblTimeOut.Tag.ToString = "Stopped" OrElse lblTimeOut.Text = "1" Then
                lblTimeOut.Visible = False
                btnRefresh.Enabled = True
                tmrTimeOut.Interval = 1
                Exit Sub
            End If
            lblTimeOut.Text = (CInt(lblTimeOut.Text) - 1).ToString
        Else
            lblTimeOut.Visible = True
            tmrTimeOut.Interval = 1000
            lblTimeOut.Text = "30"
            lblTimeOut.Tag = "Started"
        End If
        tmrTimeOut.Enabled = True
    End Sub

End Class
