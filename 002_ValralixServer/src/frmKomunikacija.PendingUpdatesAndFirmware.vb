' Drives maintenance of biometric readers: erasing fingerprints, queueing users for upload,
' working through that queue, keeping it on disk and sending firmware. The upload routines fill
' listPendingUpdates with one task per reader and user. subExecutePendingUpdate is called
' repeatedly and completes at most one of those tasks per call, while subSaveTasks and
' subLoadTasks keep the list between runs. Every exchange builds its frame in glistMessage, sends
' it with subSendCommand and then reads glistInData, and results reach all clients through
' glistMessageForClient. The search predicates take their criteria from the shared TReader, TUser
' and TID fields, which callers set first.
Imports Valralix_Server.modVarijabli
Imports Valralix_Server.modFunkcii
Imports Valralix_Server.modSearch
Imports Valralix_Server.modDatabase
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.IO
Imports System.IO.Ports
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports System.Threading


Partial Public Class frmKomunikacija
    Inherits Form


#Region "BIOMETRY"

    ''' <summary>
    ''' Erases the prints on the reader whose RedBr is a 32-bit integer at offset 2 of
    ''' garrCommandFromClient and broadcasts the result as event 4,50. For reader types 2, 3, 10,
    ''' 20, 28, 40 and 45 it then sends a second command with payload 1,0,77 and broadcasts 4,51. An
    ''' unknown reader or an unmatched portal does nothing, stX is not used, and any exception ends
    ''' the method silently.
    ''' </summary>
    Private Sub subDeleteAllFingers(ByRef stX As stClient)
        Try
            'check if this reader exists in database
            Dim intReader As Integer = BitConverter.ToInt32(garrCommandFromClient, 2)
            Dim RowFind As DataRow = gdtReaders.Rows.Find(intReader)
            If Not IsNothing(RowFind) Then
                ' TReader is the value FindTaskByReader compares with, so it must be set before
                ' RemoveAll. Dropping this reader's queued tasks keeps the executor from running
                ' them while its prints are erased.
                TReader = RowFind.Item("RedBr")
                'first stop all communication with this reader
                listPendingUpdates.RemoveAll(AddressOf FindTaskByReader)
                'find protal to which this reader is connected
                gintPortal = RowFind.Item("Portal")
                'check if portal is connected
                gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)

                ' A negative index means no portal matched, and no command or client event
                ' follows.
                If gintPortalConfig >= 0 Then
                    'deleting prints from reader
                    Dim intType As Integer = RowFind.Item("Type")

                    With glistMessage
                        ' Both buffers are emptied before building, so the length checks after
                        ' subSendCommand read only glistInData as it stands after this send.
                        glistInData.Clear()
                        .Clear()
                        ' Frame layout used throughout: address bytes from fnCalAddress, the
                        ' payload, and the fnCRC_EWS checksum over those. Then 33 is inserted at
                        ' the front and 10 appended, so the checksum never covers those two bytes.
                        .AddRange(fnCalAddress(RowFind.Item("Serial").ToString))
                        ' Stays 0 unless the type-specific reply check passes, so the client sees
                        ' 0 for failure or silence and 255 for success.
                        Dim bytResult As Byte = 0
                        ' DigitalPersona readers must answer with exactly one byte equal to 255.
                        ' Every other type counts as successful when exactly 21 bytes come back,
                        ' whatever their values.
                        If fnIsBiometryDigitalPersona(intType) Then
                            'BIOMETRY DIGITALPERSONA
                            .Add(1)
                            .Add(0)
                            .Add(28)

                            .AddRange(fnCRC_EWS(glistMessage))

                            .Insert(0, 33)
                            .Add(10)
                            ' The timeout is the portal's ResponseTime plus 3000.
                            subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 3000)
                            If glistInData.Count = 1 Then
                                If glistInData(0) = 255 Then
                                    bytResult = 255
                                End If
                            End If
                        Else
                            'MODMAN USB2 / USB 4 / anvilock
                            Dim arrToWrite() As Byte = {&HE, 0, &H15, &H40, &H17, 0, 0, 0, 0, 0, 0, 0, 0, 0, &H57, 10}
                            ' Fixed payload for all non-DigitalPersona types, placed between the
                            ' address and the checksum like any payload.
                            .AddRange(arrToWrite)
                            .AddRange(fnCRC_EWS(glistMessage))

                            .Insert(0, 33)
                            .Add(10)
                            subSendCommand(20, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 3000)
                            If glistInData.Count = 21 Then
                                bytResult = 255
                            End If

                        End If

                        ' The event is 11 bytes: 4, 50, the 4-byte operator id, the 4-byte reader
                        ' RedBr in machine byte order and the result. For example, operator 1,
                        ' reader 7 and success give 4,50,1,0,0,0,7,0,0,0,255 on a little-endian
                        ' machine.
                        glistMessageForClient.Clear()
                        glistMessageForClient.Add(4)
                        glistMessageForClient.Add(50)
                        glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                        glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(RowFind.Item("RedBr"))))
                        glistMessageForClient.Add(bytResult)
                        subSendEventToAllClients()

                        ' intType is the same value used for the DigitalPersona test above; other
                        ' types stop after the first event.
                        Select Case intType
                            Case 2, 3, 10, 20, 28, 40, 45
                                'resend data to reader
                                'get time to write to reader
                                .Clear()
                                glistInData.Clear()

                                .AddRange(fnCalAddress(RowFind.Item("Serial").ToString))
                                .Add(1)
                                .Add(0)
                                .Add(77)
                                .AddRange(fnCRC_EWS(glistMessage))

                                .Insert(0, 33)
                                .Add(10)

                                ' Timeout is ResponseTime plus 6000. The reply content is never
                                ' inspected, only whether anything arrived.
                                subSendCommand(20, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 6000)

                                ' Emptying the outgoing frame leaves glistInData untouched, and
                                ' the result byte below still reads it.
                                .Clear()

                                glistMessageForClient.Clear()
                                glistMessageForClient.Add(4)
                                glistMessageForClient.Add(51)
                                glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                                glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(RowFind.Item("RedBr"))))
                                ' Any reply at all is reported as 255; no reply is reported as 0.
                                If glistInData.Count = 0 Then
                                    glistMessageForClient.Add(0)
                                Else
                                    glistMessageForClient.Add(255)
                                End If
                                subSendEventToAllClients()

                        End Select

                    End With
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole queue. All pending tasks for every reader are discarded, then one
    ''' AddUserToBiometry task is queued per eligible reader and user, reader by reader in
    ''' gdtReaders order. Nothing is sent to readers here, since subExecutePendingUpdate performs
    ''' the uploads later; stX is not used.
    ''' </summary>
    Private Sub subUploadAllUsersToAllReaders(ByRef stX As stClient)
        'upload user to all readers
        Dim rowTemp As DataRow

        Try
            ' Clearing first also drops any queued delete tasks, not only earlier add tasks.
            listPendingUpdates.Clear()

            For Each rowprocessing As DataRow In gdtReaders.Rows
                ' Readers whose type fails fnIsBiometryWithUsers get neither tasks nor a client
                ' event.
                If fnIsBiometryWithUsers(rowprocessing.Item("Type")) Then

                    TReader = rowprocessing.Item("RedBr")

                    For Each rowReader As DataRow In gdtUsers.Rows
                        Dim blnAdd As Boolean = False
                        ' The cut-off is one day before now, so a user whose Stop passed less than
                        ' 24 hours ago is still queued. For example, at 10:00 a user stopping at
                        ' 12:00 yesterday is kept, and one stopping at 09:00 yesterday is not.
                        If CDate(rowReader.Item("Stop")) > Now.AddDays(-1) Then
                            'check if user has access to reader
                            rowTemp = gdtAL.Rows.Find(CInt(rowReader.Item("AccessLevel")))
                            ' Access level 2 never gets a task and level 1 always does, provided
                            ' the level exists in gdtAL. Any other level depends on its Tabela
                            ' list.
                            If Not rowTemp Is Nothing And Not CInt(rowReader.Item("AccessLevel")) = 2 Then
                                If CInt(rowReader.Item("AccessLevel")) = 1 Then
                                    blnAdd = True
                                ElseIf rowTemp.Item("Tabela").ToString.Length > 0 Then
                                    'create array from db fields for every reader
                                    Dim arrAccessReaders() As Integer = Array.ConvertAll(Split(rowTemp.Item("Tabela").ToString, ","), AddressOf ConvertStringToInt)
                                    ' Tabela is a comma-separated list of reader RedBr values. For
                                    ' example, Tabela "3,7,12" grants reader 7, so the user is
                                    ' queued for it. The loop counter is a shared field, not a
                                    ' local.
                                    For intUploadUsersToBiometryReaderY = 0 To arrAccessReaders.Count - 1
                                        If arrAccessReaders(intUploadUsersToBiometryReaderY) = TReader Then
                                            'user has access to this reader, so add to the list for processing
                                            blnAdd = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                        ' Users failing any check are left out, and no delete task is queued for
                        ' them.
                        If blnAdd Then
                            Dim row As New stPendingUpdate
                            row.Reader = TReader
                            row.Task = Tasks.AddUserToBiometry
                            ' For add tasks User_or_ID holds the user's RedBr, which the executor
                            ' later looks up in gdtUsers.
                            row.User_or_ID = rowReader.Item("RedBr")
                            listPendingUpdates.Add(row)
                        End If
                    Next

                    'inform all clients about action
                    glistMessageForClient.Clear()
                    ' Event 4,52 with operator id and reader RedBr goes out once per reader,
                    ' before any upload has happened.
                    glistMessageForClient.Add(4)
                    glistMessageForClient.Add(52)

                    glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                    glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowprocessing.Item("RedBr"))))
                    subSendEventToAllClients()
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same eligibility rules as subUploadAllUsersToAllReaders, but only to the reader
    ''' whose RedBr is at offset 2 of garrCommandFromClient. Only that reader's queued tasks are
    ''' removed first, so other readers' tasks stay, and the new ones are appended after them. An
    ''' unknown reader does nothing and sends no event.
    ''' </summary>
    Private Sub subUploadUsersToBiometryReader(ByRef stX As stClient)
        'upload user to all readers
        Dim rowTemp As DataRow
        Try
            intUploadUsersToBiometryReaderX = BitConverter.ToInt32(garrCommandFromClient, 2)
            Dim RowFindReader As DataRow = gdtReaders.Rows.Find(intUploadUsersToBiometryReaderX)
            If Not IsNothing(RowFindReader) Then
                ' Must precede RemoveAll, because FindTaskByReader compares against TReader.
                TReader = RowFindReader.Item("RedBr")
                'stop all pending operation for this particular reader
                listPendingUpdates.RemoveAll(AddressOf FindTaskByReader)

                'write user to selected reader - either to add or remove
                For Each rowReader As DataRow In gdtUsers.Rows
                    Dim blnAdd As Boolean = False
                    ' Same one-day grace on the Stop date as the all-readers upload.
                    If CDate(rowReader.Item("Stop")) > Now.AddDays(-1) Then
                        'check if user has access to reader
                        rowTemp = gdtAL.Rows.Find(CInt(rowReader.Item("AccessLevel")))
                        If Not rowTemp Is Nothing And Not CInt(rowReader.Item("AccessLevel")) = 2 Then
                            If CInt(rowReader.Item("AccessLevel")) = 1 Then
                                blnAdd = True
                            ElseIf rowTemp.Item("Tabela").ToString.Length > 0 Then
                                'create array from db fields for every reader
                                Dim arrAccessReaders() As Integer = Array.ConvertAll(Split(rowTemp.Item("Tabela").ToString, ","), AddressOf ConvertStringToInt)
                                For intUploadUsersToBiometryReaderY = 0 To arrAccessReaders.Count - 1
                                    If arrAccessReaders(intUploadUsersToBiometryReaderY) = TReader Then
                                        'user has access to this reader, so add to the list for processing
                                        blnAdd = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If
                    If blnAdd Then
                        Dim row As New stPendingUpdate
                        row.Reader = TReader
                        row.Task = Tasks.AddUserToBiometry
                        row.User_or_ID = rowReader.Item("RedBr")
                        listPendingUpdates.Add(row)
                    End If
                Next

                'inform all clients about action
                glistMessageForClient.Clear()
                ' Clients get 4,52 with operator id and reader RedBr as soon as the tasks are
                ' queued.
                glistMessageForClient.Add(4)
                glistMessageForClient.Add(52)

                glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(RowFindReader.Item("RedBr"))))
                subSendEventToAllClients()

            End If

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Visits the queue round-robin from intCurrentUpdate and completes at most one task per call.
    ''' A pass ends when a task succeeds or the index returns to 0. Tasks whose reader, portal or
    ''' user no longer exists, and unknown task kinds, are dropped on the way. A failure marks the
    ''' reader's LastTimeFailed and sets the one shared retry time, and until that time passes every
    ''' flagged reader is skipped.
    ''' </summary>
    Public Sub subExecutePendingUpdate()
        Try
            If listPendingUpdates.Count = 0 Then
                Exit Sub
            Else
                ' intCurrentUpdate persists between calls while the queue may have shrunk or been
                ' replaced, so it is reset to 0 when out of range.
                If intCurrentUpdate > listPendingUpdates.Count - 1 Then intCurrentUpdate = 0
            End If

            Dim blnExecuted As Boolean
            Do
                rowReaderTask = gdtReaders.Rows.Find(listPendingUpdates(intCurrentUpdate).Reader)
                ' After RemoveAt the same index already points at the next task, so it is not
                ' advanced.
                If IsNothing(rowReaderTask) Then
                    'problem -> maybe this task is deleted
                    listPendingUpdates.RemoveAt(intCurrentUpdate)
                Else
                    ' The failure mark lives on each reader's DataRow, while
                    ' lngLastTimeFailedBiometry is a single time for all readers.
                    blnBiometryLastUpdateFailed = rowReaderTask.Item("LastTimeFailed")
                    If (blnBiometryLastUpdateFailed = False) OrElse (blnBiometryLastUpdateFailed = True AndAlso Now.Ticks > lngLastTimeFailedBiometry) Then
                        'find portal to which reader is connected
                        gintPortal = rowReaderTask.Item("Portal")
                        ' gintPortal is assigned from the reader row just before this lookup, and
                        ' intPortalTask holds the index for the rest of the task.
                        intPortalTask = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)

                        If intPortalTask < 0 Then
                            'problem -> power failure? stop this task, because reader is not found -> will be restored when system restarts
                            listPendingUpdates.RemoveAt(intCurrentUpdate)
                        Else
                            ' A known but disconnected portal gets no failure mark, and its tasks
                            ' stay queued and are skipped.
                            If glistPortals(intPortalTask).Connected Then
                                Select Case listPendingUpdates(intCurrentUpdate).Task
                                    Case Tasks.AddUserToBiometry
                                        'upload user
                                        Dim row As DataRow = gdtUsers.Rows.Find(CInt(listPendingUpdates(intCurrentUpdate).User_or_ID))
                                        ' A user missing from gdtUsers means the task can never
                                        ' succeed, so it is dropped.
                                        If IsNothing(row) Then
                                            listPendingUpdates.RemoveAt(intCurrentUpdate)
                                        Else
                                            ' On success the reader's failure mark is cleared, so
                                            ' its remaining tasks no longer wait for the retry
                                            ' time.
                                            If fnAddUserToReader(row, rowReaderTask) Then
                                                'success, so remove this task from the list
                                                If blnBiometryLastUpdateFailed Then
                                                    rowReaderTask.Item("LastTimeFailed") = False
                                                End If
                                                listPendingUpdates.RemoveAt(intCurrentUpdate)
                                                blnExecuted = True
                                            Else
                                                'failed -> keep on list and move to next task 
                                                If blnBiometryLastUpdateFailed = False Then
                                                    rowReaderTask.Item("LastTimeFailed") = True
                                                End If
                                                ' The retry time is now plus
                                                ' lngRetryTimeForBiometryUpdate in 100 ns ticks. For
                                                ' example, 300000000 ticks delays retries by 30
                                                ' seconds.
                                                lngLastTimeFailedBiometry = Now.Ticks + lngRetryTimeForBiometryUpdate
                                                ' Jumps past this reader's consecutive tasks so one
                                                ' failing reader does not hold up the others; the
                                                ' upload methods add each reader's tasks together.
                                                intCurrentUpdate = FindTask_NextValidTask(listPendingUpdates(intCurrentUpdate).Reader, intCurrentUpdate)
                                            End If
                                        End If
                                    ' For delete tasks User_or_ID is the id handed to
                                    ' fnDeleteIDFromReader, and success and failure are handled as
                                    ' in the add case.
                                    Case Tasks.DeleteIDFromBiometry
                                        'delete user
                                        If fnDeleteIDFromReader(rowReaderTask, listPendingUpdates(intCurrentUpdate).User_or_ID) Then
                                            If blnBiometryLastUpdateFailed Then
                                                rowReaderTask.Item("LastTimeFailed") = False
                                            End If
                                            listPendingUpdates.RemoveAt(intCurrentUpdate)
                                            blnExecuted = True
                                        Else
                                            'failed -> keep on list and move to next task 
                                            If blnBiometryLastUpdateFailed = False Then
                                                rowReaderTask.Item("LastTimeFailed") = True
                                            End If
                                            lngLastTimeFailedBiometry = Now.Ticks + lngRetryTimeForBiometryUpdate
                                            intCurrentUpdate = FindTask_NextValidTask(listPendingUpdates(intCurrentUpdate).Reader, intCurrentUpdate)
                                        End If
                                    Case Else
                                        listPendingUpdates.RemoveAt(intCurrentUpdate)
                                End Select
                            Else
                                intCurrentUpdate = FindTask_NextValidTask(listPendingUpdates(intCurrentUpdate).Reader, intCurrentUpdate)
                            End If
                        End If
                    Else
                        intCurrentUpdate = FindTask_NextValidTask(listPendingUpdates(intCurrentUpdate).Reader, intCurrentUpdate)
                    End If
                End If

                ' FindTask_NextValidTask can return Count, which this wraps to 0. Because the loop
                ' stops whenever the index is 0, removing the task at index 0 also ends the call.
                If intCurrentUpdate > listPendingUpdates.Count - 1 Then intCurrentUpdate = 0
            Loop Until blnExecuted Or intCurrentUpdate = 0

        Catch ex As Exception
            ' On an exception the current task is skipped one position, not removed, so a later
            ' call retries it.
            intCurrentUpdate += 1
            If intCurrentUpdate > listPendingUpdates.Count - 1 Then intCurrentUpdate = 0
        End Try
    End Sub

    ''' <summary>
    ''' Writes the queue to Tasks.tsk in the application folder with BinaryFormatter. When the queue
    ''' is empty it deletes that file instead, so subLoadTasks cannot bring back old tasks. Errors
    ''' are swallowed.
    ''' </summary>
    Public Sub subSaveTasks()
        'serialise the list
        Try
            Dim strFile As String
            strFile = My.Application.Info.DirectoryPath & "\Tasks.tsk"
            If listPendingUpdates.Count = 0 Then
                If IO.File.Exists(strFile) Then
                    'no unprocessed tasks
                    IO.File.Delete(strFile)
                End If
            Else
                ' FileMode.Create replaces any existing file, so it holds only the latest queue.
                Using fileOutput As New FileStream(strFile, FileMode.Create)
                    Dim formatter As New BinaryFormatter
                    formatter.Serialize(fileOutput, listPendingUpdates)
                End Using
            End If
        Catch ex As Exception
        Finally
            ' A forced full collection follows every save attempt, successful or not.
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces listPendingUpdates with the queue stored in Tasks.tsk when that file exists. With
    ''' no file, or on any read or type error, the current queue stays as it was, and the file is
    ''' not deleted after loading.
    ''' </summary>
    Public Sub subLoadTasks()
        Try
            Dim strFile As String
            strFile = My.Application.Info.DirectoryPath & "\Tasks.tsk"
            If IO.File.Exists(strFile) Then
                'if unprocessed tasks are avaiable, load them
                Using fileOutput As New FileStream(strFile, FileMode.Open)
                    Dim formatter As New BinaryFormatter
                    ' With this binder, a stream naming any type other than the task list and its
                    ' items throws, and the Catch below absorbs that.
                    formatter.Binder = New TaskFileBinder
                    ' The assignment happens only after Deserialize returns, so a failed read
                    ' never replaces the queue.
                    listPendingUpdates = formatter.Deserialize(fileOutput)
                    formatter = Nothing
                End Using
            End If
        Catch ex As Exception
        Finally
            GC.Collect()
        End Try
    End Sub

    'only the task list and its items may be read back from the task file
    Private NotInheritable Class TaskFileBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Resolves exactly three names: the task item, its array (List(Of T) stores items in an
        ''' array) and the generic list. assemblyName is ignored, and every other name throws.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim strItem As String = GetType(stPendingUpdate).FullName
            If typeName = strItem Then Return GetType(stPendingUpdate)
            If typeName = strItem & "[]" Then Return GetType(stPendingUpdate())
            ' A serialized generic list name embeds its type argument's assembly-qualified name in
            ' double brackets, so only the prefix up to the item name and its comma is compared.
            If typeName.StartsWith("System.Collections.Generic.List`1[[" & strItem & ",") Then Return GetType(List(Of stPendingUpdate))
            Throw New SerializationException("Unexpected type in task file: " & typeName)
        End Function
    End Class

    ''' <summary>
    ''' Matches add tasks whose User_or_ID equals TUser and delete tasks whose User_or_ID equals
    ''' TID, on any reader. List searches pass only the item, so TUser and TID must be set
    ''' beforehand.
    ''' </summary>
    Private Function FindTaskByID_or_User(ByVal s As stPendingUpdate) As Boolean
        If s.Task = Tasks.AddUserToBiometry Then
            If s.User_or_ID = TUser Then Return True
        End If

        If s.Task = Tasks.DeleteIDFromBiometry Then
            If s.User_or_ID = TID Then Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Matches every task of either kind for the reader in TReader.
    ''' </summary>
    Private Function FindTaskByReader(ByVal s As stPendingUpdate) As Boolean
        Return s.Reader = TReader
    End Function

    ''' <summary>
    ''' Same as FindTaskByID_or_User, but the task's reader must also equal TReader.
    ''' </summary>
    Private Function FindTaskBy_Reader_and_User_or_ID(ByVal s As stPendingUpdate) As Boolean
        If (s.User_or_ID = TUser AndAlso s.Task = Tasks.AddUserToBiometry AndAlso s.Reader = TReader) OrElse
            (s.User_or_ID = TID AndAlso s.Task = Tasks.DeleteIDFromBiometry AndAlso s.Reader = TReader) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Does not check the task kind, so a delete task whose id equals TUser on that reader matches
    ''' too.
    ''' </summary>
    Private Function FindTaskBy_Reader_and_User(ByVal s As stPendingUpdate) As Boolean
        If s.User_or_ID = TUser AndAlso s.Reader = TReader Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the index of the first later task whose reader differs from intRedBrOfItem. When the
    ''' current task is last it returns 0. When only same-reader tasks follow, the loop leaves
    ''' intCurr at Count and that is returned for the caller to wrap. For example, readers [5,5,8]
    ''' from index 0 give 2, and [5,5,5] give 3.
    ''' </summary>
    Private Function FindTask_NextValidTask(ByRef intRedBrOfItem As Integer, ByVal intCurrentPendingUpdate As Integer) As Integer

        'finds the first task in the list for unfinished updates which has different reader

        Dim intCurr As Integer

        'first check if this is last item in the list
        intCurr = intCurrentPendingUpdate + 1

        If intCurrentPendingUpdate = listPendingUpdates.Count - 1 Then
            Return 0
        Else
            Try
                For intCurr = intCurrentPendingUpdate + 1 To listPendingUpdates.Count - 1
                    If Not intRedBrOfItem = listPendingUpdates.Item(intCurr).Reader Then
                        Return intCurr
                    End If
                Next
                Return intCurr
            Catch ex As Exception
                ' Returns one past the position the scan reached when it fails.
                Return intCurr + 1
            End Try
        End If

    End Function

    ''' <summary>
    ''' Sends a firmware image through one portal in three stages. First a header frame carries the
    ''' image's first 16 bytes, then 64-byte data rows, then an init frame followed by up to 60
    ''' polls about a second apart. Returns 255 only if glistInData holds 10 bytes at the end, else
    ''' 0. ProductType 1 addresses the portal itself as 0,250,250 with DeviceRedBr as its number;
    ''' any other value treats DeviceRedBr as a reader RedBr.
    ''' </summary>
    Private Function fnFirmwareUpdate(ByRef ProductType As Byte, ByRef DeviceRedBr As Integer, ByRef arrFirmware As Byte()) As Byte
        'write new firmware to reader
        Dim bytResponse As Byte = 0
        Try
            'first row contains serial, type,/ version, next id is RedBr - max length 256 fields (16 + 64 for rows for hex -> 60)
            Dim irow, i As Integer
            Dim stmp(2) As Byte
            ' Assumes 16 header bytes plus whole 64-byte rows. For example, 656 bytes gives
            ' (656-16)/64-1 = 9, so rows 0 to 9 are sent.
            Dim intRowMax As Integer = (arrFirmware.GetLength(0) - 16) / 64 - 1
            Select Case ProductType
                Case 1
                    stmp = {0, 250, 250}
                    'write to pc
                    gintPortal = DeviceRedBr
                Case Else
                    'find reader
                    Dim rowTask As DataRow
                    rowTask = gdtReaders.Rows.Find(DeviceRedBr)
                    ' Only three address bytes are kept, and every frame below reuses them. A
                    ' missing reader row throws here, giving 0.
                    Array.Copy(fnCalAddress(rowTask("Serial").ToString), stmp, 3)
                    gintPortal = rowTask("Portal")
            End Select
            ' When no portal matches, nothing is sent and 0 is returned.
            gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)

            ' read version number
            If gintPortalConfig > -1 Then
                With glistMessage
                    .Clear()
                    .AddRange(stmp)
                    .Add(17)
                    .Add(0)
                    .Add(100) 'answer OK

                    For irow = 0 To 15
                        .Add(arrFirmware(irow))
                    Next

                    .AddRange(fnCRC_EWS(glistMessage))
                    .Insert(0, 33)
                    .Add(10)
                    glistInData.Clear()
                    ' -1 marks that no row loop completed if the header is rejected.
                    irow = -1

                    ' Data rows go out only if the header is answered by exactly one byte, 255.
                    subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime)
                    If glistInData.Count = 1 Then
                        If glistInData(0) = 255 Then
                            'start sending data here
                            'version ok here
                            For irow = 0 To intRowMax
                                .Clear()
                                .AddRange(stmp)
                                .Add(65)
                                .Add(0)
                                .Add(101)

                                For i = 1 To 64
                                    ' Row irow carries image bytes 16+irow*64 through 79+irow*64;
                                    ' for example, row 2 sends bytes 144 to 207.
                                    .Add(arrFirmware(15 + i + irow * 64))
                                Next
                                .AddRange(fnCRC_EWS(glistMessage))
                                .Insert(0, 33)
                                .Add(10)
                                glistInData.Clear()

                                Thread.Sleep(1)
                                'send message, wait for answer
                                subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime)
                                ' Each row must get a reply starting with 255. Silence or any
                                ' other first byte stops the upload and leaves irow at the failed
                                ' row.
                                If glistInData.Count > 0 Then
                                    If glistInData(0) <> 255 Then Exit For
                                Else
                                    Exit For
                                End If

                            Next

                        End If
                    End If

                    ' This frame is only 0 followed by the three address bytes, with no 33,
                    ' checksum or 10. It is sent even after a rejected header or row.
                    .Clear()
                    .Add(0)
                    .AddRange(stmp)

                    glistInData.Clear()
                    'start init here
                    Thread.Sleep(1000)
                    subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime)
                    ' Polling happens only if this frame gets a single 255 and every row was
                    ' acknowledged.
                    If glistInData.Count = 1 Then
                        If glistInData(0) = 255 Then
                            ' A row loop that ran to the end leaves irow at intRowMax + 1. An Exit
                            ' For leaves it at or below intRowMax, and a rejected header at -1.
                            If irow > intRowMax Then
                                'wait for init status - maximum 60 seconds
                                glistInData.Clear()
                                ' Each round waits about a second, then resends the same frame,
                                ' stopping at the first 10-byte reply.
                                For irow = 1 To 60
                                    tmrEWSWaitForResponse.Interval = 1000
                                    ' The wait loop below runs until the timer is disabled again,
                                    ' with DoEvents keeping the form's messages, including the
                                    ' timer's Tick, processed.
                                    tmrEWSWaitForResponse.Enabled = True

                                    ' loop until condition satisfied
                                    Do
                                        Thread.Sleep(1)
                                        Application.DoEvents()
                                    Loop While tmrEWSWaitForResponse.Enabled

                                    subSendCommand(10, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime)
                                    If glistInData.Count = 10 Then
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' Only the length of glistInData decides success; the 10 bytes themselves are
                    ' not checked.
                    If glistInData.Count = 10 Then
                        bytResponse = 255
                    End If
                End With
            End If
        Catch ex As Exception
            bytResponse = 0
        End Try
        Return bytResponse
    End Function

#End Region

End Class
