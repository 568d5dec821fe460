' Handles several server tasks: it relays a firmware update to a device, scans a portal for
' devices over TCP or serial, reports or clears the in-memory queue of pending biometric reader
' tasks, applies queued user changes from the shadow table to the users table, and checks whether
' portals are still connected. Input comes from the shared garrCommandFromClient buffer. Replies
' are built in the shared glistMessageForClient list, which must be cleared and refilled before
' each call to subSendEventToClient or subSendEventToAllClients. fnObrabotiUserShadow fills
' listPendingUpdates, and subObrabotiPendingUpdates reads or empties it. subCheckUsersShadowTable
' runs each shadow row through fnObrabotiUserShadow and writes the outcome back into that row.
Imports System.Threading
Imports System.IO.Ports
Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Net.Sockets
Imports System.Text
Imports System.IO.Compression

Partial Public Class frmKomunikacija
    Inherits System.Windows.Forms.Form

    '''********************************'''
    '''************PENDING*************'''
    '''********************************'''
    <System.Serializable()> Public Structure stPendingUpdate
        ''' <summary>
        ''' Filled with the RedBr of a reader row for which fnIsBiometryWithUsers returned true.
        ''' </summary>
        Dim Reader As Integer
        Dim Task As Byte
        ''' <summary>
        ''' Holds TUser (the user's RedBr) for AddUserToBiometry tasks and TID (the user's ID) for
        ''' DeleteIDFromBiometry tasks.
        ''' </summary>
        Dim User_or_ID As UInt32
    End Structure
    ''' <summary>
    ''' Codes stored in stPendingUpdate.Task; they have the same values as the Task field of queued
    ''' entries.
    ''' </summary>
    Public Structure Tasks
        Public Const AddUserToBiometry As Byte = 100
        Public Const DeleteIDFromBiometry As Byte = 101
    End Structure
    '''********************************'''
    Private Sub subObrabotiFirmwareUpdate()
        ' Any exception ends the method with nothing further sent; an exception after the first
        ' event leaves clients with the start event (78) but no result event (79).
        Try
            ' Command layout: byte 1 is the device, bytes 2–5 the model as Int32, bytes 6–9 the
            ' firmware length, and the firmware data starts at byte 10.
            Dim intDevice As Byte = garrCommandFromClient(1)
            Dim intModel As Integer = BitConverter.ToInt32(garrCommandFromClient, 2)
            ' Event 78 goes to all clients before the length is checked, so it is sent even when
            ' the update is then abandoned.
            glistMessageForClient.Clear()
            glistMessageForClient.Add(10)
            glistMessageForClient.Add(intDevice)
            glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
            glistMessageForClient.Add(78)
            glistMessageForClient.AddRange(BitConverter.GetBytes(intModel))
            subSendEventToAllClients()

            Dim intFirmwareLength As Integer = BitConverter.ToInt32(garrCommandFromClient, 6)
            ' Keeps the copy inside the received buffer: for a 110-byte command, at most 100 data
            ' bytes are accepted. A length of 0 passes and gives an empty array.
            If intFirmwareLength < 0 OrElse intFirmwareLength > garrCommandFromClient.Length - 10 Then Exit Sub
            Dim arrFirmwareData(intFirmwareLength - 1) As Byte
            Array.ConstrainedCopy(garrCommandFromClient, 10, arrFirmwareData, 0, arrFirmwareData.Length)
            Dim value As Byte = fnFirmwareUpdate(garrCommandFromClient(1), intModel, arrFirmwareData)

            ' Event 79 repeats the device, operator and model, then adds the result byte returned
            ' by fnFirmwareUpdate.
            glistMessageForClient.Clear()
            glistMessageForClient.Add(10)
            glistMessageForClient.Add(intDevice)
            glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
            glistMessageForClient.Add(79)
            glistMessageForClient.AddRange(BitConverter.GetBytes(intModel))
            glistMessageForClient.Add(value)
            subSendEventToAllClients()

            'ako e updejten 4 vo modelot go povtoruvam startuvanjeto
            If value = 255 AndAlso intDevice = 4 Then
                ' The model value is used as the primary key of gdtReaders. When the matching
                ' reader is found, the calling thread blocks for ten seconds and then reconfigures
                ' that reader.
                Dim aRowReader As DataRow = gdtReaders.Rows.Find(intModel)
                If Not IsNothing(aRowReader) Then
                    Thread.Sleep(10000)
                    subConfigure_Readers(intClientNowLoop, aRowReader)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' This timer and the three below it only switch themselves off when they tick, so each one
    ''' fires once per enabling.
    ''' </summary>
    Private Sub tmrEWSWaitForResponse_Tick(sender As System.Object, e As System.EventArgs) Handles tmrEWSWaitForResponse.Tick
        'dolg e odgovorot, ne se javuva podolgo od predvidenoto so timeoutot na tagot
        tmrEWSWaitForResponse.Enabled = False
    End Sub
    Private Sub tmrPendingConnectionWait_Tick(sender As System.Object, e As System.EventArgs) Handles tmrPendingConnectionWait.Tick
        'dolg e odgovorot, ne se javuva podolgo od predvidenoto so timeoutot na tagot
        tmrPendingConnectionWait.Enabled = False
    End Sub
    Private Sub tmrClientWaitForResponse_Tick(sender As System.Object, e As System.EventArgs) Handles tmrClientWaitForResponse.Tick
        'dolg e odgovorot, ne se javuva podolgo od predvidenoto so timeoutot na tagot
        tmrClientWaitForResponse.Enabled = False
    End Sub
    Private Sub tmrPortalWaitForResponse_Tick(sender As System.Object, e As System.EventArgs) Handles tmrPortalWaitForResponse.Tick
        'dolg e odgovorot, ne se javuva podolgo od predvidenoto so timeoutot na tagot
        tmrPortalWaitForResponse.Enabled = False
    End Sub

    Private Sub subSearchDevices(ByVal intClient As Integer, ByRef Device As Byte)
        Try
            ' The portal key in bytes 2–5 is stored in the shared gintPortal before the Find call
            ' runs.
            gintPortal = BitConverter.ToInt32(garrCommandFromClient, 2)
            Dim aPortal = glistPortals.Find(AddressOf FindPortalBy_RedBr)
            If IsNothing(aPortal) Then Exit Sub
            Dim i As Integer

            ' Request frame: six fixed bytes, then the bytes from fnCRC_EWS computed over those
            ' six, then 33 inserted at the front and 10 added at the end.
            glistMessage.Clear()
            glistMessage.Add(0)
            glistMessage.Add(242)
            glistMessage.Add(242)
            glistMessage.Add(1)
            glistMessage.Add(0)
            glistMessage.Add(20)
            glistMessage.AddRange(fnCRC_EWS(glistMessage))
            glistMessage.Insert(0, 33)
            glistMessage.Add(10)
            ' The upper bound of 512 gives 513 elements. The array is replaced with one of exactly
            ' the received length when a reply is read.
            Dim arrResponse(512) As Byte
            Dim length As Integer
            Dim tStart As Date = Now
            If aPortal.Network Then
                If aPortal.TCP_Client Is Nothing Then Exit Sub
                ' Up to 512 stale bytes already waiting are drained before the request is sent.
                ' The TCP path writes a fixed 10 bytes, while the serial path writes the whole
                ' frame.
                If aPortal.TCP_Client.Available > 0 Then aPortal.TCP_Stream.Read(arrResponse, 0, 512)
                If aPortal.TCP_Stream IsNot Nothing Then aPortal.TCP_Stream.Write(glistMessage.ToArray, 0, 10)
                ' Waits whatever the device does. DateDiff counts second boundaries, so the loop
                ' ends after between seven and eight seconds.
                While DateDiff(DateInterval.Second, tStart, Now) <= 7
                    Thread.Sleep(1)
                End While

                length = aPortal.TCP_Client.Available
                ' A reply is read only if it exceeds 12 bytes, the minimum for one 13-byte record.
                If length > 12 Then
                    ReDim arrResponse(length - 1)
                    aPortal.TCP_Stream.Read(arrResponse, 0, length)
                End If
            Else
                ' The shared serial port is reopened only when this portal uses a different COM
                ' name. Its input buffer is then discarded so that older bytes are not taken as
                ' the reply.
                If aPortal.Com <> comSerial.PortName Then
                    comSerial.Close()
                    comSerial.PortName = aPortal.Com
                    comSerial.Open()
                End If

                comSerial.DiscardInBuffer()
                comSerial.Write(glistMessage.ToArray, 0, glistMessage.Count)
                While DateDiff(DateInterval.Second, tStart, Now) <= 7
                    Thread.Sleep(1)
                End While

                length = comSerial.BytesToRead
                If length > 12 Then
                    ReDim arrResponse(length - 1)
                    comSerial.Read(arrResponse, 0, length)
                End If
            End If

            If length > 12 Then
                Dim arrListDevices As New List(Of String)
                ' Walks whole 13-byte records and ignores a trailing partial one: a length of 45
                ' gives i = 0, 13 and 26, so three records.
                For i = 0 To length - 13 Step 13
                    Dim stRedBr As String = ""
                    ' Byte 7 of a record is matched against PCode in gdtRType. Several matching
                    ' names are joined with newlines.
                    For Each aRowRType As DataRow In gdtRType.Select("PCode = " & arrResponse(i + 7).ToString)
                        stRedBr &= aRowRType("Name").ToString & vbNewLine
                    Next
                    If stRedBr = "" Then
                        stRedBr = "?"
                    Else
                        ' Removes the final vbNewLine (two characters). With no match, "?" is used
                        ' instead.
                        stRedBr = stRedBr.Remove(stRedBr.Length - 2, 2)
                    End If
                    ' Each entry becomes "serial|names|b8.b9", built from bytes 1–3, the type
                    ' names and bytes 8–9. Entries are joined with "^".
                    arrListDevices.Add(fnBytesArrayToSerial(arrResponse(i + 1), arrResponse(i + 2), arrResponse(i + 3)) & "|" & _
                                       stRedBr & "|" & _
                                       arrResponse(i + 8).ToString & "." & _
                                       arrResponse(i + 9).ToString)
                Next
                If arrListDevices.Count > 0 Then
                    Dim strResponse As String = Join(arrListDevices.ToArray, "^")
                    If strResponse.Length > 0 Then
                        ' Reply frame: the Device byte, 48, the operator Int32, the UTF-8 byte
                        ' count as Int32, then the text. It goes only to the requesting client.
                        glistMessageForClient.Clear()
                        glistMessageForClient.Add(Device)
                        glistMessageForClient.Add(48)
                        glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                        Dim arrStringBytes() As Byte = Encoding.UTF8.GetBytes(strResponse)
                        glistMessageForClient.AddRange(BitConverter.GetBytes(arrStringBytes.Length))
                        glistMessageForClient.AddRange(arrStringBytes)
                        subSendEventToClient(intClient)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub subObrabotiPendingUpdates(ByVal intClient As Integer)
        Try
            ' Byte 1 selects the subtask: 53 returns a summary and 54 empties the queue. Other
            ' values do nothing.
            Dim intTask As Byte = garrCommandFromClient(1)
            Select Case intTask
                Case 53 'GetPendingUpdates
                    Dim listAggr As New List(Of Integer)
                    Dim i As Integer
                    Dim blnFound As Boolean

                    For Each aPendingUpdate As stPendingUpdate In listPendingUpdates
                        'za da gi aggregateam istite taskovi od ist Reader
                        blnFound = False
                        ' listAggr is a flat list of pairs [reader, count, ...], searched on even
                        ' indices. Pending readers 5, 5, 7 give [5, 2, 7, 1].
                        For i = 0 To listAggr.Count - 1 Step 2
                            If aPendingUpdate.Reader = listAggr(i) Then
                                listAggr(i + 1) += 1
                                blnFound = True
                                Exit For
                            End If
                        Next
                        If Not blnFound Then
                            listAggr.AddRange({aPendingUpdate.Reader, 1})
                        End If
                    Next


                    'Reader,NumOfTasks,Reader,NumOfTasks...
                    glistMessageForClient.Clear()
                    ' Reply: 224, 53, operator, total queued tasks, a zero Int32, the number of
                    ' integers in listAggr (twice the reader count), then each integer. The
                    ' example above gives 3, 0, 4, 5, 2, 7, 1.
                    glistMessageForClient.Add(224)
                    glistMessageForClient.Add(53)
                    glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                    glistMessageForClient.AddRange(BitConverter.GetBytes(listPendingUpdates.Count))
                    'Specifies how many Tasks are ahead of this one. Currently Unused, reserved for the future.
                    glistMessageForClient.AddRange(BitConverter.GetBytes(0))
                    glistMessageForClient.AddRange(BitConverter.GetBytes(listAggr.Count))
                    For Each RedBr As Integer In listAggr
                        glistMessageForClient.AddRange(BitConverter.GetBytes(RedBr))
                    Next
                    subSendEventToClient(intClient)

                ' Drops every queued task without sending any reply.
                Case 54 'ClearPendingUpdates
                    listPendingUpdates.Clear()
            End Select

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' subCheckUsersShadowTable turns this timer back on in its Finally block, so polling resumes
    ''' after every pass, even a failed one.
    ''' </summary>
    Private Sub tmrUsersShadowPool_Tick(sender As System.Object, e As System.EventArgs) Handles tmrUsersShadowPool.Tick
        tmrUsersShadowPool.Enabled = False
    End Sub
    Private Sub subCheckUsersShadowTable()
        Try
            'ako ima nekoj nov user korisnik vo tabelta UsersShadow koj ocekuva obrabotka proveri go dali treba Update t.e. Insert
            Dim intResult As Byte
            ' Reloads the shadow table from the database so that each pass sees the current rows
            ' only.
            gdtUsersShadow.Rows.Clear()
            subDatabaseFill(gdtUsersShadow, gaccdaUsersShadow, gsqldaUsersShadow)
            If gdtUsersShadow.Rows.Count > 0 Then
                For Each RowUserShadow As DataRow In gdtUsersShadow.Rows
                    intResult = fnObrabotiUserShadow(RowUserShadow)
                    ' Stores the action in the hundreds and the result in the units. An update (2)
                    ' rejected for a duplicate name (2) becomes 202, and a successful insert
                    ' becomes 100.
                    RowUserShadow("LastChange") = CDbl((CInt(RowUserShadow("LastChange")) * 100) + intResult)
                    Select Case gstrDBType
                        Case "Access"
                            ' The whole table is saved and its changes accepted after each row, so
                            ' rows already processed keep their result if a later row throws.
                            gaccdaUsersShadow.Update(gdtUsersShadow)
                        Case Else
                            gsqldaUsersShadow.Update(gdtUsersShadow)
                    End Select
                    gdtUsersShadow.AcceptChanges()
                Next
            End If
        Catch ex As Exception
        Finally
            tmrUsersShadowPool.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Return values of fnObrabotiUserShadow: 1 target user not found, 2 name already used, 3 ID
    ''' already used, 99 exception or inserted row not found again.
    ''' </summary>
    Public Structure stUserShadowResult
        Public Const OK As Byte = 0
        Public Const UserMissing As Byte = 1
        Public Const DuplicateName As Byte = 2
        Public Const DuplicateID As Byte = 3
        Public Const ErrorX As Byte = 99
    End Structure
    '''znaci LastChange vo DB ke bide 2/0, 2/1. 1/2 idk. mozhi 2/2
    Friend Function fnObrabotiUserShadow(ByRef rowUserShadow As DataRow) As Byte
        Try


            Dim dateNow As Date = Now
            Dim doubleLastChange As Double = dateNow.ToOADate

            Dim intUserRedBr As Integer
            Dim rowUser As DataRow

            ' Copies every gdtUsers column from the shadow row into a detached row, so the shadow
            ' table must have all those columns.
            Dim rowNew As DataRow = gdtUsers.NewRow
            For Each Col As DataColumn In gdtUsers.Columns
                rowNew(Col.ColumnName) = rowUserShadow(Col.ColumnName)
            Next
            Select Case CByte(rowNew("LastChange"))
                Case 2 'Update
                    ' Rows.Find relies on RedBr being the primary key of gdtUsers.
                    intUserRedBr = rowNew("RedBr")
                    rowUser = gdtUsers.Rows.Find(intUserRedBr)
                    If Not IsNothing(rowUser) Then
                        Dim strOriginalUserName As String = rowUser("Name").ToString
                        ' TID is read before the merge, so it keeps the user's old ID for the
                        ' delete tasks queued below.
                        TID = rowUser("ID")

                        ' In an update, a DBNull shadow column means "not changed". These flags
                        ' record which groups of fields were sent.
                        Dim blnUserAccessUpdateAPBFO As Boolean = Not IsDBNull(rowNew("APB")) OrElse Not IsDBNull(rowNew("FO"))
                        Dim blnUserAccessUpdate As Boolean = Not IsDBNull(rowNew("AccessLevel")) OrElse Not IsDBNull(rowNew("Start")) OrElse Not IsDBNull(rowNew("Stop"))
                        Dim blnIDUpdate As Boolean = Not IsDBNull(rowNew("ID"))
                        Dim blnKeyUpdate As Boolean = Not IsDBNull(rowNew("Key_Code"))

                        ' The name must not belong to another user; quotes are doubled for the
                        ' filter expression. Both duplicate checks return before anything is
                        ' written.
                        If Not IsDBNull(rowNew("Name")) AndAlso Not IsNothing(gdtUsers.Select("Name = '" & rowNew("Name").ToString.Replace("'", "''") & "' AND RedBr <> " & intUserRedBr.ToString).FirstOrDefault()) Then
                            Return 2
                        End If
                        If blnIDUpdate AndAlso Not IsNothing(gdtUsers.Select("ID = " & CUInt(rowNew("ID")).ToString & " AND RedBr <> " & intUserRedBr.ToString).FirstOrDefault) Then
                            Return 3
                        End If

                        fnHasChangesInDATAROW_GetChanges(rowUser, rowNew)
                        ' The merged row is stamped with the current time as an OLE Automation
                        ' date. The same value goes into garrTablesDate(6), which is then written
                        ' to file.
                        rowUser("LastChange") = doubleLastChange
                        subDatabaseUpdate(gdtUsers, gaccdaUsers, gsqldaUsers)
                        subWriteSistemEvent(intUserRedBr, 90002, 0, strOriginalUserName, "Server")
                        garrTablesDate(6) = doubleLastChange
                        fnWriteTableChangeDateToFile()

                        TUser = rowUser("RedBr")
                        ' TUser and TID are set before RemoveAll runs. Queued tasks are removed
                        ' only for access, ID or key changes; a fingerprint-only change leaves the
                        ' queue as it is.
                        If blnUserAccessUpdate OrElse blnIDUpdate OrElse blnKeyUpdate Then
                            listPendingUpdates.RemoveAll(AddressOf FindTaskByID_or_User)
                        End If

                        Dim l As Byte
                        Dim blnFandSUpdate As Boolean
                        ' Any non-null column from F0 to F9 counts as a fingerprint change.
                        For l = 0 To 9
                            If Not IsDBNull(rowNew("F" & l.ToString)) Then
                                blnFandSUpdate = True
                                Exit For
                            End If
                        Next

                        ' For each biometric reader, the old ID is queued for deletion first when
                        ' the ID changed, then the user is queued to be added, so the delete comes
                        ' before the add.
                        If blnIDUpdate OrElse blnKeyUpdate OrElse blnFandSUpdate OrElse blnUserAccessUpdate Then
                            'procedura za updejtiranje na ID-to, Prints or or AccessLevel
                            For Each rowReaders As DataRow In gdtReaders.Rows
                                If fnIsBiometryWithUsers(rowReaders("Type")) Then
                                    'prvo go brishime starot user od ID-to, brojka
                                    If blnIDUpdate Then
                                        Dim stPendingDelete As New stPendingUpdate
                                        stPendingDelete.Reader = rowReaders("RedBr")
                                        stPendingDelete.Task = Tasks.DeleteIDFromBiometry
                                        stPendingDelete.User_or_ID = TID
                                        listPendingUpdates.Add(stPendingDelete)
                                    End If
                                    Dim stPendingAdd As New stPendingUpdate
                                    stPendingAdd.Reader = rowReaders("RedBr")
                                    stPendingAdd.Task = Tasks.AddUserToBiometry
                                    stPendingAdd.User_or_ID = TUser
                                    listPendingUpdates.Add(stPendingAdd)
                                End If
                            Next
                        End If

                        'slame Update ili Insert, zravno mi e

                        With glistMessageForClient
                            ' Frame: 115, 2, four zero bytes, a two-byte length (low byte first),
                            ' then rowNew, the shadow copy rather than the merged row. A length of
                            ' 300 becomes bytes 44, 1.
                            .Clear()
                            .Add(115)
                            'Add a User
                            .Add(2)
                            .AddRange(New Byte() {0, 0, 0, 0})
                            Dim arrbytUser() As Byte = fnSerializeAndCompressDATAROW(rowNew)
                            Dim intLength As Integer = arrbytUser.Count
                            .Add(CByte(intLength And 255))
                            .Add(CByte(intLength >> 8 And 255))
                            .AddRange(arrbytUser)

                        End With
                        subSendEventToAllClients()

                    Else
                        Return 1
                    End If
                Case 1 'Insert
                    'ako veke ima vakov user  ili vakov ID ne dopushtaj go
                    Dim strOriginalUserName As String = rowNew("Name").ToString
                    If IsNothing(gdtUsers.Select("Name = '" & strOriginalUserName.Replace("'", "''") & "'").FirstOrDefault) Then
                        If IsNothing(gdtUsers.Select("ID = " & CUInt(rowNew("ID")).ToString).FirstOrDefault) Then
                            'Insert opcijata moze da premine prazno ID, A Update opcijata ID brojki zasto pak Insert taa da prazni vistinita prazna kolona
                            rowNew("RedBr") = 0
                            rowNew("LastChange") = doubleLastChange
                            gdtUsers.Rows.Add(rowNew)
                            subDatabaseUpdate(gdtUsers, gaccdaUsers, gsqldaUsers)
                            garrTablesDate(6) = doubleLastChange
                            fnWriteTableChangeDateToFile()
                            rowNew = gdtUsers.Select("Name = '" & strOriginalUserName.Replace("'", "''") & "'").FirstOrDefault
                            If Not IsNothing(rowNew) Then
                                subWriteSistemEvent(rowNew("RedBr"), 90001, 0, rowNew("Name").ToString, "Server")

                                TUser = rowNew("RedBr")
                                Dim l As Byte
                                ' Queues one add task per biometric reader if at least one finger
                                ' column is set. Exit For prevents a second set of tasks when
                                ' several fingers are present.
                                For l = 0 To 9
                                    If Not IsDBNull(rowNew("F" & l.ToString)) Then
                                        'Set new user pending tasks for all fingerprint readers
                                        For Each rowReaders As DataRow In gdtReaders.Rows
                                            If fnIsBiometryWithUsers(rowReaders("Type")) Then
                                                Dim stPending As New stPendingUpdate
                                                stPending.Reader = rowReaders("RedBr")
                                                stPending.Task = Tasks.AddUserToBiometry
                                                stPending.User_or_ID = TUser
                                                listPendingUpdates.Add(stPending)
                                            End If
                                        Next
                                        Exit For
                                    End If
                                Next

                                'slame Zapishi gi promenite od new Operator
                                With glistMessageForClient
                                    ' Same layout as the update broadcast, but with action 1 and
                                    ' the operator Int32 in place of the zero bytes.
                                    .Clear()
                                    .Add(115)
                                    'Add a New User
                                    .Add(1)
                                    .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                                    Dim arrbytUser() As Byte = fnSerializeAndCompressDATAROW(rowNew)
                                    Dim intLength As Integer = arrbytUser.Count
                                    .Add(CByte(intLength And 255))
                                    .Add(CByte(intLength >> 8 And 255))
                                    .AddRange(arrbytUser)

                                End With
                                subSendEventToAllClients()

                            Else
                                Return 99
                            End If
                        Else
                            Return 3
                        End If
                    Else
                        Return 2
                    End If
                Case 3 'Delete
                    intUserRedBr = rowNew("RedBr")
                    rowUser = gdtUsers.Rows.Find(intUserRedBr)
                    If Not IsNothing(rowUser) Then
                        ' ID, RedBr and Name are read before Delete, because the current values of
                        ' a deleted DataRow can no longer be read.
                        TID = rowUser("ID")
                        TUser = rowUser("RedBr")
                        Dim strOriginalUserName As String = rowUser("Name").ToString
                        rowUser.Delete()
                        subDatabaseUpdate(gdtUsers, gaccdaUsers, gsqldaUsers)
                        subWriteSistemEvent(intUserRedBr, 90003, 0, strOriginalUserName, "Server")

                        ' Removes matching queued tasks, then queues a delete of the user's ID on
                        ' every biometric reader.
                        listPendingUpdates.RemoveAll(AddressOf FindTaskByID_or_User)
                        For Each rowReaders As DataRow In gdtReaders.Rows
                            If fnIsBiometryWithUsers(rowReaders("Type")) Then
                                Dim stPendingDelUsr As New stPendingUpdate
                                stPendingDelUsr.Reader = rowReaders("RedBr")
                                stPendingDelUsr.Task = Tasks.DeleteIDFromBiometry
                                stPendingDelUsr.User_or_ID = TID
                                listPendingUpdates.Add(stPendingDelUsr)
                            End If
                        Next
                        'slame Zapishi gi promenite od new Operator
                        With glistMessageForClient
                            ' Frame: 115, 3, four zero bytes, then the deleted user's RedBr as an
                            ' Int32.
                            .Clear()
                            .Add(115)
                            .Add(3)
                            .AddRange(New Byte() {0, 0, 0, 0})
                            .AddRange(BitConverter.GetBytes(intUserRedBr))
                        End With
                        subSendEventToAllClients()
                    Else
                        Return 1
                    End If
            End Select
            ' Reached by every successful action and by action codes outside 1–3.
            Return 0
        Catch ex As Exception
            ' An exception anywhere gives 99, so the caller stores a LastChange of action*100 +
            ' 99.
            Return 99
        End Try
    End Function

    Private Sub subCheckPortalsOnlineStatus()
        Try
            ' A connected network portal without a live TCP connection enables tmrReconect and
            ' ends the scan. A portal that is Nothing or not connected also enables it, but the
            ' scan continues.
            For Each aPortal As stPortal In glistPortals
                If Not IsNothing(aPortal) AndAlso aPortal.Connected Then
                    If aPortal.Network AndAlso (IsNothing(aPortal.TCP_Client) OrElse IsNothing(aPortal.TCP_Client.Client) OrElse Not aPortal.TCP_Client.Connected) Then
                        If Not tmrReconect.Enabled Then
                            tmrReconect.Enabled = True
                        End If
                        Exit For
                    End If
                ElseIf Not tmrReconect.Enabled Then
                    tmrReconect.Enabled = True
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
End Class
