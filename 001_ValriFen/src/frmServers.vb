Imports System.IO

Public Class frmServers

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(CObj(components), 7, Me.Name)
    End Sub

    Private Sub frmServers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The rows of srv.txt (Name, IP, Port, AutoLogon, User, Password, Default) are edited as copies in the grid:
        ' bound to the table, Mono's grid commits an empty row each time its new row is entered.
        gdtServersFile.Columns("AutoLogon").DefaultValue = "False"
        gdtServersFile.Columns("Default").DefaultValue = "False"
        For Each nColumn As DataColumn In gdtServersFile.Columns
            dgvServers.Columns.Add(nColumn.ColumnName, nColumn.ColumnName)
        Next
        For Each nRow As DataRow In gdtServersFile.Rows
            dgvServers.Rows.Add(nRow.ItemArray)
        Next
    End Sub

    Private Sub frmServers_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing without saving drops the edits.
        dgvServers.CancelEdit()
        gdtServersFile.RejectChanges()
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        Try
            dgvServers.EndEdit()
            Dim dtServers As DataTable = gdtServersFile.Clone
            For Each dgvRow As DataGridViewRow In dgvServers.Rows
                If Not dgvRow.IsNewRow Then dtServers.Rows.Add(dgvRow.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value).ToArray)
            Next
            File.WriteAllBytes(My.Application.Info.DirectoryPath & "\srv.txt", fnSerializeAndCompressDATATABLE(dtServers))
            gdtServersFile = dtServers
            gdtServersFile.AcceptChanges()
            ' Connect To lists the servers again, as frmMain_Load does.
            frmMain.tsmiConnectToServer.DropDownItems.Clear()
            For Each nRow As DataRow In gdtServersFile.Rows
                If nRow("Name").ToString <> My.Resources.None Then frmMain.tsmiConnectToServer.DropDownItems.Add(nRow("Name").ToString)
            Next
            Me.Close()
        Catch ex As Exception
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = ex.Message
            NotificationStyle = 3
            Dim frmNot As New frmNotification
            frmNot.Show()
        End Try
    End Sub

End Class
