' The ServerSetup tests share its module's globals (gdtSistem, gaccdaSistem, gstrDatabasePath) and
' Mono's one WinForms message queue: the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

<Trait("Part", "Server")>
Public Class ServiceTests
    Implements IDisposable

    ''' <summary>
    ''' Captions of the message boxes the timer found, checked at the end of each test.
    ''' </summary>
    Private ReadOnly lstBoxes As New List(Of String)
    ''' <summary>
    ''' A WinForms timer ticks on the UI thread, even while a modal box runs its own loop, so it can
    ''' answer boxes that keep PerformClick from returning.
    ''' </summary>
    Private WithEvents tmrAnswer As New Timer With {.Interval = 200}

    Public Sub New()
        ' Removing any service left from an earlier run makes each test start from Removed.
        subRemoveService()
        ServerSetup.subStartupInitialization()
        tmrAnswer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmrAnswer.Dispose()
        ' Removes the service at the end as well, so no server is left running after the test.
        subRemoveService()
    End Sub

    <Fact>
    Public Sub StartInstallsAndStartsTheServerAndSavesAChangedPort()
        Dim strPort As String = ServerSetup.gdtSistem.Select("Parameter = 'ServerPortClients'").First.Item("Value1").ToString
        Using frm As New ServerSetup.frmServerSetup
            frm.Show()
            Assert.Equal("Removed", frm.lblRunningStopped.Text)
            frm.txtServerPort.Text = "64351"
            Try
                frm.btnStart.PerformClick()
                Assert.Equal("Running", frm.lblRunningStopped.Text)
                Assert.False(frm.btnStart.Enabled)
                Assert.True(frm.btnStop.Enabled)
                Assert.NotEmpty(fnServerPids())
                Dim dtSaved As New DataTable
                ServerSetup.gaccdaSistem.Fill(dtSaved)
                Assert.Equal("64351", dtSaved.Select("Parameter = 'ServerPortClients'").First.Item("Value1").ToString)
            Finally
                ' The stored port is put back in gdtSistem and written through gaccdaSistem even
                ' when an assertion fails.
                ServerSetup.gdtSistem.Select("Parameter = 'ServerPortClients'").First.Item("Value1") = strPort
                ServerSetup.gaccdaSistem.Update(ServerSetup.gdtSistem)
            End Try
        End Using
        ' No message box may have appeared during the start.
        Assert.Empty(lstBoxes)
    End Sub

    <Fact>
    Public Sub StopEndsTheServer()
        Using frm As New ServerSetup.frmServerSetup
            frm.Show()
            frm.btnStart.PerformClick()
            frm.btnStop.PerformClick()
            Assert.Equal("Stopped", frm.lblRunningStopped.Text)
            Assert.True(frm.btnStart.Enabled)
            Assert.False(frm.btnStop.Enabled)
            Assert.Empty(fnServerPids())
        End Using
        Assert.Empty(lstBoxes)
    End Sub

    <Fact>
    Public Sub RemoveAsksThenRemovesTheService()
        Using frm As New ServerSetup.frmServerSetup
            frm.Show()
            frm.btnStart.PerformClick()
            frm.btnRemove.PerformClick()
            Assert.Equal("Removed", frm.lblRunningStopped.Text)
            Assert.False(frm.btnRemove.Enabled)
            Assert.Empty(fnServerPids())
        End Using
        ' Exactly one box appears: the Remove question.
        Assert.Equal({"Remove Service"}, lstBoxes)
    End Sub

    ''' <summary>Notes the caption of each message box shown; answers the Remove question Yes and closes any other.</summary>
    Private Sub tmrAnswer_Tick(sender As Object, e As EventArgs) Handles tmrAnswer.Tick
        ' ToList copies the modal forms first, because clicking or closing a box changes OpenForms
        ' during the loop.
        For Each frmBox As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList
            lstBoxes.Add(frmBox.Text)
            If frmBox.Text = "Remove Service" Then
                frmBox.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick()
            Else
                frmBox.Close()
            End If
        Next
    End Sub

    ''' <summary>Server processes run by the service stand-in: "Valralix Server.exe" whose parent runs nssm.exe.</summary>
    Private Shared Function fnServerPids() As List(Of Integer)
        Dim lstPids As New List(Of Integer)
        ' Only the numeric entries of /proc are processes.
        For Each strProc As String In IO.Directory.GetDirectories("/proc").Where(Function(d) IsNumeric(IO.Path.GetFileName(d)))
            ' A process may end between the listing of /proc and the reading of its files; it is
            ' then skipped by the IOException catch.
            Try
                If IO.File.ReadAllText(strProc & "/cmdline").Contains("Valralix Server.exe") Then
                    Dim strStat As String = IO.File.ReadAllText(strProc & "/stat")
                    ' The process name in stat is in parentheses and may contain spaces, so
                    ' parsing starts two characters past the last ')'; field 0 is then the state
                    ' and field 1 the parent's PID, e.g. "812 (mono) S 790 …" gives 790.
                    Dim strParent As String = strStat.Substring(strStat.LastIndexOf(")"c) + 2).Split(" "c)(1)
                    If IO.File.ReadAllText("/proc/" & strParent & "/cmdline").Contains("nssm.exe") Then lstPids.Add(CInt(IO.Path.GetFileName(strProc)))
                End If
            Catch ex As IO.IOException
            End Try
        Next
        Return lstPids
    End Function

    ''' <summary>Stops and removes a VALRALIXCS service left by a test.</summary>
    Private Shared Sub subRemoveService()
        ' The service is matched by display name; with no such service there is nothing to do.
        If Not ServiceProcess.ServiceController.GetServices.Any(Function(s) s.DisplayName = "VALRALIXCS") Then Exit Sub
        Dim scService As New ServiceProcess.ServiceController("VALRALIXCS")
        If scService.Status <> ServiceProcess.ServiceControllerStatus.Stopped Then
            scService.Stop()
            ' WaitForStatus throws a timeout exception if the service has not stopped within ten
            ' seconds.
            scService.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(10))
        End If
        ' nssm.exe is run from the directory of the ServerSetup assembly, and the call waits for
        ' it to exit.
        Diagnostics.Process.Start(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ServerSetup.frmServerSetup).Assembly.Location), "nssm.exe"), "remove VALRALIXCS confirm").WaitForExit()
    End Sub

End Class
