''' <summary>
''' Drives the server setup program's forms directly. One class checks that the status label's text
''' alone enables and disables the service buttons. The other runs each test on a private copy of
''' the database: the copy goes into a random temporary directory, ServerSetup.gstrDatabasePath is
''' pointed at it and the module's globals are reloaded. Disposal points the path back, reloads
''' again and only then deletes the copy, so the tests write only to the copy. The login test and
''' the Apply test read their ports back from that copy.
''' </summary>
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

' ServerSetup on a fresh database: each test works on its own copy of Database\BMSistem.accdb.
<Trait("Part", "Server")>
Public Class ServerSetupDatabaseTests
    Implements IDisposable

    Private ReadOnly strDatabasePath As String = ServerSetup.gstrDatabasePath
    ''' <summary>
    ''' Ends in a backslash because it is used as a prefix, with BMSistem.accdb appended directly.
    ''' </summary>
    Private ReadOnly strCopyPath As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName()) & "\"

    Public Sub New()
        IO.Directory.CreateDirectory(strCopyPath)
        IO.File.Copy(strDatabasePath & "BMSistem.accdb", strCopyPath & "BMSistem.accdb")
        ServerSetup.gstrDatabasePath = strCopyPath
        ServerSetup.subStartupInitialization()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ServerSetup.gstrDatabasePath = strDatabasePath
        ' The globals are reloaded from the original before the copy's directory is deleted.
        ServerSetup.subStartupInitialization()
        IO.Directory.Delete(strCopyPath, True)
    End Sub

    <Fact>
    Public Sub AdminLogsInOnlyWithHisPassword()
        ' Setup windows that are already open are noted first, so only a window opened by this
        ' login is counted.
        Dim lstOpenBefore As List(Of ServerSetup.frmServerSetup) = Application.OpenForms.OfType(Of ServerSetup.frmServerSetup).ToList
        Dim frm As New ServerSetup.frmLogin
        frm.Show()
        Assert.Equal("Admin", frm.listOperator.Text)
        frm.txtPassword.Text = "wrong"
        frm.OK1.PerformClick()
        Assert.False(frm.IsDisposed)
        ' A wrong password leaves the login window open and opens no setup window.
        Assert.Empty(Application.OpenForms.OfType(Of ServerSetup.frmServerSetup).Except(lstOpenBefore))

        frm.txtPassword.Text = "admin"
        frm.OK1.PerformClick()
        Assert.True(frm.IsDisposed)
        Dim frmSetup As ServerSetup.frmServerSetup = Application.OpenForms.OfType(Of ServerSetup.frmServerSetup).Except(lstOpenBefore).Single
        ' The client and large-data ports shown are the ones stored in the copied database.
        Assert.Equal("64321", frmSetup.txtServerPort.Text)
        Assert.Equal("64322", frmSetup.txtServerPortLD.Text)
        frmSetup.Close()
    End Sub

    <Fact>
    Public Sub ApplySavesThePorts()
        ' Apply also rewrites Tables.tmr beside the exe; it is put back afterwards.
        Dim strTimes As String = My.Application.Info.DirectoryPath & "\Tables.tmr"
        Dim arrTimes() As Byte = If(IO.File.Exists(strTimes), IO.File.ReadAllBytes(strTimes), Nothing)
        Try
            Using frm As New ServerSetup.frmServerSetup
                frm.Show()
                frm.txtServerPort.Text = "64400"
                ' PerformClick does nothing on a button that is not visible, so the hidden Apply
                ' button is shown first.
                frm.btnSave.Visible = True ' Apply is hidden in the designer
                frm.btnSave.PerformClick()
            End Using
        Finally
            ' Tables.tmr is put back as it was, or deleted if it did not exist before the test.
            If arrTimes Is Nothing Then IO.File.Delete(strTimes) Else IO.File.WriteAllBytes(strTimes, arrTimes)
        End Try

        ' Reloading from the copy shows what Apply wrote: the changed client port, with the
        ' large-data port still at 64322.
        ServerSetup.subStartupInitialization()
        Assert.Equal("64400", ServerSetup.gdtSistem.Select("Parameter = 'ServerPortClients'").First.Item("Value1"))
        Assert.Equal("64322", ServerSetup.gdtSistem.Select("Parameter = 'ServerPortClientsLD'").First.Item("Value1"))
    End Sub

End Class
