Public Class frmLoading

    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)
    End Sub

    ' The callers never close this form directly: they enable the timer, so the form goes away on the next tick.
    Private Sub tmrCloseForm_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrCloseForm.Tick
        tmrCloseForm.Enabled = False
        Me.Close()
    End Sub

End Class
