''' <summary>
''' Help > About: the title, web address and colour from Info.txt, the client's version and, while connected,
''' the server's.
''' </summary>
Public Class frmAbout

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)
    End Sub

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Text = My.Resources.About & gstrSoftwareTitle
        picLogo.Image = My.Resources.Client_Icon
        lblTitle.Text = gstrSoftwareTitle
        lblTitle.ForeColor = gcolorTitle
        lblVersion.Text = My.Resources.VersionMismatch_ClientVersion & " " & My.Application.Info.Version.ToString
        lblServerVersion.Visible = frmMain.tsmiDisconnect.Enabled AndAlso Not IsNothing(frmKomunikacija.ServerVersion)
        If lblServerVersion.Visible Then lblServerVersion.Text = My.Resources.VersionMismatch_ServerVersion & " " & frmKomunikacija.ServerVersion.ToString
        lblWeb.Text = gstrCompanyWeb
    End Sub

    ' Shown with Show(owner): a button's DialogResult alone does not close it (OK is also the Esc button).
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If Not Me.Modal Then Me.Close()
    End Sub

    Private Sub lblWeb_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lblWeb.LinkClicked
        Process.Start(gstrCompanyWeb)
    End Sub

End Class
