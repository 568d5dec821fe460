Public Class frmYesNoToAll
    ' The buttons' DialogResult answers the caller: Yes (this one), No (this one), OK (yes to all),
    ' Abort (no to all).

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(CObj(components), 7, Me.Name)
    End Sub

    Private Sub frmYesNoToAll_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' The default instance is shown again for every question, so the text is taken each time.
        lblInfo.Text = gstrYesNoToAllInfo
    End Sub

End Class
