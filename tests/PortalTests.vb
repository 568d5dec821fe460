Imports System.Net.Sockets
Imports Srv = Valralix_Server

' The server's portal and reader jobs, asked for by a client as the client program asks, against
' the portal stand-in (bin/Portal/Portal.exe) on a free 127.0.0.1 port. These tests are part of
' ServerTests so that they share its one running server. The test portal (RedBr 9001) and its
' readers are put into the server's lists in memory; nothing is written to the database.
Partial Public Class ServerTests

    ''' <summary>
    ''' PORTAL is both the RedBr of the test entry in glistPortals and the portal number sent in
    ''' portal commands such as delete and search; R_FINGER has the same value but is a reader
    ''' number, held in gdtReaders rather than glistPortals.
    ''' </summary>
    Private Const PORTAL As Integer = 9001
    ''' <summary>
    ''' subPortalReady numbers reader rows R_FINGER + i in the order of STAND_IN_READERS, so the
    ''' third entry (i = 2) gets 9001 + 2 = 9003, which is R_CARD; reordering STAND_IN_READERS
    ''' breaks this match.
    ''' </summary>
    Private Const R_FINGER As Integer = 9001, R_CARD As Integer = 9003 'types 16 (TFT Finger) and 3 (Card Reader Mifare)
    ''' <summary>
    ''' The same string goes verbatim after the port on the Portal.exe command line and is parsed
    ''' again into reader rows; its leading space separates it from the port argument, and Trim
    ''' removes that space before Split.
    ''' </summary>
    Private Const STAND_IN_READERS As String = " 000100001:16 000100002:36 000100003:3"
    ''' <summary>
    ''' Stays Nothing until the first subPortalReady, and that check is what makes the setup run
    ''' once per test run; subStartPortalStandIn replaces it with a new Process on each restart.
    ''' </summary>
    Private Shared procPortal As Process
    Private Shared intPortalPort As Integer
    ''' <summary>
    ''' Filled from the output event thread and read by the tests, so every access locks it; it is
    ''' cleared on each start, so fnPortalSaid only sees lines from the current process.
    ''' </summary>
    Private Shared ReadOnly listPortalLog As New List(Of String)

    Private Shared ReadOnly Property frmServer As Srv.frmKomunikacija
        Get
            ' First throws if no frmKomunikacija is open, so these tests need the shared server's
            ' window to be showing.
            Return Application.OpenForms.OfType(Of Srv.frmKomunikacija).First
        End Get
    End Property

    Private Shared Sub subStartPortalStandIn()
        listPortalLog.Clear()
        ' Runs Portal.exe with mono from the Portal folder beside the test binaries, with the
        ' arguments quoted path, port and reader list; for port 5000 the tail is 5000 000100001:16
        ' 000100002:36 000100003:3.
        procPortal = New Process With {.StartInfo = New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "Portal", "Portal.exe") & """ " & intPortalPort & STAND_IN_READERS) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}}
        AddHandler procPortal.OutputDataReceived, Sub(s, e)
                                                      ' Null Data marks the end of the stream when the
                                                      ' process exits, so it is not logged.
                                                      If e.Data IsNot Nothing Then SyncLock listPortalLog : listPortalLog.Add(e.Data) : End SyncLock
                                                  End Sub
        procPortal.Start()
        procPortal.BeginOutputReadLine()
        ' stderr has no handler, but reading it asynchronously keeps the redirected pipe drained
        ' so the child cannot block on a full buffer.
        procPortal.BeginErrorReadLine()
        ' A start that never prints "portal on" within 20 s fails here, before any test waits on
        ' the server's connection.
        subWaitUntil(Function() fnPortalSaid("portal on"), 20)
    End Sub

    ''' <summary>
    ''' Substring match over every line logged since the last start.
    ''' </summary>
    Private Shared Function fnPortalSaid(ByVal strText As String) As Boolean
        SyncLock listPortalLog
            Return listPortalLog.Any(Function(s) s.Contains(strText))
        End SyncLock
    End Function

    ''' <summary>
    ''' Polls every 50 ms until the condition holds or the deadline passes; the final fnDone() is
    ''' evaluated again, so a condition that turns true at the deadline still passes, and a timeout
    ''' fails as an assertion.
    ''' </summary>
    Private Shared Sub subWaitUntil(ByVal fnDone As Func(Of Boolean), ByVal intSeconds As Integer)
        Dim tEnd As Date = Now.AddSeconds(intSeconds)
        Do Until fnDone() OrElse Now > tEnd
            Threading.Thread.Sleep(50)
        Loop
        Assert.True(fnDone())
    End Sub

    Private Shared Function fnPortalConnected() As Boolean
        ' Reads glistPortals from the test thread, outside frmServer.Invoke.
        Return Srv.glistPortals.Any(Function(p) p.RedBr = PORTAL AndAlso p.Connected)
    End Function

    ' once: the stand-in, the server's tables as frmMain_Load fills them (the reader types as Info.txt names them), the portal, readers and users
    Private Shared Sub subPortalReady()
        ' procPortal is shared, so the port, process and in-memory tables are set up once for all
        ' tests in the class.
        If procPortal Is Nothing Then
            intPortalPort = ServerProcessFixture.fnFreePort()
            subStartPortalStandIn()
            ' Both handlers kill Portal.exe when the test host unloads or exits; the HasExited
            ' check skips Kill for a process a test already stopped.
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() If Not procPortal.HasExited Then procPortal.Kill()
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() If Not procPortal.HasExited Then procPortal.Kill()
            ' All table and list changes run on the form's thread, in this order: tables, portal,
            ' readers, users, and blnRestart last.
            frmServer.Invoke(Sub()
                                 Srv.subSetdaReaders()
                                 Srv.subSetdaAccessLevels()
                                 Srv.subSetdaWiegand()
                                 Srv.subSetdaUsers()
                                 ' Gives each type used in STAND_IN_READERS (16, 36 and 3) an
                                 ' entry, so every reader row's Type has a matching reader type.
                                 Srv.subSetdaReaderTypes(New List(Of String) From {"16|TFT Finger|16", "36|TFT Finger DP|36", "3|Card Reader Mifare|3"})
                                 Srv.glistPortals.Add(New Srv.stPortal With {.RedBr = PORTAL, .strRedBr = PORTAL.ToString, .Name = "Test portal", .Network = True, .Com = "COM1", .IP = "127.0.0.1", .Port = intPortalPort.ToString, .ResponseTime = 1000})
                                 Dim i As Integer = 0
                                 ' Each token is serial:type; 000100001:16 becomes the row RedBr
                                 ' 9001, Serial 000100001, Type 16, and the loop adds three rows
                                 ' in all.
                                 For Each strReader As String In STAND_IN_READERS.Trim.Split(" "c)
                                     Dim r As DataRow = Srv.gdtReaders.NewRow
                                     r("RedBr") = R_FINGER + i : r("Serial") = strReader.Split(":"c)(0) : r("Name") = "Reader " & i
                                     ' Portal = PORTAL ties every reader to the test portal, which
                                     ' is why that portal still has readers when the delete test
                                     ' asks for its removal.
                                     r("Type") = CInt(strReader.Split(":"c)(1)) : r("Portal") = PORTAL : r("WType") = 1
                                     r("BuzzerLevel") = 2 : r("SendWrongFinger") = False : r("WrongFingerID") = "0" : r("SendWrongKeycode") = False
                                     r("WrongKeycodeID") = "0" : r("ASendWiegand") = False : r("BSendWiegand") = False : r("AID") = "0" : r("BID") = "0"
                                     r("EntryMode") = 255 : r("SecurityLevel") = 3 : r("Sensitivity") = 5 : r("Backlight") = 1 : r("WiegandOutput") = 0
                                     r("LastTimeFailed") = False
                                     Srv.gdtReaders.Rows.Add(r)
                                     i += 1
                                 Next
                                 ' Two valid users: Start is 10 days ago and Stop is 10 days
                                 ' ahead, ID is RedBr + 1000 (9001 gives 10001), and Key_Code is
                                 ' the RedBr.
                                 For Each intUser As Integer In {9001, 9002}
                                     Dim u As DataRow = Srv.gdtUsers.NewRow
                                     u("RedBr") = intUser : u("Name") = "User " & intUser : u("AccessLevel") = 1 : u("Department") = 1
                                     u("Start") = Now.AddDays(-10) : u("Stop") = Now.AddDays(10) : u("ID") = intUser + 1000 : u("Key_Code") = intUser
                                     For f As Integer = 0 To 9
                                         u("Q" & f) = 0
                                     Next
                                     ' F0 is 384 bytes of the user number's low byte (9001 And
                                     ' &HFF = 41, 9002 gives 42), with quality Q0 = 60 and all
                                     ' other Q columns 0.
                                     u("Q0") = 60 : u("F0") = Enumerable.Repeat(CByte(intUser And &HFF), 384).ToArray
                                     Srv.gdtUsers.Rows.Add(u)
                                 Next
                                 ' AcceptChanges marks the added rows Unchanged, so they are not
                                 ' left as pending additions.
                                 Srv.gdtReaders.AcceptChanges()
                                 Srv.gdtUsers.AcceptChanges()
                                 ' Setting blnRestart comes after the portal and readers are in
                                 ' the lists; the fnPortalConnected wait below relies on the
                                 ' server acting on it.
                                 frmServer.blnRestart = True
                             End Sub)
        End If
        ' Later calls find the process already set up, but a test may have restarted Portal.exe,
        ' so a disconnected portal gets blnRestart again before the 30 s wait.
        If Not fnPortalConnected() Then frmServer.Invoke(Sub() frmServer.blnRestart = True)
        subWaitUntil(AddressOf fnPortalConnected, 30)
    End Sub

    ' logged in as Admin for one job, logged out after it
    Private Sub subAsClient(ByVal subJob As Action(Of NetworkStream, Byte()))
        subPortalReady()
        ' client carries the commands and replies; clientLD only connects to the large-data port,
        ' and Using closes both after the logout.
        Using client As New TcpClient, clientLD As New TcpClient
            Dim arrReply() As Byte = fnLogin(client, "Admin", "admin", "PortalPC")
            ' Byte 1 of the login reply must be 10; bytes 2 to 17 of the same reply are the
            ' 16-byte key used for every later send and receive.
            Assert.Equal(10, arrReply(1))
            clientLD.Connect("127.0.0.1", Srv.gintPortLargeData)
            ' Waits until the server has registered one client before the job starts.
            subWaitForClients(1)
            Dim arrKey() As Byte = arrReply.Skip(2).Take(16).ToArray
            Try
                subJob(client.GetStream, arrKey)
            Finally
                ' Runs even when the job's assertions fail: it sends {0, 56} and waits for
                ' glistClients to empty, so the next test logs in with no client left over.
                subSend(client.GetStream, {0, 56}, arrKey)
                subWaitUntil(Function() Srv.glistClients.Count = 0, 30)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Packs target and command, then each integer as 4 BitConverter bytes; fnCommand(4, 49, 9001)
    ''' gives {4, 49, 41, 35, 0, 0}, since 9001 = &amp;H2329.
    ''' </summary>
    Private Shared Function fnCommand(ByVal bytTarget As Byte, ByVal bytCommand As Byte, ParamArray arrInts() As Integer) As Byte()
        Dim listOut As New List(Of Byte) From {bytTarget, bytCommand}
        For Each i As Integer In arrInts
            listOut.AddRange(BitConverter.GetBytes(i))
        Next
        Return listOut.ToArray
    End Function

    ' the next message from the server that begins with arrHead; beacons and other events are passed over
    Private Shared Function fnReply(ByVal stream As NetworkStream, ByVal arrKey() As Byte, ByVal arrHead() As Byte, Optional ByVal intSeconds As Integer = 30) As Byte()
        Dim tEnd As Date = Now.AddSeconds(intSeconds)
        ' Each fnReceive blocks until a message arrives, so the deadline is only checked between
        ' messages; messages that do not match are dropped and no later call can see them.
        Do While Now < tEnd
            Dim arrIn() As Byte = fnReceive(stream, arrKey)
            If arrIn.Take(arrHead.Length).SequenceEqual(arrHead) Then Return arrIn
        Loop
        Throw New TimeoutException("no reply " & String.Join(",", arrHead))
    End Function

    ''' <summary>
    ''' Replies about one reader carry its number as 4 bytes right after target and command, so
    ''' matching on these 6 bytes picks the reply for that reader, and its payload starts at offset
    ''' 6.
    ''' </summary>
    Private Shared Function fnReaderHead(ByVal bytTarget As Byte, ByVal bytCommand As Byte, ByVal intReader As Integer) As Byte()
        Return New Byte() {bytTarget, bytCommand}.Concat(BitConverter.GetBytes(intReader)).ToArray
    End Function

    Private Shared Function fnMemory(ByVal stream As NetworkStream, ByVal arrKey() As Byte, ByVal intReader As Integer) As Integer
        subSend(stream, fnCommand(4, 49, intReader), arrKey)
        ' The count is the Int32 at offset 10 of the 4/49 reply; the tests compare it with 0, 1
        ' and 2.
        Return BitConverter.ToInt32(fnReply(stream, arrKey, {4, 49}), 10)
    End Function

    Private Shared Sub subUploadAndWait(ByVal stream As NetworkStream, ByVal arrKey() As Byte, ByVal intReader As Integer)
        ' The 4/52 reply only acknowledges the request; the templates are counted as done when
        ' listPendingUpdates is empty, which may take up to 60 s.
        subSend(stream, fnCommand(4, 52, intReader), arrKey)
        fnReply(stream, arrKey, {4, 52})
        subWaitUntil(Function() frmServer.listPendingUpdates.Count = 0, 60)
    End Sub

    <Fact>
    Public Sub PortalStatusShowsThePortalOnline()
        subAsClient(Sub(s, k)
                        subSend(s, {1, 59}, k)
                        Dim arr() As Byte = fnReply(s, k, {1, 34})
                        ' The count is an Int32 at offset 2, followed by 5-byte entries from
                        ' offset 6 (a 4-byte number, then a status byte); entry i starts at 6 + 5
                        ' * i, and First throws if the portal is not listed.
                        Dim intAt As Integer = Enumerable.Range(0, BitConverter.ToInt32(arr, 2)).Select(Function(i) 6 + i * 5).First(Function(i) BitConverter.ToInt32(arr, i) = PORTAL)
                        Assert.Equal(32, arr(intAt + 4))
                    End Sub)
    End Sub

    ' a portal that still has readers: the server refuses its delete (253) and tells no client that it is gone
    <Fact>
    Public Sub APortalWithReadersIsNotDeletedByTheServer()
        subAsClient(Sub(s, k)
                        ' Asks for deletion of the test portal, whose readers are still in
                        ' gdtReaders, and expects 1/253 back.
                        subSend(s, fnCommand(1, 3, PORTAL), k)
                        fnReply(s, k, {1, 253})
                        ' The status request gives an end point: every message up to its 1/34
                        ' reply is checked, and none may be 1/3.
                        subSend(s, {1, 59}, k)
                        Dim arrIn() As Byte
                        Do
                            arrIn = fnReceive(s, k)
                            Assert.False(arrIn.Take(2).SequenceEqual({CByte(1), CByte(3)}))
                        Loop Until arrIn.Take(2).SequenceEqual({CByte(1), CByte(34)})
                        Assert.True(fnPortalConnected())
                    End Sub)
    End Sub

    ' the stand-in stopped: 33 (offline) to the clients; started again: reconnected, 32 (online)
    <Fact>
    Public Sub PortalGoesOfflineAndComesBackOnline()
        subAsClient(Sub(s, k)
                        procPortal.Kill()
                        ' WaitForExit makes sure the old process is gone before a new one is
                        ' started on the same port.
                        procPortal.WaitForExit()
                        ' Up to 90 s for the server to notice the loss and report 1/33 for this
                        ' portal, and the same again for 1/32 after the restart.
                        fnReply(s, k, fnReaderHead(1, 33, PORTAL), 90)
                        subStartPortalStandIn()
                        fnReply(s, k, fnReaderHead(1, 32, PORTAL), 90)
                        subWaitUntil(AddressOf fnPortalConnected, 10)
                    End Sub)
    End Sub

    ' the stand-in stopped: two users uploaded to its reader wait, and the server window's status bar counts them until 224/54 deletes them
    <Fact>
    Public Sub ServerWindowShowsThePendingUpdates()
        ' The label is read through Invoke on the form's thread and compared as text.
        Dim fnLabel As Func(Of String) = Function() frmServer.Invoke(Function() Srv.My.MyProject.Forms.frmMain.tsslPendingUpdates.Text)
        subAsClient(Sub(s, k)
                        procPortal.Kill()
                        procPortal.WaitForExit()
                        fnReply(s, k, fnReaderHead(1, 33, PORTAL), 90)
                        ' With Portal.exe stopped, the two users' uploads to the finger reader
                        ' cannot be delivered, so they stay pending and the label shows 2.
                        subSend(s, fnCommand(4, 52, R_FINGER), k)
                        fnReply(s, k, {4, 52})
                        subWaitUntil(Function() fnLabel() = "2", 20)
                        subSend(s, {224, 54}, k)
                        subWaitUntil(Function() fnLabel() = "0", 20)
                        ' Started again so that later tests find the portal online.
                        subStartPortalStandIn()
                    End Sub)
    End Sub

    <Fact>
    Public Sub ServerSendsBeaconsToThePortal()
        subPortalReady()
        ' Needs no client login: it waits for Portal.exe to log the serial built from the bytes
        ' 21, 65 and 128, followed by " command 23".
        subWaitUntil(Function() fnPortalSaid(Srv.fnBytesArrayToSerial(21, 65, 128) & " command 23"), 30)
    End Sub

    ' saved as at exit (Tasks.tsk beside the exe), loaded as at start
    <Fact>
    Public Sub PendingTasksAreSavedAndLoadedAgain()
        subPortalReady()
        ' The whole swap runs in one Invoke, so the server cannot use listPendingUpdates while it
        ' holds the test entry.
        Dim listLoaded As List(Of Srv.frmKomunikacija.stPendingUpdate) = frmServer.Invoke(Function()
                                                                                               Dim f As Srv.frmKomunikacija = frmServer
                                                                                               Dim listKept As List(Of Srv.frmKomunikacija.stPendingUpdate) = f.listPendingUpdates
                                                                                               f.listPendingUpdates = New List(Of Srv.frmKomunikacija.stPendingUpdate) From {New Srv.frmKomunikacija.stPendingUpdate With {.Reader = R_FINGER, .Task = 101, .User_or_ID = 77}}
                                                                                               f.subSaveTasks()
                                                                                               f.listPendingUpdates = New List(Of Srv.frmKomunikacija.stPendingUpdate)
                                                                                               f.subLoadTasks()
                                                                                               Dim listOut As List(Of Srv.frmKomunikacija.stPendingUpdate) = f.listPendingUpdates
                                                                                               ' The saved live list is put back and written again,
                                                                                               ' so Tasks.tsk ends up holding the server's own
                                                                                               ' tasks and not the test entry.
                                                                                               f.listPendingUpdates = listKept
                                                                                               f.subSaveTasks()
                                                                                               Return listOut
                                                                                           End Function)
        ' Single fails unless exactly one task was loaded; 77UI matches User_or_ID as an unsigned
        ' integer.
        Assert.Equal(77UI, listLoaded.Single.User_or_ID)
        Assert.Equal(R_FINGER, listLoaded.Single.Reader)
    End Sub

    ' every configuration step answered 255 (steps 1-6 for a finger reader)
    <Fact>
    Public Sub ConfigureReaderIsAcceptedInEveryStep()
        subAsClient(Sub(s, k)
                        ' One 4/4 request gives six replies headed FE/73 plus the reader number;
                        ' bytes 6 and 7 must be {1, step}, in step order 1 to 6.
                        subSend(s, fnCommand(4, 4, R_FINGER), k)
                        For bytStep As Byte = 1 To 6
                            Assert.Equal(New Byte() {1, bytStep}, fnReply(s, k, fnReaderHead(&HFE, &H73, R_FINGER)).Skip(6).Take(2).ToArray)
                        Next
                    End Sub)
    End Sub

    ' what configure sent comes back: mode (TFT: F0), security level 3, the Wiegand 26 format
    <Fact>
    Public Sub PropertiesAreTheStoredSettings()
        subAsClient(Sub(s, k)
                        ' Configures first and consumes its six step replies, so the 4/8 read
                        ' returns what was just sent.
                        subSend(s, fnCommand(4, 4, R_FINGER), k)
                        For bytStep As Byte = 1 To 6
                            fnReply(s, k, fnReaderHead(&HFE, &H73, R_FINGER))
                        Next
                        subSend(s, fnCommand(4, 8, R_FINGER), k)
                        Dim arr() As Byte = fnReply(s, k, fnReaderHead(&HFE, &H72, R_FINGER))
                        Assert.Equal(New Byte() {&HF0, 3}, arr.Skip(6).Take(2).ToArray)
                        ' Bytes 9 to 31 must equal the comma-separated Data of Wiegand row 1 as
                        ' bytes; "26,1" would give {26, 1}, and Find(1) looks the row up by its
                        ' key.
                        Assert.Equal(Split(Srv.gdtWiegand.Rows.Find(1)("Data").ToString, ",").Select(Function(x) CByte(x)).ToArray, arr.Skip(9).Take(23).ToArray)
                    End Sub)
    End Sub

    <Fact>
    Public Sub KeyLengthGoesToTheCardReaders()
        subAsClient(Sub(s, k)
                        ' {4, 10} names no reader; the reply checked is the one tagged with
                        ' R_CARD, the reader of type 3.
                        subSend(s, {4, 10}, k)
                        Assert.Equal(New Byte() {1, 1}, fnReply(s, k, fnReaderHead(&HFE, &H75, R_CARD)).Skip(6).Take(2).ToArray)
                    End Sub)
    End Sub

    ' online (11), type 16, version 1.0
    <Fact>
    Public Sub CheckVersionGivesTypeAndVersion()
        subAsClient(Sub(s, k)
                        subSend(s, fnCommand(4, 7, R_FINGER), k)
                        ' Bytes 6 to 9 of the FE/71 reply: status, type, then the two version
                        ' parts.
                        Assert.Equal(New Byte() {11, 16, 1, 0}, fnReply(s, k, fnReaderHead(&HFE, &H71, R_FINGER)).Skip(6).Take(4).ToArray)
                    End Sub)
    End Sub

    <Fact>
    Public Sub CalibrateIsAnswered()
        subAsClient(Sub(s, k)
                        subSend(s, fnCommand(4, 18, R_FINGER), k)
                        ' 254 and 116 are &HFE and &H74, written in decimal; byte 6 of the reply
                        ' must be 21.
                        Assert.Equal(21, fnReply(s, k, fnReaderHead(254, 116, R_FINGER))(6))
                    End Sub)
    End Sub

    ' the two users' templates go through the task queue into the reader, whose memory then counts them
    <Fact>
    Public Sub UploadUsersFillsTheReaderMemory()
        subAsClient(Sub(s, k)
                        ' Deleting all users first makes the count start at 0 whatever earlier
                        ' tests uploaded.
                        subSend(s, fnCommand(4, 50, R_FINGER), k)
                        fnReply(s, k, {4, 50})
                        Assert.Equal(0, fnMemory(s, k, R_FINGER))
                        subUploadAndWait(s, k, R_FINGER)
                        Assert.Equal(2, fnMemory(s, k, R_FINGER))
                    End Sub)
    End Sub

    <Fact>
    Public Sub DeleteAllUsersEmptiesTheReader()
        subAsClient(Sub(s, k)
                        subUploadAndWait(s, k, R_FINGER)
                        Assert.NotEqual(0, fnMemory(s, k, R_FINGER))
                        subSend(s, fnCommand(4, 50, R_FINGER), k)
                        ' Byte 10 of the 4/50 reply must be 255 before the memory is counted
                        ' again.
                        Assert.Equal(255, fnReply(s, k, {4, 50})(10))
                        Assert.Equal(0, fnMemory(s, k, R_FINGER))
                    End Sub)
    End Sub

    ' a user whose Stop is past: its ID is deleted from the reader through the task queue
    <Fact>
    Public Sub DeleteExpiredUsersTakesThemOffTheReader()
        subAsClient(Sub(s, k)
                        subSend(s, fnCommand(4, 50, R_FINGER), k)
                        fnReply(s, k, {4, 50})
                        subUploadAndWait(s, k, R_FINGER)
                        Assert.Equal(2, fnMemory(s, k, R_FINGER))
                        Dim u As DataRow = Srv.gdtUsers.Rows.Find(9002)
                        ' The change runs on the form's thread; user 9002 has been expired for 5
                        ' days when 4/56 is sent with the values 1 and R_FINGER.
                        frmServer.Invoke(Sub() u("Stop") = Now.AddDays(-5))
                        Try
                            subSend(s, fnCommand(4, 56, 1, R_FINGER), k)
                            ' The reply begins 4, 56, 255 and the reader's 4 bytes; the deletion
                            ' itself goes through listPendingUpdates, so the count is read only
                            ' after that list empties.
                            Assert.Equal(New Byte() {4, 56, 255}.Concat(BitConverter.GetBytes(R_FINGER)).ToArray, fnReply(s, k, {4, 56}).Take(7).ToArray)
                            subWaitUntil(Function() frmServer.listPendingUpdates.Count = 0, 60)
                            Assert.Equal(1, fnMemory(s, k, R_FINGER))
                        Finally
                            ' Restores user 9002's Stop and accepts the change, even when an
                            ' assertion failed, so later uploads count both users again.
                            frmServer.Invoke(Sub()
                                                 u("Stop") = Now.AddDays(10)
                                                 Srv.gdtUsers.AcceptChanges()
                                             End Sub)
                        End Try
                    End Sub)
    End Sub

    ' 115/86: the request's number and finger, the quality, then the 384-byte template (first byte 68-70)
    <Fact>
    Public Sub TemplateBySwipeGivesTheTemplate()
        subAsClient(Sub(s, k)
                        ' Reader, user 9001 and request number 42 as Int32s, then finger 3 as one
                        ' byte; the reply is matched on its first byte (115) only.
                        subSend(s, fnCommand(4, 44, R_FINGER, 9001, 42).Concat({CByte(3)}).ToArray, k)
                        Dim arr() As Byte = fnReply(s, k, {115}, 60)
                        Assert.Equal(New Byte() {115, 86, 42, 0, 0, 0, 3}, arr.Take(7).ToArray)
                        Assert.InRange(arr(7), 0, 100)
                        Assert.InRange(arr(8), 68, 70)
                        ' At least 8 header bytes plus the 384 template bytes, so at least 392
                        ' bytes.
                        Assert.True(arr.Length >= 8 + 384)
                    End Sub)
    End Sub

    ' "serial|type name|version" of every reader of the portal
    <Fact>
    Public Sub SearchDevicesFindsThePortalsReaders()
        subAsClient(Sub(s, k)
                        subSend(s, fnCommand(4, 48, PORTAL), k)
                        Dim arr() As Byte = fnReply(s, k, {4, 48})
                        ' The text length is the Int32 at offset 6 and the UTF-8 text starts at
                        ' offset 10; devices are separated by ^ and their fields by |.
                        Dim strFound As String = Text.Encoding.UTF8.GetString(arr, 10, BitConverter.ToInt32(arr, 6))
                        ' The serials come back in the order STAND_IN_READERS gives them, and the
                        ' last device's text ends with version 1.0.
                        Assert.Equal({"000100001", "000100002", "000100003"}, strFound.Split("^"c).Select(Function(d) d.Split("|"c)(0)).ToArray)
                        Assert.EndsWith("|1.0", strFound)
                    End Sub)
    End Sub

    Private Shared Function fnFirmware(ByVal bytDevice As Byte, ByVal intModel As Integer) As Byte()
        ' 16 + 2 * 64 = 144 bytes; Random(1) is seeded, so every run sends the same bytes.
        Dim arrFirmware(16 + 2 * 64 - 1) As Byte
        Call New Random(1).NextBytes(arrFirmware)
        ' Message layout: 10, device, model as Int32, length as Int32 (144), then the data, 154
        ' bytes in all.
        Return fnCommand(10, bytDevice, intModel, arrFirmware.Length).Concat(arrFirmware).ToArray
    End Function

    <Fact>
    Public Sub FirmwareForThePortalIsLoaded()
        subAsClient(Sub(s, k)
                        subSend(s, fnFirmware(1, PORTAL), k)
                        ' Only a reply whose first seven bytes are exactly these is taken, and
                        ' byte 11 of it must be 255.
                        Assert.Equal(255, fnReply(s, k, {10, 1, 1, 0, 0, 0, 79}, 60)(11))
                    End Sub)
    End Sub

    <Fact>
    Public Sub FirmwareForAReaderIsLoaded()
        subAsClient(Sub(s, k)
                        subSend(s, fnFirmware(4, R_FINGER), k)
                        ' Same check for device 4 and the finger reader.
                        Assert.Equal(255, fnReply(s, k, {10, 4, 1, 0, 0, 0, 79}, 60)(11))
                    End Sub)
    End Sub

    ' "AYT??" to the Sistem row BroadcastAddress (127.0.0.1): the stand-in answers, named by its portal
    <Fact>
    Public Sub PortalSearchFindsThePortal()
        subAsClient(Sub(s, k)
                        ' The search reaches Portal.exe only because the system table's
                        ' BroadcastAddress is 127.0.0.1.
                        Assert.Equal("127.0.0.1", Srv.gdtSistem.Select("Parameter = 'BroadcastAddress'").Single()("Value1"))
                        subSend(s, {1, 45}, k)
                        Dim arr() As Byte = fnReply(s, k, {1, 45})
                        ' Table length is the Int32 at offset 6, and the compressed table starts
                        ' at offset 10.
                        Dim dt As DataTable = Srv.fnDeSerializeAndDeCompressDATATABLE(arr.Skip(10).Take(BitConverter.ToInt32(arr, 6)).ToArray)
                        Assert.Equal("127.0.0.1", dt.Rows(0)("IP"))
                        Assert.Equal(Srv.glistPortals.First(Function(p) p.IP = "127.0.0.1").Name, dt.Rows(0)("Name"))
                    End Sub)
    End Sub

    ' read the settings with the password, write them back changed, read the change
    <Fact>
    Public Sub OnlineSetupReadsAndWritesThePortalSettings()
        subAsClient(Sub(s, k)
                        Dim dt As New DataTable("PortalSettings")
                        For Each strColumn As String In {"Name", "IP", "SetupPort", "Password"}
                            dt.Columns.Add(strColumn, If(strColumn = "SetupPort", GetType(Integer), GetType(String)))
                        Next
                        dt.Columns.Add("Data", GetType(Byte()))
                        ' One row: name, IP, SetupPort 8000, password and empty Data; the same
                        ' table is sent for both read and write.
                        dt.Rows.Add("Test portal", "127.0.0.1", 8000, "00000000", Nothing)
                        Dim fnRead As Func(Of Byte()) = Function()
                                                            Dim arrTable() As Byte = Srv.fnSerializeAndCompressDATATABLE(dt)
                                                            subSend(s, fnCommand(1, 46, arrTable.Length).Concat(arrTable).ToArray, k)
                                                            Dim arr() As Byte = fnReply(s, k, {1, 46})
                                                            ' Byte 6 of the 1/46 reply must be 255; the table
                                                            ' length is at offset 7 and the table starts at
                                                            ' offset 11.
                                                            Assert.Equal(255, arr(6))
                                                            Return Srv.fnDeSerializeAndDeCompressDATATABLE(arr.Skip(11).Take(BitConverter.ToInt32(arr, 7)).ToArray).Rows(0)("Data")
                                                        End Function
                        Dim arrData() As Byte = fnRead()
                        ' CopyTo throws unless Data is at least 5 bytes long; the last byte set to
                        ' '9' (57) is what the second read checks.
                        Text.Encoding.ASCII.GetBytes("WRITE").CopyTo(arrData, 0)
                        arrData(arrData.Length - 1) = AscW("9"c)
                        dt.Rows(0)("Data") = arrData
                        Dim arrWrite() As Byte = Srv.fnSerializeAndCompressDATATABLE(dt)
                        subSend(s, fnCommand(1, 47, arrWrite.Length).Concat(arrWrite).ToArray, k)
                        ' The write reply's byte 6 must be 0, and a fresh read must then end in
                        ' 57.
                        Assert.Equal(0, fnReply(s, k, {1, 47})(6))
                        Assert.Equal(AscW("9"c), fnRead().Last)
                    End Sub)
    End Sub

End Class
