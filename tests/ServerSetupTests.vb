<Trait("Part", "Server")>
Public Class ServerSetupTests

    <Fact>
    Public Sub StatusLabelDrivesTheServiceButtons()
        Using frm As New ServerSetup.frmServerSetup
            frm.lblRunningStopped.Text = "Running"
            Assert.False(frm.btnStart.Enabled)
            Assert.True(frm.btnStop.Enabled)
            frm.lblRunningStopped.Text = "Removed"
            Assert.True(frm.btnStart.Enabled)
            Assert.False(frm.btnStop.Enabled)
            Assert.False(frm.btnRemove.Enabled)
        End Using
    End Sub

End Class
