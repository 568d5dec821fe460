''' <summary>
''' Edits the system parameters held in the shared gdtSistem table: access-code key length,
''' default-network-only flag, FOC mode, card type and MIFARE 7-byte conversion. Load fills the
''' controls from gdtSistem. Save packs the values into glistMessageForServer and sends them through
''' frmKomunikacija.fnSendCommandToServer, closing the form only when the send succeeds. A separate
''' button strips fingerprints from every user in gdtUsers one row at a time, waiting after each
''' send until intUserEditedRedBr, set outside this class, matches that row's RedBr.
''' </summary>
Public Class frmSistemParameters

    ''' <summary>
    ''' Set from outside this class to the RedBr of the user row just handled; the delete-all loop
    ''' resets it to 0 before each send and then polls it.
    ''' </summary>
    Friend intUserEditedRedBr As Integer
    ''' <summary>
    ''' Last key length shown, so the selection handler can tell whether the new choice is larger or
    ''' smaller.
    ''' </summary>
    Private intPreviousKeylength As Integer

    ''' <summary>
    ''' Stays False until Load finishes, so a SelectedIndexChanged raised while Load fills the combo
    ''' shows no key-length notice.
    ''' </summary>
    Private blnFormLoaded As Boolean = False

    Private Sub frmSistem_Parameters_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' A missing parameter row makes .First throw; execution then resumes at the next line and
        ' that control keeps its designer default.
        On Error Resume Next

        cboxKey_Lenght.Text = gdtSistem.Select("Parameter = 'KeyLenght'").First.Item("Value1").ToString
        intPreviousKeylength = cboxKey_Lenght.Text

        chkNetworkDefault.Checked = gdtSistem.Select("Parameter = 'DefaultNetworkOnly'").First.Item("Value1")

        chbFOCMode.Checked = gblnFOC_Mode

        Dim drCardType As DataRow

        ' FirstOrDefault returns Nothing for a missing row, which falls through to EM.
        drCardType = gdtSistem.Select("Parameter = 'CardType'").FirstOrDefault
        If Not IsNothing(drCardType) Then
            ' Each card type is a single bit value (1, 2, 4, 8, 16), and btnSave uses the same
            ' mapping; unknown values fall back to EM.
            Select Case CByte(CInt(drCardType.Item("Value1")))
                Case 1
                    rbEM.Checked = True
                Case 2
                    rbMIFARE.Checked = True
                    ' Only MIFARE uses the 7-byte conversion; rbMIFARE_CheckedChanged keeps this
                    ' enabled state in step afterwards.
                    chkConvert7Bytes.Enabled = True
                Case 4
                    rbHID.Checked = True
                Case 8
                    rbAWID.Checked = True
                Case 16
                    rbNXT.Checked = True
                Case Else
                    rbEM.Checked = True
            End Select
        Else
            rbEM.Checked = True
        End If

        drCardType = gdtSistem.Select("Parameter = 'MifareConversion'").FirstOrDefault
        If Not IsNothing(drCardType) Then
            chkConvert7Bytes.Checked = drCardType.Item("Value1")
        Else
            ' With no stored MifareConversion row, conversion defaults to on.
            chkConvert7Bytes.Checked = True
        End If

        blnFormLoaded = True

    End Sub

    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click

        On Error Resume Next

        ' FOC mode is refused if any reader type is flagged by fnIsBiometryNOT_FOC; those reader
        ' names are listed in the notice and nothing is sent.
        If chbFOCMode.Checked Then
            Dim strNOT_FOC_Readers As String = ""

            For Each drReader As DataRow In gdtReaders.Rows
                If fnIsBiometryNOT_FOC(CInt(drReader.Item("Type"))) Then
                    strNOT_FOC_Readers &= vbNewLine & drReader.Item("Name").ToString
                End If
            Next

            If strNOT_FOC_Readers <> "" Then
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.FOC_MODE_message1 & vbNewLine & strNOT_FOC_Readers
                NotificationStyle = 3
                Dim frmNotif As New frmNotification
                frmNotif.Show(Me)
                Return
            End If

        End If

        ' Message layout: two header bytes, then 4 bytes of key length, one entry each for the
        ' network and FOC flags, 4 bytes of card type and one entry for the conversion flag.
        Dim intKeylenght As Integer = cboxKey_Lenght.Text

        glistMessageForServer.Clear()

        glistMessageForServer.Add(221)
        glistMessageForServer.Add(Asc(")"))

        glistMessageForServer.AddRange(BitConverter.GetBytes(intKeylenght))

        glistMessageForServer.Add(chkNetworkDefault.Checked)

        glistMessageForServer.Add(chbFOCMode.Checked)

        Dim intCardType As Integer = 0

        Select Case True
            Case rbEM.Checked
                intCardType = 1
            Case rbMIFARE.Checked
                intCardType = 2
            Case rbHID.Checked
                intCardType = 4
            Case rbAWID.Checked
                intCardType = 8
            Case rbNXT.Checked
                intCardType = 16
            Case Else
                intCardType = 1
        End Select

        glistMessageForServer.AddRange(BitConverter.GetBytes(intCardType))

        glistMessageForServer.Add(chkConvert7Bytes.Checked)

        ' Only a shorter key length can make existing codes collide, so the duplicate check runs
        ' only when the new length is below the stored one; a refusal leaves without sending.
        If intKeylenght < CInt(gdtSistem.Select("Parameter = 'KeyLenght'").First.Item("Value1")) Then
            If Not fnCheckAccessCodesForDuplicates(intKeylenght) Then
                Exit Sub
            End If
        End If

        ' On failure the form stays open, so the user can retry with the same settings.
        If Not frmKomunikacija.fnSendCommandToServer() Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
            NotificationStyle = 3
            Dim frmNotif = New frmNotification()
            frmNotif.Show()
        Else
            Me.Close()
        End If

    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        subResourcesInitialization(Me, 0, Me.Name)
        subResourcesInitialization(Me.components, 7, Me.Name)

        'load accesss code digit list
        Try
            ' Lists every length from gintKeylengthFROM to gintKeylengthTO inclusive; for example
            ' 4 to 8 gives five items. Any error is swallowed and leaves the list as filled so
            ' far.
            For intKeyLen As Integer = gintKeylengthFROM To gintKeylengthTO
                cboxKey_Lenght.Items.Add(intKeyLen)
            Next
        Catch
        End Try

    End Sub

    Private Sub btnDeleteAllFingers_Click(sender As System.Object, e As System.EventArgs) Handles btnDeleteAllFingers.Click

        On Error Resume Next

        ' The button stays disabled while the loop below pumps messages with DoEvents, so it
        ' cannot be clicked again mid-run; lbl_end re-enables it.
        btnDeleteAllFingers.Enabled = False

        gimgIcon = My.Resources.Client_Icon_Exclamation
        gblnNotificationAutomaticallyCloses = False
        gstrNotificationText = My.Resources.DeleteAllFingers
        NotificationStyle = 2
        Dim frmNotif As New frmNotification
        If frmNotif.ShowDialog = Windows.Forms.DialogResult.Yes Then

            gimgIcon = My.Resources.Client_Icon_Question
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.q101
            NotificationStyle = 1
            frmNotif = New frmNotification
            If frmNotif.ShowDialog = Windows.Forms.DialogResult.Yes Then

                glistMessageForServer.Clear()
                ' This two-byte command is sent before the per-user updates; if it fails, nothing
                ' else runs.
                glistMessageForServer.Add(Asc("s"))
                glistMessageForServer.Add(Asc("Y"))

                If Not frmKomunikacija.fnSendCommandToServer() Then
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                    NotificationStyle = 3
                    Dim frmNotif2 = New frmNotification()
                    frmNotif2.Show(Me)
                    GoTo lbl_end
                End If

                ' The bar counts every user row, including those without fingers.
                pbDeleteAllFingers.Maximum = gdtUsers.Rows.Count
                pbDeleteAllFingers.Value = 0

                pbDeleteAllFingers.Visible = True
                lblPercent.Text = pbDeleteAllFingers.Value.ToString & "/" & pbDeleteAllFingers.Maximum
                lblPercent.Visible = True

                ' Detached scratch row that takes a copy of each user's values, so the real row
                ' stays unchanged while the cleared copy is sent.
                Dim drEmptyRowNoFingers As DataRow = gdtUsers.NewRow
                Dim blnAtLeat1Finger As Boolean
                Dim drCurrentRow As DataRow = gdtUsers.NewRow
                For i As Integer = gdtUsers.Rows.Count - 1 To 0 Step -1

                    drCurrentRow = gdtUsers.Rows(i)

                    'put no fingers to the row
                    drEmptyRowNoFingers.ItemArray = drCurrentRow.ItemArray

                    blnAtLeat1Finger = False

                    ' Columns Q0 to Q9 and F0 to F9 hold one entry per finger; Q greater than 0
                    ' marks a stored finger, which is cleared to 0 and garrNoFinger.
                    For j As Integer = 0 To 9
                        If CInt(drEmptyRowNoFingers.Item("Q" & j.ToString)) > 0 Then
                            blnAtLeat1Finger = True
                            drEmptyRowNoFingers.Item("Q" & j.ToString) = 0
                            drEmptyRowNoFingers.Item("F" & j.ToString) = garrNoFinger
                        End If
                    Next

                    If blnAtLeat1Finger Then
                        ' The row is sent only when fnHasChangesInDATAROW_PutNULLs reports a
                        ' difference between the original and the cleared copy.
                        If fnHasChangesInDATAROW_PutNULLs(drCurrentRow, drEmptyRowNoFingers) Then

                            'Prepare message about changed users
                            glistMessageForServer.Clear()
                            glistMessageForServer.Add(Asc("s"))
                            glistMessageForServer.Add(2)

                            Dim array() As Byte = fnSerializeAndCompressDATAROW(drEmptyRowNoFingers)
                            If Not IsNothing(array) Then

                                ' Two-byte length prefix, low byte first; for example, 300 bytes
                                ' gives 44 then 1.
                                glistMessageForServer.Add((array.Count >> 0) And &HFF)
                                glistMessageForServer.Add((array.Count >> 8) And &HFF)

                                glistMessageForServer.AddRange(array)

                                If frmKomunikacija.fnSendCommandToServer() Then

                                    intUserEditedRedBr = 0

                                    'wait for user upload                                                
                                    Dim intCurrentRowRedBr As Integer = drEmptyRowNoFingers.Item("RedBr")
                                    ' Waits up to 30 × glngSekundaTick ticks for the reply,
                                    ' calling DoEvents so other code can set intUserEditedRedBr to
                                    ' this row's RedBr.
                                    Dim lngWaitUntill As Long = Now.Ticks + 30 * glngSekundaTick
                                    Do

                                        My.Application.DoEvents()

                                        'wait finish flag from reading thread
                                        If intCurrentRowRedBr = intUserEditedRedBr Then Exit Do

                                    Loop While Now.Ticks <= lngWaitUntill

                                    ' On timeout the bar is hidden and the whole loop stops,
                                    ' leaving the remaining rows untouched.
                                    If intCurrentRowRedBr <> intUserEditedRedBr Then
                                        pbDeleteAllFingers.Value = 0
                                        pbDeleteAllFingers.Visible = False
                                        Exit For
                                    End If
                                Else
                                    gimgIcon = My.Resources.Client_Icon_Exclamation
                                    gblnNotificationAutomaticallyCloses = False
                                    gstrNotificationText = My.Resources.ServerConnection_DisconectedFromServer
                                    NotificationStyle = 3
                                    Dim frmNotif2 = New frmNotification()
                                    frmNotif2.Show(Me)
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                    ' Progress advances for every row, whether it was sent or skipped.
                    pbDeleteAllFingers.Value += 1
                    lblPercent.Text = pbDeleteAllFingers.Value & "/" & pbDeleteAllFingers.Maximum

                Next
            End If
        End If

lbl_end:
        btnDeleteAllFingers.Enabled = True

    End Sub

    Private Sub cboxKey_Lenght_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cboxKey_Lenght.SelectedIndexChanged

        Try
            If blnFormLoaded Then

                gimgIcon = My.Resources.Client_Icon_Info
                gblnNotificationAutomaticallyCloses = False
                NotificationStyle = 3

                ' Compares with the previous choice before updating it; moving from 6 to 4, for
                ' example, shows KeyLengthSmaller.
                If CInt(cboxKey_Lenght.Text) > intPreviousKeylength Then
                    gstrNotificationText = My.Resources.KeyLengthGreater
                Else
                    gstrNotificationText = My.Resources.KeyLengthSmaller
                End If

                intPreviousKeylength = cboxKey_Lenght.Text

                Dim frmNotif As New frmNotification
                frmNotif.Show(Me)

            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when no two users share the last intKeylength digits of Key_Code, or when the
    ''' user confirms frmDuplicateAccessCodes with OK.
    ''' </summary>
    Private Function fnCheckAccessCodesForDuplicates(ByRef intKeylength As Integer) As Boolean

        Try

            ' Clone copies the schema of gdtUsers, which Rows.Find relies on below. Users already
            ' recorded as duplicates are skipped, so each group is added only once.
            Dim dtDuplicates As DataTable = gdtUsers.Clone
            Dim dvDuplicates As DataView

            'get max pin value
            Dim intPin As Integer = 10 ^ intKeylength

            For Each drCurrentUser As DataRow In gdtUsers.Rows
                If IsNothing(dtDuplicates.Rows.Find(CInt(drCurrentUser.Item("RedBr")))) Then

                    ' Key_Code is padded to 8 digits and Mid keeps its last intKeylength digits;
                    ' 12345678 with length 4 gives the filter "Key_Code % 10000 = 5678". The
                    ' current user always matches itself, so only a count above 1 means a
                    ' duplicate.
                    Dim drDuplicateRows() As DataRow = gdtUsers.Select("Key_Code % " & intPin & " = " & Mid(Format(CInt(drCurrentUser.Item("Key_Code")), "00000000"), 9 - intKeylength))
                    If drDuplicateRows.Count > 1 Then
                        For i As Integer = 0 To drDuplicateRows.Count - 1
                            dtDuplicates.Rows.Add(drDuplicateRows(i).ItemArray)
                        Next
                        dtDuplicates.AcceptChanges()
                    End If

                End If
            Next

            'return true if no duplicates found
            If dtDuplicates.Rows.Count = 0 Then Return True

            '-----------------------------
            'DUPLICATE ACCESS CODE detected
            '-----------------------------

            dvDuplicates = New DataView(dtDuplicates)
            ' Keeps only Name and Key_Code for display.
            dtDuplicates = dvDuplicates.ToTable(False, New String() {"Name", "Key_Code"})

            'display form
            Dim frm_Duplicates = New frmDuplicateAccessCodes(dtDuplicates, intKeylength)
            If frm_Duplicates.ShowDialog = Windows.Forms.DialogResult.OK Then
                Return True
            Else
                Return False
            End If


        Catch ex As Exception

            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            ' An error also returns False, so btnSave sends nothing.
            gstrNotificationText = ("subCheckAccessCodesForDuplicates" & vbNewLine & ex.Message)
            NotificationStyle = 3
            Dim frmNotif As New frmNotification
            frmNotif.Show(Me)
            Return False

        End Try

    End Function

    Private Sub rbMIFARE_CheckedChanged(sender As Object, e As EventArgs) Handles rbMIFARE.CheckedChanged
        ' The conversion flag is still sent on save whatever card type is chosen; only its editing
        ' depends on MIFARE.
        chkConvert7Bytes.Enabled = rbMIFARE.Checked
    End Sub

    Private Sub chkConvert7Bytes_CheckedChanged(sender As Object, e As EventArgs) Handles chkConvert7Bytes.CheckedChanged

    End Sub

End Class
