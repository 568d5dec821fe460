' Main client window of the access-control program: it builds the two navigation trees and the
' menus, and turns menu and tree actions into byte messages for the server or into child forms.
' Startup runs in order: frmMain_Load applies the skin, shows frmKomunikacija, and connects to
' each server row flagged Default. subDisplayClient then reads the system parameters, creates the
' root tree nodes, loads the lists and sends the first server message. Delete actions confirm with
' modal notifications, check the local tables for rows that still refer to the item, then fill
' glistMessageForServer and send it through frmKomunikacija.fnSendCommandToServer. Appearance
' settings are read from gdtIniFile and written back to it.
Imports System.Data.OleDb
Imports System.IO
Imports System.IO.Ports
Imports ValriFen.modFunkciiClient
Imports ValriFen.modVarijabliClient
Imports ValriFen.modFormControls
Imports ValriFen.modArray
Imports ValriFen.modDatabase


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' With On Error Resume Next, any failing statement in this handler is skipped and the next one
    ''' runs, so a missing icon or a bad server row does not stop the form from loading.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        Dim cImage As Icon

        ' Ja loduvame ikonata za formata.
        If File.Exists(My.Application.Info.DirectoryPath & "\Ikoni\frmMainIcon.ico") Then
            ' The icon loads only if the file exists beside the program, so the form keeps its
            ' design-time icon otherwise.
            cImage = New Icon(My.Application.Info.DirectoryPath & "\Ikoni\frmMainIcon.ico")
            Me.Icon = cImage
        End If

        subSetStyle()

        tsslLogin.Text = My.Resources.NoOperatorLogged
        ' The login state is reset to 0 before subEnableMenu runs, so the menus are set for a
        ' session with no operator logged in.
        gintLogin = 0
        subEnableMenu()

        ' The communication form is shown before the server loop, because the connect handler
        ' called inside the loop and every later send go through frmKomunikacija.
        frmKomunikacija.Show(Me)
        tsmiServerName.Text = My.Resources.NoServerSet

        For Each nRow As DataRow In gdtServersFile.Rows
            ' A row whose name equals the None resource is skipped entirely: it gets no menu
            ' entry, and its Default flag is never read.
            Select Case nRow("Name").ToString
                Case Is = My.Resources.None
                    ' Ignorira, vo slucaj Server da se vika "None"
                Case Else
                    tsmiConnectToServer.DropDownItems.Add(nRow("Name").ToString)
                    If CBool(nRow("Default")) = True Then
                        ' A click event is built for the item just added (the last index) and
                        ' passed straight to the drop-down handler with a Nothing sender, as if
                        ' the user had picked that server. Every row flagged Default triggers
                        ' this, in table order.
                        Dim cItem As New ToolStripItemClickedEventArgs(tsmiConnectToServer.DropDownItems.Item(tsmiConnectToServer.DropDownItems.Count - 1))
                        cItem.ClickedItem.Text = nRow("Name").ToString
                        tsmiConnectToServer_DropDownItemClicked(Nothing, cItem)
                    End If
            End Select
            ' The flag is checked after each server row, so if anything during the loop has set
            ' gblnKRAJ, End stops the whole process at once, without the form's closing events.
            If gblnKRAJ = True Then
                End
            End If
        Next

    End Sub

    ''' <summary>
    ''' Loads one report file and closes it again. Any exception, such as a missing .rpt file, is
    ''' caught and discarded, so calling this can never raise an error.
    ''' </summary>
    Private Sub subStartCrystalReportEngine()
        Try
            Dim rptDoc As New CrystalDecisions.CrystalReports.Engine.ReportDocument
            rptDoc.Load(My.Application.Info.DirectoryPath & "\Reports\crSingleUserEvents.rpt")
            rptDoc.Close()
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Builds the client view once system data is available. It reads parameters from gdtSistem,
    ''' creates the fixed root nodes that later handlers find by key, fills the lists, then sends
    ''' the first server message and starts the event timer.
    ''' </summary>
    Friend Sub subDisplayClient()
        On Error Resume Next
        ' gdtSistem is given the name "Sistem" before it is queried.
        gdtSistem.TableName = "Sistem"

        ' Go zema tipot na baza na podatoci...
        gstrDBType = gdtSistem.Select("Parameter = 'DBType'").First.Item("Value1").ToString

        ' Vo slucaj FOC_Mode
        Dim nRow As DataRow = gdtSistem.Select("Parameter = 'FOC_MODE'").FirstOrDefault
        ' FOC_MODE and MifareConversion are optional. FirstOrDefault returns Nothing when the row
        ' is missing, and the global then keeps its earlier value. The DBType lookup above uses
        ' First, which throws when the row is missing; that error is skipped, and gstrDBType keeps
        ' its earlier value.
        If IsNothing(nRow) = False Then
            gblnFOC_Mode = CBool(nRow.Item("Value1"))
        End If
        nRow = gdtSistem.Select("Parameter = 'MifareConversion'").FirstOrDefault
        If IsNothing(nRow) = False Then
            gblnConvertMifare7Bytes = CBool(nRow.Item("Value1"))
        End If

        ' Node keys such as "AccessLevel", "Reports" and "Operators" are the names that
        ' tvUsers_NodeMouseDoubleClick compares against Parent.Name, so renaming a key here breaks
        ' the double-click actions.
        tvUsers.Nodes.Add("AccessLevel", My.Resources.AccessLevels, "Access_Level", "Access_Level")
        tvUsers.Nodes.Item("AccessLevel").ContextMenuStrip = cmsAccessLevels

        tvUsers.Nodes.Add("Users", My.Resources.UsersStrng, "Users", "Users")

        tvUsers.Nodes.Add("Departments", My.Resources.Departments, "UserGroup", "UserGroup")
        tvUsers.Nodes.Item("Departments").ContextMenuStrip = cmsDepartments

        tvUsers.Nodes.Add("Reports", My.Resources.Reports, "Reports", "Reports")
        ' The report child keys "ReportID" and "SystemReport" are the exact names the double-click
        ' handler matches to open a report.
        tvUsers.Nodes.Item("Reports").Nodes.Add("ReportID", My.Resources.repID, "IDCard", "IDCard")
        tvUsers.Nodes.Item("Reports").Nodes.Add("SystemReport", My.Resources.SystemReport, "Sistem", "Sistem")

        tvUsers.Nodes.Add("Operators", My.Resources.Operators, "Operators", "Operators")
        tvUsers.Nodes.Item("Operators").ContextMenuStrip = cmsOperators

        tvSystem.Nodes.Add("Portals", My.Resources.Portals, "Portals", "Portals")
        tvSystem.Nodes.Item("Portals").ContextMenuStrip = cmsPortals

        ' Ovoj podatok izgleda dvapati
        tvSystem.Nodes.Item("Portals").Text = My.Resources.Portals

        ' The title joins the software title, the database type read above and the assembly
        ' version, separated by " - ".
        Me.Text = gstrSoftwareTitle & " - " & gstrDBType & " - " & My.Application.Info.Version.ToString

        ' Nodes(0) is the first root added in this method, the access-level node.
        tvUsers.Nodes(0).Expand()

        ' The four read calls run after the root nodes exist.
        Call subReadOperators()
        Call subReadPortals()
        Call subReadAccessLevels()
        Call subReadDepartment()

        tvSystem.Enabled = True
        tvUsers.Enabled = True

        ' The close timer on the loading form is enabled only after the trees and lists are
        ' filled.
        frmMainLoading.tmrCloseForm.Enabled = True


        ' The buffer is cleared first because it is shared by every send in this file. Here it
        ' holds only the two bytes 1 and 59 and no ID, and the events timer is started after the
        ' send.
        glistMessageForServer.Clear()
        glistMessageForServer.Add(CByte(1))
        glistMessageForServer.Add(CByte(59))
        Call frmKomunikacija.fnSendCommandToServer()
        frmKomunikacija.tmrEvents.Enabled = True
    End Sub

    ' ***************************************************************************************************************************
    ' ************************************************* PORTALS - port meniata **************************************************
    ' ***************************************************************************************************************************

    Private Sub tsmiAddPortal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAddPortal.Click
        ' The shared gblnNew flag is set before the portal form opens; the edit handler sets it to
        ' False and opens the same form. frmPortal is the default form instance, so repeated
        ' clicks reuse one window.
        gblnNew = True

        gblnStopComm = True

        frmPortal.Show(Me)
    End Sub

    Private Sub tsmiExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiExit.Click
        Me.Close()
    End Sub

    Private Sub tsmiDeletePortal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDeletePortal.Click
        On Error Resume Next

        ' A portal that still has child nodes is refused with a non-modal exclamation notice. Only
        ' a childless portal goes on to the two Yes/No confirmations.
        If tvSystem.SelectedNode.GetNodeCount(False) > 0 Then
            ' Each notification is set up through the shared globals gimgIcon,
            ' gblnNotificationAutomaticallyCloses, gstrNotificationText and NotificationStyle
            ' before frmNotification is created. In this file, style 1 is used with ShowDialog and
            ' tested for Yes, and style 3 with a non-modal Show.
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.poraka102 & vbNewLine & My.Resources.poraka103
            NotificationStyle = 3
            Dim frmNotify = New frmNotification

            frmNotify.Show()
        Else
            gimgIcon = My.Resources.Client_Icon_Question
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.q101
            NotificationStyle = 1
            Dim frmNotify = New frmNotification

            If frmNotify.ShowDialog = Windows.Forms.DialogResult.Yes Then
                gimgIcon = My.Resources.Client_Icon_Question
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.DeletePortalWarning & vbNewLine & My.Resources.DoYouWantToContinue
                NotificationStyle = 1
                frmNotify = New frmNotification

                If frmNotify.ShowDialog = Windows.Forms.DialogResult.Yes Then
                    ' The portal ID is the node's Name parsed as an integer, so portal nodes must
                    ' be keyed by their numeric ID.
                    Dim intPortIDFind As Integer = CInt(tvSystem.SelectedNode.Name)

                    glistMessageForServer.Clear()
                    glistMessageForServer.Add(CByte(1))
                    glistMessageForServer.Add(CByte(3))
                    ' BitConverter writes the four bytes of the ID in machine order, which on
                    ' little-endian Windows is the same low-byte-first layout the other handlers
                    ' build by shifting.
                    glistMessageForServer.AddRange(BitConverter.GetBytes(intPortIDFind))
                    ' If the send fails, the user is told the connection to the server is lost;
                    ' nothing is changed locally here.
                    If frmKomunikacija.fnSendCommandToServer = False Then
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer


                        NotificationStyle = 3

                        Dim frmNotify2 = New frmNotification

                        frmNotify2.Show()
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub tvSystem_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvSystem.NodeMouseClick
        tvSystem.SelectedNode = e.Node
    End Sub

    Private Sub tvSystem_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvSystem.MouseDown, tvUsers.MouseDown
        ' Handles both trees through the late-bound sender. A right-click selects the node under
        ' the pointer so that context-menu actions read the right SelectedNode; a right-click on
        ' empty space leaves the selection as it was.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso sender.GetNodeAt(e.Location) IsNot Nothing Then sender.SelectedNode = sender.GetNodeAt(e.Location)
    End Sub

    Private Sub tsmiEditPortal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiEditPortal.Click
        gblnNew = False
        frmPortal.Show(Me)
    End Sub

    ' ***************************************************************************************************************************
    ' *************************************** USERS - korisnici, nivoa na pristap, delovi... ************************************
    ' ***************************************************************************************************************************

    Private Sub tvUsers_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvUsers.NodeMouseClick
        tvUsers.SelectedNode = e.Node
    End Sub

    Private Sub tsmiOperatorsAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOperatorsAdd.Click
        gblnNew = True
        ' A new frmOperator instance is made for each click, unlike the portal form, which reuses
        ' its default instance.
        Dim frmOperator1 As New frmOperator
        frmOperator1.Show(Me)
    End Sub

    Private Sub tsmiOperatorProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiOperatorProperties.Click
        gblnNew = False
        Dim frmOperator1 As New frmOperator

        frmOperator1.Show(Me)
    End Sub

    Private Sub tsmiDeleteOperator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDeleteOperator.Click
        On Error Resume Next

        ' Operator ID 1 cannot be deleted: the handler returns before any prompt.
        Dim intOperatorID As Integer = CInt(tvUsers.SelectedNode.Name)
        If intOperatorID = 1 Then
            Exit Sub
        End If

        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = My.Resources.q101
        NotificationStyle = 1
        Dim frmNotify = New frmNotification
        If frmNotify.ShowDialog <> Windows.Forms.DialogResult.Yes Then
            Exit Sub
        Else
            ' Rows.Find searches by the table's primary key. If no operator row has this ID,
            ' nothing is sent and no message is shown.
            Dim drowFind As DataRow = gdtOperators.Rows.Find(intOperatorID)

            If Not drowFind Is Nothing Then
                glistMessageForServer.Clear()
                glistMessageForServer.Add(CByte(130))
                glistMessageForServer.Add(CByte(3))
                ' The ID is split into four bytes, lowest first. For example, ID 300 (0x12C) gives
                ' 44, 1, 0, 0 after the two leading bytes 130 and 3.
                glistMessageForServer.Add(CByte(intOperatorID And &HFF))
                glistMessageForServer.Add(CByte((intOperatorID >> 8) And &HFF))
                glistMessageForServer.Add(CByte((intOperatorID >> 16) And &HFF))
                glistMessageForServer.Add(CByte((intOperatorID >> 24)))


                If frmKomunikacija.fnSendCommandToServer = False Then
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                    NotificationStyle = 3
                    Dim frmNotify2 = New frmNotification
                    frmNotify2.Show()
                End If
            End If
        End If
    End Sub

    Private Sub tsmiChangeOperatorPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiChangeOperatorPassword.Click
        Dim frmChangeOperatorPassword1 As New frmChangeOperatorPassword
        frmChangeOperatorPassword1.Show(Me)
    End Sub

    Private Sub tsmiAccessLevelAddAL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAccessLevelAddAL.Click
        ' gblnStopComm is set before the access-level, portal-add, reader, firmware, device-search
        ' and users forms open.
        gblnStopComm = True


        gblnNew = True


        Dim frmAccessLevel1 As New frmAccessLevel
        frmAccessLevel1.Show(Me)
    End Sub

    Private Sub tsmiReaderItemProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiReaderItemProperties.Click
        gblnStopComm = True

        gblnNew = False

        Dim frmReader1 As New frmReader
        frmReader1.Show(Me)
    End Sub

    Private Sub tsmiALProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiALProperties.Click
        gblnStopComm = True
        gblnNew = False


        Dim frmAccessLevel1 As New frmAccessLevel

        frmAccessLevel1.Show(Me)
    End Sub

    Private Sub tsmiALDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiALDelete.Click
        On Error Resume Next

        ' Access levels 1 and 2 are protected: IDs below 3 return at once. cmsAccessLevel_Opening
        ' also greys out Delete for these two.
        Dim intALID As Integer = CInt(tvUsers.SelectedNode.Name)
        If intALID < 3 Then
            Exit Sub
        End If

        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = My.Resources.q101
        NotificationStyle = 1

        Dim frmNotify = New frmNotification
        If frmNotify.ShowDialog = Windows.Forms.DialogResult.Yes Then
            ' Deletion is refused if any row in gdtUsers still has this AccessLevel. The filter is
            ' built from the integer, for example "AccessLevel = 5".
            Dim dr As DataRow = gdtUsers.Select("AccessLevel = " & intALID.ToString).FirstOrDefault
            If Not dr Is Nothing Then
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.UsersInAL
                NotificationStyle = 3
                Dim frmNotify2 = New frmNotification
                frmNotify2.Show()
            Else
                glistMessageForServer.Clear()
                glistMessageForServer.Add(CByte(110))
                glistMessageForServer.Add(CByte(3))
                ' Same low-byte-first layout as the operator delete, but with the leading bytes
                ' 110 and 3.
                glistMessageForServer.Add(CByte(intALID And &HFF))
                glistMessageForServer.Add(CByte((intALID >> 8) And &HFF))
                glistMessageForServer.Add(CByte((intALID >> 16) And &HFF))
                glistMessageForServer.Add(CByte((intALID >> 24)))

                If frmKomunikacija.fnSendCommandToServer = False Then
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                    NotificationStyle = 3
                    Dim frmNotify2 = New frmNotification
                    frmNotify2.Show()
                End If
            End If
        End If
    End Sub

    Private Sub subOpen_Users()
        frmUsers.Show(Me)
    End Sub

    Private Sub tsmiWiegand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiWiegand.Click
        frmWiegand.Show()
    End Sub
    ' ***************************************************************************************************************************
    ' ************************************************* Reader Context - kodovi za Context meni na Reader ***********************
    ' ***************************************************************************************************************************

    Private Sub cmsReaderItem_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsReaderItem.Opening
        On Error Resume Next
        ' The reader node's Tag holds its type number, which decides which menu items are shown.
        ' The four general reader items are made visible every time the menu opens.
        Dim intReaderTypeFound As Integer = CInt(tvSystem.SelectedNode.Tag)
        tsmiReader_Online.Visible = True
        tsmiReader_Firmware_Update.Visible = True
        tsmiReader_Send_Configuration.Visible = True
        tsmiReader_Read_Properties.Visible = True

        ' Calibrate is hidden when fnIsBiometryDigitalPersona returns True for the reader type.
        tsmiCalibrate.Visible = Not fnIsBiometryDigitalPersona(CInt(tvSystem.SelectedNode.Tag))

        ' One result controls all five fingerprint and user-memory items, so they are always shown
        ' or hidden together.
        Dim blnBiometria As Boolean = fnIsBiometryNOT_FOC(intReaderTypeFound)

        tsmiMemoryStatus.Visible = blnBiometria
        tsmiDeleteAllFingerprints.Visible = blnBiometria
        tsmiUploadUsersToReader.Visible = blnBiometria
        tsmiDeletePendingUpdatesReader.Visible = blnBiometria
        tsmiDeleteExpiredUsersFromReader.Visible = blnBiometria

    End Sub

    Private Sub tsmiReader_Online_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiReader_Online.Click


        glistMessageForServer.Clear()
        glistMessageForServer.Add(CByte(4))
        glistMessageForServer.Add(CByte(7))
        ' Reader nodes, like portal nodes, keep their numeric ID in Name. The message is 4, 7 and
        ' then the four ID bytes.
        glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(tvSystem.SelectedNode.Name)))
        If frmKomunikacija.fnSendCommandToServer = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frmNotify2 = New frmNotification
            frmNotify2.Show()
        End If
    End Sub

    Private Sub tsmiReader_Firmware_Update_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiReader_Firmware_Update.Click
        gblnStopComm = True

        frmFirmwareUpdate.Show(Me)
    End Sub

    Private Sub tsmiReader_Send_Configuration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiReader_Send_Configuration.Click
        ' The reader ID is split by shifts into four bytes, lowest first, after the bytes 4 and 4.
        ' ID 2 gives 2, 0, 0, 0.
        Dim intReaderForSend As Integer = CInt(tvSystem.SelectedNode.Name)

        glistMessageForServer.Clear()
        glistMessageForServer.Add(CByte(4))
        glistMessageForServer.Add(CByte(4))
        glistMessageForServer.Add(CByte(intReaderForSend And &HFF))
        glistMessageForServer.Add(CByte((intReaderForSend >> 8) And &HFF))
        glistMessageForServer.Add(CByte((intReaderForSend >> 16) And &HFF))
        glistMessageForServer.Add(CByte((intReaderForSend >> 24)))

        If frmKomunikacija.fnSendCommandToServer = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frmNotify2 = New frmNotification
            frmNotify2.Show()
        End If
    End Sub

    Private Sub tsmiSystem_Parameters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSystem_Parameters.Click
        frmSistemParameters.Show(Me)
    End Sub

    Private Sub tsmiClear_Events_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiClear_Events.Click
        ' Only the rows shown in the grid are removed; no server message is sent.
        dgvEvents.Rows.Clear()
    End Sub

    Private Sub cmsAccessLevel_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsAccessLevel.Opening
        ' Da ne saka AL 1 i AL 2 da gi brisam.
        Select Case tvUsers.SelectedNode.Name
            ' Node names are compared as strings, so only the exact keys "1" and "2" disable
            ' Delete.
            Case Is = "1", "2"
                tsmiALDelete.Enabled = False
            Case Else
                tsmiALDelete.Enabled = True
        End Select
    End Sub

    Private Sub tsmiReader_Read_Properties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiReader_Read_Properties.Click
        glistMessageForServer.Clear()
        glistMessageForServer.Add(CByte(4))
        glistMessageForServer.Add(CByte(8))
        ' Reading properties sends 4, 8 and the four ID bytes; the reply is handled elsewhere.
        glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(tvSystem.SelectedNode.Name)))
        If frmKomunikacija.fnSendCommandToServer = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frmNotify2 = New frmNotification
            frmNotify2.Show()
        End If

    End Sub

    ''' <summary>
    ''' Double-clicks are sent by tree depth: at level 0 only the Users root acts, and at level 1
    ''' the parent's key decides. The handlers called here get Nothing arguments and read only
    ''' tvUsers.SelectedNode, which the click handler has already set.
    ''' </summary>
    Private Sub tvUsers_NodeMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvUsers.NodeMouseDoubleClick
        On Error Resume Next
        Select Case e.Node.Level
            Case Is = 0
                Select Case e.Node.Name
                    Case Is = "Users"
                        gblnStopComm = True
                        subOpen_Users()
                End Select
            Case Is = 1
                Select Case e.Node.Parent.Name
                    Case Is = "AccessLevel"
                        tsmiALProperties_Click(Nothing, Nothing)

                    Case Is = "Reports"
                        Select Case e.Node.Name
                            Case Is = "ReportID"
                                ' gstrReport is set before frmReport is created, so the new report
                                ' form opens this file.
                                gstrReport = "crKeys.rpt"
                                Dim frmIzvestaj = New frmReport
                                frmIzvestaj.Show(Me)
                            Case Is = "SystemReport"
                                frmSystemReports.Show()
                        End Select
                    Case Is = "Operators"
                        tsmiOperatorProperties_Click(Nothing, Nothing)
                End Select

        End Select
    End Sub

    ' ***************************************************************************************************************************
    ' ************************************ ToolStrip menu - mal meni dolu vo desno agolot od aplikacijata ***********************
    ' ***************************************************************************************************************************

    Private Sub tsmiAboutPROS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiAboutPROS.Click
        frmAbout.Show(Me)
    End Sub

    Private Sub tsmiDepartments_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDepartments_Add.Click
        gblnNew = True


        Dim frmDepartment1 As New frmDepartment

        frmDepartment1.Show(Me)
    End Sub

    Private Sub tsmiDepartment_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDepartment_Edit.Click
        gblnNew = False


        Dim frmDepartment1 As New frmDepartment

        frmDepartment1.Show(Me)
    End Sub

    ''' <summary>
    ''' Department IDs below 2 cannot be deleted. A department that is no longer in gdtDepartments
    ''' ends the handler quietly, without a message.
    ''' </summary>
    Private Sub tsmiDepartment_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDepartment_Delete.Click
        On Error Resume Next


        Dim intDepartmentID As Integer = CInt(tvUsers.SelectedNode.Name)
        If intDepartmentID < 2 Then
            Exit Sub
        End If

        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = My.Resources.q101
        NotificationStyle = 1
        Dim frmNotify = New frmNotification
        If frmNotify.ShowDialog = Windows.Forms.DialogResult.Yes Then

            Dim drowFind As DataRow = gdtDepartments.Rows.Find(intDepartmentID)

            ' 3.05.8 Department e stanat null, ne postoi
            If IsNothing(drowFind) = True Then
                Exit Sub
            End If

            ' If any user still belongs to the department, the user gets a notice and nothing is
            ' sent. Otherwise the message is 120, 3 and the ID bytes, lowest first.
            If IsNothing(gdtUsers.Select("Department = " & intDepartmentID.ToString).FirstOrDefault) = False Then
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.UsersInDepartment

                NotificationStyle = 3
                Dim frmNotify2 = New frmNotification
                frmNotify2.Show()
            Else
                glistMessageForServer.Clear()
                glistMessageForServer.Add(CByte(120))
                glistMessageForServer.Add(CByte(3))
                glistMessageForServer.Add(CByte(intDepartmentID And &HFF))
                glistMessageForServer.Add(CByte((intDepartmentID >> 8) And &HFF))
                glistMessageForServer.Add(CByte((intDepartmentID >> 16) And &HFF))
                glistMessageForServer.Add(CByte((intDepartmentID >> 24)))


                If frmKomunikacija.fnSendCommandToServer = False Then
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                    NotificationStyle = 3
                    Dim frmNotify2 = New frmNotification
                    frmNotify2.Show()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies the stored skin and shadow from gdtIniFile. A skin path whose file no longer exists
    ''' is skipped. A shadow value outside 0–3 leaves the current style, and a missing row is
    ''' skipped through On Error Resume Next.
    ''' </summary>
    Friend Sub subSetStyle()
        On Error Resume Next

        Dim drFindStyleSkin As DataRow = gdtIniFile.Rows.Find("StyleSkin")

        If File.Exists(drFindStyleSkin.Item("Value").ToString) Then
            VisualStyler1.LoadVisualStyle(drFindStyleSkin.Item("Value").ToString)
        End If
        drFindStyleSkin = gdtIniFile.Rows.Find("StyleShadow")
        ' The codes 0–3 here match the menu Tags used in tbShadowStyle_Click, so a saved choice
        ' comes back through this method on the next start.
        Select Case CInt(drFindStyleSkin.Item("Value"))
            Case 0
                VisualStyler1.ShadowStyle = SkinSoft.VisualStyler.ShadowStyle.asNone
            Case 1
                VisualStyler1.ShadowStyle = SkinSoft.VisualStyler.ShadowStyle.asSmall
            Case 2
                VisualStyler1.ShadowStyle = SkinSoft.VisualStyler.ShadowStyle.asMedium
            Case 3
                VisualStyler1.ShadowStyle = SkinSoft.VisualStyler.ShadowStyle.asBold

        End Select
    End Sub

    Private Sub tbShadowStyle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbShadowNone.Click, tbShadowSmall.Click, tbShadowMedium.Click, tbShadowBold.Click
        On Error Resume Next
        ' The four shadow menu items share this handler, and each one's Tag carries its code from
        ' 0 to 3.
        Dim sndTMP As ToolStripMenuItem = CType(sender, ToolStripMenuItem)

        Select Case CInt(sndTMP.Tag)
            Case 0
                VisualStyler1.ShadowStyle = SkinSoft.VisualStyler.ShadowStyle.asNone
            Case 1
                VisualStyler1.ShadowStyle = SkinSoft.VisualStyler.ShadowStyle.asSmall
            Case 2
                VisualStyler1.ShadowStyle = SkinSoft.VisualStyler.ShadowStyle.asMedium
            Case 3
                VisualStyler1.ShadowStyle = SkinSoft.VisualStyler.ShadowStyle.asBold
        End Select

        Dim nRow As DataRow = gdtIniFile.Rows.Find("StyleShadow")
        ' The Tag is saved as text in the StyleShadow row, and subUpdateIniFile then writes the
        ' table out, so the choice lasts after a restart.
        nRow.Item("Value") = sndTMP.Tag.ToString
        Call subUpdateIniFile()

    End Sub

    Private Sub tsmiStyle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiStyle.Click
        On Error Resume Next

        Dim stSkinChoose As String = ""

        ' stSkinChoose starts empty and is passed to the style browser, which looks in the Skins
        ' folder beside the program; the value it holds afterwards is loaded and compared below.
        VisualStyler1.ShowStyleBrowserDialog(My.Resources.SelectStyle, My.Application.Info.DirectoryPath & "\Skins", stSkinChoose)
        VisualStyler1.LoadVisualStyle(stSkinChoose)
        Dim nRow As DataRow = gdtIniFile.Rows.Find("StyleSkin")
        ' The ini file is rewritten only when a skin was chosen and its path differs from the stored one.
        If stSkinChoose <> "" AndAlso Not stSkinChoose = nRow.Item("Value").ToString Then
            nRow.Item("Value") = stSkinChoose
            Call subUpdateIniFile()
        End If
    End Sub

    Private Sub tsmiSearchPortals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSearchPortals.Click
        frmSearchPortals.Show(Me)
    End Sub

    Private Sub tsmiSearchControllers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiSearchControllers.Click
        ' The controller search form is opened only after gblnStopComm is set, the same as the
        ' other device forms.
        gblnStopComm = True

        frmSearchDevices.Show(Me)
    End Sub

End Class
