''' <summary>
''' Shows the report gstrReport names: subMakeReport fills it from gdsReport (or, for the users report, from
''' the local tables) while the form loads, before subShowReport clears gdsReport.
''' </summary>
Public Class frmReport

    Private rdReport As New CrystalDecisions.CrystalReports.Engine.ReportDocument

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
    End Sub

    Private Sub frmReport_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Text = My.Resources.Reports
        subMakeReport(rdReport)
        crvReport.ReportSource = rdReport
    End Sub

    Private Sub frmReport_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        rdReport.Close()
    End Sub

End Class
