''' <summary>
''' Lists pending updates in a grid and lets the user refresh the list or delete every entry by
''' building a command in the shared glistMessageForServer buffer and sending it with
''' frmKomunikacija.fnSendCommandToServer. Loading the form clears the grid and shows an owned
''' loading form. Delete-all sends command 224/54 and, only if that succeeds, sends the refresh
''' command 224/53. Each notification is configured through global fields that are set before its
''' frmNotification is created, and each failed send shows a notification that does not close
''' automatically.
''' </summary>
Public Class frmPendingUpdates
    ''' <summary>
    ''' The loading form is created with this form, so each frmPendingUpdates instance owns its own
    ''' loading form.
    ''' </summary>
    Friend frmLoadingPendingUpdates As New frmLoading()

    Private Sub frmPendingUpdates_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The loading form is not closed directly here; its timer is enabled instead.
        If frmLoadingPendingUpdates.Visible = True Then
            frmLoadingPendingUpdates.tmrCloseForm.Enabled = True
        End If
    End Sub

    Private Sub frmPendingUpdates_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The grid starts empty every time the form loads.
        dgvPendingUpdates.Rows.Clear()
        frmLoadingPendingUpdates.Show()
    End Sub

    Private Sub btnDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteAll.Click
        ' With an empty grid, no question is asked and nothing is sent.
        If dgvPendingUpdates.RowCount > 0 Then
            gimgIcon = My.Resources.Client_Icon_Question
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.DeleteAllPendingUpdates + "?"
            NotificationStyle = 1

            Dim frmNotificationDeleteAllForm As New frmNotification()

            ' Nothing is sent unless the user answers Yes.
            If frmNotificationDeleteAllForm.ShowDialog = DialogResult.Yes Then
                glistMessageForServer.Clear()
                ' The two command bytes are followed by a body that depends on the login type.
                glistMessageForServer.Add(224) 'Command Code
                glistMessageForServer.Add(54)  'Command Code

                Select Case gintLogin
                    Case 1 'admin
                        ' New Byte(3) has four elements, so the admin message is 2 + 4 + 4 = 10
                        ' bytes, all zero after the command.
                        glistMessageForServer.AddRange(New Byte(3) {})
                        glistMessageForServer.AddRange(New Byte(3) {})
                    Case Else 'user and viewer
                        Dim listOfBiometryIDs As New List(Of Integer)

                        Dim intReaderNumber As Integer
                        ' Collects the RedBr number of every reader whose Type passes
                        ' fnIsBiometryNOT_FOC.
                        For Each drvReader As DataRow In gdtReaders.Rows
                            If fnIsBiometryNOT_FOC(drvReader("Type")) Then

                                intReaderNumber = drvReader("RedBr")

                                listOfBiometryIDs.Add(intReaderNumber)
                            End If
                        Next

                        ' The body is an Int32 count followed by one Int32 per reader. For
                        ' example, readers 3 and 7 give 2 + 4 + 4 + 4 = 14 bytes, and no matching
                        ' readers give 6 bytes with a count of 0.
                        glistMessageForServer.AddRange(BitConverter.GetBytes(listOfBiometryIDs.Count))
                        For Each intBio As Integer In listOfBiometryIDs
                            glistMessageForServer.AddRange(BitConverter.GetBytes(intBio))
                        Next
                End Select

                ' The buffer is reused for the refresh only after the delete was sent
                ' successfully.
                If frmKomunikacija.fnSendCommandToServer Then
                    glistMessageForServer.Clear()
                    glistMessageForServer.Add(224) 'Command Code
                    glistMessageForServer.Add(53)  'Command Code

                    If frmKomunikacija.fnSendCommandToServer Then
                        ' The grid is cleared only when both sends succeed.
                        dgvPendingUpdates.Rows.Clear()
                        gimgIcon = My.Resources.Client_Icon_Info
                        gblnNotificationAutomaticallyCloses = True
                        gstrNotificationText = My.Resources.RequestSent
                        NotificationStyle = 0

                        Dim frmNotificationRequestSentForm As New frmNotification()

                        frmNotificationRequestSentForm.Show()
                    Else
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                        NotificationStyle = 3

                        Dim frmNotificationRefreshFailedForm As New frmNotification()

                        frmNotificationRefreshFailedForm.Show()
                    End If
                Else
                    ' The delete send failed, so no refresh is attempted.
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                    NotificationStyle = 3

                    Dim frmNotificationDeleteFailedForm As New frmNotification()

                    frmNotificationDeleteFailedForm.Show()
                End If
            End If
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        subResourcesInitialization(Me, enumFormInitializeOptions.Boje, Me.Name)
        ' The form itself gets the Boje option, and the components container gets the Language
        ' option.
        subResourcesInitialization(components, enumFormInitializeOptions.Language, Me.Name)
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        ' The shared buffer is cleared first so that no bytes from an earlier command are sent.
        glistMessageForServer.Clear()
        glistMessageForServer.Add(224) 'Command Code
        glistMessageForServer.Add(53)  'Command Code

        If frmKomunikacija.fnSendCommandToServer Then
            ' On success this handler only empties the grid; no rows are added here.
            dgvPendingUpdates.Rows.Clear()
        Else
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3

            Dim frmNotificationRefreshFailedForm As New frmNotification()

            frmNotificationRefreshFailedForm.Show()
        End If
    End Sub
End Class
