Imports System.Reflection
Imports Clt = ValriFen

' The client's start-up and session jobs, run in this process from bin/Client as ValriFen.exe runs them:
' My.Application's Startup handler, then the main form. Each test keeps inifile.xml, srv.txt and the Servers
' cache folder of bin/Client as they were.
Public Class ClientSession
    Implements IDisposable

    ''' <summary>
    ''' Base folder with trailing slashes removed; fnPath joins every client file name to it, so the
    ''' tests read and write the client's own inifile.xml, srv.txt and Servers folder.
    ''' </summary>
    Private ReadOnly strDir As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
    ''' <summary>
    ''' Bytes of inifile.xml and srv.txt as they were before the test, keyed by file name; a file
    ''' that did not exist has no key, so Dispose deletes it instead of restoring it.
    ''' </summary>
    Private ReadOnly dicSaved As New Dictionary(Of String, Byte())
    ''' <summary>
    ''' Random temp path where an existing Servers cache folder is moved during the test, and moved
    ''' back from in Dispose.
    ''' </summary>
    Private ReadOnly strServersSaved As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    ''' <summary>
    ''' Text of each modal notification, in the order tmrAnswer_Tick met them.
    ''' </summary>
    Friend ReadOnly listNotices As New List(Of String)
    ''' <summary>
    ''' First-in, first-out answers, one consumed per notification; once empty, the tick falls back
    ''' to OK or No.
    ''' </summary>
    Private ReadOnly queueAnswers As New Queue(Of DialogResult)
    ''' <summary>
    ''' A Windows Forms timer ticks only while a message loop runs, for example inside a modal
    ''' ShowDialog or during DoEvents, so it can answer a notification while the code under test
    ''' waits in that dialog.
    ''' </summary>
    Private WithEvents tmrAnswer As New Timer With {.Interval = 100, .Enabled = True}

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from the files and flags set
    ''' here.
    ''' </summary>
    Public Sub New()
        For Each strFile As String In {"inifile.xml", "srv.txt"}
            If IO.File.Exists(fnPath(strFile)) Then dicSaved(strFile) = IO.File.ReadAllBytes(fnPath(strFile))
        Next
        ' Moving the cache aside makes each test start with no cached server tables.
        If IO.Directory.Exists(fnPath("Servers")) Then IO.Directory.Move(fnPath("Servers"), strServersSaved)
        ' Known settings: language 1, empty skin, shadow 3, cache on; tests needing other settings
        ' overwrite the file before starting the client.
        IO.File.WriteAllText(fnPath("inifile.xml"), "<DocumentElement><Parameter><Name>Language</Name><Value>1</Value></Parameter><Parameter><Name>StyleSkin</Name><Value /></Parameter>" &
                             "<Parameter><Name>StyleShadow</Name><Value>3</Value></Parameter><Parameter><Name>UseCache</Name><Value>True</Value></Parameter></DocumentElement>")
        ' The client runs in this process, so its shared flags outlive a test;
        ' ExitLogsOutAndCloses shows that exiting leaves gblnKRAJ True, and both flags are reset
        ' here.
        Clt.gblnKRAJ = False
        Clt.gblnDisconnect = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer is stopped first so it cannot click a notification while the forms below are
        ' being closed.
        tmrAnswer.Dispose()
        ' ToList copies the open forms, because closing a form removes it from
        ' Application.OpenForms while the loop is still walking it.
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            frm.Close()
            frm.Dispose()
        Next
        ' Lets the close messages queued above be handled before the files are put back.
        Application.DoEvents()
        For Each strFile As String In {"inifile.xml", "srv.txt"}
            ' A file saved at start is written back byte for byte; one that did not exist is
            ' deleted.
            If dicSaved.ContainsKey(strFile) Then IO.File.WriteAllBytes(fnPath(strFile), dicSaved(strFile)) Else IO.File.Delete(fnPath(strFile))
        Next
        ' The cache this test made is removed before the saved folder takes its place again.
        If IO.Directory.Exists(fnPath("Servers")) Then IO.Directory.Delete(fnPath("Servers"), True)
        If IO.Directory.Exists(strServersSaved) Then IO.Directory.Move(strServersSaved, fnPath("Servers"))
        ' Resets this thread's UI culture so the next test's resource strings do not depend on a
        ' culture left behind here.
        Threading.Thread.CurrentThread.CurrentUICulture = Globalization.CultureInfo.InvariantCulture
    End Sub

    Friend Function fnPath(ByVal strName As String) As String
        Return IO.Path.Combine(strDir, strName)
    End Function

    ' srv.txt with one server row, as frmServers keeps it
    Friend Sub subWriteServer(ByVal strName As String, ByVal intPort As Integer, ByVal strPassword As String, ByVal blnDefault As Boolean)
        ' Seven string columns, with Name as the primary key, so the row reads back in the same
        ' order the tests compare against.
        Dim dt As New DataTable("Servers")
        For Each strColumn As String In {"Name", "IP", "Port", "AutoLogon", "User", "Password", "Default"}
            dt.Columns.Add(strColumn, GetType(String))
        Next
        dt.PrimaryKey = {dt.Columns("Name")}
        dt.Rows.Add(strName, "127.0.0.1", intPort.ToString, "True", "Admin", strPassword, blnDefault.ToString)
        ' Serialized with the client's own function so Startup reads it exactly as it reads a list
        ' the client saved itself.
        IO.File.WriteAllBytes(fnPath("srv.txt"), Clt.fnSerializeAndCompressDATATABLE(dt))
    End Sub

    ' the Startup event handler of My.Application (Info.txt, inifile.xml, srv.txt, language)
    Friend Sub subRunStartup()
        ' Tables received in an earlier test stay in this shared list, so it is emptied before
        ' each start.
        Clt.glistDataTablesFromServer.Clear()
        Dim app As Object = Clt.My.MyProject.Application
        ' The handler is a non-public instance method, so it is found and invoked by reflection,
        ' with both sender and event arguments passed as Nothing.
        app.GetType.GetMethod("MyApplication_Startup", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, {Nothing, Nothing})
    End Sub

    ' Startup, then the main form is shown (its Load connects to the Default servers)
    Friend Function fnStartClient() As Clt.frmMain
        subRunStartup()
        ' The My.Forms default instance; a new one is created when the earlier one was disposed.
        Dim frm As Clt.frmMain = Clt.My.MyProject.Forms.frmMain
        frm.Show()
        ' Processes the messages raised by Show, so Load has run before the form is returned.
        Application.DoEvents()
        Return frm
    End Function

    ' Every modal notification is answered as soon as it shows (so none can hang a test): with the next answer
    ' queued by subAnswerNotice, else OK or No; its text is kept in listNotices.
    Private Sub tmrAnswer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrAnswer.Tick
        ' Only a visible modal notification is answered; a modeless one stays open for the test to
        ' inspect.
        Dim frm As Clt.frmNotification = Application.OpenForms.OfType(Of Clt.frmNotification).FirstOrDefault(Function(f) f.Visible AndAlso f.Modal)
        If IsNothing(frm) Then Exit Sub
        listNotices.Add(frm.lblText.Text)
        ' An answer is dequeued only when a notification is found, so a queued Yes waits for the
        ' next notification; an empty queue gives None and takes the Case Else branch.
        Select Case If(queueAnswers.Count > 0, queueAnswers.Dequeue, DialogResult.None)
            Case DialogResult.Yes : frm.btnYes.PerformClick()
            Case DialogResult.OK : frm.btnOK.PerformClick()
            ' Cancel closes the form without clicking any button.
            Case DialogResult.Cancel : frm.Close()
            ' OK is clicked when that button is shown, otherwise No; for example, a Yes/No
            ' question with nothing queued is answered No.
            Case Else : If frm.btnOK.Visible Then frm.btnOK.PerformClick() Else frm.btnNo.PerformClick()
        End Select
    End Sub

    Friend Sub subAnswerNotice(ByVal res As DialogResult)
        queueAnswers.Enqueue(res)
    End Sub

    ' Closes the main form as the menu's Exit does, then its connections as the end of the process would.
    Friend Sub subExitClient(ByVal frm As Clt.frmMain)
        ' The communication form's instance is taken before Exit is clicked, so the sockets below
        ' are read from that same instance.
        Dim frmK As Clt.frmKomunikacija = Clt.My.MyProject.Forms.frmKomunikacija
        frm.tsmiExit.PerformClick()
        ' Turned off so it does not keep ticking once the sockets below are closed.
        frmK.tmrEvents.Enabled = False
        For Each strField As String In {"tcpclientEvents", "tcpClientLargeData"}
            ' Both clients are private fields, read by reflection; one that was never set is
            ' skipped.
            Dim tcp As Net.Sockets.TcpClient = GetType(Clt.frmKomunikacija).GetField(strField, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmK)
            If Not IsNothing(tcp) Then tcp.Close()
        Next
        ' Gives the server half a second to see the closed connections before the next start logs
        ' in as the same operator.
        Threading.Thread.Sleep(500)
    End Sub

    Friend Function fnWaitFor(ByVal fnCondition As Func(Of Boolean), Optional ByVal intSeconds As Integer = 20) As Boolean
        ' The deadline comes from the wall clock; the default is 20 seconds.
        Dim tEnd As Date = Now.AddSeconds(intSeconds)
        ' Pumps messages between checks so timers, the socket events and the notification answers
        ' keep running while the test waits.
        Do Until fnCondition() OrElse Now > tEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' The condition is checked once more after the loop, so one that became true at the
        ' deadline still counts.
        Return fnCondition()
    End Function

    Friend Function fnNotice(ByVal strText As String, Optional ByVal intSeconds As Integer = 10) As Boolean
        ' Unlike the answering timer, this matches any open notification, modal or not, whose
        ' label text equals strText exactly.
        Return fnWaitFor(Function() Application.OpenForms.OfType(Of Clt.frmNotification).Any(Function(f) f.lblText.Text = strText), intSeconds)
    End Function

    ' the users window's finger menu acts on the finger label the mouse last entered
    Friend Sub subPointAtFinger(ByVal lbl As Label)
        ' OnMouseEnter is protected, so it is invoked by reflection, and the label's MouseEnter
        ' handlers run without a real mouse.
        GetType(Control).GetMethod("OnMouseEnter", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lbl, {EventArgs.Empty})
    End Sub

    ' Mono's file and folder dialogs are forms of their own: the one titled strTitle (or showing strTitle) is
    ' answered with the path ("": the name the dialog shows), as a user types a file name or picks a folder
    Friend Sub subAnswerDialog(ByVal strTitle As String, ByVal strPath As String)
        ' A new timer for each call; it polls every 200 ms until a matching form shows, then
        ' stops, so each dialog is answered once.
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 ' Matches the form's title or the text of any nested control,
                                 ' since some dialogs show the wanted text only inside the form.
                                 Dim frm As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso (f.Text = strTitle OrElse fnControls(f).Any(Function(c) c.Text = strTitle)))
                                 If IsNothing(frm) Then Exit Sub
                                 tmr.Stop()
                                 ' A TreeView tells a folder dialog from a file dialog.
                                 Dim tv As TreeView = fnControls(frm).OfType(Of TreeView).FirstOrDefault
                                 If IsNothing(tv) Then
                                     ' The file name goes into the editable (DropDown) combo box;
                                     ' with an empty path, the name the dialog already shows is
                                     ' kept.
                                     If strPath <> "" Then fnControls(frm).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = strPath
                                 Else
                                     ' The folder dialog's TreeView holds its owning
                                     ' FolderBrowserDialog in the private field parentDialog;
                                     ' setting SelectedPath there is what the dialog returns.
                                     CType(tv.GetType.GetField("parentDialog", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(tv), FolderBrowserDialog).SelectedPath = strPath
                                 End If
                                 ' Clicking the accept button confirms the dialog as a user's OK
                                 ' would.
                                 frm.AcceptButton.PerformClick()
                             End Sub
        tmr.Start()
    End Sub

    Private Shared Function fnControls(ByVal c As Control) As List(Of Control)
        ' The function name serves as the result list; the call with an argument inside the loop
        ' recurses, giving the control first and then each child's subtree in order.
        fnControls = New List(Of Control) From {c}
        For Each cc As Control In c.Controls
            fnControls.AddRange(fnControls(cc))
        Next
    End Function

    Friend Function fnEventRows(ByVal frm As Clt.frmMain, ByVal strColumn2 As String) As List(Of String)
        ' Column 2 holds the kind of entry and column 3 its subject; for example, the
        ' "Receiving..." rows give table names such as "Operators".
        Return frm.dgvEvents.Rows.Cast(Of DataGridViewRow).Where(Function(r) CStr(r.Cells(2).Value) = strColumn2).Select(Function(r) CStr(r.Cells(3).Value)).ToList
    End Function

End Class

' bin/Server's Valralix Server.exe run as its own process from a copy, on free ports of 127.0.0.1 set in the
' copy's Sistem table (ServerPortClients, ServerPortClientsLD).
Public Class ServerProcessFixture
    Implements IDisposable

    ''' <summary>
    ''' Random temp folder holding the server copy; xUnit shares one fixture across all
    ''' ClientServerTests and disposes it after the last test, which deletes this folder.
    ''' </summary>
    Friend ReadOnly strCopy As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
    Friend prc As Process
    Friend ReadOnly intPort As Integer

    Public Sub New()
        ' bin/Server, reached from the tests' base folder through "..".
        Dim strServer As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "Server"))
        For Each strFile As String In IO.Directory.GetFiles(strServer, "*", IO.SearchOption.AllDirectories)
            ' GetFullPath leaves no trailing separator, so the +1 also skips the separator; for
            ' example, …/Server/Database/BMSistem.accdb becomes Database/BMSistem.accdb under
            ' strCopy.
            Dim strTarget As String = IO.Path.Combine(strCopy, strFile.Substring(strServer.Length + 1))
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strTarget))
            IO.File.Copy(strFile, strTarget)
        Next
        ' The events port tests connect to; the large-data port needs no outside use.
        intPort = fnFreePort()
        Dim intPortLD As Integer = fnFreePort()
        ' Opened with Mono.Data.Sqlite; only the copy is changed, never bin/Server.
        Using con As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & IO.Path.Combine(strCopy, "Database", "BMSistem.accdb"))
            con.Open()
            For Each kv In {New KeyValuePair(Of String, Integer)("ServerPortClients", intPort), New KeyValuePair(Of String, Integer)("ServerPortClientsLD", intPortLD)}
                ' A parameterized update of Value1 on the row whose Parameter matches; the port is
                ' stored as text.
                Using cmd As New Mono.Data.Sqlite.SqliteCommand("UPDATE Sistem SET Value1 = @value WHERE Parameter = @name", con)
                    cmd.Parameters.AddWithValue("@value", kv.Value.ToString)
                    cmd.Parameters.AddWithValue("@name", kv.Key)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' The executable's name contains a space, so it is passed in quotes; the working directory
        ' is the copy, so the server uses the edited database.
        Dim psi As New ProcessStartInfo("mono", """Valralix Server.exe""") With {.WorkingDirectory = strCopy, .UseShellExecute = False}
        ' MONO_IOMAP=all has Mono ignore case in paths and accept backslashes.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        prc = Process.Start(psi)
        ' Up to 60 seconds for the server to start listening; if it never does, the constructor
        ' returns anyway and the tests fail when connecting.
        Dim tEnd As Date = Now.AddSeconds(60)
        ' only the events port is tried: the server takes the next connection waiting on the large-data port as
        ' the client's, so a probe left there would take the place of the client's own (its tables never come)
        Do Until fnListening(intPort) OrElse Now > tEnd
            Threading.Thread.Sleep(200)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server process is killed if still running, and up to 5 s are allowed for it to end,
        ' so its files are released before the copy is deleted.
        If Not prc.HasExited Then prc.Kill()
        prc.WaitForExit(5000)
        IO.Directory.Delete(strCopy, True)
    End Sub

    ' a scalar from the copy's BMSistem.accdb
    Friend Function fnDb(ByVal strSql As String) As Object
        ' A new connection for each query; ExecuteScalar gives the first column of the first row.
        Using con As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & IO.Path.Combine(strCopy, "Database", "BMSistem.accdb"))
            con.Open()
            Using cmd As New Mono.Data.Sqlite.SqliteCommand(strSql, con)
                Return cmd.ExecuteScalar
            End Using
        End Using
    End Function

    Friend Shared Function fnFreePort() As Integer
        ' Port 0 lets the system choose a free port; the listener is stopped at once so the server
        ' can bind that port.
        Dim tl As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        tl.Start()
        fnFreePort = CType(tl.LocalEndpoint, Net.IPEndPoint).Port
        tl.Stop()
    End Function

    Private Shared Function fnListening(ByVal intPortX As Integer) As Boolean
        Try
            ' A completed connection means the port is listening; Using closes the probe straight
            ' away.
            Using c As New Net.Sockets.TcpClient("127.0.0.1", intPortX)
                Return True
            End Using
        Catch
            ' Any failure to connect counts as not listening yet.
            Return False
        End Try
    End Function

End Class

''' <summary>
''' Each test gets fresh files from ClientSession and has them restored afterwards; the trait lets
''' these tests be selected as the client part.
''' </summary>
<Trait("Part", "Client")>
Public Class ClientTests
    Inherits ClientSession

    <Fact>
    Public Sub FirstStartMakesIniFileAndServerList()
        ' With both files gone, Startup takes the first-start path.
        IO.File.Delete(fnPath("inifile.xml"))
        IO.File.Delete(fnPath("srv.txt"))
        subRunStartup()

        ' Exactly one notice is expected, the one about the missing ini file.
        Assert.Equal(Clt.My.Resources.IniFile_Missing, listNotices.Single)
        Dim ds As New DataSet
        ds.ReadXml(fnPath("inifile.xml"))
        ' The rebuilt ini file holds the four keys in this order.
        Assert.Equal({"Language", "StyleSkin", "StyleShadow", "UseCache"}, ds.Tables("Parameter").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray)
        Dim dtServers As DataTable = Clt.fnDeSerializeAndDeCompressDATATABLE(IO.File.ReadAllBytes(fnPath("srv.txt")))
        Assert.Equal({Clt.My.Resources.Local, "127.0.0.1", "64321", "True", "Admin", "admin", "True"}, dtServers.Rows(0).ItemArray.Select(Function(o) CStr(o)).ToArray)

        ' a damaged server list is written again with the local server
        IO.File.WriteAllBytes(fnPath("srv.txt"), {1, 2, 3})
        ' Three bytes cannot be deserialized as a table, so Startup writes the list again.
        subRunStartup()
        Assert.Equal(Clt.My.Resources.Local, Clt.fnDeSerializeAndDeCompressDATATABLE(IO.File.ReadAllBytes(fnPath("srv.txt"))).Rows(0)("Name"))
    End Sub

    <Fact>
    Public Sub IniFileMissingKeyIsAddedAndSaved()
        IO.File.WriteAllText(fnPath("inifile.xml"), "<DocumentElement><Parameter><Name>Language</Name><Value>2</Value></Parameter><Parameter><Name>StyleSkin</Name><Value>x.vssf</Value></Parameter><Parameter><Name>StyleShadow</Name><Value>1</Value></Parameter></DocumentElement>")
        ' Port 1 and Default False mean the main form's Load tries no connection, so no server is
        ' needed here.
        subWriteServer("Test", 1, "admin", False)
        subRunStartup()
        ' The language is read from the file, not reset to the default.
        Assert.Equal("2", Clt.gstrLanguageNumber)
        Assert.Contains("<Name>UseCache</Name>", IO.File.ReadAllText(fnPath("inifile.xml")))
        ' Adding the missing key is done silently, with no notification.
        Assert.Empty(Application.OpenForms.OfType(Of Clt.frmNotification))
    End Sub

    <Fact>
    Public Sub CorruptIniFileIsRebuiltKeepingTheLanguage()
        ' "maybe" is not a valid UseCache value, so the file counts as bad, while language 6 must
        ' survive the rebuild.
        IO.File.WriteAllText(fnPath("inifile.xml"), "<DocumentElement><Parameter><Name>Language</Name><Value>6</Value></Parameter><Parameter><Name>UseCache</Name><Value>maybe</Value></Parameter></DocumentElement>")
        subWriteServer("Test", 1, "admin", False)
        subRunStartup()
        Assert.Equal(Clt.My.Resources.IniFile_Bad, Application.OpenForms.OfType(Of Clt.frmNotification).Single.lblText.Text)
        Dim strIni As String = IO.File.ReadAllText(fnPath("inifile.xml"))
        Assert.Contains("<Value>6</Value>", strIni)
        ' Line endings are normalized so the check holds with both CRLF and LF; the rebuilt file
        ' indents Value by four spaces under Name.
        Assert.Contains("<Name>UseCache</Name>" & vbLf & "    <Value>True</Value>", strIni.Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub ClientParametersSaveUseCache()
        subWriteServer("Test", 1, "admin", False)
        Dim frmM As Clt.frmMain = fnStartClient()
        frmM.tsmiClientParameters.PerformClick()
        Dim frm As Clt.frmClientParameters = Application.OpenForms.OfType(Of Clt.frmClientParameters).Single
        Assert.True(frm.chkUseCache.Checked)
        frm.chkUseCache.Checked = False
        frm.btnChange.PerformClick()
        Assert.False(Clt.gblnUseCache)
        ' The click stores the change both in the global flag and in inifile.xml.
        Assert.Contains("<Value>False</Value>", IO.File.ReadAllText(fnPath("inifile.xml")))
    End Sub

    <Fact>
    Public Sub LanguageChangeAsksForRestartAndDropsTheEventsCache()
        subWriteServer("Test", 1, "admin", False)
        Dim frmM As Clt.frmMain = fnStartClient()
        IO.Directory.CreateDirectory(fnPath("Servers/Test"))
        ' One cache file of each name, to see which one the language change removes.
        IO.File.WriteAllBytes(fnPath("Servers/Test/8.tla"), {1})
        IO.File.WriteAllBytes(fnPath("Servers/Test/6.tla"), {1})
        frmM.tsmiGerman.PerformClick()
        ' The German item deletes 8.tla but leaves 6.tla, and stores language 6.
        Assert.False(IO.File.Exists(fnPath("Servers/Test/8.tla")))
        Assert.True(IO.File.Exists(fnPath("Servers/Test/6.tla")))
        Assert.Contains("<Value>6</Value>", IO.File.ReadAllText(fnPath("inifile.xml")))
        Assert.Equal(Clt.My.Resources.PlsRestartApplication, Application.OpenForms.OfType(Of Clt.frmNotification).Single.lblText.Text)
    End Sub

    <Fact>
    Public Sub ShadowStyleIsSetAndSaved()
        subWriteServer("Test", 1, "admin", False)
        Dim frmM As Clt.frmMain = fnStartClient()
        frmM.tbShadowSmall.PerformClick()
        Assert.Equal(SkinSoft.VisualStyler.ShadowStyle.asSmall, frmM.VisualStyler1.ShadowStyle)
        ' The small shadow is stored as 1 in place of the starting value 3.
        Assert.Contains("<Name>StyleShadow</Name>" & vbLf & "    <Value>1</Value>", IO.File.ReadAllText(fnPath("inifile.xml")).Replace(vbCrLf, vbLf))
    End Sub

    <Fact>
    Public Sub StyleBrowserLoadsAndSavesTheChosenSkin()
        subWriteServer("Test", 1, "admin", False)
        Dim frmM As Clt.frmMain = fnStartClient()
        ' Remembers whether Skins existed, so Finally removes only what this test added.
        Dim blnMadeSkins As Boolean = Not IO.Directory.Exists(fnPath("Skins"))
        IO.Directory.CreateDirectory(fnPath("Skins"))
        IO.File.WriteAllText(fnPath("Skins/Test Style.vssf"), "")
        Try
            ' the browser is answered with resAnswer once it shows
            Dim resAnswer As DialogResult = DialogResult.OK
            Dim tmr As New Timer With {.Interval = 100}
            ' The lambda reads resAnswer when it ticks, so the value set before the second click
            ' is the one used then.
            AddHandler tmr.Tick, Sub()
                                     Dim frm As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = Clt.My.Resources.SelectStyle)
                                     If IsNothing(frm) Then Exit Sub
                                     tmr.Stop()
                                     Dim lst As ListBox = frm.Controls.OfType(Of ListBox).Single
                                     lst.SelectedItem = "Test Style.vssf"
                                     ' Setting DialogResult closes the modal browser and returns
                                     ' that result to the menu's handler.
                                     frm.DialogResult = resAnswer
                                 End Sub
            tmr.Start()
            frmM.tsmiStyle.PerformClick()
            Assert.EndsWith("Test Style.vssf", frmM.VisualStyler1.VisualStyle)
            Assert.Contains("Test Style.vssf", IO.File.ReadAllText(fnPath("inifile.xml")))

            ' the browser cancelled keeps the stored skin
            resAnswer = DialogResult.Cancel
            ' The same timer is restarted; its handler is still attached, and this time the
            ' browser answers Cancel.
            tmr.Start()
            frmM.tsmiStyle.PerformClick()
            Assert.Contains("Test Style.vssf", IO.File.ReadAllText(fnPath("inifile.xml")))
        Finally
            ' Removes only the folder or file this test created.
            If blnMadeSkins Then IO.Directory.Delete(fnPath("Skins"), True) Else IO.File.Delete(fnPath("Skins/Test Style.vssf"))
        End Try
    End Sub

    <Fact>
    Public Sub ClearEventsEmptiesTheEventsGrid()
        subWriteServer("Test", 1, "admin", False)
        Dim frmM As Clt.frmMain = fnStartClient()
        ' An unbound row with three cell values, enough for Clear to have something to remove.
        frmM.dgvEvents.Rows.Add(Now, "", "x")
        frmM.tsmiClear_Events.PerformClick()
        Assert.Equal(0, frmM.dgvEvents.Rows.Count)
    End Sub

    <Fact>
    Public Sub AboutShowsTitleVersionAndWebAddress()
        subWriteServer("Test", 1, "admin", False)
        Dim frmM As Clt.frmMain = fnStartClient()
        frmM.tsmiAboutPROS.PerformClick()
        Dim frm As Clt.frmAbout = Application.OpenForms.OfType(Of Clt.frmAbout).Single
        Assert.Equal(Clt.gstrSoftwareTitle, frm.lblTitle.Text)
        ' Only checks that the version text contains the assembly version, allowing extra wording
        ' around it.
        Assert.Contains(GetType(Clt.frmAbout).Assembly.GetName.Version.ToString, frm.lblVersion.Text)
        Assert.Equal(Clt.gstrCompanyWeb, frm.lblWeb.Text)
        ' The server version label stays hidden with no server connected.
        Assert.False(frm.lblServerVersion.Visible)
    End Sub

    <Fact>
    Public Sub AboutClosesOnOKAndEsc()
        subWriteServer("Test", 1, "admin", False)
        Dim frmM As Clt.frmMain = fnStartClient()
        frmM.tsmiAboutPROS.PerformClick()
        Dim frm As Clt.frmAbout = Application.OpenForms.OfType(Of Clt.frmAbout).Single
        frm.btnOK.PerformClick()
        Assert.True(frm.IsDisposed)
        frmM.tsmiAboutPROS.PerformClick()
        frm = Application.OpenForms.OfType(Of Clt.frmAbout).Single
        ' ProcessDialogKey is protected, so it is invoked by reflection with Escape, as a key
        ' press reaching the form would.
        GetType(Form).GetMethod("ProcessDialogKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {Keys.Escape})
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub HelpOpensTheHelpFileOfTheLanguage()
        ' Mono's Help.ShowHelp starts the program MONO_HELP_VIEWER names with the file: here one that notes it
        Dim strViewer As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        Dim strOpened As String = strViewer & ".txt"
        ' A shell script that writes its first argument, the help file path, to strOpened.
        IO.File.WriteAllText(strViewer, "#!/bin/sh" & vbLf & "echo ""$1"" > '" & strOpened & "'" & vbLf)
        ' The script must be executable to be started as a viewer.
        Process.Start("chmod", "+x " & strViewer).WaitForExit()
        ' The earlier value is restored in Finally; if there was none, setting Nothing removes the
        ' variable again.
        Dim strOld As String = Environment.GetEnvironmentVariable("MONO_HELP_VIEWER")
        Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", strViewer)
        Try
            subWriteServer("Test", 1, "admin", False)
            Dim frmM As Clt.frmMain = fnStartClient()
            frmM.tsmiContents.PerformClick()
            Assert.True(fnWaitFor(Function() IO.File.Exists(strOpened), 10))
            ' Backslashes become slashes so the path can be compared and opened here.
            Dim strFile As String = IO.File.ReadAllText(strOpened).Trim.Replace("\", "/")
            ' For language 1 the file is Help/PROS1.chm.
            Assert.EndsWith("Help/PROS" & Clt.gstrLanguageNumber & ".chm", strFile)
            Assert.True(IO.File.Exists(strFile))
        Finally
            Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", strOld)
            IO.File.Delete(strViewer)
            IO.File.Delete(strOpened)
        End Try
    End Sub

End Class

''' <summary>
''' All these tests share one running server, so server-side state such as logged-in operators
''' carries from one test to the next.
''' </summary>
<Trait("Part", "Client")>
Public Class ClientServerTests
    Inherits ClientSession
    Implements IClassFixture(Of ServerProcessFixture)

    Private ReadOnly srv As ServerProcessFixture

    Public Sub New(ByVal fixture As ServerProcessFixture)
        srv = fixture
    End Sub

    Private Function fnConnected(ByVal frm As Clt.frmMain) As Boolean
        ' A connected status reads the resource text, then two spaces and "V." followed by the
        ' server's version.
        Return frm.tssEventsConnected.Text.StartsWith(Clt.My.Resources.ServerConnection_Connected & "  V.")
    End Function

    <Fact>
    Public Sub AutoConnectsAsAdminAndShowsBothTrees()
        ' Default True makes Load connect to the fixture's server.
        subWriteServer("Test", srv.intPort, "admin", True)
        Dim frm As Clt.frmMain = fnStartClient()
        Assert.True(fnConnected(frm))
        Assert.Equal("Admin", frm.tsslLogin.Text)
        Assert.Equal(1, Clt.gintLogin)
        Assert.Equal(Clt.My.Resources.Portals, frm.tvSystem.Nodes("Portals").Text)
        ' Five top nodes, expected in this order.
        Assert.Equal({"AccessLevel", "Users", "Departments", "Reports", "Operators"}, frm.tvUsers.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name).ToArray)
        Assert.Contains("Admin", frm.tvUsers.Nodes("Operators").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.True(frm.tsmiDisconnect.Enabled)
        Assert.False(frm.tsmiConnectToServer.Enabled)
    End Sub

    <Fact>
    Public Sub ConnectToMenuConnectsAndTheServerItemShowsItsAddress()
        subWriteServer("Test", srv.intPort, "admin", False)
        Dim frm As Clt.frmMain = fnStartClient()
        Assert.Equal(Clt.My.Resources.NoServerSet, frm.tsmiServerName.Text)
        ' The only server written is the first item of the connect menu.
        frm.tsmiConnectToServer.DropDownItems(0).PerformClick()
        Assert.True(fnConnected(frm))
        Assert.Equal("Test", frm.tsmiServerName.Text)
        frm.tsmiServerName.PerformClick()
        ' Name, new line, then address and port.
        Assert.Equal("Test" & vbNewLine & "127.0.0.1:" & srv.intPort, Application.OpenForms.OfType(Of Clt.frmNotification).Single.lblText.Text)
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsTheBadNameOrPasswordNotice()
        ' Default True with a wrong password makes Load attempt a login that the server refuses.
        subWriteServer("Test", srv.intPort, "wrong", True)

        Dim frm As Clt.frmMain = fnStartClient()
        ' Two notices, in this order: the bad name or password, then the refusal.
        Assert.Equal({Clt.My.Resources.ServerConnection_InvalidOperatorNamePassword, Clt.My.Resources.ServerRefusedConnection}, listNotices)
        Assert.False(fnConnected(frm))
        Assert.Equal(Clt.My.Resources.NoOperatorLogged, frm.tsslLogin.Text)
        Assert.True(frm.tsmiConnectToServer.Enabled)
        Assert.Equal(0, frm.tvUsers.Nodes.Count)
    End Sub

    <Fact>
    Public Sub TablesLoadFromTheCacheOnTheNextStart()
        subWriteServer("Test", srv.intPort, "admin", True)
        Dim frm As Clt.frmMain = fnStartClient()
        Assert.Contains("Operators", fnEventRows(frm, "Receiving..."))
        ' The first start writes the cache, including 2.tla, under Servers/Test.
        Assert.True(IO.File.Exists(fnPath("Servers/Test/2.tla")))
        subExitClient(frm)

        ' Exit left this flag set; the start below needs it cleared, as the constructor does.
        Clt.gblnKRAJ = False
        frm = fnStartClient()
        Assert.True(fnConnected(frm))
        ' On the second start the tables come from the cache and are not received again.
        Assert.Contains("Operators", fnEventRows(frm, "Load from cache"))
        Assert.DoesNotContain("Operators", fnEventRows(frm, "Receiving..."))
        Assert.Contains("Admin", frm.tvUsers.Nodes("Operators").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
    End Sub

    <Fact>
    Public Sub ATableWhoseCachedDateDiffersIsFetchedAgain()
        subWriteServer("Test", srv.intPort, "admin", True)
        ' A full start and exit fills the cache first.
        subExitClient(fnStartClient())
        ' Tables.tmr: Int32 count, then one Double date per table; table 2 (Operators) gets an old date
        Dim arrTimes() As Byte = IO.File.ReadAllBytes(fnPath("Servers/Test/Tables.tmr"))
        ' The count takes bytes 0–3 and date i starts at 4 + 8·i, so date 2 starts at byte 20; 1.0
        ' can never match the server's date.
        BitConverter.GetBytes(1.0R).CopyTo(arrTimes, 4 + 2 * 8)
        IO.File.WriteAllBytes(fnPath("Servers/Test/Tables.tmr"), arrTimes)

        Clt.gblnKRAJ = False
        Dim frm As Clt.frmMain = fnStartClient()
        Assert.Contains("Operators", fnEventRows(frm, "Receiving..."))
        Assert.Contains("Portals", fnEventRows(frm, "Load from cache"))
    End Sub

    <Fact>
    Public Sub DisconnectAndReconnect()
        subWriteServer("Test", srv.intPort, "admin", True)
        Dim frm As Clt.frmMain = fnStartClient()
        ' Queued before the click so the confirmation is answered Yes.
        subAnswerNotice(DialogResult.Yes)
        frm.tsmiDisconnect.PerformClick()
        Assert.Equal(Clt.My.Resources.DisconectFromServer, listNotices.Single)
        ' The trees are emptied once the disconnect has been handled, so the test waits for that.
        Assert.True(fnWaitFor(Function() frm.tvUsers.Nodes.Count = 0))
        Assert.Equal(Clt.My.Resources.ServerConnection_DisconectedFromServer, frm.tssEventsConnected.Text)
        Assert.Equal(Clt.My.Resources.NoServerSet, frm.tsmiServerName.Text)

        frm.tsmiConnectToServer.DropDownItems(0).PerformClick()
        Assert.True(fnConnected(frm))
        ' All five top nodes come back after reconnecting.
        Assert.Equal(5, frm.tvUsers.Nodes.Count)
    End Sub

    <Fact>
    Public Sub StatusBarShowsConnectedClientsAndPendingUpdates()
        subWriteServer("Test", srv.intPort, "admin", True)
        Dim frm As Clt.frmMain = fnStartClient()
        ' the server's beacon (every 5 s) carries both counts
        Assert.True(fnWaitFor(Function() frm.tssConnectedClients.Text.StartsWith(Clt.My.Resources.frmMain_tssConnectedClients_Text & " "), 15))
        ' The last word is the count, which must include at least this client.
        Assert.True(CInt(frm.tssConnectedClients.Text.Split(" "c).Last) >= 1)
        Assert.Equal(Clt.My.Resources.frmMain_tssPendingUpdates_Text & " 0", frm.tssPendingUpdates.Text)
        Assert.Equal(Drawing.Color.Transparent, frm.tssPendingUpdates.BackColor)
    End Sub

    <Fact>
    Public Sub ExitLogsOutAndCloses()
        subWriteServer("Test", srv.intPort, "admin", True)
        Dim frm As Clt.frmMain = fnStartClient()
        subExitClient(frm)
        ' Exit disposes the main form and sets gblnKRAJ.
        Assert.True(frm.IsDisposed)
        Assert.True(Clt.gblnKRAJ)
        ' the operator is free again: the next start logs in
        Clt.gblnKRAJ = False
        ' Only possible once the server has released the operator after subExitClient.
        Assert.True(fnConnected(fnStartClient()))
    End Sub

    ' Program > Exit clicked in a client process of its own (bin/Client's ValriFen.exe): the process ends
    <Fact>
    Public Sub ExitEndsTheClientProcess()
        subWriteServer("Test", srv.intPort, "admin", True)
        ' A separate temp folder for the child process, removed in Finally.
        Dim strTmp As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        ' fnPath("") is the client folder, so the child uses the files this test just wrote.
        Dim psi As New ProcessStartInfo("mono", "ValriFen.exe") With {.WorkingDirectory = fnPath(""), .UseShellExecute = False}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("TMPDIR") = strTmp
        Dim prc As Process = Process.Start(psi)
        Try
            ' the title names the database type once the client is logged in; a search that meets a window
            ' closing meanwhile ends with BadWindow and finds nothing, so it is made again
            Dim strWindow As String = ""
            Dim tEnd As Date = Now.AddSeconds(60)
            Do While strWindow = "" AndAlso Now < tEnd
                Threading.Thread.Sleep(500)
                ' Only the first window id is used; when nothing matches, the output is empty and
                ' the loop searches again after 500 ms, for up to 60 s.
                strWindow = fnXdotool("search --name "" - Access - """).Split({vbLf}, StringSplitOptions.None)(0)
            Loop
            ' Gives the logged-in window time to settle before the clicks.
            Threading.Thread.Sleep(2000)
            ' Two clicks at window-relative points, one second apart: first on the menu bar, then
            ' on the item the opened menu shows below it.
            fnXdotool("mousemove --window " & strWindow & " 40 14 click 1 sleep 1 mousemove --window " & strWindow & " 60 38 click 1")
            ' The process must end by itself within 20 s.
            Assert.True(prc.WaitForExit(20000))
        Finally
            ' Killed only if still running, so a failed test leaves no client behind.
            If Not prc.HasExited Then prc.Kill()
            IO.Directory.Delete(strTmp, True)
        End Try
    End Sub

    Private Shared Function fnXdotool(ByVal strArgs As String) As String
        ' Output is redirected so the window ids can be read.
        Using prc As Process = Process.Start(New ProcessStartInfo("xdotool", strArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Killed after 30 s so a stuck xdotool cannot hang the test.
            If Not prc.WaitForExit(30000) Then prc.Kill()
            ' Trimmed output, empty when the search found nothing.
            Return prc.StandardOutput.ReadToEnd.Trim
        End Using
    End Function

End Class
