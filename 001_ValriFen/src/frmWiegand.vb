''' <summary>
''' Wiegand formats (gdtWiegand): the chosen format's Data, a comma-separated byte list the server
''' sends to the readers, is changed through the server (220, 2, row length in two bytes, row).
''' </summary>
Public Class frmWiegand

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)
    End Sub

    Private Sub frmWiegand_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cbFormat.Items.Clear()
        For Each r As DataRow In gdtWiegand.Rows
            cbFormat.Items.Add(r("Name").ToString)
        Next
        ' Selecting the first item raises SelectedIndexChanged, which fills txtData with that
        ' format's Data.
        If cbFormat.Items.Count > 0 Then cbFormat.SelectedIndex = 0
    End Sub

    Private Sub cbFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbFormat.SelectedIndexChanged
        ' Combo items were added in the same order as gdtWiegand.Rows, so the selected index
        ' addresses the matching row.
        txtData.Text = gdtWiegand.Rows(cbFormat.SelectedIndex)("Data").ToString
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        If cbFormat.SelectedIndex < 0 Then Exit Sub
        ' every item must be a byte value: the server sends them to the readers as bytes
        Dim bytX As Byte
        ' Items are trimmed before parsing, so spaces after commas are allowed; "1, 2,300" fails
        ' because 300 exceeds 255, and empty text fails because it splits into one empty item.
        If Not txtData.Text.Split(","c).All(Function(s) Byte.TryParse(s.Trim, bytX)) Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.BadValue
            NotificationStyle = 3
            Dim frmN As New frmNotification
            frmN.Show()
            ' Focus goes back to the text box so the value can be corrected while the form stays
            ' open.
            Me.ActiveControl = txtData
            Exit Sub
        End If

        Dim rowW As DataRow = gdtWiegand.Rows(cbFormat.SelectedIndex)
        ' The edit goes into a copy, so the row in gdtWiegand is not changed here; it is compared
        ' with the copy and sent to the server.
        Dim rowX As DataRow = gdtWiegand.NewRow
        rowX.ItemArray = rowW.ItemArray
        ' Stores the items trimmed, so " 12 , 5" becomes "12,5".
        rowX("Data") = String.Join(",", txtData.Text.Split(","c).Select(Function(s) s.Trim))
        If fnHasChangesInDATAROW_PutNULLs(rowW, rowX) Then
            Dim byt() As Byte = fnSerializeAndCompressDATAROW(rowX)
            glistMessageForServer.Clear()
            glistMessageForServer.Add(220)
            glistMessageForServer.Add(2)
            ' The length goes low byte first: 300 bytes gives 44, then 1.
            glistMessageForServer.Add(CByte(byt.Length And &HFF))
            glistMessageForServer.Add(CByte((byt.Length >> 8) And &HFF))
            glistMessageForServer.AddRange(byt)
            If frmKomunikacija.fnSendCommandToServer() = False Then
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                NotificationStyle = 3
                Dim frmN As New frmNotification
                frmN.Show()
                ' Leaving here keeps the form open after a failed send.
                Exit Sub
            End If
        Else
            gimgIcon = My.Resources.Client_Icon_Info
            gblnNotificationAutomaticallyCloses = True
            gstrNotificationText = My.Resources.NoChangesDone
            NotificationStyle = 0
            Dim frmN As New frmNotification
            frmN.Show()
        End If
        Me.Close()
    End Sub

End Class
