Imports Clt = ValriFen

' The users report and the system events report, opened from the Reports node of the client's window while
' it is logged in to a server process (ClientTests.vb's ClientSession and ServerProcessFixture).
<Trait("Part", "Client")>
Public Class ReportsTests
    Inherits ClientSession
    Implements IClassFixture(Of ServerProcessFixture)

    ''' <summary>
    ''' The server process shared by every test of this class through the class fixture; only its
    ''' port is read here.
    ''' </summary>
    Private ReadOnly srv As ServerProcessFixture

    Public Sub New(ByVal fixture As ServerProcessFixture)
        srv = fixture
    End Sub

    ''' <summary>
    ''' Writes a server entry for the fixture's port, starts the client and requires the status
    ''' strip to read Admin, so each report test begins from a finished login.
    ''' </summary>
    Private Function fnStartLoggedIn() As Clt.frmMain
        subWriteServer("Test", srv.intPort, "admin", True)
        Dim frm As Clt.frmMain = fnStartClient()
        Assert.Equal("Admin", frm.tsslLogin.Text)
        Return frm
    End Function

    ' a double click on a node under Reports, as the user makes it
    Private Shared Sub subOpenReportNode(ByVal frm As Clt.frmMain, ByVal strNode As String)
        Dim node As TreeNode = frm.tvUsers.Nodes("Reports").Nodes(strNode)
        ' The double-click handler is private, so it is found by reflection and called with a
        ' left-button, two-click event on the node, which is looked up by its key under Reports.
        frm.GetType.GetMethod("tvUsers_NodeMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {frm.tvUsers, New TreeNodeMouseClickEventArgs(node, MouseButtons.Left, 2, 0, 0)})
    End Sub

    ' the shown report: its text boxes by name and its rows
    Private Function fnShownReport(ByRef dicTexts As Dictionary(Of String, String)) As DataGridView
        ' Waits for a report window to open, then requires exactly one; Single throws if another
        ' report window is still open.
        Assert.True(fnWaitFor(Function() Application.OpenForms.OfType(Of Clt.frmReport).Any))
        Dim frm As Clt.frmReport = Application.OpenForms.OfType(Of Clt.frmReport).Single
        ' Texts are keyed by control name, so ToDictionary throws if two text boxes share a name;
        ' callers read entries such as repID and txtReportTitle.
        dicTexts = frm.crvReport.Controls.OfType(Of TextBox).ToDictionary(Function(t) t.Name, Function(t) t.Text)
        Return frm.crvReport.Controls.OfType(Of DataGridView).Single
    End Function

    ''' <summary>
    ''' Opens the system events report for the days dateFrom to dateTo and returns its grid; a given
    ''' timeStart also turns on the each-day window from timeStart to timeEnd.
    ''' </summary>
    Private Function fnSystemReport(ByVal dateFrom As Date, ByVal dateTo As Date, ByRef dicTexts As Dictionary(Of String, String),
                                    Optional ByVal timeStart As Date = Nothing, Optional ByVal timeEnd As Date = Nothing) As DataGridView
        Dim frmM As Clt.frmMain = fnStartLoggedIn()
        subOpenReportNode(frmM, "SystemReport")
        Dim frm As Clt.frmSystemReports = Application.OpenForms.OfType(Of Clt.frmSystemReports).Single
        frm.dtpFrom.Value = dateFrom
        frm.dtpTo.Value = dateTo
        ' An omitted Date is Nothing, the smallest Date value, so only a passed start time turns
        ' the window on; timeEnd is then used as given.
        If timeStart <> Nothing Then
            frm.chkRepeat.Checked = True
            frm.dtpTimeStart.Value = timeStart
            frm.dtpTimeEnd.Value = timeEnd
        End If
        ' Show builds the report, and fnShownReport then looks for the window it opens.
        frm.btnShow.PerformClick()
        Return fnShownReport(dicTexts)
    End Function

    <Fact>
    Public Sub UsersReportListsNamesIDsAndAccessLevels()
        Dim frmM As Clt.frmMain = fnStartLoggedIn()
        ' two users as the client holds them after the server has added them
        For Each arrUser In {New Object() {901, "Ana", 1001L, 1}, New Object() {902, "Boris", 1002L, 2}}
            Dim dr As DataRow = Clt.gdtUsers.NewRow
            ' The columns are filled by name, so each array is RedBr, Name, ID and AccessLevel in
            ' that order.
            dr("RedBr") = arrUser(0) : dr("Name") = arrUser(1) : dr("ID") = arrUser(2) : dr("AccessLevel") = arrUser(3)
            Clt.gdtUsers.Rows.Add(dr)
        Next
        subOpenReportNode(frmM, "ReportID")
        Dim dicTexts As Dictionary(Of String, String) = Nothing
        Dim dgv As DataGridView = fnShownReport(dicTexts)
        ' The repID text box must carry the repID resource, which shows that the users report was
        ' the one opened.
        Assert.Equal(Clt.My.Resources.repID, dicTexts("repID"))
        ' Each row is flattened to Name|ID|AccessLevel; access levels 1 and 2 must come out as the
        ' ALUnlimited and ALNoAccess texts, in the order the rows were added.
        Dim listRows = dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells("Name").Value, r.Cells("ID").Value, r.Cells("AccessLevel").Value)).ToList
        Assert.Equal({"Ana|1001|" & Clt.My.Resources.ALUnlimited, "Boris|1002|" & Clt.My.Resources.ALNoAccess}, listRows)
    End Sub

    <Fact>
    Public Sub SystemReportListsTheServersEventsOfTheDays()
        Dim dicTexts As Dictionary(Of String, String) = Nothing
        Dim dgv As DataGridView = fnSystemReport(Today, Today, dicTexts)
        ' The title starts with the report name, a line break and the day written as dd MMMM yyyy;
        ' CR LF is turned into the platform's newline so the comparison holds where vbNewLine is
        ' LF alone.
        Assert.StartsWith(Clt.My.Resources.SystemEvents & vbNewLine & Format(Today, "dd MMMM yyyy"), dicTexts("txtReportTitle").Replace(vbCrLf, vbNewLine))
        ' the server's start and this login, in the client's language
        Dim listEvents = dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Event").Value)).ToList
        ' Both events are found by key in gdtEvents, and their text is taken from the column named
        ' L followed by the client's language number.
        For Each intEvent As Integer In {10001, 20001}
            Assert.Contains(CStr(Clt.gdtEvents.Rows.Find(intEvent)("L" & Clt.gstrLanguageNumber)), listEvents)
        Next
        ' Every row's Vreme must fall on today, so the one-day range lets in no event from another
        ' day.
        Assert.All(dgv.Rows.Cast(Of DataGridViewRow), Sub(r) Assert.Equal(Today, CDate(r.Cells("Vreme").Value).Date))
    End Sub

    <Fact>
    Public Sub SystemReportEachDayKeepsOnlyTheTimeWindow()
        ' A twenty-minute window around the present, so the login made just before lies inside it.
        Dim timeStart As Date = Now.AddMinutes(-10), timeEnd As Date = Now.AddMinutes(10)
        Dim dicTexts As Dictionary(Of String, String) = Nothing
        Dim dgv As DataGridView = fnSystemReport(Today, Today, dicTexts, timeStart, timeEnd)
        Assert.EndsWith(Clt.My.Resources.EachDay & " " & Format(timeStart, "HH:mm") & " - " & Format(timeEnd, "HH:mm"), dicTexts("txtReportTitle"))
        ' this login is in the window; whole minutes count, and a window past midnight keeps either side
        Assert.Contains(CStr(Clt.gdtEvents.Rows.Find(20001)("L" & Clt.gstrLanguageNumber)), dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Event").Value)))
        ' The title shows whole minutes, so the accepted range runs from the start of the first
        ' minute to the end of the last: 10:03:27 to 10:23:27 becomes 10:03:00 to 10:23:59.
        Dim tsStart As TimeSpan = New TimeSpan(timeStart.Hour, timeStart.Minute, 0), tsEnd As TimeSpan = New TimeSpan(timeEnd.Hour, timeEnd.Minute, 59)
        For Each r As DataGridViewRow In dgv.Rows
            Dim ts As TimeSpan = CDate(r.Cells("Vreme").Value).TimeOfDay
            ' When the window crosses midnight its start is after its end, e.g. 23:52 to 00:12,
            ' and a time passes if it is 23:52 or later or 00:12:59 or earlier; the time itself is
            ' the failure message.
            Assert.True(If(tsStart <= tsEnd, ts >= tsStart AndAlso ts <= tsEnd, ts >= tsStart OrElse ts <= tsEnd), ts.ToString)
        Next
    End Sub

    <Fact>
    Public Sub SystemReportOfDaysWithoutEventsIsEmpty()
        Dim dicTexts As Dictionary(Of String, String) = Nothing
        ' A two-day range three years back, where the freshly started server is expected to hold
        ' no events.
        Dim dgv As DataGridView = fnSystemReport(Today.AddYears(-3), Today.AddYears(-3).AddDays(1), dicTexts)
        Assert.Contains(Format(Today.AddYears(-3), "dd MMMM yyyy"), dicTexts("txtReportTitle"))
        Assert.Equal(0, dgv.Rows.Count)
    End Sub

End Class
