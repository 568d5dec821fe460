' Handles the main window's system, terminal and backup menu commands by asking for confirmation,
' packing a request into the shared byte list glistMessageForServer and passing it to
' frmKomunikacija to send. Each request starts with one byte that selects the target and one that
' selects the command, sometimes followed by 4-byte integers or raw file bytes. The list is
' cleared before each request because it is shared. Prompts and results go through
' frmNotification, set up by assigning gimgIcon, gblnNotificationAutomaticallyCloses,
' gstrNotificationText and NotificationStyle before each instance is created. Confirmations use
' ShowDialog so the handler waits for the answer, while result notices use Show and return at
' once.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

#Region "frmMain - Menus"
#Region "SistemMenu"
    ''' <summary>
    ''' Asks for confirmation, then sends the two-byte request 0, 57, which the inline comments
    ''' describe as a server restart.
    ''' </summary>
    Private Sub tsmiRestartServer_Click(sender As System.Object, e As System.EventArgs) Handles tsmiRestartServer.Click

        'ask if sure
        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = My.Resources.q101
        NotificationStyle = NotificationStyles.YesNo
        Dim frmN = New frmNotification()
        ' Any answer other than Yes, including closing the dialog, returns before the shared
        ' message list is touched.
        If frmN.ShowDialog() <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        glistMessageForServer.Clear()
        glistMessageForServer.Add(0) 'немало е до серверот
        glistMessageForServer.Add(57) 'Серверот да се рестартира
        ' Success shows a self-closing waiting notice; failure shows a warning that stays until
        ' dismissed.
        If frmKomunikacija.fnSendCommandToServer() = True Then
            gimgIcon = My.Resources.Client_Icon_Info
            gblnNotificationAutomaticallyCloses = True
            gstrNotificationText = My.Resources.RequestSent
            NotificationStyle = NotificationStyles.OKWaiting
            Dim frmN2 = New frmNotification()
            frmN2.Show()
        Else
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = NotificationStyles.OK
            Dim frmN3 = New frmNotification()
            frmN3.Show()
        End If
    End Sub
    ''' <summary>
    ''' Sends 1, 59 with no confirmation because it only asks for data. The Boolean result only says
    ''' whether the request went out; the online user list comes back as a separate response.
    ''' </summary>
    Private Sub tsmiRefreshOnlineStatus_Click(sender As System.Object, e As System.EventArgs) Handles tsmiRefreshOnlineStatus.Click

        glistMessageForServer.Clear()
        glistMessageForServer.Add(1) 'Случаен сервер - да го отселектира и да го избере другиот
        glistMessageForServer.Add(59) 'Да се врати листа на online корисници како response на овај request
        If frmKomunikacija.fnSendCommandToServer() = True Then
            gimgIcon = My.Resources.Client_Icon_Info
            gblnNotificationAutomaticallyCloses = True
            gstrNotificationText = My.Resources.RequestSent
            NotificationStyle = NotificationStyles.OKWaiting
            Dim frmN3 = New frmNotification()
            frmN3.Show()
        Else
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = NotificationStyles.OK
            Dim frmN3 = New frmNotification()
            frmN3.Show()
        End If
    End Sub
    ''' <summary>
    ''' Sends nothing to the server itself.
    ''' </summary>
    Private Sub tsmiDisconnect_Click(sender As System.Object, e As System.EventArgs) Handles tsmiDisconnect.Click
        'ask if sure
        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = My.Resources.DisconectFromServer
        NotificationStyle = NotificationStyles.YesNo
        Dim frmN = New frmNotification()
        If frmN.ShowDialog() <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        ' Only raises the shared disconnect flag and swaps which connection menu items are
        ' enabled, so Connect becomes available again.
        gblnDisconnect = True
        tsmiConnectToServer.Enabled = True
        tsmiDisconnect.Enabled = False
    End Sub
#End Region
#Region "TerminalsMenu"
    ''' <summary>
    ''' Reader number 0 is reserved to mean every reader.
    ''' </summary>
    Private Sub tsmiDeleteExpiredUsersFromAllReaders_Click(sender As System.Object, e As System.EventArgs) Handles tsmiDeleteExpiredUsersFromAllReaders.Click
        subDeleteExpiredUsersFromReader(0)
    End Sub


    ''' <summary>
    ''' Builds the request 4, 56 followed by a 4-byte reader count and one 4-byte number per reader.
    ''' On a little-endian machine, two matching readers 3 and 7 give 4, 56, 2,0,0,0, 3,0,0,0,
    ''' 7,0,0,0.
    ''' </summary>
    Private Sub subDeleteExpiredUsersFromReader(ByVal intReader As Integer)
        Dim strText As String

        'ask if sure
        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        ' Both branches append the same question; only the menu text placed before it differs.
        Select Case intReader
            Case 0
                strText = tsmiDeleteExpiredUsersFromAllReaders.Text
                gstrNotificationText = strText & Chr(13) & Chr(10) & My.Resources.q101
            Case Else
                strText = tsmiDeleteExpiredUsersFromReader.Text
                gstrNotificationText = strText & Chr(13) & Chr(10) & My.Resources.q101
        End Select
        NotificationStyle = NotificationStyles.YesNo
        Dim frmN = New frmNotification()
        If frmN.ShowDialog() <> System.Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        glistMessageForServer.Clear()
        glistMessageForServer.Add(4) 'ДО ТЕРМИНАЛИ
        glistMessageForServer.Add(56) 'КОМАНДА - Да се избришат истечените корисници

        ' Both branches produce the same layout, a count followed by reader numbers.
        Select Case intReader
            Case 0

                'All readers
                'броење и праќање на броеви на сите читачи
                Dim intCount As Integer = 0
                'прецизирај дали читачот е биометриски
                For Each dr As DataRow In gdtReaders.Rows
                    ' Only rows accepted by fnIsBiometryNOT_FOC are counted and sent, so the count
                    ' can be smaller than the table's row count, including zero.
                    If fnIsBiometryNOT_FOC(dr("Type")) = True Then
                        intCount += 1
                        glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(dr("RedBr"))))
                    End If
                Next
                'промени го бројот
                glistMessageForServer.InsertRange(2, BitConverter.GetBytes(intCount))

            Case Else
                ' A single reader is sent as a count of 1 followed by its number.
                glistMessageForServer.AddRange(BitConverter.GetBytes(1))
                glistMessageForServer.AddRange(BitConverter.GetBytes(intReader))

        End Select

        'sending of the command
        If frmKomunikacija.fnSendCommandToServer() = True Then
            gimgIcon = My.Resources.Client_Icon_Info
            gblnNotificationAutomaticallyCloses = True
            gstrNotificationText = My.Resources.RequestSent
            NotificationStyle = NotificationStyles.OKWaiting
            Dim frmN2 = New frmNotification()
            frmN2.Show()
        Else
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = NotificationStyles.OK
            Dim frmN2 = New frmNotification()
            frmN2.Show()
        End If
    End Sub

    Private Sub tsmiDeleteExpiredUsersFromReader_Click(sender As System.Object, e As System.EventArgs) Handles tsmiDeleteExpiredUsersFromReader.Click
        ' The selected tree node's Name holds the reader number. CInt throws if it is not numeric,
        ' and a node named 0 would take the all-readers path.
        subDeleteExpiredUsersFromReader(CInt(tvSystem.SelectedNode.Name))
    End Sub
    Private Sub tsmiAddReader_Click(sender As System.Object, e As System.EventArgs) Handles tsmiAddReader.Click
        ' Marks the reader form as creating a new device and clears the serial and code fields, so
        ' nothing from a previous device carries over.
        gblnNew = True
        gstrNewDeviceSerial = ""
        gintNewDevicePCode = 0
        Dim frm = New frmReader
        ' Opened non-modally with this form as owner, so the main window stays usable.
        frm.Show(Me)
    End Sub
    Private Sub tsmiReaderDelete_Click(sender As System.Object, e As System.EventArgs) Handles tsmiReaderDelete.Click
        'ask if sure
        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = My.Resources.DeleteReader & " " & tvSystem.SelectedNode.Text & "?"
        NotificationStyle = NotificationStyles.YesNo
        Dim frmN = New frmNotification()
        If frmN.ShowDialog() <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        ' The node's Name is read only after the user confirms, and it becomes the payload below.
        Dim intReader As Integer = CInt(tvSystem.SelectedNode.Name) 'интексот на елементот во датасетот

        'by the server the same commands are used as for add/update reader for all readers
        glistMessageForServer.Clear()
        glistMessageForServer.Add(4) 'ДО ТЕРМИНАЛИ
        glistMessageForServer.Add(3) 'КОМАНДА - Да се изврши додавање и на исклучоците
        ' Request layout is 4, 3 followed by the reader number as 4 bytes.
        glistMessageForServer.AddRange(BitConverter.GetBytes(intReader))

        'sending of the command
        If frmKomunikacija.fnSendCommandToServer() = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = NotificationStyles.OK
            Dim frmN3 = New frmNotification()
            frmN3.Show()
        End If

    End Sub

    Private Sub tsmiUploadAllUsersToAllReaders_Click(sender As System.Object, e As System.EventArgs) Handles tsmiUploadAllUsersToAllReaders.Click

        'ask if sure
        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = tsmiUploadAllUsersToAllReaders.Text & Chr(13) & Chr(10) & My.Resources.q101
        NotificationStyle = NotificationStyles.YesNo
        Dim frmN = New frmNotification()
        If frmN.ShowDialog() <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

        'пролиста ги сите корисници
        glistMessageForServer.Clear()
        ' Sends 4, 90 with no payload, which the comment above describes as going through all
        ' users.
        glistMessageForServer.Add(4)
        glistMessageForServer.Add(90)
        If frmKomunikacija.fnSendCommandToServer() = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = NotificationStyles.OK
            Dim frmN3 = New frmNotification()
            frmN3.Show()
        Else
            gimgIcon = My.Resources.Client_Icon_Info
            gblnNotificationAutomaticallyCloses = True
            gstrNotificationText = My.Resources.RequestSent
            NotificationStyle = NotificationStyles.OKWaiting
            Dim frmN3 = New frmNotification()
            frmN3.Show()
        End If

    End Sub
#End Region
#Region "Backup"
    Private Sub tsmiCreateBackup_Click(sender As System.Object, e As System.EventArgs) Handles tsmiCreateBackup.Click

        ' Any exception in this handler is discarded and nothing is shown or logged.
        Try
            'ask if sure
            gimgIcon = My.Resources.Client_Icon_Question
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = tsmiCreateBackup.Text & Chr(13) & Chr(10) & My.Resources.q101
            NotificationStyle = NotificationStyles.YesNo
            Dim frmN = New frmNotification()
            If frmN.ShowDialog() <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

            glistMessageForServer.Clear()
            ' Command byte 90 also follows target 4 in the upload handler, so the leading byte
            ' decides what it means.
            glistMessageForServer.Add(30)
            glistMessageForServer.Add(90)
            If frmKomunikacija.fnSendCommandToServer() = False Then
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                NotificationStyle = NotificationStyles.OK
                Dim frmN3 = New frmNotification()
                frmN3.Show()
            Else
                gimgIcon = My.Resources.Client_Icon_Info
                gblnNotificationAutomaticallyCloses = True
                gstrNotificationText = My.Resources.RequestSent
                NotificationStyle = NotificationStyles.OKWaiting
                Dim frmN3 = New frmNotification()
                frmN3.Show()
            End If
        Catch
        End Try

    End Sub
    Private Sub tsmiRestoreBackup_Click(sender As System.Object, e As System.EventArgs) Handles tsmiRestoreBackup.Click
        ' Declared outside the Try so the Finally block can dispose it even if an exception
        ' occurs.
        Dim OpenFileDialog1 As OpenFileDialog = Nothing
        Dim bytBackup() As Byte

        Try
            OpenFileDialog1 = New OpenFileDialog
            OpenFileDialog1.DefaultExt = "bmbackup"
            OpenFileDialog1.Filter = "Backup|*.bmbackup"
            ' The dialog opens in the Backup folder under the application's directory and lists
            ' only .bmbackup files.
            OpenFileDialog1.InitialDirectory = My.Application.Info.DirectoryPath & "\Backup"
            OpenFileDialog1.SupportMultiDottedExtensions = True
            OpenFileDialog1.Title = tsmiRestoreBackup.Text

            If OpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then
                'read the file
                bytBackup = File.ReadAllBytes(OpenFileDialog1.FileName)

                glistMessageForServer.Clear()
                glistMessageForServer.Add(30) 'КОМАНДА ЗА РЕСТУРИРАЊЕ
                glistMessageForServer.Add(91) 'Рестурира со dump file
                ' A 4-byte length goes before the file bytes. On a little-endian machine a
                ' 1,000-byte file adds E8,03,00,00, making 1,006 bytes in all.
                glistMessageForServer.AddRange(BitConverter.GetBytes(bytBackup.Length))
                glistMessageForServer.AddRange(bytBackup)

                'sending of the command
                Dim frmN2 = New frmNotification()
                ' Uses the large-data send path instead of fnSendCommandToServer, since the
                ' payload contains the whole file.
                If frmKomunikacija.fnSendLargeDataToServer() = False Then
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                    NotificationStyle = NotificationStyles.OK
                    Dim frmN3 = New frmNotification()
                    frmN3.Show()
                Else
                    ' Adds an entry at the top of the event grid saying that the backup file was
                    ' sent.
                    dgvEvents.Rows.Insert(0, Now, "", "", "", "", My.Resources.BackupFileSent, "", "", ilIkoni.Images("Server"), "", "")

                    ' After a restore the client is put into the same state as a manual
                    ' disconnect, and the notice that follows tells the user the server will
                    ' restart to apply the restore.
                    gblnDisconnect = True
                    tsmiConnectToServer.Enabled = True
                    tsmiDisconnect.Enabled = False

                    gimgIcon = My.Resources.Client_Icon_Info
                    gblnNotificationAutomaticallyCloses = True
                    gstrNotificationText = My.Resources.ServerRestartForRestreInfo
                    NotificationStyle = NotificationStyles.OKWaiting
                    Dim frmN = New frmNotification()
                    frmN.Show()

                End If

            End If

        Catch ex As Exception
            ' Exceptions, including file read errors, are logged as a row at the top of the event
            ' grid with this form and method name, not shown as a dialog.
            dgvEvents.Rows.Insert(0, Now, "frmMain", "tsmiRestoreBackup_Click", "Exception", ex.Message, "", "", "", ilIkoni.Images("Exception"), "", "")
        Finally
            ' The dialog is disposed whether the user cancelled, the send failed or an exception
            ' was thrown.
            If OpenFileDialog1 IsNot Nothing Then OpenFileDialog1.Dispose()
        End Try

    End Sub
#End Region
#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container is disposed only when called with disposing True; base class
        ' cleanup runs in every case.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
