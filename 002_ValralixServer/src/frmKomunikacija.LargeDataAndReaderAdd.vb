Imports System.Threading
Imports System.IO
Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Text
Imports System.Timers
Imports System.Security.Cryptography
Imports System.Windows

Partial Public Class frmKomunikacija
    Inherits Form


    ''' <summary>
    ''' Accepts at most one pending client per call and runs the login handshake on it. The frame is
    ''' byte 33, an Int32 length, that many encrypted bytes, then byte 10. After decryption the
    ''' payload must start with 0, 28. The reply is 13 on a major-version mismatch, 12 on a bad name
    ''' or password, 11 when the operator is already connected from another PC, or 10 with the
    ''' session key. Every path that does not reach the Return after logging ends at L1, which
    ''' closes whatever was opened.
    ''' </summary>
    Private Sub subCheckPendingConnections()
        ' Any runtime error during the handshake jumps straight to the cleanup at L1, so a
        ' half-opened client is closed rather than leaked.
        On Error GoTo L1

        ' When no listener is pending, the For ends with intTCPIndex equal to Count. For example,
        ' two idle listeners leave it at 2, which the check below turns into an early return.
        For intTCPIndex = 0 To glist_TCPListeners.Count - 1 Step 1
            If glist_TCPListeners.Item(intTCPIndex).Pending Then
                Exit For
            End If
        Next
        If intTCPIndex >= glist_TCPListeners.Count Then
            Return
        End If

        ' intTCPIndex is also used later to pick the paired large-data listener, so the two
        ' listener lists are expected to line up index by index.
        tcpListenerX = glist_TCPListeners.Item(intTCPIndex)
        stTCPX = New modVarijabli.stClient
        stTCPX.tcpclient = tcpListenerX.AcceptTcpClient

        stTCPX.stream = stTCPX.tcpclient.GetStream()
        stTCPX.stream.ReadTimeout = 3000
        stTCPX.stream.WriteTimeout = 2000
        stTCPX.tcpclient.ReceiveBufferSize = 1024 * 1024  '1M size
        ' tmrPendingConnectionWait serves as a deadline: the wait loops only test its Enabled
        ' flag, so they end when data arrives or when the timer is no longer enabled.
        tmrPendingConnectionWait.Interval = 3000
        tmrPendingConnectionWait.Enabled = True
        ' Waits for more than 4 buffered bytes, enough for the start byte and the 4-byte length.
        ' DoEvents keeps the form responsive while it polls.
        Do
            Thread.Sleep(1)
            Application.DoEvents()
        Loop While stTCPX.tcpclient.Available <= 4 AndAlso tmrPendingConnectionWait.Enabled = True
        tmrPendingConnectionWait.Enabled = False
        ' The wait ended on the deadline rather than on data, so the connection is dropped.
        If stTCPX.tcpclient.Available <= 4 Then
            GoTo L1
        End If

        ' A first byte other than 33 skips every block below and falls through into the cleanup at
        ' L1.
        If stTCPX.stream.ReadByte() = 33 Then
            stTCPX.stream.Read(arrMessageLength, 0, 4)
            intMessageLength = BitConverter.ToInt32(arrMessageLength, 0)
            ' A zero or negative length is rejected here, before it is used to size the receive
            ' array.
            If intMessageLength <= 0 Then
                GoTo L1
            End If
            tmrPendingConnectionWait.Enabled = True
            ' Waits for more than intMessageLength bytes, so the encrypted payload and the
            ' trailing byte 10 are both buffered before reading.
            Do
                Thread.Sleep(1)
                Application.DoEvents()
            Loop While stTCPX.tcpclient.Available <= intMessageLength AndAlso tmrPendingConnectionWait.Enabled = True
            tmrPendingConnectionWait.Enabled = False
            If stTCPX.tcpclient.Available <= intMessageLength Then
                GoTo L1
            End If
            Dim arrMessageValues(intMessageLength - 1) As Byte
            stTCPX.stream.Read(arrMessageValues, 0, intMessageLength)

            ' The payload is accepted only if the byte right after it is 10. Otherwise control
            ' falls through to the cleanup.
            If stTCPX.stream.ReadByte() = 10 Then

                Dim arrDataTemp() As Byte
                ' The login is decrypted with the predefined key because the client has no session
                ' key yet. The session key is handed out in the accept reply below.
                arrDataTemp = fnDecrypt(arrMessageValues, AES_KEY_Predefined)

                ' After the 0, 28 header come three strings, each stored as a one-byte length
                ' followed by UTF-8 bytes. For example, with a name of 2 bytes, intIndex moves
                ' from 2 to 2+2+1 = 5, which is the password's length byte.
                If arrDataTemp(0) = 0 AndAlso arrDataTemp(1) = 28 Then
                    Dim intIndex As Integer = 2
                    Dim strOperatorName As String = ""
                    ' A length byte of 0 gives an empty array and an empty string. Each string is
                    ' limited to 255 bytes by its one-byte length.
                    Dim arrOperatorName(arrDataTemp(intIndex) - 1) As Byte
                    For intSendEventsToClientsX = 0 To arrDataTemp(intIndex) - 1 Step 1
                        arrOperatorName(intSendEventsToClientsX) = arrDataTemp(intSendEventsToClientsX + intIndex + 1)
                    Next
                    strOperatorName = System.Text.Encoding.UTF8.GetString(arrOperatorName)
                    intIndex = intIndex + arrDataTemp(intIndex) + 1

                    Dim strPassword As String = ""
                    Dim arrPassword(arrDataTemp(intIndex) - 1) As Byte
                    For intSendEventsToClientsX = 0 To arrDataTemp(intIndex) - 1 Step 1
                        arrPassword(intSendEventsToClientsX) = arrDataTemp(intSendEventsToClientsX + intIndex + 1)
                    Next
                    strPassword = System.Text.Encoding.UTF8.GetString(arrPassword)
                    intIndex = intIndex + arrDataTemp(intIndex) + 1

                    Dim strPCName As String = ""
                    Dim arrPCName(arrDataTemp(intIndex) - 1) As Byte
                    For intSendEventsToClientsX = 0 To arrDataTemp(intIndex) - 1 Step 1
                        arrPCName(intSendEventsToClientsX) = arrDataTemp(intSendEventsToClientsX + intIndex + 1)
                    Next
                    strPCName = System.Text.Encoding.UTF8.GetString(arrPCName)
                    intIndex = intIndex + arrDataTemp(intIndex) + 1

                    ' The client version takes four single bytes, so each part of the version is 0
                    ' to 255.
                    Dim cVersion As New System.Version(arrDataTemp(intIndex), arrDataTemp(intIndex + 1), arrDataTemp(intIndex + 2), arrDataTemp(intIndex + 3))

                    ' Only the major version must match. The client is told the server's full
                    ' version in reply 0, 13 and is then disconnected at L1.
                    If My.Application.Info.Version.Major <> cVersion.Major Then
                        listMessageForConnections.Clear()
                        listMessageForConnections.Add(0)
                        listMessageForConnections.Add(13)
                        listMessageForConnections.Add(My.Application.Info.Version.Major)
                        listMessageForConnections.Add(My.Application.Info.Version.Minor)
                        listMessageForConnections.Add(My.Application.Info.Version.Build)
                        listMessageForConnections.Add(My.Application.Info.Version.Revision)
                        listMessageForConnections = fnCreateMessage(listMessageForConnections, AES_KEY_Predefined)
                        stTCPX.stream.Write(listMessageForConnections.ToArray, 0, listMessageForConnections.Count)


                        GoTo L1
                    End If

                    intSendEventsToClientsX = BitConverter.ToInt32(arrDataTemp, intIndex + 4)
                    Dim currentClient = CType(stTCPX.tcpclient.Client.RemoteEndPoint, System.Net.IPEndPoint)
                    ' With CaseSensitive set, both the name and the password must match with the
                    ' exact letter case in the Select filter.
                    gdtOperators.CaseSensitive = True
                    ' Single quotes are doubled so that the name and password stay inside the
                    ' filter's string literals.
                    Dim drFind As DataRow = gdtOperators.Select("Name = '" & strOperatorName.Replace("'", "''") & "' AND Lozinka = '" & strPassword.Replace("'", "''") & "'").FirstOrDefault
                    ' If no operator row matches both name and password, reply 0, 12 is sent and
                    ' the connection is closed.
                    If IsNothing(drFind) Then
                        listMessageForConnections.Clear()
                        listMessageForConnections.Add(0)
                        listMessageForConnections.Add(12)
                        listMessageForConnections = fnCreateMessage(listMessageForConnections, AES_KEY_Predefined)
                        stTCPX.stream.Write(listMessageForConnections.ToArray, 0, listMessageForConnections.Count)

                        GoTo L1
                    End If

                    ' Looks for an existing session of the same operator, compared by RedBr. Only
                    ' the first match is handled, because of the Exit For.
                    For intSendEventsToClientsX = 0 To glistClients.Count - 1 Step 1
                        Dim tcpdata = glistClients.Item(intSendEventsToClientsX)
                        If tcpdata.Operrator = CInt(drFind.Item("RedBr")) Then
                            ' A login from a different PC is refused with reply 0, 11, and the
                            ' existing session is kept. A login from the same PC replaces the old
                            ' session: its four handles are closed and its entry is removed.
                            If tcpdata.PCName <> strPCName Then
                                listMessageForConnections.Clear()
                                listMessageForConnections.Add(0)
                                listMessageForConnections.Add(11)
                                listMessageForConnections = fnCreateMessage(listMessageForConnections, AES_KEY_Predefined)
                                stTCPX.stream.Write(listMessageForConnections.ToArray, 0, listMessageForConnections.Count)
                                GoTo L1
                            Else
                                If IsNothing(tcpdata.stream) = False Then
                                    tcpdata.stream.Close()
                                    tcpdata.stream = Nothing
                                End If
                                If IsNothing(tcpdata.tcpclient) = False Then
                                    tcpdata.tcpclient.Close()
                                    tcpdata.tcpclient = Nothing
                                End If
                                If IsNothing(tcpdata.streamLargeData) = False Then
                                    tcpdata.streamLargeData.Close()
                                    tcpdata.streamLargeData = Nothing
                                End If
                                If IsNothing(tcpdata.tcpclientLargeData) = False Then
                                    tcpdata.tcpclientLargeData.Close()
                                    tcpdata.tcpclientLargeData = Nothing
                                End If
                                tcpdata = Nothing
                                glistClients.Item(intSendEventsToClientsX) = tcpdata
                                glistClients.RemoveAt(intSendEventsToClientsX)
                            End If
                            Exit For
                        End If
                    Next

                    ' The session fields are filled only after every check above has passed.
                    stTCPX.Operrator = CInt(drFind.Item("RedBr"))
                    stTCPX.OperatorName = drFind.Item("Name").ToString
                    stTCPX.PCName = strPCName
                    stTCPX.ClientVersion = cVersion

                    ' The accept reply carries 0, 10, the session key AESKEY, the large-data port
                    ' as an Int32, and the server version. It then holds the bytes of each
                    ' garrTablesDate entry, for as many entries as garrTableNames has. The reply
                    ' is encrypted with the predefined key.
                    listMessageForConnections.Clear()
                    listMessageForConnections.Add(0)
                    listMessageForConnections.Add(10)
                    listMessageForConnections.AddRange(AESKEY)
                    Dim intSend As Integer = CType(glist_TCPListeners_LargeData.Item(0).LocalEndpoint, System.Net.IPEndPoint).Port
                    listMessageForConnections.AddRange(BitConverter.GetBytes(intSend))

                    listMessageForConnections.Add(My.Application.Info.Version.Major)
                    listMessageForConnections.Add(My.Application.Info.Version.Minor)
                    listMessageForConnections.Add(My.Application.Info.Version.Build)
                    listMessageForConnections.Add(My.Application.Info.Version.Revision)

                    For intIndex = 0 To garrTableNames.Count - 1 Step 1
                        listMessageForConnections.AddRange(BitConverter.GetBytes(garrTablesDate(intIndex)))
                    Next

                    listMessageForConnections = fnCreateMessage(listMessageForConnections, AES_KEY_Predefined)
                    stTCPX.stream.Write(listMessageForConnections.ToArray, 0, listMessageForConnections.Count)
                    ' The client must now open its second connection on the large-data listener
                    ' that shares this index, within the 5-second deadline.
                    Dim tcpListenerLargeData As TcpListener = glist_TCPListeners_LargeData.Item(intTCPIndex)

                    tmrPendingConnectionWait.Interval = 5000
                    tmrPendingConnectionWait.Enabled = True
                    Do
                        Application.DoEvents()
                    Loop While tcpListenerLargeData.Pending = False AndAlso tmrPendingConnectionWait.Enabled = True
                    tmrPendingConnectionWait.Enabled = False

                    ' The client joins glistClients only after both connections exist, so a login
                    ' that stops partway never shows up in the client list. The 100 MB send buffer
                    ' is for the bulk transfers made by subSendLargeDataToClient.
                    If tcpListenerLargeData.Pending = True Then
                        stTCPX.tcpclientLargeData = tcpListenerLargeData.AcceptTcpClient
                        stTCPX.tcpclientLargeData.SendBufferSize = 1024 * 1024 * 100  '100M size
                        stTCPX.streamLargeData = stTCPX.tcpclientLargeData.GetStream
                        stTCPX.streamLargeData.ReadTimeout = 3000
                        stTCPX.streamLargeData.WriteTimeout = 2000

                        glistClients.Add(stTCPX)
                        Dim pcx As String = stTCPX.PCName
                        ' The PC name is cut to 50 characters before event 20001 is written to the
                        ' system event log.
                        If pcx.Length > 50 Then
                            pcx = Mid(pcx, 1, 50)
                        End If
                        subWriteSistemEvent(0, 20001, stTCPX.Operrator, pcx, stTCPX.OperatorName)
                        Return
                    Else
                        GoTo L1
                    End If
                End If
            End If
        End If
' Resume Next lets every close run even if an earlier one throws. After the cleanup, the method
' waits for the 2-second deadline to end, still pumping events, before it returns.
L1:
        On Error Resume Next
        With stTCPX
            If IsNothing(.stream) = False Then
                .stream.Close()
                .stream = Nothing
            End If
            If IsNothing(.tcpclient) = False Then
                .tcpclient.Close()
                .tcpclient = Nothing
            End If
            If IsNothing(.streamLargeData) = False Then
                .streamLargeData.Close()
                .streamLargeData = Nothing
            End If
            If IsNothing(.tcpclientLargeData) = False Then
                .tcpclientLargeData.Close()
                .tcpclientLargeData = Nothing
            End If
        End With

        stTCPX = Nothing
        tmrPendingConnectionWait.Interval = 2000
        tmrPendingConnectionWait.Enabled = True
        Do
            Application.DoEvents()
        Loop While tmrPendingConnectionWait.Enabled = True

    End Sub

    ''' <summary>
    ''' Builds the reply to request arrQuery for client index intClient and writes it to that
    ''' client's large-data stream. arrQuery(0) chooses the kind: 20 is a table chosen by
    ''' arrQuery(1), 150 is a report query, and 30 is a database backup file. Any exception is
    ''' swallowed, so a failed request sends nothing.
    ''' </summary>
    Friend Sub subSendLargeDataToClient(ByVal intClient As Integer, ByVal arrQuery() As Byte)
        Try
            Dim listMessage As New List(Of Byte)
            Dim dtSend As New DataTable
            Select Case arrQuery(0)

                Case 20
                    ' The reply starts by echoing the two request bytes, so the client can match
                    ' the reply to its request.
                    listMessage.Add(arrQuery(0))
                    listMessage.Add(arrQuery(1))
                    Select Case arrQuery(1)

                        Case 0
                            ' Shared in-memory tables are serialized as they stand, without
                            ' copying. Only cases that change the data work on a copy.
                            dtSend = gdtAL
                        Case 1
                            dtSend = gdtDepartments
                        Case 2
                            dtSend = gdtOperators

                        Case 3  'Portals
                            ' Portals are read fresh from the database. The adapter is set to
                            ' Nothing after use, and subSetdaPortals prepares it again on every
                            ' request. A gstrDBType other than Access or SQL leaves the table
                            ' empty.
                            dtSend = New DataTable
                            subSetdaPortals()

                            Select Case gstrDBType
                                Case "Access"
                                    gaccdaPortals.SelectCommand.CommandText = "SELECT * FROM Portals ORDER BY Name"
                                    gaccdaPortals.Fill(dtSend)
                                    gaccdaPortals = Nothing

                                Case "SQL"
                                    gsqldaPortals.SelectCommand.CommandText = "SELECT * FROM Portals ORDER BY Name"
                                    gsqldaPortals.Fill(dtSend)
                                    gsqldaPortals = Nothing
                            End Select
                            dtSend.TableName = "Portals"

                        Case 4
                            dtSend = gdtReaders
                        Case 5
                            ' Works on a copy so that the extra DBType row reaches the client but
                            ' is not added to gdtSistem.
                            dtSend = gdtSistem.Copy
                            Dim drNewRow As DataRow
                            drNewRow = dtSend.NewRow
                            drNewRow.Item("Parameter") = "DBType"
                            drNewRow.Item("Value1") = gstrDBType
                            dtSend.Rows.Add(drNewRow)

                        Case 6  'Operators -nakon aktivacije
                            Dim dblDate As Double

                            ' A Double at byte offset 2 is the client's last-change stamp.
                            ' InvariantCulture formats it with a dot, for example 45000.5, which
                            ' the DataView filter needs. Rows changed after it, or with no
                            ' LastChange, are sent.
                            dblDate = BitConverter.ToDouble(arrQuery, 2)
                            Dim strTimeStamp = dblDate.ToString(CultureInfo.InvariantCulture)
                            ' select rows to be updated
                            Dim dv As New DataView(gdtUsers, "(LastChange > " & strTimeStamp & ") OR (LastChange IS NULL)",
                                                   "", DataViewRowState.CurrentRows)
                            ' create a DataTable from the remaining rows
                            dtSend = dv.ToTable(gdtUsers.TableName, False)
                            dtSend.PrimaryKey = New DataColumn() {dtSend.Columns("RedBr")}

                        Case 11   'Operators - samo lozinka
                            ' Only the RedBr column is kept. The column names are collected first
                            ' because removing columns while enumerating Columns would break the
                            ' enumeration.
                            dtSend = gdtUsers.Copy
                            Dim colListColumns As New List(Of String)
                            For Each dc As DataColumn In dtSend.Columns
                                colListColumns.Add(dc.ColumnName)
                            Next
                            For Each strColumnName In colListColumns
                                If strColumnName <> "RedBr" Then
                                    dtSend.Columns.Remove(strColumnName)
                                End If
                            Next
                        Case 7
                            dtSend = gdtWiegand

                        Case 8  'Events
                            dtSend = gdtEvents.Copy
                            ' Keeps only column L n, where n = arrQuery(2). For example, 3 keeps
                            ' L3 and removes L1, L2 and L4 to L20. A value outside 1 to 20 removes
                            ' all twenty columns.
                            For MyCounter = 1 To 20
                                If MyCounter <> arrQuery(2) Then
                                    dtSend.Columns.Remove("L" & MyCounter.ToString)
                                End If
                            Next

                        Case 9
                            dtSend = gdtRType
                        Case 10
                            dtSend = gdtDesktopRType
                    End Select

                Case 150  'AutoRefresh events
                    ' Request 150 has an Int32 query length at offset 2 and the UTF-8 query from
                    ' offset 6. The loop echoes the whole request. For example, a length of 10
                    ' copies bytes 0 to 15, which are 6 header bytes plus 10 query bytes.
                    Dim intLength As Integer = BitConverter.ToInt32(arrQuery, 2)
                    For intCounter = 0 To intLength + 5
                        listMessage.Add(arrQuery(intCounter))
                    Next

                    Dim arrData2(intLength - 1) As Byte
                    Array.ConstrainedCopy(arrQuery, 6, arrData2, 0, arrData2.Length)
                    Dim strQuery = System.Text.Encoding.UTF8.GetString(arrData2)

                    Select Case arrQuery(1)
                        Case 28 'System Report
                            ' Only subcode 28 produces data, and it passes Now for both date
                            ' arguments. Other subcodes leave the empty table from the start of
                            ' the method, so an empty table is sent.
                            dtSend = fnSystemReport(strQuery, Now, Now)
                        Case Else

                    End Select
                Case 30
            End Select

            ' Starts empty. Any path that reaches L0 without building a message leaves the write
            ' loop with nothing to send.
            Dim arrDataSend(-1) As Byte

            ' Codes 20 and 150 go on to serialization. Code 30 builds its own message and jumps to
            ' L0. Any other code jumps to L0 with an empty array, so nothing is written.
            Select Case arrQuery(0)

                Case 20
                Case 30
                    ' Old backups are deleted, the live database is copied to T_Backup, and the
                    ' copy is compacted into BM_Backup. If the compaction fails, control jumps to
                    ' L0 with nothing to send.
                    If File.Exists(My.Application.Info.DirectoryPath & "\Database\BM_Backup.accdb") Then
                        File.Delete(My.Application.Info.DirectoryPath & "\Database\BM_Backup.accdb")
                    End If
                    If File.Exists(My.Application.Info.DirectoryPath & "\Database\T_Backup.accdb") Then
                        File.Delete(My.Application.Info.DirectoryPath & "\Database\T_Backup.accdb")
                    End If

                    File.Copy(My.Application.Info.DirectoryPath & "\Database\BMSistem.accdb", My.Application.Info.DirectoryPath & "\Database\T_Backup.accdb", True)

                    If fnCopy_CompactAndRepairDB("T_Backup.accdb", "BM_Backup.accdb") = False Then
                        GoTo L0
                    End If

                    ' The whole backup file is read into memory and sent as 30, the subcode, an
                    ' Int32 file length, and then the file bytes, encrypted with the session key.
                    Dim arrbtemp() As Byte = My.Computer.FileSystem.ReadAllBytes(My.Application.Info.DirectoryPath & "\Database\BM_Backup.accdb")
                    listMessage.Add(arrQuery(0))
                    listMessage.Add(arrQuery(1))
                    listMessage.AddRange(BitConverter.GetBytes(arrbtemp.Length))
                    listMessage.AddRange(arrbtemp)
                    arrDataSend = fnCreateMessage(listMessage, AESKEY).ToArray
                    GoTo L0
                Case 150
                Case Else
                    GoTo L0
            End Select
            If IsNothing(dtSend) Then
                Return
            End If
            ' The table is serialized and compressed, and it is preceded by its Int32 length so
            ' the client knows where the data ends.
            Dim arrData() As Byte = fnSerializeAndCompressDATATABLE(dtSend)
            dtSend = Nothing
            listMessage.AddRange(BitConverter.GetBytes(arrData.Length))
            listMessage.AddRange(arrData)
            arrDataSend = fnCreateMessage(listMessage, AESKEY).ToArray
L0:
            ' Writes in blocks of at most 1 MB, recomputing each block as the remaining bytes
            ' capped at BLOCK_SIZE. For example, 2,621,440 bytes go out as 1,048,576, then
            ' 1,048,576, then 524,288.
            Dim BLOCK_SIZE As Integer = 1024 * 1024
            Dim BytesRead As Integer

            ' The number of bytes read from the file into the buffer.
            If listMessage.Count >= BLOCK_SIZE Then
                BytesRead = BLOCK_SIZE
            Else
                BytesRead = arrDataSend.Length
            End If

            ' The total number of bytes read from the file.
            Dim TotalBytesRead As Integer = 0
            Do While TotalBytesRead < arrDataSend.Length
                ' intClient indexes glistClients directly. A write that exceeds the 2-second
                ' WriteTimeout set at accept throws, and the Catch below swallows it, which ends
                ' the transfer.
                glistClients.Item(intClient).streamLargeData.Write(arrDataSend, TotalBytesRead, BytesRead)
                TotalBytesRead += BytesRead
                BytesRead = arrDataSend.Length - TotalBytesRead
                If BytesRead > BLOCK_SIZE Then BytesRead = BLOCK_SIZE
                If TotalBytesRead >= arrDataSend.Length Then
                    Exit Sub
                End If
            Loop

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds a reader sent by a client. Bytes 2 and 3 give a 16-bit length, low byte first, of a
    ''' compressed serialized row starting at byte 4. It returns 1 on success, 251 for a duplicate
    ''' serial, 252 when the name already exists, 253 when saving, re-reading or serializing fails
    ''' or an exception occurs, and 254 when the row cannot be decoded or its portal is unknown.
    ''' </summary>
    Public Function fnReader_ADD(ByRef arrData() As Byte) As Byte
        Try
            Dim intIndex As Integer = 0

            ' For example, arrData(2) = 16 and arrData(3) = 1 give 16 + 256 = 272 bytes of row
            ' data.
            intIndex += arrData(2)
            intIndex += CInt(arrData(3)) << 8

            Dim arrDataZipped(intIndex - 1) As Byte
            Array.ConstrainedCopy(arrData, 4, arrDataZipped, 0, intIndex)
            Dim drNewReader As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataZipped, gdtReaders)

            If IsNothing(drNewReader) = False Then
                ' Set just before FindIndex. A Predicate receives only the list element, so any
                ' value it compares against must come from shared state such as this.
                gintPortal = CInt(drNewReader.Item("Portal"))
                Dim intIndexPortal As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                If intIndexPortal >= 0 Then
                    Dim drFind As DataRow
                    ' The name is checked against every reader in gdtReaders, whatever its portal.
                    drFind = gdtReaders.Select("Name = '" & drNewReader.Item("Name").ToString.Replace("'", "''") & "'").FirstOrDefault
                    If IsNothing(drFind) Then
                        'dodaj
                        Dim strSerial As String = drNewReader.Item("Serial").ToString
                        ' The serial must also be unique across all readers, or 251 is returned.
                        Dim intCount As Integer = gdtReaders.Select("Serial = '" & strSerial.Replace("'", "''") & "'").Count
                        If intCount > 0 Then
                            fnReader_ADD = 251  'double reader serial
                        Else
                            ' After the row is saved, it is selected again by name so that the
                            ' message and the event use the row as it stands after the database
                            ' update.
                            gdtReaders.Rows.Add(drNewReader)
                            Dim strReader As String = drNewReader.Item("Name").ToString
                            subDatabaseUpdate(gdtReaders, gaccdaReaders, gsqldaReaders)
                            drFind = gdtReaders.Select("Name='" & strReader.Replace("'", "''") & "'").FirstOrDefault
                            If IsNothing(drFind) Then
                                fnReader_ADD = 253
                            Else
                                ' LastTimeFailed is reset only in memory, after the save has
                                ' already run.
                                drFind.Item("LastTimeFailed") = False
                                ' The broadcast is 4, 1, the requesting operator's Int32, a 16-bit
                                ' row length with the low byte first, and then the serialized row.
                                ' subSendEventToAllClients sends whatever glistMessageForClient
                                ' holds.
                                glistMessageForClient.Clear()
                                glistMessageForClient.Add(4)
                                glistMessageForClient.Add(1)
                                glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))

                                Dim arrSend() As Byte = Nothing
                                arrSend = fnSerializeAndCompressDATAROW(drFind)

                                If IsNothing(arrSend) = False Then
                                    glistMessageForClient.Add(CByte(arrSend.Count And CInt(&HFF)))
                                    glistMessageForClient.Add(CByte((arrSend.Count() >> 8) And CInt(&HFF)))
                                    glistMessageForClient.AddRange(arrSend)
                                    Call subSendEventToAllClients()
                                    'L = 46001 Dodan novi čitač @P na portal: @V1
                                    'P= Name
                                    subWriteSistemEvent(CInt(drFind.Item("RedBr")), 46001, glistClients.Item(intClientNowLoop).Operrator, drFind.Item("Name").ToString, glistClients.Item(intClientNowLoop).OperatorName)
                                    fnReader_ADD = 1
                                Else
                                    fnReader_ADD = 253
                                End If
                            End If

                            Return fnReader_ADD
                        End If
                    Else
                        fnReader_ADD = 252    'vec postoji na drugom portalu
                    End If
                Else
                    fnReader_ADD = 254
                End If
            Else
                fnReader_ADD = 254
            End If
        Catch ex As Exception
            fnReader_ADD = 253
        End Try
    End Function

    ''' <summary>
    ''' Calls subConfigure_Readers_Keylenght for each reader whose Type is 3, 10, 20 or 28. An
    ''' exception ends the loop silently, and the remaining readers are skipped.
    ''' </summary>
    Friend Sub subSetKeylengthToAllReaders()
        Try
            ' The ToString calls build the filter Type IN (3, 10, 20, 28).
            Dim drReader() As DataRow = gdtReaders.Select("Type IN (" & 3.ToString & ", " & 10.ToString & ", " & 20.ToString & ", " & 28.ToString & ")")
            Dim intCounter As Integer
            For intCounter = 0 To drReader.Length - 1
                Dim drR As DataRow = drReader(intCounter)
                subConfigure_Readers_Keylenght(drR)
            Next
        Catch

        End Try

    End Sub

End Class
