Imports Clt = ValriFen

' Excel import/export of users: frmImport (check data, import, cancel) and frmMain's Export and Create Excel
' Template, with the client logged in to a server of its own (ServerProcessFixture).
Public MustInherit Class ExcelSession
    Inherits ClientSession
    Implements IClassFixture(Of ServerProcessFixture), IDisposable

    ''' <summary>
    ''' One server for the whole test class; each test still starts its own client in the
    ''' constructor.
    ''' </summary>
    Protected ReadOnly srv As ServerProcessFixture
    ''' <summary>
    ''' A fresh random folder per test instance, created when the instance is built; Dispose deletes
    ''' it with all workbooks and exports in it.
    ''' </summary>
    Protected ReadOnly strTemp As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
    Protected frmM As Clt.frmMain

    Public Sub New(ByVal fixture As ServerProcessFixture)
        srv = fixture
        ' Mono's file dialogs open on the desktop folder and stop on a message box when it is missing
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        subWriteServer("Test", srv.intPort, "admin", True)
        frmM = fnStartClient()
        ' Waits until the users tree has five top nodes before any test acts on the main form.
        Assert.True(fnWaitFor(Function() frmM.tvUsers.Nodes.Count = 5))
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' The client is closed first, then the temp folder is removed recursively.
        MyBase.Dispose()
        IO.Directory.Delete(strTemp, True)
    End Sub

    ' a copy of the shipped template.xls with these rows under its header (Nothing: no cell)
    Protected Function fnWorkbook(ByVal ParamArray arrRows()() As String) As String
        Dim wb As NPOI.SS.UserModel.IWorkbook
        ' Only read from template.xls; the result is saved under a new random name in strTemp, so
        ' the shipped file is never changed.
        Using fs As New IO.FileStream(fnPath("template.xls"), IO.FileMode.Open, IO.FileAccess.Read)
            wb = New NPOI.HSSF.UserModel.HSSFWorkbook(fs)
        End Using
        Dim sheet As NPOI.SS.UserModel.ISheet = wb.GetSheet("Sheet1")
        For r As Integer = 0 To arrRows.Length - 1
            Dim row As NPOI.SS.UserModel.IRow = sheet.CreateRow(r + 1)
            For c As Integer = 0 To arrRows(r).Length - 1
                ' Every value goes in as a text cell; a Nothing leaves the cell absent, which is
                ' how blank columns are made.
                If arrRows(r)(c) IsNot Nothing Then row.CreateCell(c).SetCellValue(arrRows(r)(c))
            Next
        Next
        ' Assigning the function name sets the returned path, which the Using block below then
        ' fills.
        fnWorkbook = IO.Path.Combine(strTemp, IO.Path.GetRandomFileName() & ".xls")
        Using fs As New IO.FileStream(fnWorkbook, IO.FileMode.Create)
            wb.Write(fs)
        End Using
    End Function

    ' a finger cell as the export writes it: quality\CRC\b0|b1|…
    Protected Shared Function fnFingerCell(ByVal arrFinger() As Byte) As String
        ' Quality is always 60; for example bytes {1, 2} give "60\<CRC>\1|2", with the CRC taken
        ' from the client's own fnCRC_Finger.
        Return "60\" & Clt.fnCRC_Finger(arrFinger) & "\" & String.Join("|", arrFinger)
    End Function

    ' Import Users from Excel with the workbook; every option ticked (ID rather than Site/User Code unless asked)
    Protected Function fnOpenImport(ByVal strFile As String, Optional ByVal blnSiteUserCode As Boolean = False) As Clt.frmImport
        ' Registered before the menu click because the click opens the file dialog with this
        ' title.
        subAnswerDialog(Clt.My.Resources.SelectExcelForImport, strFile)
        frmM.tsmiImport.PerformClick()
        ' Single requires exactly one import window, so a test that reopens the import must close
        ' the earlier window first.
        Dim frm As Clt.frmImport = Application.OpenForms.OfType(Of Clt.frmImport).Single
        frm.chbName.Checked = True
        ' Exactly one of chbID and chbSiteUserCode is ticked, chosen by blnSiteUserCode.
        For Each chb As CheckBox In {frm.chbKey_Code, frm.chbDepartment, frm.chbAccessLevel, frm.chbStart, frm.chbStop, frm.chbFingers, If(blnSiteUserCode, frm.chbSiteUserCode, frm.chbID)}
            chb.Checked = True
        Next
        Return frm
    End Function

    Protected Shared Function fnGrid(ByVal dgv As DataGridView) As List(Of String)
        ' One "<column 0>: <column 1>" string per grid row, for example "Imp Ann: ADD".
        Return dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value) & ": " & CStr(r.Cells(1).Value)).ToList
    End Function

    Protected Function fnUser(ByVal strName As String) As DataRow
        ' Returns Nothing when no user has the name; SingleOrDefault throws if two do.
        Return Clt.gdtUsers.Select("Name = '" & strName & "'").SingleOrDefault
    End Function

End Class

<Trait("Part", "Client")>
Public Class ExcelImportTests
    Inherits ExcelSession

    Public Sub New(ByVal fixture As ServerProcessFixture)
        MyBase.New(fixture)
    End Sub

    ''' <summary>
    ''' Rejected rows show this prefix followed by their reason.
    ''' </summary>
    Private ReadOnly strREJ As String = Clt.My.Resources.importAction_REJECTED & " "

    <Fact>
    Public Sub ImportSendsNewDepartmentsAccessLevelsAndUsersAndThenChanges()
        ' 384 bytes of (i * 7) mod 256, so every byte differs from its neighbours.
        Dim arrFinger() As Byte = Enumerable.Range(0, 384).Select(Function(i) CByte(i * 7 And 255)).ToArray
        ' Columns follow the export header: Name, ID, Key Code, Department, Access Level, Valid
        ' From, Valid Until, Site Code, User Code, then F0 at 9, so Ann's finger at 12 lands in
        ' F3; dates are day/month/year, so "1/2/2024" is 1 February.
        Dim frm As Clt.frmImport = fnOpenImport(fnWorkbook(
            {"Imp Ann", "131073", "1234", "Imp Sales", "Imp Day", "1/2/2024", "31/12/2030", Nothing, Nothing, Nothing, Nothing, Nothing, fnFingerCell(arrFinger)},
            {"Imp Bob", "131074", Nothing, "General", "Unlimited", "5/2/2024", "6/2/2031"},
            {"Imp Bad ID", "12x"},
            {"Imp Bad Date", "131075", Nothing, Nothing, Nothing, "31/2/2024"}))
        frm.btnCheckData.PerformClick()
        Assert.Equal({"General: EXIST", "Imp Sales: ADD"}, fnGrid(frm.dgvDepartments))
        Assert.Equal({"Imp Day: ADD", "Unlimited: EXIST"}, fnGrid(frm.dgvAccessLevels))
        ' "31/2/2024" is not a real date, so the row is rejected with the Valid From checkbox text
        ' in its reason.
        Assert.Equal({"Imp Ann: ADD", "Imp Bob: ADD", "Imp Bad ID: " & strREJ & Clt.My.Resources.import_poraka14,
                      "Imp Bad Date: " & strREJ & "- " & frm.chbStart.Text & Clt.My.Resources.import_poraka27}, fnGrid(frm.dgvUsers))

        frm.btnImport.PerformClick()
        ' The button's text returns to Import once the run ends.
        Assert.Equal(Clt.My.Resources.frmImport_btnImport_Text, frm.btnImport.Text)
        ' Only the first two rows are compared; the rejected rows keep their reasons.
        Assert.Equal({"Imp Ann: ADDED", "Imp Bob: ADDED"}, fnGrid(frm.dgvUsers).Take(2))
        Dim rowAnn As DataRow = fnUser("Imp Ann")
        ' Checked in both the client's table and the server's database.
        Assert.Equal(131073L, CLng(rowAnn("ID")))
        Assert.Equal(New Date(2024, 2, 1), CDate(rowAnn("Start")))
        Assert.Equal(1234, CInt(rowAnn("Key_Code")))
        Assert.Equal("Imp Sales", Clt.gdtDepartments.Rows.Find(rowAnn("Department"))("Name"))
        Assert.Equal("Imp Day", Clt.gdtAL.Rows.Find(rowAnn("AccessLevel"))("Name"))
        Assert.Equal(arrFinger, CType(rowAnn("F3"), Byte()))
        Assert.Null(fnUser("Imp Bad ID"))
        Assert.Equal(2L, srv.fnDb("SELECT COUNT(*) FROM Users WHERE Name LIKE 'Imp %'"))
        Assert.Equal(131073L, srv.fnDb("SELECT ID FROM Users WHERE Name = 'Imp Ann'"))
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM Department WHERE Name = 'Imp Sales'"))
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM AccessLevels WHERE Name = 'Imp Day'"))
        frm.Close()

        ' again, Bob with another key code: Ann is skipped, Bob modified (yes to all), his ID kept
        Dim tmr As New Timer With {.Interval = 100, .Enabled = True}
        ' The ?. skips ticks when no such dialog is visible.
        AddHandler tmr.Tick, Sub() Application.OpenForms.OfType(Of Clt.frmYesNoToAll).FirstOrDefault(Function(f) f.Visible)?.btnYesToAll.PerformClick()
        frm = fnOpenImport(fnWorkbook({"Imp Ann", "131073", "1234", "Imp Sales", "Imp Day", "1/2/2024", "31/12/2030"},
                                      {"Imp Bob", "131074", "77", "General", "Unlimited", "5/2/2024", "6/2/2031"}))
        frm.btnCheckData.PerformClick()
        ' The question comes during Check Data, so the timer is not needed afterwards.
        tmr.Dispose()
        Assert.Equal({"General: EXIST", "Imp Sales: EXIST"}, fnGrid(frm.dgvDepartments))
        ' Ann's row matches what is stored, so it is skipped; only Bob's key code differs.
        Assert.Equal({"Imp Ann: " & Clt.My.Resources.importAction_SKIP, "Imp Bob: MODIFY"}, fnGrid(frm.dgvUsers))
        frm.btnImport.PerformClick()
        Assert.Equal({"Imp Ann: SKIP", "Imp Bob: EDITED"}, fnGrid(frm.dgvUsers))
        Assert.Equal(77, CInt(fnUser("Imp Bob")("Key_Code")))
        Assert.Equal(77L, srv.fnDb("SELECT Key_Code FROM Users WHERE Name = 'Imp Bob'"))
        Assert.Equal(131074L, srv.fnDb("SELECT ID FROM Users WHERE Name = 'Imp Bob'"))
    End Sub

    <Fact>
    Public Sub CancelStopsTheImportAfterTheUserItWasSending()
        Dim frm As Clt.frmImport = fnOpenImport(fnWorkbook({"Can One", "196609"}, {"Can Two", "196610"}, {"Can Three", "196611"}))
        frm.btnCheckData.PerformClick()
        ' Cancel is pressed once the first user is confirmed; the question is answered Yes
        AddHandler frm.dgvUsers.CellValueChanged, Sub() If frm.btnImport.Text = Clt.My.Resources.frmLogin_btnCancel_Text Then frm.btnImport.PerformClick()
        ' The cancel question is answered Yes, and it must be the only notice shown.
        subAnswerNotice(DialogResult.Yes)
        frm.btnImport.PerformClick()
        Assert.Equal(Clt.My.Resources.q101, listNotices.Single)
        ' Only the user being sent when Cancel was pressed is stored.
        Assert.Equal({"Can One: ADDED", "Can Two: ADD", "Can Three: ADD"}, fnGrid(frm.dgvUsers))
        Assert.Equal(Clt.My.Resources.frmImport_btnImport_Text, frm.btnImport.Text)
        Assert.False(frm.btnImport.Enabled)
        ' Gives any send still in progress time to finish before the server rows are counted.
        Threading.Thread.Sleep(500)
        Application.DoEvents()
        Assert.Equal(1L, srv.fnDb("SELECT COUNT(*) FROM Users WHERE Name LIKE 'Can %'"))
    End Sub

    ' the Import click queued as a tmrEvents tick starts: every row is still confirmed and stored
    <Fact>
    Public Sub ImportClickedWhileTheServerIsReadStoresEveryRow()
        Dim frm As Clt.frmImport = fnOpenImport(fnWorkbook({"Tick One", "327681"}, {"Tick Two", "327682"}, {"Tick Three", "327683"}))
        frm.btnCheckData.PerformClick()
        Dim frmK As Clt.frmKomunikacija = Clt.My.MyProject.Forms.frmKomunikacija
        Dim hnd As EventHandler = Nothing
        ' The handler removes itself, so it runs on one tick only.
        hnd = Sub()
                  RemoveHandler frmK.tmrEvents.Tick, hnd
                  ' BeginInvoke queues the click to run after the current tick's handlers have
                  ' finished.
                  frm.BeginInvoke(New MethodInvoker(AddressOf frm.btnImport.PerformClick))
              End Sub
        AddHandler frmK.tmrEvents.Tick, hnd
        ' the form's own handler is joined again, after this one
        frmK.tmrEvents = frmK.tmrEvents
        ' Up to 20 for the wait, since all three users are sent around the timer's server reads.
        Assert.True(fnWaitFor(Function() fnGrid(frm.dgvUsers).All(Function(s) s.EndsWith(": ADDED")), 20))
        Assert.Equal(3L, srv.fnDb("SELECT COUNT(*) FROM Users WHERE Name LIKE 'Tick %'"))
    End Sub

    <Fact>
    Public Sub CheckDataRejectsRowsWithTheirReason()
        ' One character longer than the 30-character department name that is accepted.
        Dim strLong As String = New String("d"c, 31)
        ' Each row breaks one rule: a repeated name (both rows rejected), a 41-character name, a
        ' signed ID, 4294967296 (2^32), no ID, one ID on two rows, a nine-digit key code, a long
        ' department, a 51-character access level, and a year-first date.
        Dim frm As Clt.frmImport = fnOpenImport(fnWorkbook(
            {"Chk Twice", "262145"}, {"Chk Twice", "262146"},
            {New String("n"c, 41), "262147"},
            {"Chk Plus", "+5"}, {"Chk Range", "4294967296"}, {"Chk No ID", Nothing},
            {"Chk Same A", "262150"}, {"Chk Same B", "262150"},
            {"Chk Key", "262151", "123456789"},
            {"Chk Dep", "262152", Nothing, strLong},
            {"Chk AL", "262153", Nothing, Nothing, New String("a"c, 51)},
            {"Chk Until", "262154", Nothing, Nothing, Nothing, "1/1/2024", "2024-12-31"}))
        frm.btnCheckData.PerformClick()
        Assert.Equal(strLong & ": " & strREJ & Clt.My.Resources.import_poraka4, fnGrid(frm.dgvDepartments).Single)
        Assert.Equal(New String("a"c, 51) & ": " & strREJ & Clt.My.Resources.import_poraka5, fnGrid(frm.dgvAccessLevels).Single)
        Assert.Equal({"Chk Twice: " & strREJ & Clt.My.Resources.import_poraka31,
                      "Chk Twice: " & strREJ & Clt.My.Resources.import_poraka31,
                      New String("n"c, 41) & ": " & strREJ & Clt.My.Resources.import_poraka10,
                      "Chk Plus: " & strREJ & Clt.My.Resources.import_poraka14,
                      "Chk Range: " & strREJ & Clt.My.Resources.import_poraka13,
                      "Chk No ID: " & strREJ & Clt.My.Resources.import_poraka30,
                      "Chk Same A: " & strREJ & Clt.My.Resources.import_poraka11 & " Chk Same B! >>EXCEL",
                      "Chk Same B: " & strREJ & Clt.My.Resources.import_poraka11 & " Chk Same A! >>EXCEL",
                      "Chk Key: " & strREJ & Clt.My.Resources.import_poraka24,
                      "Chk Dep: " & strREJ & Clt.My.Resources.import_poraka7,
                      "Chk AL: " & strREJ & Clt.My.Resources.import_poraka8,
                      "Chk Until: " & strREJ & "- " & frm.chbStop.Text & Clt.My.Resources.import_poraka27}, fnGrid(frm.dgvUsers))
    End Sub

    <Fact>
    Public Sub SiteAndUserCodesMakeTheIDAndAutoAssignGivesOne()
        ' Site Code and User Code are columns 7 and 8; 65536 is rejected as a site code, and a
        ' missing or non-numeric user code is rejected.
        Dim frm As Clt.frmImport = fnOpenImport(fnWorkbook(
            {"Site Ok", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "5", "7"},
            {"Site Big", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "65536", "1"},
            {"Site No User", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "5", Nothing},
            {"Site Letters", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "5", "x"}), blnSiteUserCode:=True)
        frm.btnCheckData.PerformClick()
        Assert.Equal({"Site Ok: ADD", "Site Big: " & strREJ & Clt.My.Resources.import_poraka16, "Site No User: " & strREJ & Clt.My.Resources.import_poraka19,
                      "Site Letters: " & strREJ & Clt.My.Resources.import_poraka22}, fnGrid(frm.dgvUsers))
        frm.btnImport.PerformClick()
        ' ID = site × 65536 + user, so 5 and 7 give 327687.
        Assert.Equal(5L * 65536 + 7, CLng(fnUser("Site Ok")("ID")))

        ' no ID source: rejected, unless IDs are auto-assigned (the first free one from the start value)
        frm.Close()
        frm = fnOpenImport(fnWorkbook({"Auto One"}))
        ' Unticking ID leaves the row with no ID source at all.
        frm.chbID.Checked = False
        frm.btnCheckData.PerformClick()
        Assert.Equal("Auto One: " & strREJ & Clt.My.Resources.import_poraka30, fnGrid(frm.dgvUsers).Single)
        ' Reset is needed before Check Data can run again with the new options.
        frm.btnReset.PerformClick()
        frm.chbAutoAssignID.Checked = True
        ' Starting from 327687, which Site Ok already has, so the first free ID is 327688.
        frm.txtAutoID.Text = CStr(5L * 65536 + 7)
        frm.btnCheckData.PerformClick()
        frm.btnImport.PerformClick()
        Assert.Equal(5L * 65536 + 8, CLng(fnUser("Auto One")("ID")))
    End Sub

End Class

<Trait("Part", "Client")>
Public Class ExcelExportTests
    Inherits ExcelSession

    Public Sub New(ByVal fixture As ServerProcessFixture)
        MyBase.New(fixture)
    End Sub

    <Fact>
    Public Sub ExportWritesEveryUserAndImportsBackUnchanged()
        ' Mod binds tighter than minus: bytes run 255 down to 0, then 255 down to 128.
        Dim arrFinger() As Byte = Enumerable.Range(0, 384).Select(Function(i) CByte(255 - i Mod 256)).ToArray
        Dim frm As Clt.frmImport = fnOpenImport(fnWorkbook(
            {"Exp Eve", "65541", "42", "Exp Dep", "Exp AL", "3/4/2024", "30/9/2030", Nothing, Nothing, fnFingerCell(arrFinger)},
            {"Exp Dan", "393222", Nothing, "General", "Unlimited", "15/11/2023", "1/1/2029"}))
        frm.btnCheckData.PerformClick()
        frm.btnImport.PerformClick()
        frm.Close()

        ' The export asks for a folder under this title; strTemp is given, so the file appears
        ' there.
        subAnswerDialog(Clt.My.Resources.frmMain_tsmiExport_Text & ":" & vbNewLine & Clt.My.Resources.export_poraka1, strTemp)
        frmM.tsmiExport.PerformClick()
        Dim strExport As String = IO.Directory.GetFiles(strTemp, "Export_*.xls").Single
        Dim sheet As NPOI.SS.UserModel.ISheet
        Using fs As New IO.FileStream(strExport, IO.FileMode.Open, IO.FileAccess.Read)
            sheet = NPOI.SS.UserModel.WorkbookFactory.Create(fs).GetSheet("Sheet1")
        End Using
        ' Reads the first ten columns of a row as text, with "" for a missing cell.
        Dim fnRow As Func(Of Integer, String()) = Function(r) Enumerable.Range(0, 10).Select(Function(c) If(sheet.GetRow(r).GetCell(c)?.StringCellValue, "")).ToArray
        ' LastRowNum is zero-based: header plus two users gives 2.
        Assert.Equal(2, sheet.LastRowNum)
        Assert.Equal({"User", "ID", "Key Code", "Department", "Access Level", "Valid From", "Valid Until", "Site Code", "User Code", "F0"}, fnRow(0))
        ' Site and user codes are derived from the ID: 65541 = 1 × 65536 + 5, and Dan's 393222 = 6
        ' × 65536 + 6; a blank key code is exported as "0".
        Assert.Equal({"Exp Eve", "65541", "42", "Exp Dep", "Exp AL", "3/4/2024", "30/9/2030", "1", "5", fnFingerCell(arrFinger)}, fnRow(1))
        Assert.Equal({"Exp Dan", "393222", "0", "General", "Unlimited", "15/11/2023", "1/1/2029", "6", "6", ""}, fnRow(2))

        frm = fnOpenImport(strExport)
        frm.btnCheckData.PerformClick()
        ' Every exported row matches the stored user, so re-importing changes nothing.
        Assert.Equal({"Exp Eve: SKIP", "Exp Dan: SKIP"}, fnGrid(frm.dgvUsers))
        Assert.True(frm.chbFingers.Visible)
    End Sub

    <Fact>
    Public Sub CreateTemplateCopiesTheTemplateAndAsksBeforeOverwriting()
        ' The same title is needed for both runs, since answers are matched by dialog title.
        Dim strTitle As String = Clt.My.Resources.frmMain_tsmiExcelTemplate_Text & ":" & vbNewLine & Clt.My.Resources.export_poraka1
        subAnswerDialog(strTitle, strTemp)
        frmM.tsmiExcelTemplate.PerformClick()
        Dim strCopy As String = IO.Path.Combine(strTemp, "template.xls")
        ' The copy must be byte-identical to the shipped template.
        Assert.Equal(IO.File.ReadAllBytes(fnPath("template.xls")), IO.File.ReadAllBytes(strCopy))

        ' Leaves a file with the same name so the second run has to ask before overwriting.
        IO.File.WriteAllText(strCopy, "old")
        subAnswerDialog(strTitle, strTemp)
        subAnswerNotice(DialogResult.Yes)
        frmM.tsmiExcelTemplate.PerformClick()
        ' The overwrite question is the only notice, and answering Yes puts the template's bytes
        ' back.
        Assert.Equal(Clt.My.Resources.OverwriteFile, listNotices.Single)
        Assert.Equal(IO.File.ReadAllBytes(fnPath("template.xls")), IO.File.ReadAllBytes(strCopy))
    End Sub

End Class
