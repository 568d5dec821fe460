' Reads the rows of an Excel workbook into a DataTable, checks each department, access level and
' user in it against the global tables, and then sends the accepted entries to the server one at a
' time. The work runs in two button-driven passes. The check pass fills dgvDepartments,
' dgvAccessLevels and dgvUsers with a planned action per entry, and writes cleaned values and
' helper columns back into dtExcel. The import pass reads those grids and columns, builds rows,
' serializes them and waits for each confirmation. Both passes run on the UI thread and call
' DoEvents, so the same button (relabelled as Cancel) and the form's close box reach a running
' loop only through the blnCancel and blnCloseForm flags that fnCancelOrClose polls. Departments
' and access levels are handled before users in both passes, because the user checks read the
' grids built just before them.
Imports System.Data.OleDb

Public Class frmImport
    ''' <summary>
    ''' dtExcel holds the sheet rows plus the helper columns added on load. The check pass writes
    ''' into it and the import pass reads from it, so it must survive between the two clicks.
    ''' dtDepartments and dtAccessLevels are the distinct-name tables bound to the two side grids.
    ''' </summary>
    Dim dtExcel, dtDepartments, dtAccessLevels As DataTable
    ''' <summary>
    ''' Scratch objects reused by many methods. rowTMP is the loop and lookup variable of most of
    ''' them, so its value is only meaningful right after the line that set it.
    ''' </summary>
    Dim dvDataViewTMP As DataView
    Dim dtExcelTMP As DataTable
    Dim rowTMP As DataRow
    Dim rowArrTMP() As DataRow
    Dim xlsConnection As OleDbConnection
    Dim xlsdaExcel As OleDbDataAdapter
    ''' <summary>
    ''' Must hold the workbook path before the form loads; frmImport_Load builds the connection
    ''' string from it and shows it as the window title.
    ''' </summary>
    Friend strFilePath As String
    ''' <summary>
    ''' strWorkingString carries the current cell value into the fnCHECK_* functions, and strAction
    ''' carries the verdict back. The column loop in fnUsers_CHECK sets the first for each cell and
    ''' stores the second after all columns of a row.
    ''' </summary>
    Dim strWorkingString, strAction As String
    Dim chbox As CheckBox
    ''' <summary>
    ''' The gdtUsers row whose Name matches the current sheet row, or Nothing for a new user; the
    ''' checks compare sheet values against it to decide on a modify action.
    ''' </summary>
    Dim rowUserOriginal As DataRow
    ''' <summary>
    ''' blnNewUser is set per sheet row in both passes. blnCloseForm and blnCancel are raised by
    ''' FormClosing and by the Cancel buttons, and are consumed by fnCancelOrClose.
    ''' </summary>
    Dim blnNewUser, blnCloseForm, blnCancel As Boolean
    Dim rowDGV As DataGridViewRow
    ''' <summary>
    ''' IDs already taken. It holds the existing user IDs when auto-assign is on, plus every free ID
    ''' accepted by the checks. fnUsers_IMPORT sorts it, and fnGetID inserts into it in order while
    ''' handing out new IDs.
    ''' </summary>
    Dim listIDs As New List(Of UInt32)
    Dim blnIsEmptyCell As Boolean ' true - empty cell, false - has value
    ''' <summary>
    ''' The sheet row being processed. It is a field rather than a local because every fnCHECK_*
    ''' function reads and writes it.
    ''' </summary>
    Dim rowExcel As DataRow

#Region "STRUKTURI"
    ''' <summary>
    ''' Byte codes shared by subEnableDisableAll, fnCancelOrClose and the CHECK and IMPORT
    ''' functions. Each of those functions returns OK, FAILED or one of the CANCEL codes to its
    ''' button handler.
    ''' </summary>
    Private Structure stState
        Const CheckData_STARTED As Byte = 1
        Const CheckData_CANCEL As Byte = 2
        Const CheckData_FINISHED As Byte = 3
        Const Import_STARTED As Byte = 4
        Const Import_CANCEL As Byte = 5
        Const Import_FINISHED As Byte = 6
        Const RESET As Byte = 7
        Const FAILED As Byte = 8
        Const OK As Byte = 9
    End Structure
#End Region

#Region "MIT"
    ''' <summary>
    ''' Cleared right after each successful send and set by dgvUsers_CellValueChanged; the wait
    ''' loops in the IMPORT functions stop as soon as it turns True.
    ''' </summary>
    Dim blnReceivedConfirmationFromServer As Boolean = False
    ''' <summary>
    ''' Deadline, in ticks, of the wait loop that is currently running.
    ''' </summary>
    Dim timeX As Long
#End Region

    ''' <summary>
    ''' InitializeComponent has to run first, so that the controls and the components container
    ''' exist before they are passed to subResourcesInitialization.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(CObj(components), 7, Me.Name)
    End Sub

    ''' <summary>
    ''' Fills the default combo boxes, loads the workbook and shapes dtExcel so that every column
    ''' the later checks and the import index by name is present.
    ''' </summary>
    Private Sub frmImport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        subFillDefaults()

        xlsConnection = New OleDbConnection()
        xlsdaExcel = New OleDbDataAdapter

        ' The adapter is handed to subSetdaExcel together with the connection before Fill uses it.
        ' The connection string is only set afterwards, which is in time because Fill opens a
        ' closed connection itself.
        subSetdaExcel(xlsdaExcel, xlsConnection)

        dgvAccessLevels.DataSource = Nothing
        dgvDepartments.DataSource = Nothing
        dgvUsers.DataSource = Nothing

        dtExcel = New DataTable

        ' HDR=YES makes the first sheet row supply the column names, so the header texts must
        ' match the checkbox tags and the names used below, such as User, ID and Department.
        xlsConnection.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strFilePath & ";Extended Properties='Excel 12.0 Xml;HDR=YES';"

        Try
            xlsdaExcel.Fill(dtExcel)
            Me.Text = strFilePath
        Catch ex As Exception
            ' On a load failure dtExcel is set to Nothing and setup stops, so none of the helper
            ' columns below are added.
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.import_poraka1
            NotificationStyle = 3
            Dim dlgX As New frmNotification
            dlgX.Show()
            dtExcel = Nothing
            Exit Sub
        End Try

        ' Each checkbox Tag names the sheet column it controls. A checkbox whose column is missing
        ' is hidden. For an ordinary column, an empty string column is added so that the checks
        ' and the import can still index it by name.
        For Each chbox In Me.gbSelection.Controls.OfType(Of CheckBox)()
            Select Case chbox.Tag.ToString
                Case "Fingers"
                    ' The finger option needs all ten columns F0 to F9, and one missing column
                    ' hides it. When all exist, FingerFn and QualityFn columns are added to
                    ' receive the bytes and quality that fnCHECK_Fingers extracts from each Fn
                    ' cell.
                    For i As Integer = 0 To 9
                        If dtExcel.Columns.Contains("F" & i.ToString) = False Then
                            chbox.Visible = False
                            Exit For
                        End If
                    Next
                    If chbox.Visible = True Then
                        For i As Integer = 0 To 9
                            dtExcel.Columns.Add("FingerF" & i.ToString, Type.GetType("System.Byte[]"))
                            dtExcel.Columns.Add("QualityF" & i.ToString, Type.GetType("System.Int32"))
                        Next
                    End If

                Case Else
                    If dtExcel.Columns.Contains(chbox.Tag.ToString) = False Then
                        chbox.Visible = False
                        dtExcel.Columns.Add(chbox.Tag.ToString, Type.GetType("System.String"))
                    End If
            End Select
        Next

        ' Helper columns: the planned action text, whether the user was not found in gdtUsers, and
        ' the dgvUsers row index used later to colour the row and to report import errors in it.
        dtExcel.Columns.Add(My.Resources.Action, Type.GetType("System.String"))
        dtExcel.Columns.Add("NewUser", Type.GetType("System.Boolean"))
        dtExcel.Columns.Add("RowIndex", Type.GetType("System.Int32"))

        ' dgvUsers is filled row by row in fnUsers_CHECK rather than bound, so its two columns are
        ' created here. Sorting is turned off because RowIndex stores grid positions, and a sort
        ' would reorder them.
        dgvUsers.Columns.Add("User", My.Resources.frmMain_User_HeaderText)
        dgvUsers.Columns.Add("Action", My.Resources.Action)
        For Each kolona As DataGridViewColumn In dgvUsers.Columns
            kolona.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub

    ''' <summary>
    ''' While a pass runs, the first close request only raises blnCloseForm and cancels the close.
    ''' The running loop then calls fnCancelOrClose, which asks the user and, on Yes, calls Me.Close
    ''' again; this time blnCloseForm is True, so the form closes. Which button's text is checked
    ''' depends on btnImport.Enabled, which CheckData_FINISHED turns on.
    ''' </summary>
    Private Sub frmImport_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Errors in this handler are skipped so that a failing step does not hold the close.
        On Error Resume Next
        Select Case btnImport.Enabled

            Case True
                If btnImport.Text = My.Resources.frmLogin_btnCancel_Text AndAlso blnCloseForm = False Then
                    blnCloseForm = True
                    e.Cancel = True
                Else
                    frmMain.tvUsers.Enabled = True
                    frmUsers = Nothing
                End If

            Case Else
                If btnCheckData.Text = My.Resources.frmLogin_btnCancel_Text AndAlso blnCloseForm = False Then
                    blnCloseForm = True
                    e.Cancel = True
                Else
                    frmMain.tvUsers.Enabled = True
                    frmUsers = Nothing
                End If
        End Select
    End Sub

#Region "EVENTI"
    ''' <summary>
    ''' While the name column is selected, ID and Site/User Code exclude each other: checking one
    ''' disables the other and unchecking re-enables it. With chbName unchecked nothing changes
    ''' here, because chbName_CheckedChanged has already disabled both.
    ''' </summary>
    Private Sub chbID_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbID.CheckedChanged
        On Error Resume Next
        If chbName.Checked = True Then
            If chbID.Checked = True Then
                chbSiteUserCode.Enabled = False
            Else
                chbSiteUserCode.Enabled = True
            End If
        End If
    End Sub

    Private Sub chbSiteUserCode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbSiteUserCode.CheckedChanged
        On Error Resume Next
        If chbName.Checked = True Then
            If chbSiteUserCode.Checked = True Then
                chbID.Enabled = False
            Else
                chbID.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every checkbox except Name, Department and Access Level depends on the name column.
    ''' Unchecking Name clears and disables them, and checking it enables them again. Department and
    ''' Access Level stay usable because their check and import steps run without users.
    ''' </summary>
    Private Sub chbName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbName.CheckedChanged
        On Error Resume Next
        For Each Ocheckbox As CheckBox In Me.gbSelection.Controls
            Select Case Ocheckbox.Tag.ToString
                Case chbName.Tag.ToString, chbDepartment.Tag.ToString, chbAccessLevel.Tag.ToString
                Case Else
                    If chbName.Checked = False Then
                        Ocheckbox.Checked = False
                    End If
                    Ocheckbox.Enabled = chbName.Checked
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Reset returns the form to its state before a check, keeping the loaded workbook.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        subEnableDisableAll(stState.RESET)
    End Sub

    ''' <summary>
    ''' Clears every result of a check or import pass while keeping dtExcel loaded. RejectChanges
    ''' returns each sheet row to its last accepted values. This undoes the cleaned names, actions,
    ''' RowIndex values and finger bytes written during a check, so a new check starts from the
    ''' sheet as it was read. blnCancel is cleared here, which is how a confirmed cancel is undone
    ''' before the next pass.
    ''' </summary>
    Private Sub subResetEverything()
        dgvDepartments.DataSource = Nothing
        dgvAccessLevels.DataSource = Nothing
        dgvUsers.Rows.Clear()
        dtDepartments = Nothing
        dtAccessLevels = Nothing
        blnCloseForm = False
        blnCancel = False
        strWorkingString = ""
        strAction = ""
        dtExcel.RejectChanges()
    End Sub

    ''' <summary>
    ''' Fills the default access level and department combos from the global tables. Access level
    ''' rows with RedBr 1 and 2 are shown as the localized Unlimited and No Access texts, which
    ''' fnGet_AccessLevel maps back to 1 and 2; other rows show their Name. These combo texts become
    ''' the values for new users whose cell is empty or whose column is not selected.
    ''' </summary>
    Private Sub subFillDefaults()
        cbAccessLevel.Items.Clear()
        For Each rowTMP In gdtAL.Rows
            Select Case CInt(rowTMP("RedBr"))
                Case 1
                    cbAccessLevel.Items.Add(My.Resources.ALUnlimited)
                Case 2
                    cbAccessLevel.Items.Add(My.Resources.ALNoAccess)
                Case Else
                    cbAccessLevel.Items.Add(rowTMP("Name").ToString)
            End Select
        Next
        ' Selecting index 0 needs at least one row in gdtAL.
        cbAccessLevel.SelectedIndex = 0

        cbDepartment.Items.Clear()

        For Each rowTMP In gdtDepartments.Rows
            cbDepartment.Items.Add(rowTMP("Name").ToString)
        Next
        ' The department default is set by text; fnGet_Department maps DepartmentGeneral to 1.
        cbDepartment.Text = My.Resources.DepartmentGeneral

        'dates
        dtpStart.Value = Now
        ' The end date defaults to the picker's own maximum.
        dtpEnd.Value = dtpEnd.MaxDate
    End Sub

    ''' <summary>
    ''' Lets through only the digits 0 to 9 (character codes 48 to 57) and Backspace (code 8); every
    ''' other key is swallowed.
    ''' </summary>
    Private Sub txtAutoID_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAutoID.KeyPress
        Dim intX As Integer = AscW(e.KeyChar)
        If (intX > 47 And intX < 58) = True OrElse intX = 8 Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps the box convertible to UInt32 for fnUsers_IMPORT. An empty box becomes 0, and a value
    ''' above 4294967295, the UInt32 maximum, is reset to 0. Example: typing 4294967296 turns the
    ''' text back into 0.
    ''' </summary>
    Private Sub txtAutoID_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAutoID.KeyUp
        If txtAutoID.TextLength = 0 Then
            txtAutoID.Text = "0"
        Else
            If CLng(txtAutoID.Text) > 4294967295 Then
                txtAutoID.Text = "0"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles all three grids. Any cell value change counts as the confirmation that the IMPORT
    ''' wait loops are waiting for, so the flag is raised by whatever updates a grid cell.
    ''' </summary>
    Private Sub dgvUsers_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvUsers.CellValueChanged, dgvDepartments.CellValueChanged, dgvAccessLevels.CellValueChanged
        blnReceivedConfirmationFromServer = True
    End Sub
#End Region

    ''' <summary>
    ''' Applies one stState code to the buttons and group boxes. CheckData_STARTED locks the
    ''' selection, turns the check button into Cancel and wipes earlier results. CheckData_FINISHED
    ''' enables import, and RESET unlocks everything. FAILED disables everything except Reset, whose
    ''' state follows the button texts through the TextChanged handlers. Codes without a case here
    ''' change nothing.
    ''' </summary>
    Private Sub subEnableDisableAll(ByRef stateX As Byte)
        Select Case stateX
            Case stState.CheckData_STARTED
                gbSelection.Enabled = False
                gbDefaults.Enabled = False
                btnCheckData.Text = My.Resources.frmLogin_btnCancel_Text
                subResetEverything()

            Case stState.CheckData_FINISHED
                btnCheckData.Image = My.Resources.Enable
                btnCheckData.Text = My.Resources.frmImport_btnCheckData_Text
                btnCheckData.Enabled = False
                btnImport.Enabled = True

            Case stState.Import_STARTED
                btnImport.Text = My.Resources.frmLogin_btnCancel_Text
                btnCheckData.Enabled = False

            Case stState.Import_FINISHED
                btnImport.Text = My.Resources.frmImport_btnImport_Text
                btnImport.Enabled = False
                btnImport.Image = My.Resources.Enable

            Case stState.RESET
                btnCheckData.Enabled = True
                gbSelection.Enabled = True
                gbDefaults.Enabled = True
                btnImport.Enabled = False
                btnCheckData.Image = Nothing
                btnImport.Image = Nothing
                subResetEverything()

            Case stState.FAILED
                btnCheckData.Text = My.Resources.frmImport_btnCheckData_Text
                btnImport.Text = My.Resources.frmImport_btnImport_Text
                btnCheckData.Enabled = False
                gbSelection.Enabled = False
                gbDefaults.Enabled = False
                btnImport.Enabled = False
                btnCheckData.Image = Nothing
                btnImport.Image = Nothing
        End Select
        Exit Sub
    End Sub


#Region "FUNKCII POVIKANI SO MODKAT"
    ''' <summary>
    ''' Called between units of work by every check and import loop; it returns True when the caller
    ''' must stop at once. A pending close request is asked about first and, on Yes, the form is
    ''' closed. Then DoEvents lets queued clicks run, which is how a Cancel click made during the
    ''' pass sets blnCancel. A pending cancel is asked about with the same question. On Yes, the
    ''' sheet rows are reverted and the controls are restored for the kind of pass named by
    ''' WhatIsCanceled. A No answer clears the flag and the pass continues.
    ''' </summary>
    Private Function fnCancelOrClose(ByRef WhatIsCanceled As Byte) As Boolean
        If blnCloseForm = True Then
            gimgIcon = My.Resources.Client_Icon_Question
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.q101
            NotificationStyle = 1
            Dim dlgMsg As New frmNotification
            ' Me.Close now gets past FormClosing because blnCloseForm is still True.
            If dlgMsg.ShowDialog = MsgBoxResult.Yes Then
                Me.Close()
                Return True
            Else
                blnCloseForm = False
            End If
        End If
        System.Windows.Forms.Application.DoEvents()

        If blnCancel = True Then
            gimgIcon = My.Resources.Client_Icon_Question
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.q101
            NotificationStyle = 1
            Dim dlgMsg As New frmNotification
            If dlgMsg.ShowDialog = MsgBoxResult.Yes Then
                ' blnCancel stays True after a confirmed cancel; subResetEverything clears it when
                ' the next check starts.
                dtExcel.RejectChanges()
                Select Case WhatIsCanceled
                    Case stState.CheckData_CANCEL
                        btnCheckData.Text = My.Resources.frmImport_btnCheckData_Text
                        gbSelection.Enabled = True
                        gbDefaults.Enabled = True
                    Case stState.Import_CANCEL
                        btnImport.Text = My.Resources.frmImport_btnImport_Text
                        gbSelection.Enabled = True
                        gbDefaults.Enabled = True
                        btnImport.Enabled = False
                End Select
                Return True
            Else
                blnCancel = False
            End If
        End If
        Return False
    End Function
#End Region

#Region "BUTANOT CheckData*******************************************************"
    Private Sub btnCheckData_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckData.TextChanged
        ' Reset is usable only while neither button shows its Cancel text, so a running pass
        ' cannot be reset underneath its own loop.
        btnReset.Enabled = (btnCheckData.Text <> My.Resources.frmLogin_btnCancel_Text)
    End Sub

    Private Sub btnImport_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.TextChanged
        btnReset.Enabled = (btnImport.Text <> My.Resources.frmLogin_btnCancel_Text)
    End Sub

    ''' <summary>
    ''' The button doubles as Cancel while a check runs. Because the check runs on the UI thread, a
    ''' second click is only delivered from one of the DoEvents calls inside the pass. That click
    ''' just raises blnCancel, and the running loop notices it at its next fnCancelOrClose call.
    ''' </summary>
    Private Sub btnCheckData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheckData.Click
        On Error Resume Next

        Select Case btnCheckData.Text

            Case My.Resources.frmLogin_btnCancel_Text
                blnCancel = True
                Application.DoEvents()

            Case Else ' CheckData
                ' At least one selection checkbox must be ticked; otherwise the click does
                ' nothing.
                Dim blnFlag As Boolean = False
                For Each chbox In Me.gbSelection.Controls.OfType(Of CheckBox)()
                    If chbox.Checked = True Then
                        blnFlag = True
                        Exit For
                    End If
                Next
                If blnFlag = False Then Exit Sub

                ' Locks the options, shows Cancel and clears previous results before the three
                ' steps run.
                subEnableDisableAll(stState.CheckData_STARTED)

                ' DEPARTMENTS
                Select Case fnDepartments_CHECK()

                    ' A CANCEL result needs no further UI work, because fnCancelOrClose has
                    ' already restored the controls or closed the form.
                    Case stState.CheckData_CANCEL
                        Exit Sub

                    Case stState.FAILED
                        subEnableDisableAll(stState.FAILED)
                        Exit Sub
                End Select

                ' ACCESS LEVELS
                If fnCancelOrClose(stState.CheckData_CANCEL) = True Then Exit Sub

                Select Case fnAccessLevels_CHECK()

                    Case stState.CheckData_CANCEL
                        Exit Sub

                    Case stState.FAILED
                        subEnableDisableAll(stState.FAILED)
                        Exit Sub
                End Select

                ' USERS
                If fnCancelOrClose(stState.CheckData_CANCEL) = True Then Exit Sub

                ' fnUsers_CHECK runs only after the two grids are filled, since fnCHECK_Department
                ' and fnCHECK_AccessLevel look new names up in them.
                Select Case fnUsers_CHECK()

                    Case stState.CheckData_CANCEL
                        Exit Sub

                    Case stState.FAILED
                        subEnableDisableAll(stState.FAILED)
                        Exit Sub

                    ' Only a full OK pass enables the import button.
                    Case stState.OK
                        subEnableDisableAll(stState.CheckData_FINISHED)

                End Select

        End Select
    End Sub

    ''' <summary>
    ''' Builds dtDepartments, one row per distinct non-empty department name in the sheet, together
    ''' with the action the import will take. The action is ADD for a name unknown to
    ''' gdtDepartments, EXIST for a known one, and REJECTED when the cleaned name is longer than 30
    ''' characters. Returns OK, FAILED after showing the error, or CheckData_CANCEL. When
    ''' chbDepartment is unchecked nothing is built and the result is still OK.
    ''' </summary>
    Private Function fnDepartments_CHECK() As Byte
        Try
            If chbDepartment.Checked = True Then
                ' The view drops empty names, and ToTable(True, ...) keeps distinct values only,
                ' so each department is judged once.
                dvDataViewTMP = New DataView(dtExcel, "Department <> ''", "Department", DataViewRowState.CurrentRows)
                dtExcelTMP = dvDataViewTMP.ToTable(True, "Department")
                dtExcelTMP.Columns.Add(My.Resources.Action, Type.GetType("System.String"))
                ' Clone copies only the schema, giving an empty table with the Department and
                ' Action columns to fill.
                dtDepartments = dtExcelTMP.Clone

                For Each rowDept As DataRow In dtExcelTMP.Rows
                    ' Double and single quotes become spaces and trailing spaces are dropped,
                    ' because the name is pasted inside single quotes in the Select filters below
                    ' and a quote would end the literal. fnCHECK_Department cleans cell values the
                    ' same way, so both sides compare the same text.
                    strWorkingString = rowDept("Department").ToString.Replace("""", " ").Replace("'", " ").TrimEnd(" ")
                    If strWorkingString.Length <= 30 Then
                        rowTMP = gdtDepartments.Select("Name = '" & strWorkingString & "'").FirstOrDefault
                        If IsNothing(rowTMP) Then
                            strAction = My.Resources.importAction_ADD
                        Else
                            strAction = My.Resources.importAction_EXIST
                        End If
                    Else
                        strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka4
                    End If
                    ' Sheet spellings that clean to the same text produce only one row, and the
                    ' first one's action is kept.
                    rowTMP = dtDepartments.Select("Department = '" & strWorkingString & "'").FirstOrDefault
                    If IsNothing(rowTMP) Then dtDepartments.Rows.Add(strWorkingString, strAction)

                    If fnCancelOrClose(stState.CheckData_CANCEL) = True Then
                        Return stState.CheckData_CANCEL
                    End If
                Next
                ' The column is renamed to the localized header, and later code finds the cells by
                ' that header text: fnCHECK_Department and fnDepartments_IMPORT both index grid
                ' rows with it.
                dtDepartments.Columns("Department").ColumnName = My.Resources.frmUsers_lblDepartment_Text
                dgvDepartments.DataSource = dtDepartments

                ' Sorting stays off so the grid keeps the order of the table.
                For Each kolona As DataGridViewColumn In dgvDepartments.Columns
                    kolona.SortMode = DataGridViewColumnSortMode.NotSortable
                Next
            End If
            Return stState.OK
        Catch ex As Exception
            If fnCancelOrClose(stState.CheckData_CANCEL) = True Then
                Return stState.CheckData_CANCEL
            Else
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.import_poraka3 & vbNewLine & "fnDepartments_CHECK" & vbNewLine & ex.Message
                NotificationStyle = 3
                Dim dlgX As New frmNotification
                dlgX.Show(Me)
                Return stState.FAILED
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as fnDepartments_CHECK, applied to the Access Level column, with a
    ''' 50-character limit and gdtAL as the table of known names.
    ''' </summary>
    Private Function fnAccessLevels_CHECK() As Byte
        Try
            If chbAccessLevel.Checked = True Then
                ' The filter needs brackets around the column name because of the space; the sort
                ' argument takes the name as it is.
                dvDataViewTMP = New DataView(dtExcel, "[Access Level] <> ''", "Access Level", DataViewRowState.CurrentRows)
                dtExcelTMP = dvDataViewTMP.ToTable(True, "Access Level")
                dtExcelTMP.Columns.Add(My.Resources.Action, Type.GetType("System.String"))
                dtAccessLevels = dtExcelTMP.Clone

                For Each rowAL As DataRow In dtExcelTMP.Rows
                    strWorkingString = rowAL("Access Level").ToString.Replace("""", " ").Replace("'", " ").TrimEnd(" ")
                    If strWorkingString.Length <= 50 Then
                        rowTMP = gdtAL.Select("Name = '" & strWorkingString & "'").FirstOrDefault
                        If IsNothing(rowTMP) Then
                            strAction = My.Resources.importAction_ADD
                        Else
                            strAction = My.Resources.importAction_EXIST
                        End If
                    Else
                        strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka5
                    End If
                    rowTMP = dtAccessLevels.Select("[Access Level] = '" & strWorkingString & "'").FirstOrDefault
                    If IsNothing(rowTMP) Then dtAccessLevels.Rows.Add(strWorkingString, strAction)

                    If fnCancelOrClose(stState.CheckData_CANCEL) = True Then
                        Return stState.CheckData_CANCEL
                    End If
                Next
                ' Renamed to the localized header that fnCHECK_AccessLevel and
                ' fnAccessLevels_IMPORT use to read the cells.
                dtAccessLevels.Columns("Access Level").ColumnName = My.Resources.AccessLevel
                dgvAccessLevels.DataSource = dtAccessLevels
                For Each kolona As DataGridViewColumn In dgvAccessLevels.Columns
                    kolona.SortMode = DataGridViewColumnSortMode.NotSortable
                Next
            End If

            Return stState.OK
        Catch ex As Exception
            If fnCancelOrClose(stState.CheckData_CANCEL) = True Then
                Return stState.CheckData_CANCEL
            Else
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.import_poraka3 & vbNewLine & "fnAccessLevels_CHECK" & vbNewLine & ex.Message
                NotificationStyle = 3
                Dim dlgX As New frmNotification
                dlgX.Show(Me)
                Return stState.FAILED
            End If
        End Try
    End Function

    ''' <summary>
    ''' Decides an action for every sheet row with a non-empty User cell, and records it both in the
    ''' row's Action column and in a new dgvUsers row. A name not found in gdtUsers starts as ADD
    ''' and a known one as SKIP. The per-column checks may then reject the row or raise SKIP to
    ''' MODIFY, and each modify is confirmed with the user before it is kept. An error inside one
    ''' row is shown in the grid and the loop moves on; only errors outside the row loop end the
    ''' pass with FAILED.
    ''' </summary>
    Private Function fnUsers_CHECK() As Byte
        Try
            If chbName.Checked = True Then
                ' With auto-assign on, every existing user ID is collected first so that fnGetID
                ' will not hand one out again.
                If chbAutoAssignID.Checked = True Then
                    listIDs.Clear()
                    For Each rowTMP In gdtUsers.Rows
                        listIDs.Add(CUInt(rowTMP("ID")))
                    Next
                End If

                ' Reset for each row and passed ByRef. blnFingerExists receives the ID-column flag
                ' from fnCHECK_ID, while blnPasswordExists and blnError receive the Site Code and
                ' User Code flags from fnCHECK_SiteUserCode.
                Dim blnYesToAll, blnNoToAll, blnFingerExists, blnPasswordExists, blnError As Boolean

                blnYesToAll = False
                blnNoToAll = False
                pbUsers.Value = 0
                ' One progress step per sheet row, including rows that are skipped.
                pbUsers.Maximum = dtExcel.Rows.Count

                For Each rowExcel In dtExcel.Rows
                    Try
                        pbUsers.Value = pbUsers.Value + 1
                        If IsDBNull(rowExcel("User")) = False Then
                            strWorkingString = rowExcel("User").ToString.Replace("""", " ").Replace("'", " ").TrimEnd(" ")
                            If strWorkingString <> "" Then
                                ' Exact name lookup in gdtUsers. A hit makes this an existing
                                ' user, and the later checks compare the sheet values against that
                                ' row.
                                rowUserOriginal = gdtUsers.Select("Name = '" & strWorkingString & "'").FirstOrDefault
                                If IsNothing(rowUserOriginal) = True Then
                                    blnNewUser = True
                                    strAction = My.Resources.importAction_ADD
                                Else
                                    blnNewUser = False
                                    strAction = My.Resources.importAction_SKIP
                                End If
                                rowExcel("NewUser") = blnNewUser
                                blnFingerExists = False
                                blnPasswordExists = False
                                blnError = False
                                ' Site code and user code live across the column loop, so
                                ' fnCHECK_SiteUserCode can combine them when the second of the two
                                ' columns is reached.
                                Dim intSiteCode As UInt32 = 0
                                Dim intUserCode As UInt32 = 0

                                ' Columns are visited in dtExcel order: the sheet columns first,
                                ' then the added helper columns, which match no case. A check that
                                ' returns False has already written a REJECTED or error text into
                                ' strAction, and Exit For skips the rest of the row's columns.
                                For Each s As DataColumn In dtExcel.Columns
                                    ' A cell counts as empty when it is null or holds only spaces.
                                    ' The checks read blnIsEmptyCell and strWorkingString rather
                                    ' than the cell itself.
                                    If IsDBNull(rowExcel(s.ColumnName)) = True OrElse rowExcel(s.ColumnName).ToString.TrimEnd(" ") = "" Then
                                        blnIsEmptyCell = True
                                        strWorkingString = ""
                                    Else
                                        blnIsEmptyCell = False
                                        strWorkingString = rowExcel(s.ColumnName).ToString
                                    End If
                                    ' Column names are compared upper-cased here, so the case of
                                    ' the sheet header does not matter for this dispatch.
                                    Select Case s.ColumnName.ToUpper
                                        Case "USER"
                                            If fnCHECK_Name() = False Then Exit For

                                        Case "ID"
                                            If fnCHECK_ID(blnIdColumnExist:=blnFingerExists) = False Then Exit For

                                        Case "SITE CODE", "USER CODE"
                                            If fnCHECK_SiteUserCode(strColName:=s.ColumnName, blnSiteCodeColumnExist:=blnPasswordExists, blnUserCodeColumnExist:=blnError, intSiteCode:=intSiteCode, intUserCode:=intUserCode) = False Then Exit For

                                        Case "KEY CODE"
                                            If fnCHECK_KeyCode() = False Then Exit For

                                        Case "DEPARTMENT"
                                            If fnCHECK_Department() = False Then Exit For

                                        Case "ACCESS LEVEL"
                                            If fnCHECK_AccessLevel() = False Then Exit For

                                        Case "VALID FROM"
                                            If fnCHECK_ValidFrom() = False Then Exit For

                                        Case "VALID UNTIL"
                                            If fnCHECK_ValidUntil() = False Then Exit For

                                        Case "F1", "F2", "F3", "F4", "F5", "F6", "F7", "F8", "F9", "F0"
                                            If fnCHECK_Fingers(s.ColumnName) = False Then Exit For
                                    End Select
                                    If fnCancelOrClose(stState.CheckData_CANCEL) = True Then
                                        Return stState.CheckData_CANCEL
                                    End If
                                Next

                                ' A new user that survived the checks still needs an identity. If
                                ' no ID column was processed and the Site Code and User Code pair
                                ' is incomplete, the row is rejected unless auto-assign will
                                ' supply an ID.
                                If blnNewUser = True AndAlso strAction.StartsWith(My.Resources.importAction_REJECTED) = False Then
                                    If blnFingerExists = False Then
                                        If blnPasswordExists = False OrElse blnError = False Then
                                            If chbAutoAssignID.Checked = False Then
                                                strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka30
                                            End If
                                        End If
                                    End If
                                End If

                                ' Existing users marked MODIFY are confirmed one by one unless Yes
                                ' to All was chosen earlier. No skips this user. Ok means Yes to
                                ' All and keeps this modify. Abort means No to All and skips this
                                ' and every later modify. Any other result keeps this modify.
                                If blnNewUser = False AndAlso strAction.StartsWith(My.Resources.importAction_MODIFY) = True AndAlso blnYesToAll = False Then
                                    If blnNoToAll = True Then
                                        strAction = My.Resources.importAction_SKIP
                                    Else
                                        gstrYesNoToAllInfo = My.Resources.import_poraka29 & rowUserOriginal("Name").ToString & " ?"
                                        Select Case frmYesNoToAll.ShowDialog
                                            Case MsgBoxResult.No
                                                strAction = My.Resources.importAction_SKIP
                                            Case MsgBoxResult.Ok
                                                blnYesToAll = True
                                            Case MsgBoxResult.Abort
                                                strAction = My.Resources.importAction_SKIP
                                                blnNoToAll = True
                                        End Select
                                    End If
                                End If
                                ' The final action goes into the sheet row, where fnUsers_IMPORT
                                ' reads it.
                                rowExcel(My.Resources.Action) = strAction

                                dgvUsers.Rows.Add(rowExcel("User").ToString, rowExcel(My.Resources.Action).ToString)
                                ' RowIndex ties the sheet row to its grid row, so the import can
                                ' colour that row and show errors in it.
                                rowExcel("RowIndex") = dgvUsers.RowCount - 1
                                dgvUsers.FirstDisplayedScrollingRowIndex = dgvUsers.RowCount - 1
                            End If
                        End If

                        If fnCancelOrClose(stState.CheckData_CANCEL) = True Then
                            Return stState.CheckData_CANCEL
                        End If
                    Catch ex As Exception
                        ' A per-row error gets its own grid row showing the exception message, and
                        ' RowIndex points at that row.
                        dgvUsers.Rows.Add(My.Resources.strError, ex.Message)
                        rowExcel("RowIndex") = dgvUsers.RowCount - 1
                    End Try
                Next
            End If
            Return stState.OK
        Catch ex As Exception
            If fnCancelOrClose(stState.CheckData_CANCEL) = True Then
                Return stState.CheckData_CANCEL
            Else
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.import_poraka3 & vbNewLine & "fnUsers_CHECK" & vbNewLine & ex.Message
                NotificationStyle = 3
                Dim dlgX As New frmNotification
                dlgX.Show(Me)
                Return stState.FAILED
            End If
        End Try
    End Function


#Region "________________Users CHECK___________________________"
#Region "FUNKCII_POVIKANI_SO_SUBROUTINE__________________________________________"
    ''' <summary>
    ''' Cleans the name the same way as the departments and rejects it above 40 characters. It then
    ''' writes the cleaned text back into the row, and rejects it when any other row of the sheet
    ''' holds the same text. Return Nothing in a Boolean function yields False, which is the reject
    ''' signal for the column loop. Example: if two rows both read Ann, each check finds two
    ''' matches, so both rows are rejected, not only the second.
    ''' </summary>
    Private Function fnCHECK_Name() As Boolean
        Try
            strWorkingString = strWorkingString.Replace("""", " ").Replace("'", " ").TrimEnd(" ")

            If strWorkingString.Length > 40 Then
                strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka10
                Return Nothing
            Else
                rowExcel("User") = strWorkingString
                If dtExcel.Select("User = '" & strWorkingString & "'").Length > 1 Then
                    strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka31
                    Return Nothing
                End If
            End If
            Return True
        Catch ex As Exception
            strAction = "fnName_CHECK >> " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Validates the ID cell when chbID is ticked. Every path inside that branch either rejects or
    ''' jumps to Kraj. An empty cell is allowed only with auto-assign. A value must be numeric,
    ''' contain no plus sign and parse as UInt32. A free ID is reserved in listIDs and rejected if
    ''' other named rows of the sheet carry it; an existing user moving to a free ID becomes MODIFY.
    ''' An ID already in gdtUsers is accepted only for the user that owns it, compared by RedBr.
    ''' </summary>
    Private Function fnCHECK_ID(ByRef blnIDColumnExist As Boolean) As Boolean
        Try
            If chbID.Checked = True Then
                blnIDColumnExist = True

                If blnIsEmptyCell = True Then
                    If chbAutoAssignID.Checked = True Then
                        GoTo Kraj
                    Else
                        strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka30
                        Return Nothing
                    End If
                Else
                    If IsNumeric(strWorkingString) AndAlso strWorkingString.Contains("+") = False Then
                        Dim intID As UInt32
                        If UInt32.TryParse(strWorkingString, intID) Then
                            If intID >= 0 And intID <= 4294967295 Then
                                ' The ID goes into the filter without quotes, which works because
                                ' it has just parsed as a number.
                                rowTMP = gdtUsers.Select("ID = " & strWorkingString).FirstOrDefault
                                If IsNothing(rowTMP) Then

                                    listIDs.Add(intID)
                                    ' The sheet lookup includes the current row, so more than one
                                    ' hit is needed before other users are listed. Example: if Ann
                                    ' and Bob both carry ID 7, Ann's check lists Bob and rejects
                                    ' her row, and Bob's check lists Ann.
                                    rowArrTMP = dtExcel.Select("ID = '" & strWorkingString & "'")
                                    If IsNothing(rowArrTMP) = False AndAlso rowArrTMP.Length > 1 Then
                                        Dim usersPositions As String = ""
                                        Dim br As Integer = 0
                                        For Each rowTMP In rowArrTMP
                                            If IsDBNull(rowTMP("User")) = False AndAlso rowTMP("User").ToString.TrimEnd(" ") <> "" AndAlso rowTMP("User").ToString <> rowExcel("User").ToString Then
                                                usersPositions = usersPositions & rowTMP("User").ToString & ", "
                                                br = br + 1
                                            End If
                                        Next
                                        If br > 0 Then
                                            ' Removes the trailing comma and space from the list
                                            ' of names.
                                            usersPositions = usersPositions.Remove(usersPositions.Length - 2, 2)
                                            strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka11 & " " & usersPositions & "! >>EXCEL"
                                            Return Nothing
                                        End If

                                        If blnNewUser = True Then
                                            GoTo Kraj
                                        Else
                                            strAction = My.Resources.importAction_MODIFY
                                            GoTo Kraj
                                        End If
                                    Else
                                        If blnNewUser = True Then
                                            GoTo Kraj
                                        Else
                                            strAction = My.Resources.importAction_MODIFY
                                            GoTo Kraj
                                        End If
                                    End If
                                Else
                                    If blnNewUser = True Then
                                        strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka11 & " " & rowTMP("Name").ToString & "!"
                                        Return Nothing
                                    Else
                                        ' The ID belongs to an existing record. It is accepted
                                        ' without a modify only when that record is the same one
                                        ' as the matched user.
                                        If CInt(rowUserOriginal("RedBr")) = CInt(rowTMP("RedBr")) Then
                                            GoTo Kraj
                                        Else
                                            strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka11 & " " & rowTMP("Name").ToString & "!"
                                            Return Nothing
                                        End If
                                    End If
                                End If
                            Else
                                strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka12
                                Return Nothing
                            End If
                        Else
                            strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka13
                            Return Nothing
                        End If
                    Else
                        strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka14
                        Return Nothing
                    End If
                End If
            End If

            ' Reached only when chbID is unticked. A new user then needs either the site/user code
            ' option or auto-assign.
            If blnNewUser = True AndAlso chbSiteUserCode.Checked = False AndAlso chbAutoAssignID.Checked = False Then
                strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka30
                Return Nothing
            End If
Kraj:
            Return True
        Catch ex As Exception
            strAction = "fnID_CHECK >> " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks one of the two code columns. Once both have been seen in the row, it combines them
    ''' into one ID: site code times 65536 plus user code, each part in 0 to 65535. Example: site 12
    ''' and user 345 give 12 × 65536 + 345 = 786777. The combined ID then gets the same treatment as
    ''' a typed ID in fnCHECK_ID. When it is accepted as a free ID, it is written into the row's ID
    ''' column for the import to read. The flags and both partial codes are ByRef so they carry over
    ''' from one column to the next.
    ''' </summary>
    Private Function fnCHECK_SiteUserCode(ByRef strColName As String, ByRef blnSiteCodeColumnExist As Boolean, ByRef blnUserCodeColumnExist As Boolean, ByRef intSiteCode As UInt32, ByRef intUserCode As UInt32) As Boolean
        Try
            If chbSiteUserCode.Checked = True Then
                Select Case strColName
                    Case "Site Code"
                        blnSiteCodeColumnExist = True
                        If blnIsEmptyCell Then
                            strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka15
                            Return Nothing
                        Else
                            If IsNumeric(strWorkingString) = True Then
                                Dim intX As UInt32
                                If UInt32.TryParse(strWorkingString, intX) Then
                                    ' Keeping each part within 16 bits keeps the sum within
                                    ' UInt32: the largest pair gives 65535 × 65536 + 65535 =
                                    ' 4294967295.
                                    If intX >= 0 And intX <= 65535 Then
                                        intSiteCode = intX * 65536
                                    Else
                                        strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka16
                                        Return Nothing
                                    End If
                                Else
                                    strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka17
                                    Return Nothing
                                End If
                            Else
                                strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka18
                                Return Nothing
                            End If
                        End If

                    Case "User Code"
                        blnUserCodeColumnExist = True
                        If blnIsEmptyCell Then
                            strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka19
                            Return Nothing
                        Else
                            If IsNumeric(strWorkingString) = True Then
                                Dim intX As UInt32
                                If UInt32.TryParse(strWorkingString, intX) Then
                                    If intX >= 0 And intX <= 65535 Then
                                        intUserCode = intX
                                    Else
                                        strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka20
                                        Return Nothing
                                    End If
                                Else
                                    strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka21
                                    Return Nothing
                                End If
                            Else
                                strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka22
                                Return Nothing
                            End If
                        End If
                End Select
                ' Nothing is combined until both code columns have been seen in this row, so the
                ' later of the two columns triggers the lookup.
                If blnSiteCodeColumnExist = True AndAlso blnUserCodeColumnExist = True Then
                    Dim intTotalCode As UInt32 = intSiteCode + intUserCode
                    Dim rowExisting As DataRow = gdtUsers.Select("ID = " & intTotalCode.ToString).FirstOrDefault()
                    If IsNothing(rowExisting) = True Then
                        listIDs.Add(intTotalCode)
                        ' As in fnCHECK_ID, the current row is among the hits, so only other rows
                        ' with a non-empty, different user name cause a rejection.
                        rowArrTMP = dtExcel.Select("ID = '" & intTotalCode & "'")
                        If IsNothing(rowArrTMP) = False AndAlso rowArrTMP.Length > 1 Then
                            Dim usersPositions As String = ""
                            Dim br As Integer = 0
                            For Each rowTMP In rowArrTMP
                                If IsDBNull(rowTMP("User")) = False AndAlso rowTMP("User").ToString.TrimEnd(" ") <> "" AndAlso rowTMP("User").ToString <> rowExcel("User").ToString Then
                                    usersPositions = usersPositions & rowTMP("User").ToString & ", "
                                    br = br + 1
                                End If
                            Next
                            If br > 0 Then
                                usersPositions = usersPositions.Remove(usersPositions.Length - 2, 2)
                                strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka23 & " " & usersPositions & "! >>EXCEL"
                                Return Nothing
                            Else
                                If blnNewUser = False Then strAction = My.Resources.importAction_MODIFY
                                rowExcel("ID") = intTotalCode.ToString
                            End If
                        Else
                            If blnNewUser = False Then strAction = My.Resources.importAction_MODIFY
                            rowExcel("ID") = intTotalCode.ToString
                        End If
                    Else
                        If blnNewUser = True Then
                            strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka23 & rowExisting("Name").ToString & "!"
                            Return Nothing
                        Else
                            ' Same owner check as in fnCHECK_ID; the empty Then branch accepts the
                            ' code.
                            If CInt(rowUserOriginal("RedBr")) = CInt(rowExisting("RedBr")) Then
                            Else
                                strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka23 & rowExisting("Name").ToString & "!"
                                Return Nothing
                            End If
                        End If
                    End If
                End If
            Else
                ' With the option off, a new user needs the ID column or auto-assign.
                If blnNewUser AndAlso chbID.Checked = False AndAlso chbAutoAssignID.Checked = False Then
                    strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka30
                    Return Nothing
                End If
            End If
            Return True
        Catch ex As Exception
            strAction = "fnSiteUserCode_CHECK >> " & strColName & " >> " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Validates the Key Code cell as an Integer whose text is shorter than 9 characters. Example:
    ''' 12345678 passes and 123456789 is rejected. An existing user whose stored Key_Code text
    ''' differs becomes MODIFY. A new user with an empty cell, or with the option off, gets 0,
    ''' because fnUsers_IMPORT converts this cell with CInt for every new user.
    ''' </summary>
    Private Function fnCHECK_KeyCode() As Boolean
        Try
            If chbKey_Code.Checked = True Then
                If blnIsEmptyCell Then
                    If blnNewUser = True Then rowExcel("Key Code") = 0
                Else
                    If IsNumeric(strWorkingString) = True Then
                        Dim intX As Integer
                        If Integer.TryParse(strWorkingString, intX) Then
                            If intX.ToString.Length < 9 Then
                                If blnNewUser OrElse rowUserOriginal("Key_Code").ToString = intX.ToString Then
                                Else
                                    strAction = My.Resources.importAction_MODIFY
                                End If

                            Else
                                strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka24
                                Return Nothing
                            End If
                        Else
                            strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka25
                            Return Nothing
                        End If
                    Else
                        strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka26
                        Return Nothing
                    End If
                End If
            Else
                If blnNewUser Then rowExcel("Key Code") = "0"
            End If
            Return True
        Catch ex As Exception
            strAction = "fnKeyCode_CHECK >> " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Validates one user's department. A cleaned name known to gdtDepartments is accepted. An
    ''' unknown name is accepted only if dgvDepartments lists it, ignoring case, with an action
    ''' other than REJECTED, so that fnDepartments_IMPORT sends it first. For an existing user, the
    ''' name is compared with the user's current department, found by key through Rows.Find; a
    ''' difference or a missing department gives MODIFY. An empty cell or an unticked option gives
    ''' new users the default combo text.
    ''' </summary>
    Private Function fnCHECK_Department() As Boolean
        Try
            If chbDepartment.Checked = True Then
                If blnIsEmptyCell Then
                    If blnNewUser Then rowExcel("Department") = cbDepartment.Text
                Else
                    ' Cleaned exactly as in fnDepartments_CHECK, so the text matches the grid
                    ' entries.
                    strWorkingString = strWorkingString.Replace("""", " ").Replace("'", " ").TrimEnd(" ")
                    rowExcel("Department") = strWorkingString
                    Dim rowDep As DataRow = gdtDepartments.Select("Name = '" & strWorkingString & "'").FirstOrDefault
                    If IsNothing(rowDep) Then
                        Dim blnFlag As Boolean = False
                        ' Stops at the first matching grid row; a REJECTED match leaves blnFlag
                        ' False, which rejects this user.
                        For Each row As DataGridViewRow In dgvDepartments.Rows
                            If row.Cells(My.Resources.frmUsers_lblDepartment_Text).Value.ToString.ToUpper = strWorkingString.ToUpper Then
                                If row.Cells(My.Resources.Action).Value.ToString.StartsWith(My.Resources.importAction_REJECTED) Then
                                    Exit For
                                Else
                                    blnFlag = True
                                    Exit For
                                End If
                            End If
                        Next
                        If blnFlag = True Then
                            If blnNewUser = True Then
                            Else
                                rowDep = gdtDepartments.Rows.Find(CInt(rowUserOriginal("Department")))
                                If IsNothing(rowDep) = False Then
                                    If strWorkingString = rowDep("Name").ToString Then
                                    Else
                                        strAction = My.Resources.importAction_MODIFY
                                    End If
                                Else
                                    strAction = My.Resources.importAction_MODIFY
                                End If
                            End If
                        Else
                            strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka7
                            Return Nothing
                        End If
                    Else
                        If blnNewUser = False Then
                            rowDep = gdtDepartments.Rows.Find(CInt(rowUserOriginal("Department")))
                            If IsNothing(rowDep) = False Then
                                If strWorkingString <> rowDep("Name").ToString Then
                                    strAction = My.Resources.importAction_MODIFY
                                End If
                            Else
                                strAction = My.Resources.importAction_MODIFY
                            End If
                        End If
                    End If
                End If
            Else
                If blnNewUser Then rowExcel("Department") = cbDepartment.Text
            End If
            Return True
        Catch ex As Exception
            strAction = "fnDepartment_CHECK >> " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same rules as fnCHECK_Department, applied to the access level with gdtAL and
    ''' dgvAccessLevels; here the grid names are compared with exact case.
    ''' </summary>
    Private Function fnCHECK_AccessLevel() As Boolean
        Try
            If chbAccessLevel.Checked = True Then
                If blnIsEmptyCell Then
                    If blnNewUser Then rowExcel("Access Level") = cbAccessLevel.Text
                Else
                    strWorkingString = strWorkingString.Replace("""", " ").Replace("'", " ").TrimEnd(" ")
                    rowExcel("Access Level") = strWorkingString
                    Dim rowAL As DataRow = gdtAL.Select("Name = '" & strWorkingString & "'").FirstOrDefault
                    If IsNothing(rowAL) Then
                        Dim blnFlag As Boolean = False
                        For Each row As DataGridViewRow In dgvAccessLevels.Rows
                            If row.Cells(My.Resources.AccessLevel).Value.ToString = strWorkingString Then
                                If row.Cells(My.Resources.Action).Value.ToString.StartsWith(My.Resources.importAction_REJECTED) Then
                                    Exit For
                                Else
                                    blnFlag = True
                                    Exit For
                                End If
                            End If
                        Next
                        If blnFlag = True Then
                            If blnNewUser = True Then
                            Else
                                ' Rows.Find looks up the user's stored AccessLevel value by
                                ' gdtAL's primary key.
                                rowAL = gdtAL.Rows.Find(CInt(rowUserOriginal("AccessLevel")))
                                If IsNothing(rowAL) = False Then
                                    If strWorkingString = rowAL("Name").ToString Then
                                    Else
                                        strAction = My.Resources.importAction_MODIFY
                                    End If
                                Else
                                    strAction = My.Resources.importAction_MODIFY
                                End If
                            End If
                        Else
                            strAction = My.Resources.importAction_REJECTED & " " & My.Resources.import_poraka8
                            Return Nothing
                        End If
                    Else
                        If blnNewUser = False Then
                            rowAL = gdtAL.Rows.Find(CInt(rowUserOriginal("AccessLevel")))
                            If IsNothing(rowAL) = False Then
                                If strWorkingString <> rowAL("Name").ToString Then
                                    strAction = My.Resources.importAction_MODIFY
                                End If
                            Else
                                strAction = My.Resources.importAction_MODIFY
                            End If
                        End If
                    End If
                End If
            Else
                If blnNewUser Then rowExcel("Access Level") = cbAccessLevel.Text
            End If
            Return True
        Catch ex As Exception
            strAction = "fnAccessLevel_CHECK >> " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Parses the Valid From cell as day, then month, then a four-digit year, using the invariant
    ''' culture; a cell that does not parse rejects the row. An existing user whose stored Start
    ''' differs becomes MODIFY. A new user with an empty cell, or with the option off, gets the
    ''' start picker's value written in the same format, so fnUsers_IMPORT can parse the cell with
    ''' that format.
    ''' </summary>
    Private Function fnCHECK_ValidFrom() As Boolean
        Try
            If chbStart.Checked = True Then
                If blnIsEmptyCell Then
                    If blnNewUser Then rowExcel("Valid From") = dtpStart.Value.ToString("d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                Else
                    Dim dtTMP As Date
                    Try
                        dtTMP = DateTime.ParseExact(rowExcel("Valid From").ToString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        If blnNewUser = False AndAlso Date.Compare(CDate(rowUserOriginal("Start")), dtTMP) <> 0 Then
                            strAction = My.Resources.importAction_MODIFY
                        End If
                    Catch ex As Exception
                        strAction = My.Resources.importAction_REJECTED & " - " + chbStart.Text & My.Resources.import_poraka27
                        Return Nothing
                    End Try
                End If
            Else
                If blnNewUser Then rowExcel("Valid From") = dtpStart.Value.ToString("d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            End If
            Return True
        Catch ex As Exception
            strAction = "fnValidFrom_CHECK >> " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same rules as fnCHECK_ValidFrom, applied to Valid Until, the end picker and the stored Stop
    ''' value.
    ''' </summary>
    Private Function fnCHECK_ValidUntil() As Boolean
        Try
            If chbStop.Checked = True Then
                If blnIsEmptyCell Then
                    If blnNewUser Then rowExcel("Valid Until") = dtpEnd.Value.ToString("d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                Else
                    Dim dtTMP As Date
                    Try
                        dtTMP = DateTime.ParseExact(rowExcel("Valid Until").ToString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                        If blnNewUser = False AndAlso Date.Compare(CDate(rowUserOriginal("Stop")), dtTMP) <> 0 Then
                            strAction = My.Resources.importAction_MODIFY
                        End If
                    Catch ex As Exception
                        strAction = My.Resources.importAction_REJECTED & " - " + chbStop.Text & My.Resources.import_poraka27
                        Return Nothing
                    End Try
                End If
            Else
                If blnNewUser Then rowExcel("Valid Until") = dtpEnd.Value.ToString("d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            End If
            Return True
        Catch ex As Exception
            strAction = "fnValidUntil_CHECK >> " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A finger cell holds three parts split by backslashes: a quality number, a check text, and
    ''' the template bytes as numbers separated by vertical bars. The bytes are converted with
    ''' ConvertStringToByte, and the check text must equal fnCRC_Finger of them; the quality and
    ''' bytes then go into the QualityFn and FingerFn helper columns. A wrong part count, a mismatch
    ''' or a conversion error only clears the Fn cell, which the import reads as no finger in that
    ''' slot; the user is not rejected for it.
    ''' </summary>
    Private Function fnCHECK_Fingers(ByRef strColName As String) As Boolean
        Try
            If chbFingers.Checked = True Then
                Dim delovi() As String
                Dim quality As String
                Dim crc As String
                Dim bytes() As Byte
                Dim bytesCRC() As Byte

                If blnIsEmptyCell = False Then
                    delovi = Split(rowExcel(strColName).ToString, "\")
                    If delovi.Length = 3 Then
                        Try
                            quality = delovi(0)
                            crc = delovi(1)
                            delovi = Split(delovi(2), "|")
                            bytes = Array.ConvertAll(Of String, Byte)(delovi, New Converter(Of String, Byte)(AddressOf ConvertStringToByte))
                            bytesCRC = bytes
                            If crc = fnCRC_Finger(bytesCRC) Then
                                ' CInt on the quality part is inside the inner Try, so a
                                ' non-numeric quality also just clears the cell.
                                rowExcel("Quality" & strColName) = CInt(quality)
                                rowExcel("Finger" & strColName) = bytes
                            Else
                                rowExcel(strColName) = DBNull.Value
                            End If
                        Catch ex As Exception
                            rowExcel(strColName) = DBNull.Value
                        End Try
                    Else
                        rowExcel(strColName) = DBNull.Value
                    End If
                Else
                    rowExcel(strColName) = DBNull.Value
                End If
            End If
            Return True
        Catch ex As Exception
            strAction = "fnFingers_CHECK >> " & strColName & " >> " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Handles a free-text detail column named by the checkbox Tag. A ticked option with a value is
    ''' length-checked by fnCheckUserDetail; otherwise the cell is set to an empty string.
    ''' </summary>
    Private Function fnCHECK_UserDetails(ByRef chbX As CheckBox, ByRef intMaxCharacters As Integer) As Boolean
        Try
            If chbX.Checked = True Then
                If blnIsEmptyCell = False Then
                    Return fnCheckUserDetail(intMaxCharacters, chbX)
                Else
                    rowExcel(chbX.Tag.ToString) = ""
                End If
            Else
                rowExcel(chbX.Tag.ToString) = ""
            End If
            Return True
        Catch ex As Exception
            strAction = "fnCheckUserDetails >> " & chbX.Name & ", " & intMaxCharacters.ToString & " >> " & ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rejects text longer than intCharacterCount. For an existing user it compares the value with
    ''' the gdtUsers column named by the checkbox name minus its first three characters, so chbXyz
    ''' reads Xyz; a difference gives MODIFY, and a null stored value is not compared.
    ''' </summary>
    Private Function fnCheckUserDetail(ByVal intCharacterCount As Integer, ByRef chbX As CheckBox) As Boolean
        Try
            If strWorkingString.Length > intCharacterCount Then
                strAction = My.Resources.importAction_REJECTED & " - " & chbX.Text & " " + My.Resources.import_poraka28 & intCharacterCount.ToString & ")"
                Return Nothing
            Else
                If blnNewUser = False AndAlso IsDBNull(rowUserOriginal(chbX.Name.Remove(0, 3))) = False Then
                    If strWorkingString <> rowUserOriginal(chbX.Name.Remove(0, 3)).ToString Then
                        strAction = My.Resources.importAction_MODIFY
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            strAction = My.Resources.importAction_REJECTED & " - " & chbX.Text
            Return Nothing
        End Try
    End Function
#End Region
#End Region
#End Region

#Region "BUTTON Import**********************************************************"
    ''' <summary>
    ''' Uses the same Cancel toggle as the check button. Department and access level rows marked ADD
    ''' are sent before the users, so a user naming a new department or access level is sent after
    ''' the request that creates it. A CANCEL result has already restored the controls, and FAILED
    ''' disables everything until Reset.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        On Error Resume Next

        Select Case btnImport.Text
            Case My.Resources.frmLogin_btnCancel_Text
                blnCancel = True
                Application.DoEvents()
            Case Else
                subEnableDisableAll(stState.Import_STARTED)

                ' DEPARTMENT
                Select Case fnDepartments_IMPORT()

                    Case stState.Import_CANCEL
                        Exit Sub
                    Case stState.FAILED
                        subEnableDisableAll(stState.FAILED)
                        Exit Sub
                End Select

                ' ACCESS LEVEL
                Select Case fnAccessLevels_IMPORT()

                    Case stState.Import_CANCEL
                        Exit Sub
                    Case stState.FAILED
                        subEnableDisableAll(stState.FAILED)
                        Exit Sub
                End Select

                ' USER
                Select Case fnUsers_IMPORT()

                    Case stState.Import_CANCEL
                        Exit Sub
                    Case stState.FAILED
                        subEnableDisableAll(stState.FAILED)
                        Exit Sub
                    Case stState.OK
                        subEnableDisableAll(stState.Import_FINISHED)
                End Select
        End Select
    End Sub

#Region "FUNKCII"
    ''' <summary>
    ''' Sends one request per dgvDepartments row whose action is exactly ADD, and waits for the
    ''' confirmation before the next one. The row comes from gdtDepartments.NewRow and serves only
    ''' as the template for serialization; it is not added to the table here. A row error is written
    ''' into its Action cell and the loop continues, while a send failure or a timeout ends the pass
    ''' with FAILED.
    ''' </summary>
    Private Function fnDepartments_IMPORT() As Byte
        Try
            For Each rowDGV In dgvDepartments.Rows
                Try
                    If rowDGV.Cells(My.Resources.Action).Value.ToString = My.Resources.importAction_ADD Then
                        rowTMP = gdtDepartments.NewRow
                        rowTMP("Name") = rowDGV.Cells(My.Resources.frmUsers_lblDepartment_Text).Value.ToString
                        rowTMP("RedBr") = 0

                        ' The message is two fixed leading bytes, then a two-byte length with the
                        ' low byte first, then the compressed row. Example: a 300-byte payload
                        ' gives length bytes 44 and 1.
                        glistMessageForServer.Clear()
                        glistMessageForServer.Add(CByte(120))
                        glistMessageForServer.Add(CByte(1))

                        Dim bytesDATAROW() As Byte = fnSerializeAndCompressDATAROW(rowTMP)

                        ' When serialization returns Nothing, the row is passed over without a
                        ' message.
                        If IsNothing(bytesDATAROW) = False Then
                            glistMessageForServer.Add(CByte(bytesDATAROW.Count And 255))
                            glistMessageForServer.Add(CByte((bytesDATAROW.Count >> 8) And 255))

                            glistMessageForServer.AddRange(bytesDATAROW)

                            If frmKomunikacija.fnSendCommandToServer() = True Then
                                ' The flag is cleared only after a successful send, and gold marks
                                ' the row as waiting.
                                blnReceivedConfirmationFromServer = False
                                rowDGV.DefaultCellStyle.BackColor = Color.Gold
                                ' The deadline is 30 times glngSekundaTick ticks from now. The
                                ' loop keeps the UI responsive with DoEvents until the
                                ' confirmation flag is raised, the deadline passes or a cancel is
                                ' requested.
                                timeX = Now.Ticks + (30 * glngSekundaTick)
                                Do
                                    My.Application.DoEvents()
                                    If blnReceivedConfirmationFromServer Then Exit Do
                                Loop While Now.Ticks <= timeX AndAlso blnCancel = False

                                ' A cancel during the wait is not treated as an error here; the
                                ' fnCancelOrClose call after the row decides whether to stop.
                                If blnReceivedConfirmationFromServer = True OrElse blnCancel = True Then
                                Else
                                    gimgIcon = My.Resources.Client_Icon_Exclamation
                                    gblnNotificationAutomaticallyCloses = False
                                    gstrNotificationText = My.Resources.import_poraka3
                                    NotificationStyle = 3
                                    Dim dlgX As New frmNotification
                                    dlgX.Show(Me)
                                    Return stState.FAILED
                                End If
                            Else
                                gimgIcon = My.Resources.Client_Icon_Exclamation
                                gblnNotificationAutomaticallyCloses = False
                                gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                                NotificationStyle = 3
                                Dim dlgX As New frmNotification
                                dlgX.Show(Me)
                                Return stState.FAILED
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' An exception in one row first offers to cancel. Otherwise its message
                    ' replaces the action text and the row turns light coral.
                    If fnCancelOrClose(stState.Import_CANCEL) = True Then
                        Return stState.Import_CANCEL
                    Else
                        rowDGV.Cells(My.Resources.Action).Value = ex.Message
                        rowDGV.DefaultCellStyle.BackColor = Color.LightCoral
                    End If
                End Try
                Application.DoEvents()
                If fnCancelOrClose(stState.Import_CANCEL) = True Then
                    Return stState.Import_CANCEL
                End If
            Next
            Return stState.OK
        Catch ex As Exception
            If fnCancelOrClose(stState.Import_CANCEL) = True Then
                Return stState.Import_CANCEL
            Else
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.import_poraka3 & vbNewLine & "fnDepartments_IMPORT" & vbNewLine & ex.Message
                NotificationStyle = 3
                Dim dlgX As New frmNotification
                dlgX.Show(Me)
                Return stState.FAILED
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same send-and-wait loop as fnDepartments_IMPORT, run over access level rows marked ADD, with
    ''' its own leading bytes and an empty Tabela value.
    ''' </summary>
    Private Function fnAccessLevels_IMPORT() As Byte
        Try
            For Each rowDGV In dgvAccessLevels.Rows
                Try
                    If rowDGV.Cells(My.Resources.Action).Value.ToString = My.Resources.importAction_ADD Then
                        rowTMP = gdtAL.NewRow
                        rowTMP("Name") = rowDGV.Cells(My.Resources.AccessLevel).Value.ToString
                        rowTMP("Tabela") = ""
                        rowTMP("RedBr") = 0

                        glistMessageForServer.Clear()
                        glistMessageForServer.Add(CByte(110))
                        glistMessageForServer.Add(CByte(1))

                        Dim bytesDATAROW() As Byte = fnSerializeAndCompressDATAROW(rowTMP)

                        If IsNothing(bytesDATAROW) = False Then
                            glistMessageForServer.Add(CByte(bytesDATAROW.Count And 255))
                            glistMessageForServer.Add(CByte((bytesDATAROW.Count >> 8) And 255))

                            glistMessageForServer.AddRange(bytesDATAROW)

                            If frmKomunikacija.fnSendCommandToServer() = True Then
                                blnReceivedConfirmationFromServer = False
                                rowDGV.DefaultCellStyle.BackColor = Color.Gold
                                timeX = Now.Ticks + (30 * glngSekundaTick)
                                Do
                                    My.Application.DoEvents()
                                    If blnReceivedConfirmationFromServer Then Exit Do
                                Loop While Now.Ticks <= timeX AndAlso blnCancel = False

                                If blnReceivedConfirmationFromServer = True OrElse blnCancel = True Then
                                Else
                                    gimgIcon = My.Resources.Client_Icon_Exclamation
                                    gblnNotificationAutomaticallyCloses = False
                                    gstrNotificationText = My.Resources.import_poraka3
                                    NotificationStyle = 3
                                    Dim dlgX As New frmNotification
                                    dlgX.Show(Me)
                                    Return stState.FAILED
                                End If
                            Else
                                gimgIcon = My.Resources.Client_Icon_Exclamation
                                gblnNotificationAutomaticallyCloses = False
                                gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                                NotificationStyle = 3
                                Dim dlgX As New frmNotification
                                dlgX.Show()
                                Return stState.FAILED
                            End If
                        End If
                    End If
                Catch ex As Exception
                    If fnCancelOrClose(stState.Import_CANCEL) = True Then
                        Return stState.Import_CANCEL
                    Else
                        rowDGV.Cells(My.Resources.Action).Value = ex.Message
                        rowDGV.DefaultCellStyle.BackColor = Color.LightCoral
                    End If
                End Try
                If fnCancelOrClose(stState.Import_CANCEL) = True Then
                    Return stState.Import_CANCEL
                End If
            Next
            Return stState.OK
        Catch ex As Exception
            If fnCancelOrClose(stState.Import_CANCEL) = True Then
                Return stState.Import_CANCEL
            Else
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.import_poraka3 & vbNewLine & "fnAccessLevels_IMPORT" & vbNewLine & ex.Message
                NotificationStyle = 3
                Dim dlgX As New frmNotification
                dlgX.Show(Me)
                Return stState.FAILED
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sends every sheet row whose action is ADD or MODIFY, one request at a time, with the same
    ''' wait as the department import. A new user's row is built entirely from sheet cells and
    ''' defaults. An existing user's row starts as a copy of the gdtUsers row found by name, and
    ''' only ticked, non-empty cells overwrite it. The grid row found through RowIndex turns gold
    ''' while waiting and red on a row error.
    ''' </summary>
    Private Function fnUsers_IMPORT() As Byte
        Try
            If chbName.Checked = True Then
                Dim rowNew, rowOriginal As DataRow
                ' rowNew and rowOriginal are created once here, and each new user gets a fresh
                ' rowNew. For a new user, only the columns assigned below are set.
                rowNew = gdtUsers.NewRow
                rowOriginal = gdtUsers.NewRow

                ' freeID starts at the value in the auto-ID box, and fnGetFreeID advances it
                ' across all new users in the pass.
                Dim freeID As UInt32 = txtAutoID.Text
                ' fnGetID relies on listIDs being sorted in ascending order.
                listIDs.Sort()

                pbUsers.Value = 0
                pbUsers.Maximum = dtExcel.Rows.Count

                For Each rowExcel In dtExcel.Rows
                    pbUsers.Value = pbUsers.Value + 1
                    Try
                        If IsDBNull(rowExcel(My.Resources.Action)) = False AndAlso _
                            (rowExcel(My.Resources.Action).ToString = My.Resources.importAction_ADD OrElse _
                             rowExcel(My.Resources.Action).ToString = My.Resources.importAction_MODIFY) Then

                            ' NewUser was stored by fnUsers_CHECK, so new users are not looked up
                            ' by name again.
                            blnNewUser = rowExcel("NewUser")

                            If blnNewUser = True Then
                                rowNew = gdtUsers.NewRow
                                rowNew("Name") = rowExcel("User").ToString
                                If chbDepartment.Checked = True Then
                                    ' Department and access level names become their RedBr
                                    ' numbers; an unknown name falls back to 1.
                                    rowNew("Department") = fnGet_Department(rowExcel("Department").ToString)
                                Else
                                    rowNew("Department") = fnGet_Department(cbDepartment.Text)
                                End If
                                rowNew("Foto") = DBNull.Value

                                If chbAccessLevel.Checked = True Then
                                    rowNew("AccessLevel") = fnGet_AccessLevel(rowExcel("Access Level").ToString)
                                Else
                                    rowNew("AccessLevel") = fnGet_AccessLevel(cbAccessLevel.Text)
                                End If

                                If chbStart.Checked = True Then
                                    rowNew("Start") = DateTime.ParseExact(rowExcel("Valid From").ToString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    rowNew("Start") = dtpStart.Value
                                End If
                                If chbStop.Checked = True Then
                                    rowNew("Stop") = DateTime.ParseExact(rowExcel("Valid Until").ToString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                                Else
                                    rowNew("Stop") = dtpEnd.Value
                                End If

                                ' Key Code holds a value for new users because fnCHECK_KeyCode
                                ' writes 0 when the cell is empty or the option is unticked.
                                rowNew("Key_Code") = CInt(rowExcel("Key Code"))

                                ' A finger cell that is still non-null after the check passed it,
                                ' so its helper columns are filled; the other slots get quality 0
                                ' and garrNoFinger.
                                If chbFingers.Checked = True Then

                                    For i As Integer = 0 To 9
                                        If IsDBNull(rowExcel("F" & i.ToString)) = False Then
                                            rowNew("Q" & i.ToString) = rowExcel("QualityF" & i.ToString)
                                            rowNew("F" & i.ToString) = rowExcel("FingerF" & i.ToString)
                                        Else
                                            rowNew("Q" & i.ToString) = 0
                                            rowNew("F" & i.ToString) = garrNoFinger
                                        End If
                                    Next
                                Else
                                    For i As Integer = 0 To 9
                                        rowNew("Q" & i.ToString) = 0
                                        rowNew("F" & i.ToString) = garrNoFinger
                                    Next
                                End If

                                ' An ID from the sheet, whether typed or combined from the site
                                ' and user codes, is used as it is; otherwise fnGetFreeID
                                ' allocates the next free one.
                                If chbID.Checked = True OrElse chbSiteUserCode.Checked = True Then
                                    If IsDBNull(rowExcel("ID")) = True OrElse rowExcel("ID").ToString.TrimEnd(" ") = "" Then
                                        rowNew("ID") = fnGetFreeID(freeID, 0)
                                    Else
                                        rowNew("ID") = CUInt(rowExcel("ID"))
                                    End If
                                Else
                                    rowNew("ID") = fnGetFreeID(freeID, 0)
                                End If
                            Else 'EDIT USER
                                ' An existing user who is no longer found by name is skipped
                                ' without a message.
                                rowOriginal = gdtUsers.Select("Name = '" & rowExcel("User").ToString & "'").FirstOrDefault
                                If IsNothing(rowOriginal) = True Then
                                    Continue For
                                Else
                                    ' Copying the whole ItemArray overwrites every value left in
                                    ' rowNew by earlier rows.
                                    rowNew.ItemArray = rowOriginal.ItemArray

                                    If chbDepartment.Checked = True AndAlso IsDBNull(rowExcel("Department")) = False AndAlso rowExcel("Department").ToString.TrimEnd(" ") <> "" Then
                                        rowTMP = gdtDepartments.Select("Name = '" & rowExcel("Department").ToString & "'").FirstOrDefault
                                        If IsNothing(rowTMP) = False Then
                                            rowNew("Department") = CInt(rowTMP("RedBr"))
                                        End If
                                    End If

                                    If chbAccessLevel.Checked = True AndAlso IsDBNull(rowExcel("Access Level")) = False AndAlso rowExcel("Access Level").ToString.TrimEnd(" ") <> "" Then
                                        ' Unlike fnGet_AccessLevel, an unknown name here leaves
                                        ' the current access level unchanged instead of falling
                                        ' back to 1.
                                        Select Case rowExcel("Access Level").ToString
                                            Case My.Resources.ALUnlimited
                                                rowNew("AccessLevel") = 1
                                            Case My.Resources.ALNoAccess
                                                rowNew("AccessLevel") = 2
                                            Case Else
                                                rowTMP = gdtAL.Select("Name = '" & rowExcel("Access Level").ToString & "'").FirstOrDefault
                                                If IsNothing(rowTMP) = False Then
                                                    rowNew("AccessLevel") = CInt(rowTMP("RedBr"))
                                                End If
                                        End Select
                                    End If


                                    If chbStart.Checked = True AndAlso IsDBNull(rowExcel("Valid From")) = False AndAlso rowExcel("Valid From").ToString.TrimEnd(" ") <> "" Then
                                        rowNew("Start") = DateTime.ParseExact(rowExcel("Valid From").ToString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                                    End If
                                    If chbStop.Checked = True AndAlso IsDBNull(rowExcel("Valid Until")) = False AndAlso rowExcel("Valid Until").ToString.TrimEnd(" ") <> "" Then
                                        rowNew("Stop") = DateTime.ParseExact(rowExcel("Valid Until").ToString, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                                    End If
                                    If chbKey_Code.Checked = True AndAlso IsDBNull(rowExcel("Key Code")) = False AndAlso rowExcel("Key Code").ToString.TrimEnd(" ") <> "" Then
                                        rowNew("Key_Code") = CInt(rowExcel("Key Code"))
                                    End If

                                    If chbFingers.Checked = True Then
                                        For i As Integer = 0 To 9
                                            If IsDBNull(rowExcel("F" & i.ToString)) = False Then
                                                rowNew("Q" & i.ToString) = rowExcel("QualityF" & i.ToString)
                                                rowNew("F" & i.ToString) = rowExcel("FingerF" & i.ToString)
                                            End If
                                        Next
                                    End If

                                    If chbID.Checked = True OrElse chbSiteUserCode.Checked = True Then
                                        If IsDBNull(rowExcel("ID")) = False AndAlso rowExcel("ID").ToString.TrimEnd(" ") <> "" Then
                                            rowNew("ID") = CUInt(rowExcel("ID"))
                                        End If
                                    End If
                                End If
                            End If
                            ' Same message layout as the department import. The second byte is 1
                            ' for a new user and 2 for a change, and a change first passes both
                            ' rows to fnHasChangesInDATAROW_PutNULLs.
                            glistMessageForServer.Clear()
                            glistMessageForServer.Add(CByte(115))
                            If blnNewUser = True Then
                                glistMessageForServer.Add(CByte(1))
                            Else
                                fnHasChangesInDATAROW_PutNULLs(rowOriginal, rowNew)
                                glistMessageForServer.Add(CByte(2))
                            End If

                            Dim bytesDATAROW() As Byte = fnSerializeAndCompressDATAROW(rowNew)
                            If IsNothing(bytesDATAROW) = False Then
                                glistMessageForServer.Add(CByte(bytesDATAROW.Count And 255))
                                glistMessageForServer.Add(CByte((bytesDATAROW.Count >> 8) And 255))

                                glistMessageForServer.AddRange(bytesDATAROW)

                                If frmKomunikacija.fnSendCommandToServer() = True Then
                                    blnReceivedConfirmationFromServer = False
                                    ' RowIndex picks the dgvUsers row that the check created for
                                    ' this sheet row.
                                    dgvUsers.Rows.Item(rowExcel("RowIndex")).DefaultCellStyle.BackColor = Color.Gold
                                    timeX = Now.Ticks + (30 * glngSekundaTick)
                                    Do
                                        My.Application.DoEvents()
                                        If blnReceivedConfirmationFromServer Then Exit Do
                                    Loop While Now.Ticks <= timeX AndAlso blnCancel = False

                                    If blnReceivedConfirmationFromServer = True OrElse blnCancel = True Then
                                    Else
                                        gimgIcon = My.Resources.Client_Icon_Exclamation
                                        gblnNotificationAutomaticallyCloses = False
                                        gstrNotificationText = My.Resources.import_poraka3
                                        NotificationStyle = 3
                                        Dim dlgX As New frmNotification
                                        dlgX.Show(Me)
                                        Return stState.FAILED
                                    End If
                                Else
                                    gimgIcon = My.Resources.Client_Icon_Exclamation
                                    gblnNotificationAutomaticallyCloses = False
                                    gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                                    NotificationStyle = 3
                                    Dim dlgX As New frmNotification
                                    dlgX.Show(Me)
                                    Return stState.FAILED
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' A row error first offers to cancel. Otherwise the message goes into the
                        ' row's Action cell and the row turns red.
                        If fnCancelOrClose(stState.Import_CANCEL) = True Then
                            Return stState.Import_CANCEL
                        Else
                            dgvUsers.Rows.Item(rowExcel("RowIndex")).Cells(My.Resources.Action).Value = ex.Message
                            dgvUsers.Rows.Item(rowExcel("RowIndex")).DefaultCellStyle.BackColor = Color.Red
                        End If
                    End Try
                    If fnCancelOrClose(stState.Import_CANCEL) = True Then
                        Return stState.Import_CANCEL
                    End If
                Next
            End If
            Return stState.OK
        Catch ex As Exception
            If fnCancelOrClose(stState.Import_CANCEL) = True Then
                Return stState.Import_CANCEL
            Else
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.import_poraka3 & vbNewLine & "fnUsers_IMPORT" & vbNewLine & ex.Message
                NotificationStyle = 3
                Dim dlgX As New frmNotification
                dlgX.Show(Me)
                Return stState.FAILED
            End If
        End Try
    End Function

    ''' <summary>
    ''' Maps an access level name to its RedBr number. The localized Unlimited and No Access texts
    ''' give 1 and 2, and any other name is looked up in gdtAL. An unknown name or a lookup error
    ''' also gives 1.
    ''' </summary>
    Private Function fnGet_AccessLevel(ByRef strAL As String) As Integer
        Try
            Select Case strAL
                Case My.Resources.ALUnlimited
                    Return 1
                Case My.Resources.ALNoAccess
                    Return 2
                Case Else
                    rowTMP = gdtAL.Select("Name = '" & strAL & "'").FirstOrDefault
                    If IsNothing(rowTMP) = False Then
                        Return CInt(rowTMP("RedBr"))
                    Else
                        Return 1
                    End If
            End Select
        Catch ex As Exception
            Return 1
        End Try
        Return fnGet_AccessLevel
    End Function

    ''' <summary>
    ''' Maps a department name to its RedBr number. DepartmentGeneral, an unknown name and a lookup
    ''' error all give 1.
    ''' </summary>
    Private Function fnGet_Department(ByRef strDep As String) As Integer
        Try
            If strDep = My.Resources.DepartmentGeneral Then
                Return 1
            Else
                rowTMP = gdtDepartments.Select("Name = '" & strDep & "'").FirstOrDefault
                If IsNothing(rowTMP) = False Then
                    Return CInt(rowTMP("RedBr"))
                Else
                    Return 1
                End If
            End If
        Catch ex As Exception
            Return 1
        End Try
        Return fnGet_Department
    End Function

    ''' <summary>
    ''' Returns the next ID not in listIDs and moves freeID forward. With an empty list, the current
    ''' freeID is taken directly. Example: an empty list and freeID 100 return 100 and leave freeID
    ''' at 101.
    ''' </summary>
    Private Function fnGetFreeID(ByRef freeID As UInt32, ByVal intStartIndex As Integer) As UInt32
        If listIDs.Count > 0 Then
            Return fnGetID(freeID, intStartIndex)
        Else
            listIDs.Add(freeID)
            Dim ID As UInt32 = freeID
            freeID = freeID + 1
            If freeID > 4294967295 Then freeID = 1
            Return ID
        End If
    End Function

    ''' <summary>
    ''' Walks the sorted listIDs from intStartIndex, passing over entries below freeID. The first
    ''' entry above freeID marks a gap, so freeID is inserted before it, which keeps the list
    ''' sorted, and is returned. An entry equal to freeID means that ID is taken, so freeID moves up
    ''' one and the search continues from the next entry. Example: with list 1, 2, 5 and freeID 1,
    ''' both 1 and 2 are taken and 5 is above 3, so 3 is inserted before 5 and returned, and freeID
    ''' becomes 4.
    ''' </summary>
    Private Function fnGetID(ByRef freeID As UInt32, ByVal intStartIndex As Integer) As UInt32
        Dim intX As Integer = intStartIndex
        Dim intIDex As UInt32
        Dim ID As UInt32
        For i As Integer = intX To listIDs.Count - 1
            intIDex = listIDs.Item(i)
            If intIDex > freeID Then
                listIDs.Insert(i, freeID)
                ID = freeID
                freeID = freeID + 1
                If freeID > 4294967295 Then
                    freeID = 1
                End If
                Return ID
            ElseIf intIDex >= freeID AndAlso intIDex = freeID Then
                freeID = freeID + 1
                If freeID > 4294967295 Then
                    freeID = 1
                End If
                ' At the end of the list, the incremented value is appended and returned. freeID
                ' itself is not advanced in this branch, so the next call finds that value taken
                ' and moves on past it.
                If i + 1 < listIDs.Count Then
                    ID = fnGetID(freeID, i + 1)
                Else
                    ID = freeID
                    listIDs.Add(freeID)
                End If
                Return ID
            End If
        Next
        ' ID is still 0 here when the loop found no entry at or above freeID, so freeID is
        ' appended as the new largest entry.
        If ID = 0 Then
            ID = freeID
            listIDs.Add(freeID)
            freeID = freeID + 1
            If freeID > 4294967295 Then freeID = 1
        End If
        Return ID
    End Function

#End Region
#End Region

End Class
