''' <summary>
''' Edits one reader device record. On load it either fills defaults for a new reader or copies the
''' stored row (found by the selected tree node's key) into the controls. On Change it validates the
''' input, builds a copy of the row from the controls and sends it to the server as an add or update
''' message. The shared flag gblnNew picks between these two paths in the constructor, the load
''' handler and the Change handler, so it must be set before the form is created. Choosing a reader
''' type redraws which options, picture, info text and entry modes apply. The main tree stays
''' disabled while the form is open.
''' </summary>
Public Class frmReader
    ''' <summary>
    ''' X holds the character code of the key last checked by txtBadIDNumber_KeyPress.
    ''' </summary>
    Private X, Y As Integer
    ''' <summary>
    ''' rowR is the reader row being edited: a detached new row, or the stored row. rowRT is the
    ''' reader-type row last found in gdtRType, set by the constructor loops, cbType selection, Load
    ''' and Change.
    ''' </summary>
    Private rowRT, rowR As DataRow

    Private Sub frmReader_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Undoes the disabling done in Load, whichever way the form closes, including through
        ' subCloseForm.
        frmMain.tvSystem.Enabled = True
    End Sub

    Public Sub subCloseForm()
        Me.Close()
    End Sub

    Private Sub frmReader_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Any failing step is skipped and loading goes on with the next line, so a bad value
        ' leaves its control at its default instead of stopping the form.
        On Error Resume Next
        frmMain.tvSystem.Enabled = False

        Me.Text = frmMain.tvSystem.SelectedNode.FullPath
        If gblnNew Then
            cbType.SelectedIndex = 0
            cbBuzzer.Checked = True
            ' Index 1 is the second security item added in the constructor. Sensitivity takes the
            ' last item, whatever the designer list holds.
            cboxSecurity.SelectedIndex = 1
            cboxSensitivity.SelectedIndex = cboxSensitivity.Items.Count - 1
            cbBacklight.Checked = True

            ' The new row is not added to gdtReaders. It only serves as the template that Change
            ' copies into rowX. Portal comes from the selected node's Name, which must parse as an
            ' integer.
            rowR = gdtReaders.NewRow
            rowR("Serial") = "111111111"
            rowR("RedBr") = 0
            rowR("Portal") = CInt(frmMain.tvSystem.SelectedNode.Name)
            ' A globally supplied serial fills both the serial box and the starting name.
            If gstrNewDeviceSerial = "" Then
                txtSerial.Text = ""
                txtName.Text = ""
            Else
                txtSerial.Text = gstrNewDeviceSerial
                txtName.Text = txtSerial.Text
            End If

        Else
            ' The node's Name is used as the primary key of gdtReaders. With no matching row the
            ' form closes before any control is filled.
            rowR = gdtReaders.Rows.Find(CInt(frmMain.tvSystem.SelectedNode.Name))
            If rowR Is Nothing Then
                subCloseForm()
                Exit Sub
            End If

            txtName.Text = rowR("Name").ToString
            ' Pads the serial to nine digits, e.g. 12345 shows as "000012345".
            txtSerial.Text = Format(CInt(rowR("Serial")), "000000000")
            Dim r As DataRow
            ' Finds the Wiegand row whose RedBr equals the stored WType and shows its name. With
            ' no match, the constructor's default of index 0 stays.
            For Each r In gdtWiegand.Rows
                If CInt(r("RedBr")) = CInt(rowR("WType")) Then cbWiegand.Text = r("Name").ToString
            Next
            cbBuzzer.Checked = CInt(rowR("BuzzerLevel")) > 0

            chkSend_Wrong_Finger.Checked = CBool(rowR("SendWrongFinger"))
            txtWrong_Finger.Text = rowR("WrongFingerID").ToString
            chkSend_Wrong_Code.Checked = CBool(rowR("SendWrongKeycode"))
            txtWrong_Code.Text = rowR("WrongKeycodeID").ToString
            chkSend_A.Checked = CBool(rowR("ASendWiegand"))
            chkSendB.Checked = CBool(rowR("BSendWiegand"))
            txtA.Text = rowR("AID").ToString
            txtB.Text = rowR("BID").ToString

            ' Backlight is a bit mask: value 1 drives cbBacklight and value 2 drives
            ' cbBacklightKeypad. E.g. 3 checks both, and 2 checks only the keypad box.
            cbBacklight.Checked = (CByte(rowR("Backlight")) And 1) = 1
            cbBacklightKeypad.Checked = (CByte(rowR("Backlight")) And 2) = 2

            ' Each combo text is looked up as a resource named prefix plus stored value, e.g.
            ' SecurityLevel 81 reads resource "SupremaSecurityLevel81".
            cboxSecurity.Text = My.Resources.ResourceManager.GetString("SupremaSecurityLevel" & rowR("SecurityLevel").ToString)
            cboxSensitivity.Text = rowR("Sensitivity").ToString
            rowRT = gdtRType.Rows.Find(CInt(rowR("Type")))
            ' Setting the type text selects that item and raises cbType_SelectedIndexChanged,
            ' which refills and defaults cboxEntryModeBio. The stored entry mode must therefore be
            ' set after this line.
            cbType.Text = rowRT("Name").ToString
            cboxEntryModeBio.Text = My.Resources.ResourceManager.GetString("EntryMode" & rowR("EntryMode").ToString)
            cbWiegandOutput.Text = My.Resources.ResourceManager.GetString("WiegandOutput" & rowR("WiegandOutput").ToString)
        End If
    End Sub

    Private Sub btnChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChange.Click
        On Error Resume Next
        ' An empty name blocks saving and moves focus back to the name box.
        If txtName.Text.Length = 0 Then
            'this name can not have zero length!
            Me.ActiveControl = txtName
            Exit Sub
        End If
        ' On a rejected serial the notification stays open until closed, and the serial box is
        ' cleared for retyping.
        If fnCheckSerial(txtSerial.Text) = False Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.BadSerial
            NotificationStyle = 3
            With New frmNotification
                .Show()
            End With
            txtSerial.Clear()
            Me.ActiveControl = txtSerial
            Exit Sub
        End If

        Dim duplicate As Boolean
        If gblnNew Then
            ' Dashes are stripped and the serial is put unquoted into the filter, so it is
            ' compared as a number. When editing, the reader's own row is excluded by its RedBr.
            duplicate = gdtReaders.Select("Serial = " & txtSerial.Text.Replace("-", "")).Count > 0
        Else
            duplicate = gdtReaders.Select("Serial = " & txtSerial.Text.Replace("-", "") & " AND RedBr <> " & rowR("RedBr").ToString).Count > 0
        End If
        If duplicate Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.DuplicateControllerSN
            NotificationStyle = 3
            With New frmNotification
                .Show()
            End With
            txtSerial.Focus()
            Exit Sub
        End If

        ' In FOC mode a type change is refused only when the newly chosen type makes
        ' fnIsBiometryNOT_FOC true. Keeping the stored type always passes. rowRT here is the type
        ' last selected in cbType.
        If gblnFOC_Mode Then
            'checking if changing the program is allowed in FOC mode!
            Dim intCurrentReaderType As Integer = CInt(rowR("Type"))
            Dim intSelectedReaderType As Integer = CInt(rowRT("RedBr"))
            If intSelectedReaderType <> intCurrentReaderType Then
                If fnIsBiometryNOT_FOC(intSelectedReaderType) Then
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.FOC_MODE_message2
                    NotificationStyle = 3
                    With New frmNotification
                        .Show(Me)
                    End With
                    Exit Sub
                End If
            End If
        End If

        ' Empty ID boxes become "0", so these columns never receive empty text.
        If txtWrong_Finger.Text.Length = 0 Then txtWrong_Finger.Text = "0"
        If txtWrong_Code.Text.Length = 0 Then txtWrong_Code.Text = "0"
        If txtA.Text.Length = 0 Then txtA.Text = "0"
        If txtB.Text.Length = 0 Then txtB.Text = "0"

        ' rowX starts as a full copy of rowR, so columns not on the form (Portal, RedBr and
        ' others) carry over. rowR stays untouched, which lets fnHasChangesInDATAROW_PutNULLs
        ' compare old against new.
        Dim rowX As DataRow = gdtReaders.NewRow
        rowX.ItemArray = rowR.ItemArray
        rowX("Serial") = txtSerial.Text.Replace("-", "")
        rowX("Name") = txtName.Text
        Dim r As DataRow
        For Each r In gdtWiegand.Rows
            If r("Name").ToString = cbWiegand.Text Then
                rowX("WType") = CInt(r("RedBr"))
                Exit For
            End If
        Next
        ' The type is found again by name, with single quotes doubled for the filter. If no name
        ' matches, the first gdtRType row is used.
        rowRT = gdtRType.Select("Name = '" & cbType.Text.Replace("'", "''") & "'").FirstOrDefault
        If IsNothing(rowRT) Then rowRT = gdtRType.Select.First
        rowX("Type") = rowRT("RedBr")
        If cbBuzzer.Checked Then
            rowX("BuzzerLevel") = 1
        Else
            rowX("BuzzerLevel") = 0
        End If
        rowX("SendWrongFinger") = chkSend_Wrong_Finger.Checked
        rowX("WrongFingerID") = txtWrong_Finger.Text
        rowX("SendWrongKeycode") = chkSend_Wrong_Code.Checked
        rowX("WrongKeycodeID") = txtWrong_Code.Text
        rowX("ASendWiegand") = chkSend_A.Checked
        rowX("BSendWiegand") = chkSendB.Checked
        rowX("AID") = txtA.Text
        rowX("BID") = txtB.Text
        ' Only the first two resource texts map to 80 and 81. Any other text, including empty,
        ' saves 82.
        Select Case cboxSecurity.Text
            Case My.Resources.SupremaSecurityLevel80 : rowX("SecurityLevel") = 80
            Case My.Resources.SupremaSecurityLevel81 : rowX("SecurityLevel") = 81
            Case Else : rowX("SecurityLevel") = 82
        End Select
        rowX("Sensitivity") = CInt(cboxSensitivity.Text)

        ' Types in the first list always get entry mode 1. Types in the second list take it from
        ' cboxEntryModeBio, and unmatched text gives 240. Every other type gets 1. These lists
        ' must match those in cbType_SelectedIndexChanged.
        Select Case CInt(rowX("Type"))
            'complete list with all the card devices
            Case 4, 5, 6, 11, 14, 16, 19, 24, 27, 36, 39, 41, 44
                rowX("EntryMode") = 1
            Case 2, 3, 7, 10, 12, 17, 18, 20, 25, 26, 28, 37, 38, 40, 42, 43, 45
                Select Case cboxEntryModeBio.Text
                    Case My.Resources.EntryMode170
                        rowX("EntryMode") = 170
                    Case My.Resources.EntryMode172
                        rowX("EntryMode") = 172
                    Case My.Resources.EntryMode252
                        rowX("EntryMode") = 252
                    Case My.Resources.EntryMode255
                        rowX("EntryMode") = 255
                    Case Else
                        rowX("EntryMode") = 240
                End Select
            Case Else
                rowX("EntryMode") = 1
        End Select

        ' Rebuilds the mask read in Load, e.g. both boxes checked gives 1 + 2 = 3.
        Dim bytBacklight As Byte = 0
        If cbBacklight.Checked Then bytBacklight = 1
        If cbBacklightKeypad.Checked Then bytBacklight = bytBacklight + CByte(2)
        rowX("Backlight") = bytBacklight

        ' Only the WiegandOutput1 text stores 1, and anything else stores 0.
        Select Case cbWiegandOutput.Text
            Case My.Resources.WiegandOutput1 : rowX("WiegandOutput") = 1
            Case Else : rowX("WiegandOutput") = 0
        End Select

        ' The message is byte 4, then 1 for a new record or 2 for an update, then the payload
        ' length in two bytes with the low byte first, then the payload. E.g. 300 bytes gives
        ' 0x2C, 0x01.
        If gblnNew Then 'inserting NEW RECORD
            glistMessageForServer.Clear()
            glistMessageForServer.Add(CByte(4)) 'MessageFromClient_AddModifyData
            glistMessageForServer.Add(CByte(1)) 'new record
            'adding the DATAROW
            Dim byt() As Byte = fnSerializeAndCompressDATAROW(rowX)
            ' When serialization returns Nothing, nothing is sent and execution falls through to
            ' the closing Me.Close.
            If IsNothing(byt) Then
                'disconnection from server happens, close the form
            Else
                glistMessageForServer.Add(CByte((byt.Count) And &HFF))
                glistMessageForServer.Add(CByte((byt.Count >> 8) And &HFF))
                glistMessageForServer.AddRange(byt)
                ' On a failed send the form stays open with its values, so the user can try again.
                ' On success it closes.
                If frmKomunikacija.fnSendCommandToServer = False Then
                    'problem while sending the command!
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                    NotificationStyle = 3
                    With New frmNotification
                        .Show()
                    End With
                    Exit Sub
                Else
                    Me.Close()
                    Exit Sub
                End If
            End If
        Else
            ' An update is sent only when the helper reports a difference between rowR and rowX.
            ' Otherwise an auto-closing info notice is shown and the form closes.
            If fnHasChangesInDATAROW_PutNULLs(rowR, rowX) Then
                'update the record
                glistMessageForServer.Clear()
                glistMessageForServer.Add(CByte(4)) 'MessageFromClient_AddModifyData
                glistMessageForServer.Add(CByte(2)) 'update
                'adding the DATAROW
                Dim byt() As Byte = fnSerializeAndCompressDATAROW(rowX)
                If IsNothing(byt) Then
                    'disconnection from server happens, close the form
                Else
                    glistMessageForServer.Add(CByte((byt.Count) And &HFF))
                    glistMessageForServer.Add(CByte((byt.Count >> 8) And &HFF))
                    glistMessageForServer.AddRange(byt)
                    If frmKomunikacija.fnSendCommandToServer = False Then
                        'problem while sending the command!
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                        NotificationStyle = 3
                        With New frmNotification
                            .Show()
                        End With
                        Exit Sub
                    Else
                        Me.Close()
                        Exit Sub
                    End If
                End If
            Else
                gimgIcon = My.Resources.Client_Icon_Info
                gblnNotificationAutomaticallyCloses = True
                gstrNotificationText = My.Resources.NoChangesDone
                NotificationStyle = 0
                With New frmNotification
                    .Show()
                End With
            End If
        End If
        ' Reached after an empty serialization result or an unchanged record.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs before Load, so the type, security, Wiegand and output lists are filled before Load
    ''' selects from them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(Me.components, 7, Me.Name)
        If gstrCompanyWeb.Contains("belrivio") Then cbBacklight.Text = My.Resources.DisableBacklight

        ' The DataView sorts types by Name, so cbType lists them alphabetically. For a new device
        ' with a positive gintNewDevicePCode, only types with that PCode are offered. The loops
        ' use the rowRT field, leaving it on the last row read.
        Dim dv As New DataView(gdtRType, "", "Name ASC", DataViewRowState.CurrentRows)
        If gblnNew AndAlso gintNewDevicePCode > 0 Then
            'adding just devices in the selected category, found in database...
            For Each rowRT In dv.ToTable.Rows
                If CInt(rowRT("PCode")) = gintNewDevicePCode Then
                    cbType.Items.Add(rowRT("Name").ToString)
                End If
            Next
        Else
            'adding all the devices, found in database
            For Each rowRT In dv.ToTable.Rows
                cbType.Items.Add(rowRT("Name").ToString)
            Next
        End If
        dv = Nothing

        ' The order matters: Load's new path selects index 1, the second entry.
        cboxSecurity.Items.Add(My.Resources.SupremaSecurityLevel80) 'CBOX_FAR_LOWEST
        cboxSecurity.Items.Add(My.Resources.SupremaSecurityLevel81) 'CBOX_FAR_NORMAL
        cboxSecurity.Items.Add(My.Resources.SupremaSecurityLevel82) 'CBOX_FAR_HIGHEST

        ' Item order follows gdtWiegand rows, and Load and Change match these names against the
        ' table.
        For Each r As DataRow In gdtWiegand.Rows
            cbWiegand.Items.Add(r("Name").ToString)
        Next
        cbWiegand.SelectedIndex = 0

        ' Item 0 is the text Change saves as 0, and item 1 the text saved as 1.
        cbWiegandOutput.Items.Add(My.Resources.WiegandOutput0)
        cbWiegandOutput.Items.Add(My.Resources.WiegandOutput1)

        cbWiegand.SelectedIndex = 0
    End Sub

    Private Sub cbType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbType.SelectedIndexChanged
        On Error Resume Next
        ' Also refreshes rowRT, which btnChange_Click's FOC check reads.
        rowRT = gdtRType.Select("Name = '" & cbType.Text.Replace("'", "''") & "'").FirstOrDefault
        If IsNothing(rowRT) Then
            Exit Sub
        End If
        ' Files are looked up as Readers\<RedBr>_<language>.rtf, then Readers\<RedBr>_1.rtf. E.g.
        ' type 10 with language 2 tries "10_2.rtf" before "10_1.rtf", and with neither present the
        ' info box is cleared.
        Dim strReaderPic As String = My.Application.Info.DirectoryPath & "\Readers\" & rowRT("RedBr").ToString
        ' The image comes from gdicImageList under "Reader" plus the type's RedBr. A missing key
        ' sets the picture to Nothing through the ByRef copy-back.
        gdicImageList.TryGetValue("Reader" & rowRT("RedBr").ToString, picReader.Image)
        If System.IO.File.Exists(strReaderPic & "_" & gstrLanguageNumber & ".rtf") Then
            txtInfo.LoadFile(strReaderPic & "_" & gstrLanguageNumber & ".rtf", RichTextBoxStreamType.RichText)
        ElseIf System.IO.File.Exists(strReaderPic & "_1.rtf") Then
            txtInfo.LoadFile(strReaderPic & "_1.rtf", RichTextBoxStreamType.RichText)
        Else
            txtInfo.Clear()
        End If
        'there is web link for this type of device?
        If Not IsNothing(rowRT("WebLink")) Then
            If Not IsDBNull(rowRT("WebLink")) Then
                Me.lblWebLink.Visible = True
                Me.lblWebLink.Links.Clear()
                Me.lblWebLink.Links.Add(0, Me.lblWebLink.Text.Length, rowRT("WebLink").ToString)
            Else
                Me.lblWebLink.Links.Clear()
                Me.lblWebLink.Visible = False
            End If
        Else
            Me.lblWebLink.Links.Clear()
            Me.lblWebLink.Visible = False
        End If

        'check and show options for sensitivity
        Dim readerType As Integer = CInt(rowRT("RedBr"))

        ' Helper checks decide which backlight and sensitivity controls this type shows.
        cbBacklight.Visible = fnIsWithProgrammableBacklight(readerType)
        cbBacklightKeypad.Visible = fnIsWithKeypadBacklight(readerType)

        Label4.Visible = (Not fnIsBiometryDigitalPersona(readerType))
        cboxSensitivity.Visible = (Not fnIsBiometryDigitalPersona(readerType))

        chkSend_Wrong_Finger.Visible = Not fnIsFOCBiometry(readerType)
        txtWrong_Finger.Visible = Not fnIsFOCBiometry(readerType)


        ' Only types in this list enable the biometric group. The first sublist offers 240/255/170
        ' and defaults to 255, while the second offers 240/252/172 and defaults to 252.
        Select Case readerType
            'Finger readers only
            Case 2, 3, 7, 10, 12, 17, 18, 20, 25, 26, 28, 37, 38, 40, 42, 43, 45
                gbKeypadBio.Enabled = True

                Select Case readerType
                    Case 2, 3, 10, 20, 28, 40, 45
                        cboxEntryModeBio.Items.Clear()
                        cboxEntryModeBio.Items.Add(My.Resources.EntryMode240)
                        cboxEntryModeBio.Items.Add(My.Resources.EntryMode255)
                        cboxEntryModeBio.Items.Add(My.Resources.EntryMode170)
                        cboxEntryModeBio.Text = My.Resources.EntryMode255
                        Select Case readerType
                            ' Of the first sublist, only these types show the Wiegand output
                            ' choice.
                            Case 10, 20, 28, 40, 45
                                cbWiegandOutput.Visible = True
                            Case Else
                                cbWiegandOutput.Visible = False
                        End Select
                    Case 7, 12, 17, 18, 25, 26, 37, 38, 42, 43
                        cboxEntryModeBio.Items.Clear()
                        cboxEntryModeBio.Items.Add(My.Resources.EntryMode240)
                        cboxEntryModeBio.Items.Add(My.Resources.EntryMode252)
                        cboxEntryModeBio.Items.Add(My.Resources.EntryMode172)
                        cboxEntryModeBio.Text = My.Resources.EntryMode252
                        cbWiegandOutput.Visible = False
                End Select

            Case Else
                gbKeypadBio.Enabled = False
                cbWiegandOutput.Visible = False
        End Select

        ' Hidden fields are still saved from their current text, which Change fills with "0" when
        ' empty.
        If readerType = 3 Then
            chkSend_Wrong_Code.Visible = True
            txtWrong_Code.Visible = True
        Else
            chkSend_Wrong_Code.Visible = False
            txtWrong_Code.Visible = False
        End If

        ' Types 3 and 10 are the only ones that show the A and B Wiegand send options.
        If readerType = 3 OrElse readerType = 10 Then
            chkSend_A.Visible = True
            chkSendB.Visible = True
            txtA.Visible = True
            txtB.Visible = True
        Else
            chkSend_A.Visible = False
            chkSendB.Visible = False
            txtA.Visible = False
            txtB.Visible = False
        End If
    End Sub

    Private Sub txtBadIDNumber_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        X = AscW(e.KeyChar)
        ' Accepts only digits (codes 48 to 57) and backspace (8). E.g. 'a' (97) is rejected.
        e.Handled = Not (X > 47 And X < 58) AndAlso Not (X = 8)

    End Sub

    Private Sub txtName_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress
        ' The helper returns True for characters the name box must reject.
        e.Handled = fnCheckNameBoxKeypress(e.KeyChar)
    End Sub

    Private Sub txtInfo_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles txtInfo.LinkClicked
        ' Opens the clicked link with the system's default handler.
        System.Diagnostics.Process.Start(e.LinkText)
    End Sub

    Private Sub lblWebLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblWebLink.LinkClicked
        ' Opens the WebLink value stored on the label's link when it was set in
        ' cbType_SelectedIndexChanged.
        System.Diagnostics.Process.Start(e.Link.LinkData.ToString)

    End Sub
End Class
