''' <summary>
''' Lets the user choose a firmware file for the node selected in the main form's tree, check it
''' against that node's tree level, and send it to the server. Load disables the tree and FormClosed
''' enables it again, so the selected node that Browse and Upload read stays fixed while the form is
''' open. Browse loads the file into byteQ, and Upload sends byteQ only while it holds an accepted
''' file.
''' </summary>
Public Class frmFirmwareUpdate
    ''' <summary>
    ''' Holds the last accepted file. It is Nothing until a file passes the check, and it is reset
    ''' to Nothing when a file is rejected or cannot be read.
    ''' </summary>
    Private byteQ() As Byte

    Private Sub frmFirmware_Update_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        frmMain.tvSystem.Enabled = True
    End Sub

    Private Sub frmFirmware_Update_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        frmMain.tvSystem.Enabled = False

        lblDevice.Text = frmMain.tvSystem.SelectedNode.Text

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        lblFile.Text = ""
        lblVersion.Text = ""
        lblProduct.Text = ""

        ofFirmware.InitialDirectory = My.Application.Info.DirectoryPath & "\Firmwares"
        ofFirmware.ShowDialog(Me)

        lblFile.Text = ofFirmware.FileName

        Try 'Try with select files

            byteQ = My.Computer.FileSystem.ReadAllBytes(lblFile.Text)

            Dim blnCompatible As Boolean = False

            ' Level 1 accepts byte 4 from 131 to 149 and level 2 accepts 20 to 59, so any other
            ' level is never compatible. VB's And evaluates both sides, so a file shorter than
            ' five bytes throws here and goes to Catch.
            If frmMain.tvSystem.SelectedNode.Level = 1 And (byteQ(4) > 130 And byteQ(4) < 150) Then
                blnCompatible = True
            End If

            If frmMain.tvSystem.SelectedNode.Level = 2 And (byteQ(4) > 19 And byteQ(4) < 60) Then
                blnCompatible = True
            End If

            If blnCompatible Then
                ' Bytes 5 and 6 form the version, so 3 and 12 display as "3.12".
                lblVersion.Text = byteQ(5) & "." & byteQ(6)

                ' Every row whose PCode equals byte 4 appends its name, so several matches are
                ' joined with spaces.
                For Each row As DataRow In gdtRType.Rows
                    If CInt(row.Item("PCode")) = byteQ(4) Then
                        lblProduct.Text &= row.Item("Name").ToString & " "
                    End If
                Next

                'Special case

                If byteQ(4) = 138 Then lblProduct.Text &= My.Resources.ControllerTCPPortal

            Else

                byteQ = Nothing
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.IncompatibleFirmware
                NotificationStyle = eNotifications.OK
                Dim msg As New frmNotification

                msg.Show()

            End If

        Catch ex As Exception

            byteQ = Nothing
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.IncompatibleFirmware
            NotificationStyle = eNotifications.OK
            Dim msg As New frmNotification

            msg.Show()


        End Try

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(Me.components, 7, Me.Name)
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click

        If IsNothing(byteQ) = False Then

            glistMessageForServer.Clear()

            glistMessageForServer.Add(Command.UpgradeFirmware)

            Select Case frmMain.tvSystem.SelectedNode.Level
                Case 1
                    glistMessageForServer.Add(Command.SubClassControllers)
                Case Else
                    glistMessageForServer.Add(Command.SubClassDevices)
            End Select

            ' The node Name is parsed as an Integer and then the file length is added. Each is
            ' four bytes in BitConverter's machine byte order, and the file bytes follow.
            glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(frmMain.tvSystem.SelectedNode.Name)))
            glistMessageForServer.AddRange(BitConverter.GetBytes(byteQ.Length))
            glistMessageForServer.AddRange(byteQ)

            ' On failure the form stays open and byteQ is kept, so Upload can be tried again.
            If frmKomunikacija.fnSendCommandToServer() = False Then


                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                NotificationStyle = eNotifications.OK
                Dim msg As New frmNotification

                msg.Show()
            Else

                gimgIcon = My.Resources.Client_Icon
                gblnNotificationAutomaticallyCloses = True
                gstrNotificationText = My.Resources.FirmwareSentToServer
                NotificationStyle = eNotifications.None
                Dim msg As New frmNotification

                msg.Show()


                ' Closing raises FormClosed, which enables the main tree again.
                Me.Close()
            End If

        End If

    End Sub
End Class
