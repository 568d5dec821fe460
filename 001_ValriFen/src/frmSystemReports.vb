''' <summary>
''' The system events report filter: a date range and, when chkRepeat is ticked, a time window on each day.
''' Sends [150, 28, Int32 length, UTF-8 "events|timezone|repeat|timeStart|timeEnd|dateFrom|dateTo"] (all
''' events: "0"); the server's reply comes back on the large-data channel and subSystemReport shows it.
''' </summary>
Public Class frmSystemReports

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
    End Sub

    Private Sub frmSystemReports_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Text = My.Resources.SystemReport
    End Sub

    Private Sub chkRepeat_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkRepeat.CheckedChanged
        dtpTimeStart.Enabled = chkRepeat.Checked
        dtpTimeEnd.Enabled = chkRepeat.Checked
    End Sub

    Private Sub btnShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnShow.Click
        Dim ci As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim strReport As String = "0|" & CInt(TimeZoneInfo.Local.GetUtcOffset(Now).TotalMinutes).ToString & "|" & chkRepeat.Checked.ToString & "|" & _
            dtpTimeStart.Value.ToString("M/d/yyyy HH:mm", ci) & "|" & dtpTimeEnd.Value.ToString("M/d/yyyy HH:mm", ci) & "|" & _
            dtpFrom.Value.ToString("M/d/yyyy", ci) & "|" & dtpTo.Value.ToString("M/d/yyyy", ci)
        Dim arrReport() As Byte = System.Text.Encoding.UTF8.GetBytes(strReport)
        glistMessageForServer.Clear()
        glistMessageForServer.Add(150)
        glistMessageForServer.Add(28)
        glistMessageForServer.AddRange(BitConverter.GetBytes(arrReport.Length))
        glistMessageForServer.AddRange(arrReport)
        If Not frmKomunikacija.fnSendCommandToServer Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frmNot As New frmNotification
            frmNot.Show()
            Exit Sub
        End If
        Me.Close()
    End Sub

End Class
