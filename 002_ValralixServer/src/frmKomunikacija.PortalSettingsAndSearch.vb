Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Partial Public Class frmKomunikacija
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Applies an edited portal definition received from a client, checks it against every other
    ''' portal in glistPortals, then saves it to the Portals table and broadcasts it. Return values
    ''' traced through the body are 255 when the portal is not in the list, 252 for a name clash,
    ''' 246 for an IP-and-port clash, 247 for a COM clash, 253 on any exception and 2 after a
    ''' successful save and broadcast. Otherwise bytResult is never assigned and 0 is returned.
    ''' </summary>
    Public Function fnPortalCHANGE(arrPortal As Byte()) As Byte
        Dim bytResult As Byte
        Try
            Dim i As Integer
            Dim intPortal As Integer = 0
            Dim intPort As Integer = 0
            ' Packet layout read here: bytes 2-5 are the portal number, byte 6 the network flag,
            ' bytes 7-10 the TCP port, byte 11 the COM number, bytes 12-15 the response time and
            ' byte 16 the name length, followed by the name.
            intPortal = BitConverter.ToInt32(arrPortal, 2)
            intPort = BitConverter.ToInt32(arrPortal, 7)
            ' gintPortal is set just before the modSearch.FindPortalBy_RedBr lookup.
            ' gstrPortalName and gstrPortalIP are likewise set just before their own modSearch
            ' lookups below.
            modVarijabli.gintPortal = intPortal
            Dim strOldPort, strOldIP As String
            Dim intIndex As Integer = modVarijabli.glistPortals.FindIndex(AddressOf modSearch.FindPortalBy_RedBr)
            If intIndex < 0 Then
                Return 255
            End If
            Dim stPortalX As modVarijabli.stPortal = modVarijabli.glistPortals(intIndex)
            stPortalX.RedBr = intPortal
            stPortalX.strRedBr = intPortal.ToString()
            ' Any non-zero byte 6 selects network mode. In network mode the COM field is fixed to
            ' COM1; in serial mode the port is fixed to 4001 and the COM number comes from byte
            ' 11.
            stPortalX.Network = arrPortal(6) <> 0
            ' The old port is kept so that a change of endpoint can be detected after the IP has
            ' been parsed.
            strOldPort = stPortalX.Port
            If stPortalX.Network Then
                stPortalX.Port = intPort.ToString()
                stPortalX.Com = "COM1"
            Else
                stPortalX.Com = "COM" & arrPortal(11).ToString()
                stPortalX.Port = "4001"
            End If
            stPortalX.ResponseTime = BitConverter.ToInt32(arrPortal, 12)
            Dim intPos As Integer = 16
            ' Byte 16 gives the name length. The name occupies the bytes right after it, so a
            ' length of 5 copies bytes 17-21.
            Dim arrName(arrPortal(intPos) - 1) As Byte
            Dim intFound As Integer
            Dim dtPortals As DataTable
            Dim drPortal As DataRow
            For i = 0 To arrPortal(intPos) - 1
                arrName(i) = arrPortal(i + intPos + 1)
            Next
            stPortalX.Name = System.Text.Encoding.UTF8.GetString(arrName)
            modVarijabli.gstrPortalName = stPortalX.Name
            intFound = modVarijabli.glistPortals.FindIndex(AddressOf modSearch.FindPortalBy_Name)
            ' A matching name is only rejected when it belongs to a different RedBr, so resaving a
            ' portal under its own name passes.
            If intFound > -1 AndAlso modVarijabli.glistPortals(intFound).RedBr <> stPortalX.RedBr Then
                Return 252
            End If
            If stPortalX.Network Then
                ' Skips the length byte and the name to reach the IP length byte. With a 5-byte
                ' name this is 16 + 5 + 1 = 22, and the IP text starts at byte 23.
                intPos += arrPortal(intPos) + 1
                Dim arrIP(arrPortal(intPos) - 1) As Byte
                For i = 0 To arrPortal(intPos) - 1
                    arrIP(i) = arrPortal(i + intPos + 1)
                Next
                strOldIP = stPortalX.IP
                stPortalX.IP = System.Text.Encoding.UTF8.GetString(arrIP)
                modVarijabli.gstrPortalIP = stPortalX.IP
                intFound = modVarijabli.glistPortals.FindIndex(AddressOf modSearch.FindPortalByIP)
                ' An IP clash alone is allowed. The change is refused only when another portal
                ' also uses the same port.
                If intFound > -1 AndAlso modVarijabli.glistPortals(intFound).Port = stPortalX.Port AndAlso modVarijabli.glistPortals(intFound).RedBr <> stPortalX.RedBr Then
                    Return 246
                End If
                ' When the IP or port has changed, the open stream and client are closed and
                ' cleared. Close failures are ignored so that the fields are still set to Nothing
                ' in Finally.
                If strOldIP <> stPortalX.IP OrElse strOldPort <> stPortalX.Port Then
                    Try
                        If Not IsNothing(stPortalX.TCP_Stream) Then
                            stPortalX.TCP_Stream.Close()
                        End If
                        If Not IsNothing(stPortalX.TCP_Client) Then
                            stPortalX.TCP_Client.Close()
                        End If
                    Catch ex As Exception
                    Finally
                        stPortalX.TCP_Stream = Nothing
                        stPortalX.TCP_Client = Nothing
                    End Try
                End If
            Else
                ' Serial portals store an empty IP. The loop rejects the COM port if another
                ' serial portal with a different RedBr already uses it.
                stPortalX.IP = ""
                If modVarijabli.glistPortals.Count > 0 Then
                    For intFound = 0 To modVarijabli.glistPortals.Count - 1
                        If modVarijabli.glistPortals(intFound).Network = stPortalX.Network AndAlso modVarijabli.glistPortals(intFound).Com = stPortalX.Com AndAlso modVarijabli.glistPortals(intFound).RedBr <> stPortalX.RedBr Then
                            Return 247
                        End If
                    Next
                End If
            End If
            ' The portals adapter is prepared and a fresh table is filled before the row for this
            ' RedBr is looked up. If the row is missing, nothing is saved and no message is sent.
            modDatabase.subSetdaPortals()
            dtPortals = New DataTable
            modFunkcii.subDatabaseFill(dtPortals, modDatabase.gaccdaPortals, modDatabase.gsqldaPortals)
            dtPortals.TableName = modVarijabli.garrTableNames(3)
            drPortal = dtPortals.Select("RedBr = '" & stPortalX.strRedBr & "'").FirstOrDefault()
            If Not IsNothing(drPortal) Then
                Dim strOldName As String = drPortal("Name").ToString()
                drPortal("Name") = stPortalX.Name
                drPortal("Network") = stPortalX.Network
                drPortal("Com") = stPortalX.Com
                drPortal("IP") = stPortalX.IP
                drPortal("Port") = stPortalX.Port
                drPortal("ResponseTime") = stPortalX.ResponseTime
                ' The database update runs before the in-memory entry at intIndex is replaced, so
                ' an update exception leaves glistPortals unchanged and returns 253.
                modFunkcii.subDatabaseUpdate(dtPortals, modDatabase.gaccdaPortals, modDatabase.gsqldaPortals)
                modVarijabli.glistPortals(intIndex) = stPortalX
                ' Writes event 30002 with the name the row had before the edit, using the operator
                ' of the client at intClientNowLoop.
                modFunkcii.subWriteSistemEvent(stPortalX.RedBr, 30002, modVarijabli.glistClients(intClientNowLoop).Operrator, strOldName, modVarijabli.glistClients(intClientNowLoop).OperatorName)
                If modVarijabli.glistClients.Count > 0 Then
                    modVarijabli.glistMessageForClient.Clear()
                    ' The broadcast echoes bytes 6-15 of the request unchanged after the header,
                    ' the operator and the RedBr.
                    modVarijabli.glistMessageForClient.Add(1)
                    modVarijabli.glistMessageForClient.Add(2)
                    modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
                    modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(stPortalX.RedBr))
                    modVarijabli.glistMessageForClient.Add(arrPortal(6))
                    modVarijabli.glistMessageForClient.Add(arrPortal(7))
                    modVarijabli.glistMessageForClient.Add(arrPortal(8))
                    modVarijabli.glistMessageForClient.Add(arrPortal(9))
                    modVarijabli.glistMessageForClient.Add(arrPortal(10))
                    modVarijabli.glistMessageForClient.Add(arrPortal(11))
                    modVarijabli.glistMessageForClient.Add(arrPortal(12))
                    modVarijabli.glistMessageForClient.Add(arrPortal(13))
                    modVarijabli.glistMessageForClient.Add(arrPortal(14))
                    modVarijabli.glistMessageForClient.Add(arrPortal(15))
                    intPos = 16
                    modVarijabli.glistMessageForClient.Add(arrPortal(intPos))
                    For i = 0 To arrPortal(intPos) - 1
                        modVarijabli.glistMessageForClient.Add(arrPortal(i + intPos + 1))
                    Next
                    ' The echo reads an IP length byte after the name in both modes, so a
                    ' serial-mode packet must still carry that byte, with a zero length meaning no
                    ' IP.
                    intPos += arrPortal(intPos) + 1
                    modVarijabli.glistMessageForClient.Add(arrPortal(intPos))
                    For i = 0 To arrPortal(intPos) - 1
                        modVarijabli.glistMessageForClient.Add(arrPortal(i + intPos + 1))
                    Next
                    subSendEventToAllClients()
                    ' blnRestart is raised only on this successful broadcast path.
                    blnRestart = True
                    Return 2
                End If
            End If
            ' Reached only when no broadcast was made. The adapter for the configured database
            ' type is released: the Access adapter for "Access", the SQL adapter otherwise.
            dtPortals = Nothing
            Select Case modVarijabli.gstrDBType
                Case "Access"
                    modDatabase.gaccdaPortals = Nothing
                Case Else
                    modDatabase.gsqldaPortals = Nothing
            End Select
        Catch ex As Exception
            bytResult = 253
        End Try
        Return bytResult
    End Function

    ''' <summary>
    ''' Deletes a portal only when no row in gdtReaders refers to it. A refusal and any exception
    ''' both send code 253 to the requesting client alone, while a completed delete sends code 3 to
    ''' all clients.
    ''' </summary>
    Friend Sub subBrisiPortal(intPortalX As Integer, intClient As Integer)
        Try
            If IsNothing(modDatabase.gdtReaders.Select("Portal = " & intPortalX.ToString()).FirstOrDefault()) Then
                modVarijabli.gintPortal = intPortalX
                Dim intIndex As Integer = modVarijabli.glistPortals.FindIndex(AddressOf modSearch.FindPortalBy_RedBr)
                Dim dtPortals As DataTable
                Dim drPortal As DataRow
                If intIndex > -1 Then
                    ' The open stream and client are closed before the entry is removed from
                    ' glistPortals.
                    Dim stPortalX As modVarijabli.stPortal = modVarijabli.glistPortals(intIndex)
                    If Not IsNothing(stPortalX.TCP_Stream) Then
                        stPortalX.TCP_Stream.Close()
                        stPortalX.TCP_Stream = Nothing
                    End If
                    If Not IsNothing(stPortalX.TCP_Client) Then
                        stPortalX.TCP_Client.Close()
                        stPortalX.TCP_Client = Nothing
                    End If
                    modVarijabli.glistPortals(intIndex) = stPortalX
                    modVarijabli.glistPortals.RemoveAt(intIndex)
                    stPortalX = Nothing
                End If
                ' The database row is deleted even when the portal was not found in the in-memory
                ' list.
                dtPortals = New DataTable
                modDatabase.subSetdaPortals()
                modFunkcii.subDatabaseFill(dtPortals, modDatabase.gaccdaPortals, modDatabase.gsqldaPortals)
                dtPortals.TableName = modVarijabli.garrTableNames(3)
                drPortal = dtPortals.Select("RedBr = " & intPortalX.ToString()).FirstOrDefault()
                If Not IsNothing(drPortal) Then
                    Dim strName As String = drPortal("Name").ToString()
                    drPortal.Delete()
                    modFunkcii.subDatabaseUpdate(dtPortals, modDatabase.gaccdaPortals, modDatabase.gsqldaPortals)
                    ' Event 30003 records the deleted name, which is read before Delete marks the
                    ' row.
                    modFunkcii.subWriteSistemEvent(intPortalX, 30003, modVarijabli.glistClients(intClientNowLoop).Operrator, strName, modVarijabli.glistClients(intClientNowLoop).OperatorName)
                End If
                drPortal = Nothing
                dtPortals = Nothing
            Else
                modVarijabli.glistMessageForClient.Clear()
                modVarijabli.glistMessageForClient.Add(1)
                modVarijabli.glistMessageForClient.Add(253)
                modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
                modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(intPortalX))
                subSendEventToClient(intClient)
                Exit Sub
            End If
            ' The deletion notice goes to every client, with the requesting operator and the
            ' portal number.
            modVarijabli.glistMessageForClient.Clear()
            modVarijabli.glistMessageForClient.Add(1)
            modVarijabli.glistMessageForClient.Add(3)
            modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
            modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(intPortalX))
            subSendEventToAllClients()
        Catch ex As Exception
            modVarijabli.glistMessageForClient.Clear()
            modVarijabli.glistMessageForClient.Add(1)
            modVarijabli.glistMessageForClient.Add(253)
            modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
            modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(intPortalX))
            subSendEventToClient(intClient)
        End Try
    End Sub

    ''' <summary>
    ''' Broadcasts the connected state of every portal. The message holds the count, then each RedBr
    ''' with a status byte of 32 when connected or 33 otherwise, then a closing Int32 zero. With two
    ''' portals the body after bytes 1 and 34 is 4 + 2 × 5 + 4 = 18 bytes. Nothing is sent when the
    ''' list is empty, and errors are ignored.
    ''' </summary>
    Private Sub subPortalsControllersOnlineStatus()
        Try
            If modVarijabli.glistPortals.Count > 0 Then
                modVarijabli.glistMessageForClient.Clear()
                modVarijabli.glistMessageForClient.Add(1)
                modVarijabli.glistMessageForClient.Add(34)
                modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.glistPortals.Count))
                For Each stPortalX As modVarijabli.stPortal In modVarijabli.glistPortals
                    modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(stPortalX.RedBr))
                    If stPortalX.Connected Then
                        modVarijabli.glistMessageForClient.Add(32)
                    Else
                        modVarijabli.glistMessageForClient.Add(33)
                    End If
                Next
                modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(0))
                subSendEventToAllClients()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Discovers portals by UDP broadcast to port 8000 and returns a table of replies to the
    ''' requesting client. The DefaultNetworkOnly setting chooses between one broadcast through the
    ''' default route and one broadcast per local IPv4 address. On an exception the client still
    ''' gets a code-45 header, with no length or data.
    ''' </summary>
    Private Sub subSearchPortals(intClient As Integer)
        Try
            Dim dtSearch As New DataTable
            dtSearch.TableName = "SearchPortals"
            dtSearch.Columns.Add("IP", GetType(String))
            dtSearch.Columns.Add("Name", GetType(String))
            dtSearch.Columns.Add("Delay", GetType(String))
            dtSearch.Columns.Add("LocalIP", GetType(String))
            ' First() throws when the DefaultNetworkOnly row is missing. That exception leads to
            ' the header-only reply in the Catch.
            If CBool(modDatabase.gdtSistem.Select("Parameter = 'DefaultNetworkOnly'").First()("Value1")) Then
                Dim ipBroadcast As IPAddress = IPAddress.Parse(If(modDatabase.gdtSistem.Select("Parameter = 'BroadcastAddress'").FirstOrDefault()?("Value1").ToString(), "255.255.255.255"))
                Dim epBroadcast As New IPEndPoint(ipBroadcast, 8000)
                Dim ipAny As IPAddress = IPAddress.Any
                Dim epAny As New IPEndPoint(ipAny, 8000)
                Dim arrAYT() As Byte = {65, 89, 84, 63, 63}
                Dim udpSearch As New UdpClient
                udpSearch.EnableBroadcast = True
                udpSearch.DontFragment = True
                udpSearch.MulticastLoopback = True
                udpSearch.Send(arrAYT, 5, epBroadcast)
                Dim intStart As Integer = My.Computer.Clock.TickCount
                ' Listens for 3000 ms, polling every millisecond, so the calling thread is blocked
                ' for at least that long.
                Do While My.Computer.Clock.TickCount - intStart <= 3000
                    Thread.Sleep(1)
                    Do While udpSearch.Available > 3
                        Dim arrReceived() As Byte = udpSearch.Receive(epAny)
                        If arrReceived.Length > 3 Then
                            For i As Integer = 0 To arrReceived.Length \ 4 - 1 Step 4
                                ' Four reply bytes are formatted as a dotted address. A portal
                                ' name is looked up for that address, with an empty name when it
                                ' is not known.
                                modVarijabli.gstrPortalIP = arrReceived(i).ToString() & "." & arrReceived(i + 1).ToString() & "." & arrReceived(i + 2).ToString() & "." & arrReceived(i + 3).ToString()
                                Dim intFound As Integer = modVarijabli.glistPortals.FindIndex(AddressOf modSearch.FindPortalByIP)
                                If intFound > -1 Then
                                    Q = modVarijabli.glistPortals(intFound).Name
                                Else
                                    Q = ""
                                End If
                                ' Delay holds the milliseconds elapsed since the broadcast was
                                ' sent. In this mode LocalIP is empty and replies are not
                                ' deduplicated.
                                dtSearch.Rows.Add(New Object() {modVarijabli.gstrPortalIP, Q, (My.Computer.Clock.TickCount - intStart).ToString(), ""})
                            Next
                        End If
                    Loop
                Loop
                udpSearch.Close()
                modVarijabli.glistMessageForClient.Clear()
                modVarijabli.glistMessageForClient.Add(1)
                modVarijabli.glistMessageForClient.Add(45)
                modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
                Dim arrData() As Byte = modFunkcii.fnSerializeAndCompressDATATABLE(dtSearch)
                If Not IsNothing(arrData) Then
                    ' The compressed table is sent with an Int32 length prefix. If serialization
                    ' returns Nothing, only the header is sent.
                    modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(arrData.Length))
                    modVarijabli.glistMessageForClient.AddRange(arrData)
                End If
                subSendEventToClient(intClient)
            Else
                ' Collects the host's IPv4 addresses, keeping only 4-byte address forms, so each
                ' interface can broadcast separately.
                Dim arrAddresses() As IPAddress = Dns.GetHostEntry(Dns.GetHostName()).AddressList
                Dim lstLocalAddr As New List(Of Integer)
                Dim lstLocalIP As New List(Of String)
                If IsNothing(arrAddresses) OrElse arrAddresses.Length > 0 Then
                    For i As Integer = 0 To arrAddresses.Length - 1
                        Dim arrBytes() As Byte = arrAddresses(i).GetAddressBytes()
                        If arrBytes.Length = 4 Then
                            Dim intAddr As Integer = CInt(arrBytes(3)) << 24 Or CInt(arrBytes(2)) << 16 Or CInt(arrBytes(1)) << 8 Or arrBytes(0)
                            lstLocalAddr.Add(intAddr)
                            lstLocalIP.Add(arrBytes(0).ToString() & "." & arrBytes(1).ToString() & "." & arrBytes(2).ToString() & "." & arrBytes(3).ToString())
                        End If
                    Next
                End If
                If lstLocalAddr.Count > 0 Then
                    For j As Integer = 0 To lstLocalAddr.Count - 1
                        ' Masking with &HFFFFFFFF turns a negative packed value into its unsigned
                        ' 32-bit form. Port 0 lets the system choose the local port.
                        Dim epLocal As New IPEndPoint(CLng(lstLocalAddr(j)) And &HFFFFFFFFL, 0)
                        Dim ipBroadcast As IPAddress = IPAddress.Parse(If(modDatabase.gdtSistem.Select("Parameter = 'BroadcastAddress'").FirstOrDefault()?("Value1").ToString(), "255.255.255.255"))
                        Dim epBroadcast As New IPEndPoint(ipBroadcast, 8000)
                        Dim ipAny As IPAddress = IPAddress.Any
                        Dim epAny As New IPEndPoint(ipAny, 8000)
                        Dim arrAYT() As Byte = {65, 89, 84, 63, 63}
                        Dim udpSearch As New UdpClient
                        udpSearch.EnableBroadcast = True
                        udpSearch.DontFragment = True
                        udpSearch.MulticastLoopback = True
                        ' Binding to the interface address makes the broadcast leave through that
                        ' interface. Replies are then tied to lstLocalIP(j).
                        udpSearch.Client.Bind(epLocal)
                        udpSearch.Send(arrAYT, 5, epBroadcast)
                        Dim intStart As Integer = My.Computer.Clock.TickCount
                        Do While My.Computer.Clock.TickCount - intStart <= 3000
                            Thread.Sleep(1)
                            Do While udpSearch.Available > 3
                                Dim arrReceived() As Byte = udpSearch.Receive(epAny)
                                If arrReceived.Length > 3 Then
                                    For i As Integer = 0 To arrReceived.Length \ 4 - 1 Step 4
                                        modVarijabli.gstrPortalIP = arrReceived(i).ToString() & "." & arrReceived(i + 1).ToString() & "." & arrReceived(i + 2).ToString() & "." & arrReceived(i + 3).ToString()
                                        Dim blnNew As Boolean = True
                                        ' An address already in the table, possibly found through
                                        ' an earlier interface, is skipped. Only its first Delay
                                        ' and LocalIP are kept.
                                        For Each drRow As DataRow In dtSearch.Rows
                                            If drRow("IP").ToString() = modVarijabli.gstrPortalIP Then
                                                blnNew = False
                                            End If
                                        Next
                                        If blnNew Then
                                            Dim intFound As Integer = modVarijabli.glistPortals.FindIndex(AddressOf modSearch.FindPortalByIP)
                                            If intFound > -1 Then
                                                Q = modVarijabli.glistPortals(intFound).Name
                                            Else
                                                Q = ""
                                            End If
                                            dtSearch.Rows.Add(New Object() {modVarijabli.gstrPortalIP, Q, (My.Computer.Clock.TickCount - intStart).ToString(), lstLocalIP(j).ToString()})
                                        End If
                                    Next
                                End If
                            Loop
                        Loop
                        ' Each interface's socket is closed before the next one is created. The
                        ' total wait is about 3 seconds per address.
                        udpSearch.Close()
                        udpSearch = Nothing
                    Next
                End If
                modVarijabli.glistMessageForClient.Clear()
                modVarijabli.glistMessageForClient.Add(1)
                modVarijabli.glistMessageForClient.Add(45)
                modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
                Dim arrData() As Byte = modFunkcii.fnSerializeAndCompressDATATABLE(dtSearch)
                If Not IsNothing(arrData) Then
                    modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(arrData.Length))
                    modVarijabli.glistMessageForClient.AddRange(arrData)
                End If
                subSendEventToClient(intClient)
            End If
        Catch ex As Exception
            modVarijabli.glistMessageForClient.Clear()
            modVarijabli.glistMessageForClient.Add(1)
            modVarijabli.glistMessageForClient.Add(45)
            modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
            subSendEventToClient(intClient)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a portal's current configuration over UDP and sends it back to the client as a table.
    ''' The command carries an Int32 length at bytes 2-5 and a compressed table from byte 6, and the
    ''' table's first row supplies IP, SetupPort and Password. The reply status is 255 with the
    ''' filled table, or 0 on timeout or error. An error in the outer part, such as a bad length,
    ''' sends nothing.
    ''' </summary>
    Private Sub subReadPortalSettings(intClient As Integer)
        Try
            Dim i As Integer = BitConverter.ToInt32(modVarijabli.garrCommandFromClient, 2)
            Dim intAvailable As Integer
            Dim arrData(i - 1) As Byte
            Array.ConstrainedCopy(modVarijabli.garrCommandFromClient, 6, arrData, 0, arrData.Length)
            Dim dtSettings As DataTable = modFunkcii.fnDeSerializeAndDeCompressDATATABLE(arrData)
            If Not IsNothing(dtSettings) Then
                Dim udpSetup As UdpClient = Nothing
                Try
                    Dim ipPortal As IPAddress = IPAddress.Parse(dtSettings.Rows(0)("IP").ToString())
                    Dim epPortal As New IPEndPoint(ipPortal, CInt(dtSettings.Rows(0)("SetupPort")))
                    udpSetup = New UdpClient
                    udpSetup.MulticastLoopback = True
                    Dim lstSend As New List(Of Byte)
                    Dim arrRead() As Byte = {82, 69, 65, 68, 63}
                    lstSend.AddRange(arrRead)
                    For i = 1 To 8
                        ' Each of the 8 password characters must be a digit and is sent as its
                        ' character code: "7" becomes 7 + 48 = 55. A shorter password or a
                        ' non-digit makes CByte throw, which leads to the status-0 reply.
                        lstSend.Add(CByte(CByte(Mid(dtSettings.Rows(0)("Password").ToString(), i, 1)) + 48))
                    Next
                    udpSetup.Send(lstSend.ToArray(), lstSend.Count, epPortal)
                    ' Waits up to about 1000 ms for more than 42 bytes to be waiting. A shorter
                    ' answer counts as a timeout.
                    For i = 1 To 1000
                        Thread.Sleep(1)
                        intAvailable = udpSetup.Available
                        If intAvailable > 42 Then
                            Exit For
                        End If
                    Next
                    If intAvailable > 42 Then
                        ' The received datagram is stored in the Data column. Receive also
                        ' overwrites epPortal with the sender's endpoint.
                        dtSettings.Rows(0)("Data") = udpSetup.Receive(epPortal)
                        modVarijabli.glistMessageForClient.Clear()
                        modVarijabli.glistMessageForClient.Add(1)
                        modVarijabli.glistMessageForClient.Add(46)
                        modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
                        modVarijabli.glistMessageForClient.Add(255)
                        arrData = modFunkcii.fnSerializeAndCompressDATATABLE(dtSettings)
                        modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(arrData.Length))
                        modVarijabli.glistMessageForClient.AddRange(arrData)
                        subSendEventToClient(intClient)
                    Else
                        modVarijabli.glistMessageForClient.Clear()
                        modVarijabli.glistMessageForClient.Add(1)
                        modVarijabli.glistMessageForClient.Add(46)
                        modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
                        modVarijabli.glistMessageForClient.Add(0)
                        subSendEventToClient(intClient)
                    End If
                    udpSetup.Close()
                Catch ex As Exception
                    ' The socket is closed on the error path as well, and the client always gets a
                    ' status byte.
                    If Not IsNothing(udpSetup) Then udpSetup.Close()
                    modVarijabli.glistMessageForClient.Clear()
                    modVarijabli.glistMessageForClient.Add(1)
                    modVarijabli.glistMessageForClient.Add(46)
                    modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
                    modVarijabli.glistMessageForClient.Add(0)
                    subSendEventToClient(intClient)
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sends a client-supplied configuration block to a portal's setup port and reports the outcome
    ''' with code 47. The status is 0 when the reply's sixth byte is 36, 1 for any other reply or an
    ''' exception, and 2 when nothing arrives within about 2000 ms. When the table cannot be
    ''' deserialized, no reply is sent.
    ''' </summary>
    Private Sub subSendPortalSettings(intClient As Integer)
        Dim udpSetup As UdpClient = Nothing
        Try
            Dim i As Integer = BitConverter.ToInt32(modVarijabli.garrCommandFromClient, 2)
            Dim intAvailable As Integer
            Dim arrData(i - 1) As Byte
            Array.ConstrainedCopy(modVarijabli.garrCommandFromClient, 6, arrData, 0, arrData.Length)
            Dim dtSettings As DataTable = modFunkcii.fnDeSerializeAndDeCompressDATATABLE(arrData)
            If Not IsNothing(dtSettings) Then
                Dim ipPortal As IPAddress = IPAddress.Parse(dtSettings.Rows(0)("IP").ToString())
                Dim epPortal As New IPEndPoint(ipPortal, CInt(dtSettings.Rows(0)("SetupPort")))
                udpSetup = New UdpClient
                udpSetup.DontFragment = True
                ' The Data column must hold a Byte array. Any other type makes DirectCast throw,
                ' which gives status 1.
                Dim arrSettings() As Byte = DirectCast(dtSettings.Rows(0)("Data"), Byte())
                udpSetup.Send(arrSettings, arrSettings.Length, epPortal)
                For i = 1 To 2000
                    Thread.Sleep(1)
                    intAvailable = udpSetup.Available
                    ' A reply needs more than 5 bytes so that index 5 exists when it is checked
                    ' below.
                    If intAvailable > 5 Then
                        Exit For
                    End If
                Next
                modVarijabli.glistMessageForClient.Clear()
                modVarijabli.glistMessageForClient.Add(1)
                modVarijabli.glistMessageForClient.Add(47)
                modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
                If intAvailable > 5 Then
                    arrSettings = udpSetup.Receive(epPortal)
                    If arrSettings(5) = 36 Then
                        modVarijabli.glistMessageForClient.Add(0)
                    Else
                        modVarijabli.glistMessageForClient.Add(1)
                    End If
                Else
                    modVarijabli.glistMessageForClient.Add(2)
                End If
                subSendEventToClient(intClient)
                udpSetup.Close()
            End If
        Catch ex As Exception
            If Not IsNothing(udpSetup) Then udpSetup.Close()
            modVarijabli.glistMessageForClient.Clear()
            modVarijabli.glistMessageForClient.Add(1)
            modVarijabli.glistMessageForClient.Add(47)
            modVarijabli.glistMessageForClient.AddRange(BitConverter.GetBytes(modVarijabli.gintClientWhoSentCommand_Operator))
            modVarijabli.glistMessageForClient.Add(1)
            subSendEventToClient(intClient)
        End Try
    End Sub
End Class
