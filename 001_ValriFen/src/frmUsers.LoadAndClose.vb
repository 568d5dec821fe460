' Sets up and tears down the user-management window. On load it starts a fingerprint scanner
' manager and configures the first scanner found. It then fills the enrollment tree with a desktop
' node plus one node per portal and its readers, fills the access-level and department lists,
' picks the badge type and loads the user grid. Load disables frmMain.tvUsers; closing re-enables
' it and uninitialises the scanner manager, and FormClosed then calls Shutdown to match the
' Startup call made on load. Load and FormClosing use On Error Resume Next, so a statement that
' throws is skipped and the next one runs.
Imports Suprema

Partial Public Class frmUsers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resource initialization runs after InitializeComponent so that the form's controls and
    ''' components already exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(components, 7, Me.Name)
    End Sub

    Private Sub frmUsers_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Any exception from Shutdown is swallowed so the close still completes.
        Try
            Shutdown()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmUsers_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error Resume Next

        blnFormClosed = True
        ' Undoes the lock set on load, so the main users tree is disabled only while this form is
        ' open.
        frmMain.tvUsers.Enabled = True
        ' Uninit runs whenever the scanner manager was created on load.
        If Not IsNothing(ScannerManager) Then
            ufs_res = ScannerManager.Uninit()
        End If
    End Sub

    Private Sub frmUsers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim drSist As DataRow, lblT As Label, strParameters As String, drXX As DataRow, drReaders() As DataRow

        lblTime.Left = 1200
        lblTime.Top = 380
        Startup()
        outputReportBuffer(0) = 0

        ' Resets the ten finger labels lblF0 to lblF9 to a count of "0" with the "FingerOFF"
        ' image.
        For X = 0 To 9
            Q = "lblF" & X.ToString
            lblT = gbTabBiometry.Controls.Find(Q, True).OfType(Of Label).First
            lblT.Text = "0"
            lblT.ImageKey = "FingerOFF"
        Next
        blnFormClosed = False

        frmMain.tvUsers.Enabled = False

        btnNew.Text = My.Resources.NewUser
        btnChange.Text = My.Resources.Edit

        ' If no 'KeyLenght' row exists, First throws and, under On Error Resume Next, MaxLength
        ' keeps its designer value.
        txtKeycode.MaxLength = CType(gdtSistem.Select("Parameter = 'KeyLenght'").First()("Value1"), Integer)

        ScannerManager = New UFScannerManager(Me)
        ufs_res = ScannerManager.Init()

        ' The scanner is configured and the My_PC/BioDesk node is added only when Init returns
        ' UFS_OK and at least one scanner is present; otherwise the tree holds only portal nodes.
        If ufs_res = UFS_STATUS.UFS_OK Then
            nScannerNumber = ScannerManager.Scanners.Count()
            If nScannerNumber > 0 Then
                Scanner = ScannerManager.Scanners(0)
                ' set timeout to 5 seconds
                Scanner.Timeout = 5000
                Scanner.TemplateSize = MAX_TEMPLATE_SIZE
                Scanner.nTemplateType = 2001
                Scanner.DetectCore = False
                ' default setting: 7. High value makes FAR higher.
                Scanner.Sensitivity = 7

                ''''DESKTOP READER(s)''''

                Dim drX As DataRow

                tvEnroll.Nodes.Add("My_PC", My.Resources.My_PC, "My_PC", "My_PC")
                ' Rows.Find looks up the primary key value 1; if there is no match the node is
                ' labelled "BioDesk". The node is selected in both branches.
                drX = gdtDesktopRType.Rows.Find(CByte(1)) ' UPx desktop reader
                If Not IsNothing(drX) Then ' UPx HAS BEEN FOUND
                    tvEnroll.Nodes("My_PC").Nodes.Add("BioDesk", drX.Item("Name").ToString, "Enroll", "EnrollON")
                    tvEnroll.SelectedNode = tvEnroll.Nodes("My_PC").Nodes("BioDesk")
                Else 'UPx HAS NOT BEEN FOUND
                    tvEnroll.Nodes("My_PC").Nodes.Add("BioDesk", "BioDesk", "Enroll", "EnrollON")
                    tvEnroll.SelectedNode = tvEnroll.Nodes("My_PC").Nodes("BioDesk")
                End If

            End If
        End If

        ' Builds a comma list of RedBr values, e.g. rows 3 and 5 give "3, 5, ", trimmed to "3, 5";
        ' an empty table gives "0".
        strParameters = ""
        For Each drX As DataRow In gdtRType.Rows
            strParameters = strParameters & drX("RedBr").ToString & ", "
        Next

        If strParameters <> "" Then
            strParameters = strParameters.Remove(strParameters.Length - 2, 2)
        Else
            strParameters = "0"
        End If

        ' Each portal becomes a top-level node keyed by its RedBr text, with Tag False. Its
        ' readers become child nodes whose image key is "Reader" plus the type, e.g. type 4 gives
        ' "Reader4". A reader's Tag is True when fnIsBiometryNOT_FOC returns True for its type.
        For Each pX As stPortal In glistPortals
            If pX.Network Then
                tvEnroll.Nodes.Add(pX.RedBr.ToString, pX.Name, "Network", "Network") 'PC PORT
            Else
                tvEnroll.Nodes.Add(pX.RedBr.ToString, pX.Name, "Serial", "Serial") 'SERIAL PORT
            End If
            tvEnroll.Nodes(pX.RedBr.ToString).Tag = False

            tvX = tvEnroll.Nodes(pX.RedBr.ToString)
            drReaders = gdtReaders.Select("Portal = " & pX.strRedBr)
            For Each drXX In drReaders
                tvX.Nodes.Add(drXX("RedBr").ToString, drXX("Name").ToString, "Reader" & drXX("Type").ToString, "Reader" & drXX("Type").ToString)
                If fnIsBiometryNOT_FOC(CInt(drXX("Type"))) Then
                    tvX.Nodes(drXX("RedBr").ToString).Tag = True
                Else
                    tvX.Nodes(drXX("RedBr").ToString).Tag = False
                End If
            Next
        Next

        tvEnroll.ExpandAll()

        cbAL.Items.Clear()
        ' RedBr 1 and 2 get localized captions and every other row shows its Name. Items follow
        ' row order, so a list index matches a row position.
        For Each drX As DataRow In gdtAL.Rows
            Select Case CType(drX("RedBr"), Integer)
                Case 1
                    cbAL.Items.Add(My.Resources.ALUnlimited)
                Case 2
                    cbAL.Items.Add(My.Resources.ALNoAccess)
                Case Else
                    cbAL.Items.Add(drX("Name").ToString)
            End Select
        Next

        cbDepartment.Items.Clear()
        For Each drX As DataRow In gdtDepartments.Rows
            cbDepartment.Items.Add(drX("Name").ToString)
        Next

        ' A missing CardType row or an unlisted value falls back to EM.
        drSist = gdtSistem.Select("Parameter = 'CardType'").FirstOrDefault()
        If Not (IsNothing(drSist)) Then
            Select Case CByte(CInt(drSist("Value1")))
                Case BADGE_TYPES.EM
                    Me.rbEM.Checked = True
                Case BADGE_TYPES.MIFARE
                    Me.rbMIFARE.Checked = True
                Case BADGE_TYPES.HID
                    Me.rbHID.Checked = True
                Case BADGE_TYPES.AWID
                    Me.rbAWID.Checked = True
                Case BADGE_TYPES.NXT
                    Me.rbNXT.Checked = True
                Case Else
                    Me.rbEM.Checked = True
            End Select
        Else
            Me.rbEM.Checked = True
        End If

        Me.Cursor = Cursors.Default

        subResetUsersFilter()
        ' NewRow builds a row with the users table's schema without adding it to the table.
        rowShadow = gdtUsers.NewRow

        subLoadUsers()

        Call subButtonsVisibility(stButtonPressed.formLoad)

        ' For example, 12 visible grid rows out of 40 users appends "12 / 40" to the title.
        Me.Text = My.Resources.UsersTitle & dgvUsers.Rows.Count.ToString & " / " & gdtUsers.Rows.Count.ToString
        blnFormLoaded = True
        ' Called directly with Nothing arguments, after blnFormLoaded is set to True.
        dgvUsers_CellEnter(Nothing, Nothing)

    End Sub


    ''' <summary>
    ''' Performs the same reset as the load loop; no error handler is active here, so a missing
    ''' label throws to the caller.
    ''' </summary>
    Private Sub subClearFingerprints()
        For X = 0 To 9
            Q = "lblF" & X.ToString
            Dim lblT = gbTabBiometry.Controls.Find(Q, True).OfType(Of Label).First
            lblT.Text = "0"
            lblT.ImageKey = "FingerOFF"
        Next
    End Sub

End Class
