' Menu and context-menu handlers for the main window: reader commands, language switching, Excel
' import/export and connecting to a server. Most reader commands follow one path: clear the shared
' glistMessageForServer list, add two command bytes, append the selected tvSystem node's Name as a
' four-byte Int32, then call frmKomunikacija.fnSendCommandToServer. Every user message is shown
' the same way: the globals gimgIcon, gblnNotificationAutomaticallyCloses, gstrNotificationText
' and NotificationStyle are set, and then a new frmNotification is created. Handlers here use
' style 1 with ShowDialog for Yes/No questions, style 3 for messages that stay open, and style 0
' with auto-close for the "request sent" notice.
Imports System.Data.OleDb

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Operator tree read by cmsOperator_Opening, which parses the selected node's Name as an
    ''' integer id and compares its Text with the logged-in name. Import disables it before
    ''' frmImport opens.
    ''' </summary>
    Public WithEvents tvUsers As System.Windows.Forms.TreeView

    Private Sub tsmiPortal_Firmware_Uppdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiPortal_Firmware_Uppdate.Click
        ' The global gblnStopComm flag is raised before the firmware update form opens, owned by
        ' this window.
        gblnStopComm = True
        frmFirmwareUpdate.Show(Me)
    End Sub

    Private Sub tsmiContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiContents.Click
        ' The help file name carries the current language number, so language "2" opens
        ' Help\PROS2.chm under the application folder.
        Help.ShowHelp(Me, "" & My.Application.Info.DirectoryPath & "\Help\PROS" & gstrLanguageNumber & ".chm")
    End Sub

    Private Sub tsmiCalibrate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiCalibrate.Click
        ' Message is 4, 18, then the four BitConverter bytes of the selected node id; on a
        ' little-endian machine node "5" gives 4,18,5,0,0,0. A tvSystem node must be selected and
        ' its Name must parse as an integer, otherwise CInt throws here.
        glistMessageForServer.Clear()
        glistMessageForServer.Add(4)
        glistMessageForServer.Add(18)
        glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(tvSystem.SelectedNode.Name)))
        If frmKomunikacija.fnSendCommandToServer() = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frm As New frmNotification
            frm.Show()
        End If
    End Sub

    Private Sub tsmiEnglish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiEnglish.Click, tsmiItalian.Click, _
    tsmiSpanish.Click, tsmiDuch.Click, tsmiFrench.Click, tsmiGerman.Click, tsmiMakedonski.Click, tsmiCeski.Click, tsmiPolski.Click, tsmiPortugal.Click, tsmiChinese.Click
        ' Shared by every language menu item, whose Tag holds the language number. On Error Resume
        ' Next lets any failing step, such as a missing Servers folder entry, fall through to the
        ' next statement.
        On Error Resume Next
        Dim tsmi As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
        ' Choosing the language already in use returns before the ini file, the culture or any
        ' cached file is touched.
        If gstrLanguageNumber = tsmi.Tag.ToString Then Exit Sub
        gstrLanguageNumber = tsmi.Tag.ToString
        ' The new language number is written to the ini file before the culture changes, so the
        ' choice persists even though the running UI is not rebuilt.
        subUpdateIniFile()
        ' gstrLanguage maps the tag to a culture name; only resources read after this call use it,
        ' and forms already built keep their texts, which is why the notice at the end asks for a
        ' restart.
        My.Application.ChangeUICulture(gstrLanguage(tsmi.Tag))
        Dim strServersPath As String = My.Application.Info.DirectoryPath + "\Servers"
        If IO.Directory.Exists(strServersPath) Then
            Dim f() As String = IO.Directory.GetDirectories(strServersPath)
            For Each s As String In f
                Dim m As String = s + "\8.tla"
                ' Only the Events table (8.tla), whose texts follow the language, is removed from each
                ' server folder, so the next connection fetches it in the new language.
                If IO.File.Exists(m) = True Then IO.File.Delete(m)
            Next
        End If
        gimgIcon = My.Resources.Client_Icon_Info
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = My.Resources.PlsRestartApplication
        NotificationStyle = 3
        Dim frm As New frmNotification
        frm.Show()
    End Sub

    Private Sub cmsOperator_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsOperator.Opening
        ' Operator node with id 1 cannot be deleted, and only the node whose text equals the
        ' logged-in name offers a password change. Both expressions read SelectedNode, so a node
        ' must be selected when the menu opens.
        tsmiDeleteOperator.Visible = CInt(tvUsers.SelectedNode.Name) <> 1
        tsmiChangeOperatorPassword.Visible = (tvUsers.SelectedNode.Text = gstrLoginName)
    End Sub

    Private Sub tsmiImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiImport.Click
        Dim ofdImport As New OpenFileDialog
        ofdImport.Title = My.Resources.SelectExcelForImport
        ' The pattern *.xls* matches both .xls and .xlsx, and any other extension that begins with
        ' .xls.
        ofdImport.Filter = "Excel Files (.xls or .xlsx)|*.xls*"

        ofdImport.Multiselect = False

        'Ako ima selektirano fajl toj odbrano kliknal OK potoa vrakja DialogResult

        If ofdImport.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The operator tree is disabled, and the chosen path is stored on the default
            ' frmImport instance before that form is shown modeless.
            Me.tvUsers.Enabled = False
            frmImport.strFilePath = ofdImport.FileName
            frmImport.Show(Me)
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Export copies template.xls to a time-stamped file, opens it through the ACE OLEDB provider
    ''' and appends one Excel row per gdtUsers row. The columns come from frmImport.gbSelection:
    ''' each checkbox's Tag names the Excel column, and its Name minus the first three characters
    ''' names the gdtUsers column, so a checkbox named chbName with Tag "Name" copies column Name.
    ''' </summary>
    Private Sub tsmiExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiExport.Click
        Dim m As New Data.OleDb.OleDbConnection
        Dim da As New Data.OleDb.OleDbDataAdapter
        Dim dt As Data.DataTable
        Dim tempPath As String = My.Application.Info.DirectoryPath + "\template.xls"
        Dim f As New FolderBrowserDialog()
        f.Description = My.Resources.frmMain_tsmiExport_Text + ":" + vbNewLine + My.Resources.export_poraka1

        If f.ShowDialog = Windows.Forms.DialogResult.OK Then 'Ovie 3 linii kodovi go kreiraat tempDaneden.xls od template.xls fajl za da moze neso da ja zapise bazata vo nego. 
            ' Date and time parts are not zero-padded, so day 5, month 3, 14:07:09 give a name of
            ' the form "Export_5_3_<year> - 14h7m9s.xls".
            Dim tempDaneden As String = f.SelectedPath.ToString + "\Export_" + Now.Day.ToString + "_" + Now.Month.ToString + "_" + Now.Year.ToString + " - " + Now.Hour.ToString + "h" + Now.Minute.ToString + "m" + Now.Second.ToString + "s.xls"
            Try
                ' File.Copy is called without overwrite, so an existing file of the same name or a
                ' missing template ends up in the catch, which shows the error and leaves before
                ' any database work.
                IO.File.Copy(tempPath, tempDaneden)
            Catch ex As Exception
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.export_poraka2 + vbNewLine + My.Resources.export_poraka3
                NotificationStyle = 3
                Dim frmCopyError As New frmNotification
                frmCopyError.Show()
                Exit Sub
            End Try
            dt = New Data.DataTable
            ' HDR=YES makes the first sheet row the column names, which is how Tag values such as
            ' "Valid From" address cells of the new row.
            m.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + tempDaneden + ";" + "Extended Properties='Excel 12.0 Xml;HDR=YES';"
            subSetdaExcel(da, m)

            ' Filling first gives dt the template's columns, so NewRow below produces rows shaped
            ' like the sheet.
            da.Fill(dt)
            ' Shared by the Department and Access Level cases; a DBNull id becomes "0", which then
            ' looks up RedBr = 0.
            Dim strDepID As String = "0"
            For Each drRabotnik As DataRow In gdtUsers.Rows
                Dim drExcel As DataRow = dt.NewRow
                ' Every control in the group is cast to CheckBox and handled whatever its Checked
                ' state, so the group may only contain checkboxes.
                For Each chb As CheckBox In frmImport.gbSelection.Controls
                    Select Case chb.Tag.ToString
                        Case "Department"
                            If IsDBNull(drRabotnik.Item(chb.Name.Remove(0, 3))) Then
                                strDepID = "0"
                            Else
                                strDepID = drRabotnik.Item(chb.Name.Remove(0, 3)).ToString
                            End If
                            ' The id is placed into a RedBr filter, e.g. "RedBr = 5"; Select
                            ' returns an empty array on no match, and the cell is then left as an
                            ' empty string.
                            Dim dr() As DataRow = gdtDepartments.Select("RedBr = " + strDepID)
                            If IsNothing(CObj(dr)) = False AndAlso dr.Length > 0 Then
                                drExcel.Item(chb.Tag.ToString()) = dr(0).Item("Name").ToString
                            Else
                                drExcel.Item(chb.Tag.ToString()) = ""
                            End If

                        Case "Access Level"
                            If IsDBNull(drRabotnik.Item(chb.Name.Remove(0, 3))) Then
                                strDepID = "0"
                            Else
                                strDepID = drRabotnik.Item(chb.Name.Remove(0, 3)).ToString
                            End If
                            ' Same lookup as for departments, but against the access level table
                            ' gdtAL.
                            Dim dr() As DataRow = gdtAL.Select("RedBr = " + strDepID)
                            If IsNothing(CObj(dr)) = False AndAlso dr.Length > 0 Then
                                drExcel.Item(chb.Tag.ToString()) = dr(0).Item("Name").ToString
                            Else
                                drExcel.Item(chb.Tag.ToString()) = ""
                            End If

                        Case "Valid From", "Valid Until"
                            ' Dates are written with the invariant culture as d/M/yyyy, so the
                            ' seventh of March becomes "7/3/" followed by the four-digit year,
                            ' whatever the machine culture is.
                            drExcel.Item(chb.Tag.ToString()) = CDate(drRabotnik.Item(chb.Name.Remove(0, 3))).ToString("d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

                        Case "ID"
                            ' The ID case also fills the Site Code and User Code columns. The high
                            ' 16 bits are the site code and the low 16 bits the user code, so ID
                            ' 65546 exports site 1 (65546 >> 16) and user 10 (65546 And 65535).
                            drExcel.Item(frmImport.chbID.Tag.ToString()) = drRabotnik.Item(frmImport.chbID.Name.Remove(0, 3)).ToString
                            drExcel.Item(frmImport.chbSiteUserCode.Tag.ToString()) = (CUInt(drRabotnik.Item(frmImport.chbID.Name.Remove(0, 3)).ToString) >> 16).ToString
                            drExcel.Item(frmImport.chbUserCode.Tag.ToString()) = (CUInt(drRabotnik.Item(frmImport.chbID.Name.Remove(0, 3)).ToString) And 65535).ToString

                        ' Nothing is written here because the ID case already fills these two
                        ' columns.
                        Case "Site Code", "User Code"

                        Case "Fingers"
                            ' Ten finger slots, 0 to 9, each with a quality column Q<n> and a
                            ' template column F<n>. Only slots with quality above zero are
                            ' exported.
                            For i As Integer = 0 To 9
                                If CInt(drRabotnik.Item("Q" + i.ToString)) > 0 Then
                                    Dim CRCstr As String
                                    Dim Ba() As Byte = CType(drRabotnik.Item("F" + i.ToString), Byte())
                                    CRCstr = fnCRC_Finger(Ba)
                                    ' Cell text is quality, backslash, fnCRC_Finger of the
                                    ' template bytes, backslash, then every template byte
                                    ' converted by ConvertByteToString and joined with "|".
                                    drExcel.Item("F" + i.ToString) = drRabotnik.Item("Q" + i.ToString).ToString + "\" + CRCstr + "\" + Join(Array.ConvertAll(CType(drRabotnik.Item("F" + i.ToString), Byte()), New Converter(Of Byte, String)(AddressOf ConvertByteToString)), "|")
                                End If
                            Next
                        Case Else
                            ' Any other column is copied as its ToString text.
                            drExcel.Item(chb.Tag.ToString()) = drRabotnik.Item(chb.Name.Remove(0, 3)).ToString
                    End Select
                Next
                dt.Rows.Add(drExcel)
            Next
            ' Update sends the rows added to dt through the adapter that subSetdaExcel prepared,
            ' writing them into the copied workbook.
            da.Update(dt)
            dt = Nothing

            gimgIcon = My.Resources.Client_Icon_Info
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.export_poraka4
            NotificationStyle = 3
            Dim frm As New frmNotification
            frm.Show()

        End If
    End Sub

    ''' <summary>
    ''' Copies the application's template.xls into a chosen folder. An existing copy is overwritten
    ''' only when the modal Yes/No notification returns Yes; any exception, such as a missing
    ''' template, is shown with its own message.
    ''' </summary>
    Private Sub tsmiExcelTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiExcelTemplate.Click
        Try
            Dim f As New FolderBrowserDialog()

            f.Description = My.Resources.frmMain_tsmiExcelTemplate_Text + ":" + vbNewLine + My.Resources.export_poraka1

            If f.ShowDialog = Windows.Forms.DialogResult.OK Then
                If IO.File.Exists(f.SelectedPath + "\template.xls") Then
                    gimgIcon = My.Resources.Client_Icon_Info
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.OverwriteFile
                    NotificationStyle = 1
                    Dim frm As New frmNotification
                    If frm.ShowDialog = Windows.Forms.DialogResult.Yes Then IO.File.Copy(My.Application.Info.DirectoryPath + "\template.xls", f.SelectedPath + "\template.xls", True)
                Else
                    ' No overwrite flag is needed here because the target was just checked not to
                    ' exist.
                    IO.File.Copy(My.Application.Info.DirectoryPath + "\template.xls", f.SelectedPath + "\template.xls")
                End If
            End If
        Catch ex As Exception
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = ex.Message
            NotificationStyle = 3
            Dim frm As New frmNotification
            frm.Show(Me)
        End Try
    End Sub

    Private Sub tsmiClientParameters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiClientParameters.Click
        frmClientParameters.Show(Me)
    End Sub

    Private Sub tsmiMemoryStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiMemoryStatus.Click
        ' With On Error Resume Next, a missing node or a non-numeric Name sets Err during the
        ' conversion. The handler then leaves quietly before the shared message list is changed.
        On Error Resume Next
        Dim bytReader() As Byte = BitConverter.GetBytes(CInt(tvSystem.SelectedNode.Name))
        If Err.Number <> 0 Then Exit Sub
        glistMessageForServer.Clear()
        glistMessageForServer.Add(4)
        ' Command 4, 49 followed by the reader id.
        glistMessageForServer.Add(49)
        glistMessageForServer.AddRange(bytReader)
        If frmKomunikacija.fnSendCommandToServer() = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frm As New frmNotification
            frm.Show()
        End If
    End Sub

    Private Sub tsmiMemoryStatusMainMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiMemoryStatusMainMenu.Click
        frmReadersMemory.Show(Me)
    End Sub

    Private Sub tsmiDeleteAllFingerprints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDeleteAllFingerprints.Click
        ' The delete only runs after the modal question returns Yes. It sends 4, 50 with the
        ' reader id; success shows a self-closing "request sent" notice, and a failed send shows
        ' the disconnect message and exits.
        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = tsmiDeleteAllFingerprints.Text + vbNewLine + My.Resources.q101
        NotificationStyle = 1
        Dim frm As New frmNotification
        If frm.ShowDialog = Windows.Forms.DialogResult.Yes Then
            glistMessageForServer.Clear()
            glistMessageForServer.Add(4)
            glistMessageForServer.Add(50)
            glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(tvSystem.SelectedNode.Name)))
            If frmKomunikacija.fnSendCommandToServer() = False Then
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                NotificationStyle = 3
                Dim frmMessageServerDisc As New frmNotification
                frmMessageServerDisc.Show()
                Exit Sub
            End If
            gimgIcon = My.Resources.Client_Icon_Info
            gblnNotificationAutomaticallyCloses = True
            gstrNotificationText = My.Resources.RequestSent
            NotificationStyle = 0
            Dim frmAllFingerprintsDel As New frmNotification()
            frmAllFingerprintsDel.Show()
        End If
    End Sub

    Private Sub tsmiUploadUsersToReader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiUploadUsersToReader.Click
        ' Same confirm-send-notify sequence as the fingerprint delete, with command 4, 52 for the
        ' selected reader.
        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = tsmiUploadUsersToReader.Text + vbNewLine + My.Resources.q101
        NotificationStyle = 1
        Dim frm As New frmNotification
        If frm.ShowDialog = Windows.Forms.DialogResult.Yes Then
            glistMessageForServer.Clear()
            glistMessageForServer.Add(4)
            glistMessageForServer.Add(52)
            glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(tvSystem.SelectedNode.Name)))
            If frmKomunikacija.fnSendCommandToServer() = False Then
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                NotificationStyle = 3
                Dim frmUploadUsersToReaderDisc As New frmNotification
                frmUploadUsersToReaderDisc.Show()
                Exit Sub
            End If
            gimgIcon = My.Resources.Client_Icon_Info
            gblnNotificationAutomaticallyCloses = True
            gstrNotificationText = My.Resources.RequestSent
            NotificationStyle = 0
            Dim frmAllFingerprintsDel As New frmNotification()
            frmAllFingerprintsDel.Show()
        End If
    End Sub

    Private Sub tsmiPendingUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiPendingUpdates.Click
        ' Command 224, 53 carries no reader id; the pending updates form opens only when the send
        ' succeeds.
        glistMessageForServer.Clear()
        glistMessageForServer.Add(224)
        glistMessageForServer.Add(53)
        If frmKomunikacija.fnSendCommandToServer() Then
            frmPendingUpdates.Show(Me)
        Else
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frm As New frmNotification
            frm.Show()
            Exit Sub
        End If
    End Sub

    Private Sub tsmiDeletePendingUpdatesReader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiDeletePendingUpdatesReader.Click
        gimgIcon = My.Resources.Client_Icon_Question
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = tsmiDeletePendingUpdatesReader.Text + vbNewLine + My.Resources.q101
        NotificationStyle = 1
        Dim frm As New frmNotification
        If frm.ShowDialog = Windows.Forms.DialogResult.Yes Then
            ' Message layout is 224, 54, four zero bytes, the Int32 value 1, then the reader id,
            ' for 14 bytes in total.
            glistMessageForServer.Clear()
            glistMessageForServer.Add(224)
            glistMessageForServer.Add(54)
            glistMessageForServer.AddRange({0, 0, 0, 0})
            glistMessageForServer.AddRange(BitConverter.GetBytes(1))    'Dali brise samo eden uredjaj
            glistMessageForServer.AddRange(BitConverter.GetBytes(CInt(tvSystem.SelectedNode.Name)))

            If frmKomunikacija.fnSendCommandToServer() Then
                gimgIcon = My.Resources.Client_Icon_Info
                gblnNotificationAutomaticallyCloses = True
                gstrNotificationText = My.Resources.RequestSent
                NotificationStyle = 0
                Dim frmm As New frmNotification
                frmm.Show()
            Else
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                NotificationStyle = 3
                Dim frmmm As New frmNotification
                frmmm.Show()
                Exit Sub
            End If
        End If
    End Sub

    Private Sub tsmiServers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiServers.Click
        ' A fresh frmServers instance is created on each click, so several can be open at once.
        Dim frmws As New frmServers
        frmws.Show(Me)
    End Sub

    Private Sub tsmiConnectToServer_DropDownItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tsmiConnectToServer.DropDownItemClicked
        ' The menu is switched to the connected state up front. Each failure path falls through to
        ' subDisconnect and restores it, while full success leaves by Exit Sub and keeps it.
        tsmiConnectToServer.Enabled = False
        tsmiDisconnect.Enabled = True
        ' The clicked item's text is the server name used as the key in gdtServersFile.
        If fnReadServerParameters(e.ClickedItem.Text) Then
            frmMainLoading = New frmLoading
            frmMainLoading.Show()
            ' The disconnect flag is cleared before fnConnect runs.
            gblnDisconnect = False
            If frmKomunikacija.fnConnect() Then
                System.GC.Collect()
                glistMessageForServer.Clear()
                glistMessageForServer.Add(20)
                ' After connecting, request 20, 84 is sent; the client view is shown only if that
                ' send succeeds.
                glistMessageForServer.Add(84)
                If frmKomunikacija.fnSendCommandToServer() Then
                    subDisplayClient()
                    frmMainLoading.tmrCloseForm.Enabled = True
                    Exit Sub
                End If
            End If
            ' Reached when connect or the first send fails: the loading form's close timer still
            ' starts before the disconnect below.
            frmMainLoading.tmrCloseForm.Enabled = True
        End If
        frmKomunikacija.subDisconnect()
        tsmiConnectToServer.Enabled = True
        tsmiDisconnect.Enabled = False
    End Sub

    ''' <summary>
    ''' Finds the server by primary key and copies its name, IP and port into the menu text and
    ''' globals. With AutoLogon the stored user and password are taken; otherwise the login dialog
    ''' must not be cancelled. Returns False for an unknown name, a cancelled login or any
    ''' exception, and the globals already set stay changed in the login-cancel case.
    ''' </summary>
    Public Function fnReadServerParameters(ByVal strServerName As String) As Boolean
        Try
            Dim dr As DataRow = gdtServersFile.Rows.Find(strServerName)
            If IsNothing(dr) = False Then
                tsmiServerName.Text = dr("Name").ToString
                gstrServerIPAddress = dr("IP").ToString
                gstrPortEventi = dr("Port").ToString
                If CBool(dr("AutoLogon")) Then
                    gstrLoginName = dr("User").ToString
                    gstrLoginPassword = dr("Password").ToString
                Else
                    If frmLogin.ShowDialog = Windows.Forms.DialogResult.Cancel Then Return False
                End If
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub tsmiServerName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiServerName.Click
        ' Only when a server name is shown does the handler look it up, displaying its IP and port
        ' as "IP:Port" in a notification that stays open.
        If tsmiServerName.Text <> My.Resources.NoServerSet Then
            Dim dr As DataRow = gdtServersFile.Rows.Find(tsmiServerName.Text)
            If IsNothing(dr) = False Then
                gimgIcon = My.Resources.Client_Icon_Info
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = tsmiServerName.Text + vbNewLine + dr("IP").ToString + ":" + dr("Port").ToString
                NotificationStyle = 3
                Dim frmMessage As New frmNotification
                frmMessage.Show()
            End If
        End If
    End Sub

End Class
