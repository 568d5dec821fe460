Imports System.Text
Imports System.Net.Sockets
Imports System.Threading
Imports System.IO.Ports
Imports System.Runtime.InteropServices

Partial Public Class frmKomunikacija
    Inherits Form

#Region "Delete Operator"

#Region "Comments"
    ' Delete Operator
#End Region

    ''' <summary>
    ''' Reads a 4-byte operator ID from bytes 2..5, least significant byte first; for example
    ''' 2,1,0,0 gives 2 + 1*256 = 258. The ID is looked up by primary key in gdtOperators and the
    ''' row is deleted. Every client is then told about the deletion. Returning 3, the command
    ''' number, means success, and any other value is an error code for the caller to send back.
    ''' </summary>
    Public Function fnOperatorDelete(ByRef arrData As Byte()) As Byte

        Try
            'Check if Operator exist in dtOperators
            Dim intIDOperator As Integer = 0
            ' Each byte is shifted into place by 8*i bits. A top byte of 128 or more lands in the
            ' sign bit, so the ID comes out negative and is then refused by the "> 1" test below.
            For i = 0 To 3
                intIDOperator += CInt(arrData(2 + i)) << (i * 8)
            Next

            ' Rows.Find searches by the table's primary key. A table without one throws, and the
            ' Catch below turns that into 253.
            Dim rowOperator As DataRow = gdtOperators.Rows.Find(intIDOperator)
            If IsNothing(rowOperator) = False Then
                'Delete Operator
                If intIDOperator > 1 Then
                    ' The name is read before Delete because a row marked as deleted no longer
                    ' lets its current values be read. The name is needed afterwards for the event
                    ' log.
                    Dim strName As String = rowOperator("Name").ToString
                    ' Delete only marks the row. The change is handed to subDatabaseUpdate
                    ' together with both the Access and SQL adapters for this table.
                    rowOperator.Delete()
                    subDatabaseUpdate(gdtOperators, gaccdaOperators, gsqldaOperators)

                    ' Logs event 70003 against the removed ID. The acting operator is taken from
                    ' the client currently being processed, glistClients(intClientNowLoop).
                    subWriteSistemEvent(intIDOperator, 70003, glistClients(intClientNowLoop).Operrator, strName, glistClients(intClientNowLoop).OperatorName)

                    With glistMessageForClient
                        ' glistMessageForClient is one buffer shared by all handlers, so it is
                        ' cleared first to keep leftover bytes from an earlier message out of this
                        ' broadcast.
                        .Clear()
                        'Return to All Clients information for Operator who was Deleted
                        .Add(130)
                        ' Broadcast layout: module 130, command 3, the 4-byte operator who sent
                        ' the command, then the four ID bytes echoed exactly as received.
                        .Add(3)
                        .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                        .Add(arrData(2))
                        .Add(arrData(3))
                        .Add(arrData(4))
                        .Add(arrData(5))
                    End With
                    subSendEventToAllClients()
                    Return 3

                Else
                    Return 249 'You can not delete Administrator.User with Operator List(Index) = 1 can be only one in the list and his cannot be deleted!
                End If
            Else
                Return 255 'Operator is not found in Operators table
            End If

        Catch ex As Exception
            ' Any exception, including a command shorter than 6 bytes, is reported as 253.
            Return 253
        End Try
    End Function
#End Region

#Region "Department"
    ''' <summary>
    ''' Dispatches department commands on byte 1: 1 add, 2 edit, 3 delete. Each function returns its
    ''' own command number on success. Any other result goes to the requesting client as an error
    ''' under module 120. Other command bytes are ignored, and exceptions are swallowed, so no reply
    ''' is sent for them.
    ''' </summary>
    Public Sub subObrabotiDepartment()
        Try
            Select Case garrCommandFromClient(1)
                Case 1
                    byteServerresponse = fnDepartmentAdd(garrCommandFromClient)
                    If byteServerresponse <> 1 Then
                        subSendErrorMessageToClient(intClientNowLoop, 120, byteServerresponse)
                    End If
                Case 2
                    byteServerresponse = fnDepartmentEdit(garrCommandFromClient)
                    If byteServerresponse <> 2 Then
                        subSendErrorMessageToClient(intClientNowLoop, 120, byteServerresponse)
                    End If
                Case 3
                    byteServerresponse = fnDepartmentDelete(garrCommandFromClient)
                    If byteServerresponse <> 3 Then
                        subSendErrorMessageToClient(intClientNowLoop, 120, byteServerresponse)
                    End If
            End Select
        Catch ex As Exception

        End Try
    End Sub

#Region "Add Department"
#Region "Comments"
    ' Add Department
#End Region
    ''' <summary>
    ''' Payload framing is a 2-byte little-endian length at bytes 2..3, then that many bytes of a
    ''' serialized DataRow starting at byte 4. For example 0x10,0x01 gives 16 + 256 = 272 bytes
    ''' copied from bytes 4..275. If the command is shorter, ConstrainedCopy throws and 253 is
    ''' returned. Success stores the row, logs event 65001 and broadcasts the stored row to all
    ''' clients.
    ''' </summary>
    Public Function fnDepartmentAdd(ByRef arrData As Byte()) As Byte
        'Add Department to Database gdtDepartments
        Try
            ' A length of 0 creates an empty array. The result then depends on what
            ' fnDeSerializeAndDeCompressDATAROW does with no bytes.
            Dim intLen As Integer = arrData(2) + (CInt(arrData(3)) << 8)
            Dim byteSerialize = New Byte(intLen - 1) {}
            Array.ConstrainedCopy(arrData, 4, byteSerialize, 0, intLen)

            ' The row is rebuilt against the gdtDepartments schema. Nothing means the payload
            ' could not be decoded, which gives 254.
            Dim rowDepartment As DataRow = fnDeSerializeAndDeCompressDATAROW(byteSerialize, gdtDepartments)
            If Not (IsNothing(rowDepartment)) Then
                If Not (IsDBNull(rowDepartment.Item("Name"))) Then
                    'Check if Dep.Name DO Not exist in dtDepartments

                    Dim rowFind As DataRow = gdtDepartments.Select("Name = '" + rowDepartment.Item("Name").ToString.Replace("'", "''") + "'").FirstOrDefault

                    ' The name check runs before the add, so an exact-name duplicate is refused
                    ' with 252. Single quotes in the name are doubled so they cannot end the
                    ' filter string early.
                    If IsNothing(rowFind) Then
                        gdtDepartments.Rows.Add(rowDepartment)
                        ' The name is kept so the row can be found again after subDatabaseUpdate.
                        ' The RedBr that is logged and broadcast is then whatever the table holds
                        ' after the update.
                        Dim strDepName As String = rowDepartment.Item("Name").ToString
                        subDatabaseUpdate(gdtDepartments, gaccdaDepartment, gsqldaDepartment)

                        rowFind = gdtDepartments.Select("Name = '" + strDepName.Replace("'", "''") + "'").FirstOrDefault

                        If Not (IsNothing(rowFind)) Then
                            ' Logs event 65001 with the re-read row's RedBr and name.
                            subWriteSistemEvent(rowFind.Item("RedBr"), 65001, glistClients(intClientNowLoop).Operrator, rowFind.Item("Name").ToString, glistClients(intClientNowLoop).OperatorName)


                            'Sent message to Client for this Add Department 
                            With glistMessageForClient
                                .Clear()
                                ' Broadcast layout: 120, 1, the 4-byte sender operator, a 2-byte
                                ' little-endian length, then the re-serialized stored row.
                                .Add(120)
                                .Add(1)
                                .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))

                                Dim arrRow As Byte() = fnSerializeAndCompressDATAROW(rowFind)
                                If Not (IsNothing(arrRow)) Then
                                    ' The length is split low byte first, matching the incoming
                                    ' framing. For example a 300-byte row gives 0x2C then 0x01.
                                    .Add(CByte(arrRow.Count And &HFF))
                                    .Add(CByte((arrRow.Count >> 8) And &HFF))
                                    .AddRange(arrRow)
                                    subSendEventToAllClients()
                                    Return 1
                                Else
                                    ' The department is already added and saved at this point.
                                    ' Only the broadcast is skipped, yet the caller still receives
                                    ' 253.
                                    Return 253
                                End If
                            End With

                        Else
                            Return 253
                        End If
                    Else
                        Return 252 'Department for Add already exist in dtDepartments
                    End If
                Else
                    Return 254 'Empty String for Department Name is not allowed
                End If

            Else
                Return 254 'Data Not Send Correctly
            End If

        Catch ex As Exception
            Return 253 'Other Errors
        End Try
    End Function

#End Region

#Region "Edit Department"
    ''' <summary>
    ''' Uses the same length-prefixed framing as the add. The department to change is identified by
    ''' the RedBr inside the serialized row, and only its Name column is copied onto the stored row.
    ''' The duplicate-name filter excludes the row's own RedBr, so saving a department under its
    ''' current name passes the check.
    ''' </summary>
    Public Function fnDepartmentEdit(ByRef arrData As Byte()) As Byte
        Try
            Dim intLen As Integer = arrData(2) + (CInt(arrData(3)) << 8)
            Dim byteSerialize = New Byte(intLen - 1) {}
            Array.ConstrainedCopy(arrData, 4, byteSerialize, 0, intLen)

            Dim rowDepartment As DataRow = fnDeSerializeAndDeCompressDATAROW(byteSerialize, gdtDepartments)
            If Not (IsNothing(rowDepartment)) Then
                ' A DBNull or non-numeric RedBr makes CInt throw, which is reported as 253.
                Dim intDepID As Integer = CInt(rowDepartment("RedBr"))

                If Not (IsDBNull(rowDepartment("Name"))) Then
                    'Check if Department with that Name exist to check if is the same
                    If IsNothing(gdtDepartments.Select("Name = '" + rowDepartment("Name").ToString.Replace("'", "''") + "' AND RedBr <> " + intDepID.ToString).FirstOrDefault) Then
                        'Name is not duplicated
                        'Find Department to be Edited
                        Dim lastDepartment As DataRow
                        ' An ID that passes the name check but has no stored row gives 255.
                        lastDepartment = gdtDepartments.Rows.Find(intDepID)
                        If Not IsNothing(lastDepartment) Then
                            ' The old name is captured before it is overwritten. It is the name
                            ' recorded in event 65002.
                            Dim strDepartmentLast As String = lastDepartment("Name").ToString
                            lastDepartment("Name") = rowDepartment("Name")
                            subDatabaseUpdate(gdtDepartments, gaccdaDepartment, gsqldaDepartment)

                            subWriteSistemEvent(lastDepartment("RedBr"), 65002, glistClients(intClientNowLoop).Operrator, strDepartmentLast, glistClients(intClientNowLoop).OperatorName)

                            'Sent message to Client for this Edit Department 
                            With glistMessageForClient
                                .Clear()
                                .Add(120)
                                .Add(2)
                                .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                                ' The broadcast echoes the received length bytes and serialized
                                ' payload unchanged instead of re-serializing the stored row.
                                ' Clients therefore get exactly what the editor sent.
                                .Add(arrData(2))
                                .Add(arrData(3))
                                .AddRange(byteSerialize)
                                subSendEventToAllClients()
                                Return 2
                            End With

                        Else
                            Return 255 'Department ID not found
                        End If

                    Else
                        Return 252 'There is Department with the same name in the database
                    End If
                Else
                    Return 254 'Data not send well
                End If
            Else
                Return 254
            End If
        Catch ex As Exception
            Return 253
        End Try
    End Function
#End Region

#Region "Department Delete"
    ''' <summary>
    ''' Reads a 4-byte little-endian department ID from bytes 2..5, the same way as the operator
    ''' delete. The delete succeeds only for an existing ID above 1 that no user references. Success
    ''' logs event 65003 and broadcasts 120, 3, sender[4], id[4].
    ''' </summary>
    Public Function fnDepartmentDelete(ByRef arrData As Byte()) As Byte
        Try
            Dim intIDDepartment As Integer = 0
            'Find Department ID
            For i = 0 To 3
                intIDDepartment += CInt(arrData(2 + i)) << (i * 8)
            Next

            'Check if Department ID exist in dtDepartment
            Dim rowDepartment As DataRow = gdtDepartments.Rows.Find(intIDDepartment)
            If Not (IsNothing(rowDepartment)) Then
                ' Both refusals share code 249: ID 0 or 1, and any row in the in-memory gdtUsers
                ' whose Department equals this ID. The users table is scanned, not the database.
                If intIDDepartment > 1 AndAlso IsNothing(gdtUsers.Select("Department = " + intIDDepartment.ToString).FirstOrDefault) Then
                    Dim strName As String = rowDepartment("Name").ToString
                    'Delete Department
                    rowDepartment.Delete()
                    subDatabaseUpdate(gdtDepartments, gaccdaDepartment, gsqldaDepartment)
                    subWriteSistemEvent(intIDDepartment, 65003, glistClients(intClientNowLoop).Operrator, strName, glistClients(intClientNowLoop).OperatorName)

                    With glistMessageForClient
                        .Clear()
                        .Add(120)
                        .Add(3)
                        .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                        .Add(arrData(2))
                        .Add(arrData(3))
                        .Add(arrData(4))
                        .Add(arrData(5))
                        subSendEventToAllClients()

                    End With

                    Return 3
                Else
                    Return 249 'You can not delete Department ID = 1 or a Department that has Users!
                End If
            Else
                Return 255 'Department ID not found in Departments database
            End If
        Catch ex As Exception
            Return 253
        End Try
    End Function

#End Region
#End Region

#Region "Reader"


    ''' <summary>
    ''' Dispatches reader commands on byte 1; errors go back under module 4. Delete reports to
    ''' clients itself. Commands 4, 7, 8 and 18 read a 4-byte reader ID at byte 2 and do nothing at
    ''' all when that reader is not in gdtReaders.
    ''' </summary>
    Public Sub subObrabotiReader()
        Try

            Select Case garrCommandFromClient(1)
                Case 1  'ADD
                    byteServerresponse = fnReader_ADD(garrCommandFromClient)
                    If Not byteServerresponse = 1 Then
                        subSendErrorMessageToClient(intClientNowLoop, 4, byteServerresponse)
                    End If
                Case 3 'DELETE
                    ' BitConverter.ToInt32 uses the machine's byte order. On little-endian hosts
                    ' this matches the LSB-first layout the other handlers decode by hand.
                    subDeleteReader(BitConverter.ToInt32(garrCommandFromClient, 2), intClientNowLoop)

                Case 2 'EDIT
                    byteServerresponse = fnReaderEdit(intClientNowLoop, garrCommandFromClient)
                    If Not (byteServerresponse = 2) Then
                        subSendErrorMessageToClient(intClientNowLoop, 4, byteServerresponse)
                    End If

                Case 4  'Start or Edit Config System
                    Dim rowR As DataRow = gdtReaders.Rows.Find(BitConverter.ToInt32(garrCommandFromClient, 2))
                    If Not IsNothing(rowR) Then
                        subConfigure_Readers(intClientNowLoop, rowR)
                    End If

                Case 7
                    Dim rowR As DataRow = gdtReaders.Rows.Find(BitConverter.ToInt32(garrCommandFromClient, 2))
                    If Not IsNothing(rowR) Then
                        subCheckReaderOnline(intClientNowLoop, rowR)
                    End If

                Case 8
                    Dim rowR As DataRow = gdtReaders.Rows.Find(BitConverter.ToInt32(garrCommandFromClient, 2))
                    If Not IsNothing(rowR) Then
                        subRead_Properties_From_BiometryReader(intClientNowLoop, rowR)
                    End If


                Case 18
                    Dim rowR As DataRow = gdtReaders.Rows.Find(BitConverter.ToInt32(garrCommandFromClient, 2))
                    If Not IsNothing(rowR) Then
                        subCalibrateSensor(intClientNowLoop, rowR)
                    End If

                Case 44
                    ' intRecieveCommandFromClientX is a shared field. It first holds the reader
                    ' ID, then is reused as the copy-loop counter below, so afterwards it no
                    ' longer holds the ID.
                    intRecieveCommandFromClientX = BitConverter.ToInt32(garrCommandFromClient, 2)
                    Dim rowR As DataRow = gdtReaders.Rows.Find(intRecieveCommandFromClientX)
                    If Not (IsNothing(rowR)) Then
                        Dim intUser = BitConverter.ToInt32(garrCommandFromClient, 6)
                        ' The 4-byte value at byte 10 and the byte at 14 are not interpreted here.
                        ' They are echoed back so the client can match the reply to its request.
                        Dim intPrst = BitConverter.ToInt32(garrCommandFromClient, 10)
                        Dim bytNo = garrCommandFromClient(14)

                        ' On success the reply is 115, 86, the echoed value[4], the echoed byte,
                        ' glistInData(6), then 384 bytes from glistInData(7..390). If glistInData
                        ' holds fewer than 391 bytes, the index throws and the swallowed exception
                        ' means no reply is sent.
                        If fnGet_Template_By_Swipe(rowR, rowR("Portal")) Then
                            glistMessageForClient.Clear()
                            With glistMessageForClient
                                .Add(115)
                                .Add(86)
                                .AddRange(BitConverter.GetBytes(intPrst))
                                .Add(bytNo)
                                .Add(glistInData(6))
                                ' Runs 0 to 383 inclusive, which is 384 bytes, starting at offset
                                ' 7.
                                For intRecieveCommandFromClientX = 0 To 383
                                    .Add(glistInData(intRecieveCommandFromClientX + 7))
                                Next
                            End With
                        Else
                            ' The template could not be obtained, so the reply is 115, 87 with the
                            ' echoed value.
                            glistMessageForClient.Clear()
                            With glistMessageForClient
                                .Add(115)
                                .Add(87)
                                .AddRange(BitConverter.GetBytes(intPrst))
                            End With
                        End If

                    Else
                        ' For an unknown reader the same 115, 87 reply is used, but
                        ' Integer.MaxValue replaces the echoed value from byte 10.
                        glistMessageForClient.Clear()
                        With glistMessageForClient
                            .Add(115)
                            .Add(87)
                            .AddRange(BitConverter.GetBytes(Integer.MaxValue))
                        End With
                    End If
                    ' All three outcomes are sent only to the requesting client, not broadcast.
                    subSendEventToClient(intClientNowLoop)

                Case 48
                    subSearchDevices(intClientNowLoop, 4)

                Case 49
                    subReadersMemoryStatus(intClientNowLoop)

                Case 50
                    subDeleteAllFingers(stRecieveCommandFromClientX)

                Case 52
                    subUploadUsersToBiometryReader(stRecieveCommandFromClientX)

                Case 90
                    subUploadAllUsersToAllReaders(stRecieveCommandFromClientX)

                Case 56
                    subDeleteExpiredUsersFromReaders()

                Case 10
                    subSetKeylengthToAllReaders()

            End Select
        Catch ex As Exception

        End Try
    End Sub

#Region "Delete Reader"
    ''' <summary>
    ''' When the reader is missing, the error reply is sent only if at least one client is
    ''' connected. The deletion itself first drops queued tasks for the reader, then removes the
    ''' row, logs event 46002 and broadcasts the success.
    ''' </summary>
    Public Sub subDeleteReader(intReaderX As Integer, intClient As Integer)
#Region "Command Comments"
        ' Delete Reader
        ' Command: 4 3 READER ID [4][LSB..MSB]
        ' Response ->
        ' Server: 4 255 Client[4] ID[4][LSB..MSB] - Error - Reader ID does NOT exist
        ' Server: 4 3 Client[4] ID[4][LSB..MSB] - Success

#End Region
        Try
            Dim rowR As DataRow = gdtReaders.Rows.Find(intReaderX)
            If IsNothing(rowR) = True Then

                If glistClients.Count > 0 Then
                    glistMessageForClient.Clear()
                    glistMessageForClient.Add(4) '0 message number for module number
                    glistMessageForClient.Add(255) 'Error
                    glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator)) '2 client who sent the Command to Server
                    glistMessageForClient.AddRange(BitConverter.GetBytes(intReaderX)) '6 intReaderX
                    subSendEventToClient(intClient)

                End If
                Exit Sub
            Else
                Dim strName As String = rowR.Item("Name").ToString
                ' TReader is set just before RemoveAll. FindTaskByReader receives only a task, so
                ' this shared field is the only way the reader ID reaches it; the two lines must
                ' stay in this order.
                TReader = CInt(rowR.Item("RedBr"))
                ' Pending tasks are purged before the row is deleted, which also keeps them from
                ' outliving the reader.
                listPendingUpdates.RemoveAll(AddressOf FindTaskByReader)
                rowR.Delete()
                subDatabaseUpdate(gdtReaders, gaccdaReaders, gsqldaReaders)
                ' The operator for the log comes from glistClients(intClientNowLoop), not from the
                ' intClient parameter.
                subWriteSistemEvent(intReaderX, 46002, glistClients.Item(intClientNowLoop).Operrator, strName, glistClients.Item(intClientNowLoop).OperatorName)

                'Send message to All Clients for Deleted Reader
                If glistClients.Count > 0 Then
                    glistMessageForClient.Clear()
                    glistMessageForClient.Add(4) 'Module number
                    glistMessageForClient.Add(3) 'Command
                    glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                    glistMessageForClient.AddRange(BitConverter.GetBytes(intReaderX))
                    subSendEventToAllClients()
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Delete Expired Users from Reader"
    ''' <summary>
    ''' Expects a 4-byte reader count at byte 2 followed by that many 4-byte reader IDs. Each known
    ''' reader gets its expired users queued for removal. Unknown IDs are skipped without a reply.
    ''' </summary>
    Public Sub subDeleteExpiredUsersFromReaders()
#Region "Comments"
        'Command: 4 56 count of Readers as Integer[4] ReaderID [4]...[LSB..MSB]
        'Returns to client:  4 56 <byte> 255 - Expired Users deleted Ok <byte> 0 - Error, Reader ID [4][LSB..MSB]
#End Region
        Try
            Dim intCount As Integer = BitConverter.ToInt32(garrCommandFromClient, 2)
            If intCount > 0 Then
                Dim rowR As DataRow
                Dim blnOK As Boolean
                ' The bound is count*4 + 2. For a count of 2 it is 10, so i takes 6 and 10. For a
                ' count of 1 it is 6, so i takes only 6.
                For i = 6 To (intCount * 4) + 2 Step 4  '6..Next=10
                    ' intCount is reused to hold the current reader ID. The For bounds were
                    ' computed once on entry, so overwriting it does not change the number of
                    ' passes.
                    intCount = BitConverter.ToInt32(garrCommandFromClient, i)
                    rowR = gdtReaders.Rows.Find(intCount)
                    If Not IsNothing(rowR) Then
                        glistMessageForClient.Clear()
                        glistMessageForClient.Add(4)
                        glistMessageForClient.Add(56)
                        blnOK = fnDeleteExpiredUsersFromReader(rowR)
                        If (blnOK = True) Then
                            glistMessageForClient.Add(255)
                        Else
                            glistMessageForClient.Add(0)
                        End If

                        ' The status message is built for every known reader but sent only for
                        ' biometric-with-users types, with the reader's RedBr appended. Other
                        ' reader types get no reply.
                        If fnIsBiometryWithUsers(CInt(rowR("Type"))) Then
                            glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowR("RedBr")))) '4 .. 7
                            subSendEventToClient(intClientNowLoop)

                        End If

                    End If
                Next

            End If

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Scans every user in gdtUsers. For each one whose Stop is more than a day in the past,
    ''' pending tasks matching this reader and that user are removed. For biometric-with-users
    ''' readers, a DeleteIDFromBiometry task carrying the user's ID is then queued. Returns False on
    ''' any exception, and tasks queued before the failure stay in the list.
    ''' </summary>
    Public Function fnDeleteExpiredUsersFromReader(ByRef rowR As DataRow) As Boolean
        Try
            ' TReader, TUser and TID are shared fields set before RemoveAll, because
            ' FindTask_By_Reader_and_User_or_ID receives only a task.
            TReader = CInt(rowR("RedBr"))

            For Each rowU As DataRow In gdtUsers.Rows

                ' The comparison includes the time of day. A Stop 2 days ago qualifies, while one
                ' 12 hours ago does not. A DBNull Stop makes CDate throw, which ends the scan with
                ' False.
                If CDate(rowU("Stop")) < Now.AddDays(-1) Then
                    TUser = CUInt(rowU("RedBr"))
                    TID = CUInt(rowU("ID"))
                    ' The old tasks are removed for every reader type. Only biometric-with-users
                    ' readers get the new delete task queued in their place.
                    listPendingUpdates.RemoveAll(AddressOf FindTaskBy_Reader_and_User_or_ID)

                    If fnIsBiometryWithUsers(CInt(rowR("Type"))) = True Then
                        Dim tempPending As New stPendingUpdate
                        tempPending.Reader = TReader
                        tempPending.Task = Tasks.DeleteIDFromBiometry
                        tempPending.User_or_ID = TID
                        listPendingUpdates.Add(tempPending)
                    End If

                End If
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region

#End Region

#Region "Portal"
    ''' <summary>
    ''' Dispatches portal commands on byte 1 and reports errors under module 1. Delete reports to
    ''' clients itself, and the remaining codes are handed on with only the client index.
    ''' </summary>
    Public Sub subObrabotiPortal()
        Try

            Select Case garrCommandFromClient(1)
                Case 1 'ADD
                    byteServerresponse = fnPortalADD(garrCommandFromClient)
                    If Not byteServerresponse = 1 Then
                        subSendErrorMessageToClient(intClientNowLoop, 1, byteServerresponse)
                    End If
                Case 2 'EDIT
                    byteServerresponse = fnPortalCHANGE(garrCommandFromClient)
                    If Not (byteServerresponse = 2) Then
                        subSendErrorMessageToClient(intClientNowLoop, 1, byteServerresponse)
                    End If
                Case 3 'DELETE
                    subBrisiPortal(BitConverter.ToInt32(garrCommandFromClient, 2), intClientNowLoop)

                Case 59
                    subPortalsControllersOnlineStatus()
                Case 45
                    subSearchPortals(intClientNowLoop)

                Case 46
                    subReadPortalSettings(intClientNowLoop)
                Case 47
                    subSendPortalSettings(intClientNowLoop)
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Parses a new portal from the command. Byte 2 is the network flag. Bytes 3..6 hold the port
    ''' when networked; otherwise byte 7 holds the COM number and the port is "4001". Bytes 8..11
    ''' hold ResponseTime. Byte 12 is the name length, followed by UTF-8 name bytes and, for
    ''' networked portals, a length-prefixed IP. The portal is checked against glistPortals, saved,
    ''' added to the list, logged as event 30001 and broadcast.
    ''' </summary>
    Public Function fnPortalADD(arrPortal As Byte()) As Byte
        Try
            'Take Portal Form structure from Command
            Dim portal As New stPortal
            portal.Network = CBool(arrPortal(2))
            If portal.Network Then 'we have IP
                portal.Port = BitConverter.ToInt32(arrPortal, 3).ToString
                portal.Com = "COM1"
            Else 'we dont have IP
                ' A serial portal with byte 7 equal to 3 becomes "COM3".
                portal.Com = "COM" + arrPortal(7).ToString
                portal.Port = "4001"
            End If

            portal.ResponseTime = BitConverter.ToInt32(arrPortal, 8)

            'Take the Portal name
            Dim intLenData As Integer = 12
            Dim rawName() As Byte = New Byte(arrPortal(intLenData) - 1) {}
            For i = 0 To arrPortal(intLenData) - 1
                rawName(i) = arrPortal(i + intLenData + 1)
            Next
            portal.Name = System.Text.Encoding.UTF8.GetString(rawName)
            ' gstrPortalName is set before FindIndex because FindPortalBy_Name receives only a
            ' portal. The same pattern is used with gstrPortalIP below.
            gstrPortalName = portal.Name

            'Check if Portal name already exist in glistPortals
            If glistPortals.FindIndex(AddressOf FindPortalBy_Name) > -1 Then
                Return 252 'Portal with same Name already exist in List
            End If

            'Check if Portal IP address already exist in glistPortals
            If portal.Network = True Then
                ' Skips the name's length byte and its bytes to reach the IP length. For a 4-byte
                ' name this is 12 + 4 + 1 = 17.
                intLenData += arrPortal(intLenData) + 1
                Dim rawName2() As Byte = New Byte(arrPortal(intLenData) - 1) {}
                For i = 0 To arrPortal(intLenData) - 1
                    rawName2(i) = arrPortal(i + intLenData + 1)
                Next
                portal.IP = System.Text.Encoding.UTF8.GetString(rawName2)
                gstrPortalIP = portal.IP
                Dim intStList As Integer = glistPortals.FindIndex(AddressOf FindPortalByIP)
                If intStList > -1 Then
                    ' FindIndex returns the first portal with this IP, so only that portal's port
                    ' is compared. A match gives 246.
                    If glistPortals(intStList).Port = portal.Port Then
                        Return 246 'Protal with same IP and Port already exist
                    End If

                End If
            Else
                'Else New 6-22-2010-v1.7.91
                portal.IP = ""
                ' Among serial portals, an equal COM name is refused with 247. Networked portals
                ' all carry "COM1" and are not compared here.
                If glistPortals.Count > 0 Then
                    For i = 0 To glistPortals.Count - 1
                        If glistPortals(i).Network = portal.Network Then
                            If glistPortals(i).Com = portal.Com Then
                                'We have already Portal with same COM
                                Return 247 'Portal with same COM Port already exist in List thi Server
                            End If
                        End If
                    Next
                End If

            End If


            'zapisi vo dtPortals
            subSetdaPortals()
            ' A fresh table is filled through the portal adapters prepared by subSetdaPortals. The
            ' new row is added to this table and saved through the same adapters.
            Dim dtPortals As New DataTable
            subDatabaseFill(dtPortals, gaccdaPortals, gsqldaPortals)
            dtPortals.TableName = garrTableNames(3)
            Dim rowPortals As DataRow = dtPortals.NewRow
            rowPortals("Name") = portal.Name
            rowPortals("Network") = portal.Network
            rowPortals("Com") = portal.Com
            rowPortals("IP") = portal.IP
            rowPortals("Port") = portal.Port
            rowPortals("ResponseTime") = portal.ResponseTime

            dtPortals.Rows.Add(rowPortals)

            subDatabaseUpdate(dtPortals, gaccdaPortals, gsqldaPortals)
            ' The stored RedBr is read back by name, relying on the name check against
            ' glistPortals above. If no row matches, First throws and 253 is returned after the
            ' row has already been saved.
            portal.RedBr = CInt(dtPortals.Select("Name = '" + portal.Name.Replace("'", "''") + "'").First.Item("RedBr"))
            portal.strRedBr = CStr(portal.RedBr)

            'na kraj na prasanje, dodadi go i portalot vo listata
            glistPortals.Add(portal)
            subWriteSistemEvent(portal.RedBr, 30001, glistClients(intClientNowLoop).Operrator, portal.Name, glistClients(intClientNowLoop).OperatorName)

            'Send command to all Clients for this Add Portal 
            If glistClients.Count > 0 Then
                ' Broadcast layout: 1, 1, sender[4], new RedBr[4], bytes 2..11 echoed, the
                ' length-prefixed name, then a second length-prefixed field. That field is read
                ' for serial portals too, so a serial command must also carry its length byte, for
                ' example 0 for no IP.
                glistMessageForClient.Clear()
                glistMessageForClient.Add(1) 'Module number for Portal
                glistMessageForClient.Add(1) 'Command
                glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                glistMessageForClient.AddRange(BitConverter.GetBytes(portal.RedBr))
                glistMessageForClient.Add(arrPortal(2))
                glistMessageForClient.Add(arrPortal(3))
                glistMessageForClient.Add(arrPortal(4))
                glistMessageForClient.Add(arrPortal(5))
                glistMessageForClient.Add(arrPortal(6))
                glistMessageForClient.Add(arrPortal(7))
                glistMessageForClient.Add(arrPortal(8))
                glistMessageForClient.Add(arrPortal(9))
                glistMessageForClient.Add(arrPortal(10))
                glistMessageForClient.Add(arrPortal(11))
                intLenData = 12
                glistMessageForClient.Add(arrPortal(intLenData)) 'The Name length
                For i = 0 To arrPortal(intLenData) - 1
                    glistMessageForClient.Add(arrPortal(i + intLenData + 1)) 'The Name of Portal
                Next
                intLenData += arrPortal(intLenData) + 1
                glistMessageForClient.Add(arrPortal(intLenData))
                For i = 0 To arrPortal(intLenData) - 1
                    glistMessageForClient.Add(arrPortal(i + intLenData + 1))
                Next

                subSendEventToAllClients() 'ova e vikanje na potprogramata subSendEventToAllClients
                ' blnRestart is set and 1 returned only when clients are connected. With none,
                ' execution reaches the cleanup below and the function ends without a Return,
                ' yielding 0, the Byte default.
                blnRestart = True
                Return 1
            End If

            dtPortals = Nothing
            ' Only the adapter for the active database type is released, and only on the path with
            ' no connected clients.
            Select Case gstrDBType
                Case "Access"
                    gaccdaPortals = Nothing
                Case Else
                    gsqldaPortals = Nothing
            End Select
        Catch ex As Exception
            Return 253
        End Try
    End Function

#End Region


End Class
