Partial Public Class frmKomunikacija
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks every configured portal and tries to connect it. A network portal is reconnected using
    ''' each local IPv4 address in turn; a serial portal gets the shared serial port reopened.
    ''' Whenever a portal's connection state changes, a connected or disconnected event is broadcast
    ''' to clients. Between portals it also runs the beacon, pending-connection and client-command
    ''' steps, so clients are still served during a long reconnect pass.
    ''' </summary>
    Private Sub subZapaliKomunikacijaSiteMrezi()
        'Create portals connection from portals list
        If glistPortals.Count = 0 Then Exit Sub

        ' Local addresses are resolved from the host name. Only the IPv4 ones are kept below, and
        ' each becomes a candidate local bind address for outgoing portal connections.
        Dim iparr() As System.Net.IPAddress = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName).AddressList
        Dim ListEndPoints As New List(Of System.Net.IPAddress)

        Dim blnDoConnect As Boolean
        If IsNothing(iparr) = True OrElse iparr.Length > 0 Then
            For i = 0 To iparr.Length - 1
                Dim AddressBytes() As Byte = iparr(i).GetAddressBytes
                'check if IP4 to save endpoint
                If AddressBytes.Length = 4 Then
                    Dim localEndPoint As New System.Net.IPAddress(AddressBytes)
                    ListEndPoints.Add(localEndPoint)
                End If
            Next
        End If
        ' glistPortals holds structures, so each portal is copied out, changed and written back by
        ' index; a change made only to the copy is lost.
        For i = 0 To glistPortals.Count - 1
            Try
                'Need to Connect??
                Me.blnPortalWasConnected = glistPortals(i).Connected
                If glistPortals(i).Network = True Then
                    ' A portal flagged connected is rechecked in layers: a missing client, missing
                    ' socket, unconnected socket or missing stream each forces a reconnect, and
                    ' the old client is closed first where one exists. A portal not flagged
                    ' connected always tries.
                    blnDoConnect = False
                    If blnPortalWasConnected = True Then
                        If IsNothing(glistPortals(i).TCP_Client) = True Then
                            blnDoConnect = True
                        Else
                            If IsNothing(glistPortals(i).TCP_Client.Client) = True Then
                                glistPortals(i).TCP_Client.Close()
                                blnDoConnect = True
                            Else
                                If glistPortals(i).TCP_Client.Client.Connected = False Then
                                    glistPortals(i).TCP_Client.Close()
                                    blnDoConnect = True
                                Else
                                    If IsNothing(glistPortals(i).TCP_Stream) = True Then
                                        glistPortals(i).TCP_Client.Close()
                                        blnDoConnect = True
                                    End If
                                End If
                            End If
                        End If
                    Else
                        blnDoConnect = True
                    End If
                    ' Without any local IPv4 address nothing can be bound, so no attempt is made
                    ' and the portal keeps its current state.
                    If blnDoConnect = True AndAlso ListEndPoints.Count > 0 Then
                        'Need to Reconnect
                        Dim stPortalReconected As modVarijabli.stPortal
                        ' This is a working copy of the structure; its changes reach the list only
                        ' at the assignment back to glistPortals(i).
                        stPortalReconected = glistPortals(i)
                        Try
                            ' Tries each local address until one connects. For example, with two
                            ' local addresses, a failure on the first closes that client at j = 1
                            ' and a fresh client is bound to the second.
                            For j = 0 To ListEndPoints.Count - 1
                                If j > 0 Then stPortalReconected.TCP_Client.Close()
                                stPortalReconected.TCP_Client = New System.Net.Sockets.TcpClient()
                                ' ExclusiveAddressUse is set before Bind because socket address
                                ' options must be in place before binding. Binding to port 0 lets
                                ' the system pick an ephemeral port on the chosen local address.
                                stPortalReconected.TCP_Client.ExclusiveAddressUse = False
                                Dim localEP As New System.Net.IPEndPoint(ListEndPoints(j), 0)
                                stPortalReconected.TCP_Client.Client.Bind(localEP)
                                stPortalReconected.TCP_Client.NoDelay = True
                                stPortalReconected.TCP_Client.Client.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.KeepAlive, True)
                                ' KeepAliveTimer supplies the keep-alive settings buffer for this
                                ' socket IO control, and the output buffer is only a four-byte
                                ' placeholder.
                                stPortalReconected.TCP_Client.Client.IOControl(System.Net.Sockets.IOControlCode.KeepAliveValues, KeepAliveTimer, System.BitConverter.GetBytes(0))
                                ' The connect is started asynchronously and OnConnect completes
                                ' it, while the loop below waits for the result by polling.
                                stPortalReconected.TCP_Client.BeginConnect(stPortalReconected.IP, CInt(stPortalReconected.Port), New AsyncCallback(AddressOf OnConnect), stPortalReconected.TCP_Client)
                                ' The portal's ResponseTime becomes the timer interval. The wait
                                ' below ends either when the client reports connected or when the
                                ' timer is no longer enabled, so the timer bounds how long one
                                ' address is tried.
                                Me.tmrPortalWaitForResponse.Interval = stPortalReconected.ResponseTime
                                Me.tmrPortalWaitForResponse.Enabled = True
                                Do
                                    ' Sleep keeps the loop from spinning. DoEvents pumps the UI
                                    ' message queue, which is what lets a Windows Forms timer tick
                                    ' while this method is still running on the UI thread.
                                    System.Threading.Thread.Sleep(1)
                                    System.Windows.Forms.Application.DoEvents()
                                Loop Until (stPortalReconected.TCP_Client.Connected = True OrElse Me.tmrPortalWaitForResponse.Enabled = False)
                                Me.tmrPortalWaitForResponse.Enabled = False
                                If stPortalReconected.TCP_Client.Connected = True Then
                                    ' These timeouts apply to blocking reads and writes on the
                                    ' portal stream, set as 3000 ms for reads and 2000 ms for
                                    ' writes.
                                    stPortalReconected.TCP_Stream = stPortalReconected.TCP_Client.GetStream
                                    stPortalReconected.TCP_Stream.ReadTimeout = 3000             ' tajmin od 3 sekundi 
                                    stPortalReconected.TCP_Stream.WriteTimeout = 2000            ' tajmin od 2 sekundi 
                                End If
                                If stPortalReconected.TCP_Client.Connected = True Then Exit For
                            Next
                            ' The flag is taken from the last client tried, so if no local address
                            ' worked the portal ends up marked disconnected.
                            stPortalReconected.Connected = stPortalReconected.TCP_Client.Connected
                            If stPortalReconected.Connected <> blnPortalWasConnected Then
                                ' Client event layout: byte 1, then 32 for connected or 33 for
                                ' disconnected, then the four bytes BitConverter produces from the
                                ' portal's RedBr.
                                glistMessageForClient.Clear()
                                glistMessageForClient.Add(1)
                                If stPortalReconected.Connected = True Then
                                    glistMessageForClient.Add(32)
                                    ' A fresh connection moves this portal's next beacon
                                    ' lngBeaconWaitTimeForPortal ticks into the future, so
                                    ' subSendBeaconToPortals does not poll it straight away.
                                    stPortalReconected.LastSuccessfulCommunication = Now.Ticks + Me.lngBeaconWaitTimeForPortal
                                    subWriteSistemEvent(stPortalReconected.RedBr, 31002, 0, stPortalReconected.Name, "")
                                Else
                                    glistMessageForClient.Add(33)
                                    subWriteSistemEvent(stPortalReconected.RedBr, 31001, 0, stPortalReconected.Name, "")
                                End If
                                ' glistPortals(i) and the working copy share the same RedBr, since
                                ' RedBr is not changed during the reconnect.
                                glistMessageForClient.AddRange(System.BitConverter.GetBytes(glistPortals(i).RedBr))
                                subSendEventToAllClients()
                            End If
                            glistPortals(i) = stPortalReconected
                        Catch ex As Exception
                            ' Any exception during reconnection marks the portal disconnected and
                            ' stores that. The 33 event goes out only when at least one client is
                            ' connected, and on this path it is sent even if the portal was
                            ' already disconnected before.
                            stPortalReconected.Connected = False
                            glistPortals(i) = stPortalReconected
                            If glistClients.Count > 0 Then
                                glistMessageForClient.Clear()
                                glistMessageForClient.Add(1)
                                glistMessageForClient.Add(33)
                                glistMessageForClient.AddRange(System.BitConverter.GetBytes(glistPortals(i).RedBr))
                                subSendEventToAllClients()
                            End If
                        End Try
                    End If
                Else
                    ' All serial portals share the single comSerial port. It is closed and
                    ' reopened on this portal's COM name, so after a pass over several serial
                    ' portals the port is left open on the last one processed.
                    Dim stPortalSerialReconected As modVarijabli.stPortal
                    stPortalSerialReconected = glistPortals(i)
                    If comSerial.IsOpen Then
                        comSerial.Close()
                    End If
                    comSerial.PortName = glistPortals(i).Com
                    Try
                        comSerial.Open()
                        ' An Open that throws no exception counts as connected. The event is
                        ' logged and broadcast only when this differs from the state saved before
                        ' the attempt.
                        stPortalSerialReconected.Connected = True
                        glistPortals(i) = stPortalSerialReconected
                        If stPortalSerialReconected.Connected <> blnPortalWasConnected Then
                            If stPortalSerialReconected.Connected = True Then
                                subWriteSistemEvent(stPortalSerialReconected.RedBr, 31002, 0, stPortalSerialReconected.Name, "")
                            Else
                                subWriteSistemEvent(stPortalSerialReconected.RedBr, 31001, 0, stPortalSerialReconected.Name, "")
                            End If
                            glistMessageForClient.Clear()
                            glistMessageForClient.Add(1)
                            If stPortalSerialReconected.Connected = True Then
                                glistMessageForClient.Add(32)
                            Else
                                glistMessageForClient.Add(33)
                            End If
                            glistMessageForClient.AddRange(System.BitConverter.GetBytes(glistPortals(i).RedBr))
                            subSendEventToAllClients()
                        End If
                    Catch ex As Exception
                        ' A failed Open marks the portal disconnected. As on the network path, the
                        ' 33 event is sent only if clients exist, whatever the previous state was.
                        stPortalSerialReconected.Connected = False
                        glistPortals(i) = stPortalSerialReconected
                        If glistClients.Count > 0 Then
                            glistMessageForClient.Clear()
                            glistMessageForClient.Add(1)
                            glistMessageForClient.Add(33)
                            glistMessageForClient.AddRange(System.BitConverter.GetBytes(glistPortals(i).RedBr))
                            subSendEventToAllClients()
                        End If
                    End Try

                End If
            Catch ex As Exception
            End Try


            ' These three steps run once per portal. Beacons, new client connections and client
            ' commands therefore keep being handled while a pass over many portals, each possibly
            ' waiting out a connect timeout, is in progress.
            subSendBeacon()
            subCheckPendingConnections()
            subRecieveCommandFromClient()
        Next i
    End Sub

    ''' <summary>
    ''' Callback for BeginConnect, which runs on a thread-pool thread. It calls EndConnect only when
    ''' the client already reports Connected. On Error Resume Next swallows any exception, including
    ''' one from a client that was closed while the connect was pending.
    ''' </summary>
    Private Sub OnConnect(ByVal AR As IAsyncResult)
        On Error Resume Next
        Dim MyClient As System.Net.Sockets.TcpClient = TryCast(AR.AsyncState, System.Net.Sockets.TcpClient)
        If IsNothing(MyClient.Client) = False Then
            If MyClient.Connected = True Then
                MyClient.EndConnect(AR)
            End If
        End If
    End Sub

    ''' <summary>
    ''' One-shot timer: it disables itself and only sets blnRestart, which the next tmrPool tick
    ''' turns into a full portal reconnect.
    ''' </summary>
    Private Sub tmrReconect_Tick(sender As System.Object, e As System.EventArgs) Handles tmrReconect.Tick
        Me.tmrReconect.Enabled = False
        Me.blnRestart = True
    End Sub

    ''' <summary>
    ''' Main polling tick. The timer is stopped on entry and re-enabled at the end, so ticks cannot
    ''' overlap even though the work below pumps messages with DoEvents. On Error Resume Next lets a
    ''' failing step fall through to the next one, so the final re-enable is still reached.
    ''' </summary>
    Friend Sub tmrPool_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPool.Tick
        Me.tmrPool.Enabled = False
        On Error Resume Next
        ' Shutdown path: it logs event 10002, closes both SQL connections when that database type
        ' is in use, saves tasks and ends the process with End, so nothing later in the tick runs.
        If gblnKraj = True Then
            subWriteSistemEvent(0, 10002, 0, "", "")
            Select Case gstrDBType
                Case "Access"
                Case "SQL"
                    gsqlConnectionWrite.Close()
                    gsqlConnection.Close()
            End Select
            subSaveTasks()
            End
        End If
        subSendBeacon()
        subCheckPendingConnections()
        subRecieveCommandFromClient()

        ' Only one queued thread message is forwarded to all clients per tick. Messages from
        ' worker threads are therefore delivered in queue order at most one per poll interval.
        If glistThreadMessages.Count > 0 Then
            glistMessageForClient.Clear()
            glistMessageForClient.AddRange(glistThreadMessages(0))
            glistThreadMessages.RemoveAt(0)
            subSendEventToAllClients()
        End If

        If blnUse_UsersShadow = True AndAlso Now.Year = 2014 Then
            If Me.tmrUsersShadowPool.Enabled = False Then
                subCheckUsersShadowTable()
            End If
        End If
        ' A pending restart rebuilds every portal connection. The DefaultNetworkOnly system
        ' parameter chooses between subZapaliKomunikacija and the per-local-address variant above;
        ' the flag is cleared first so the rebuild runs once per request.
        If blnRestart = True Then
            blnRestart = False
            If CBool(gdtSistem.Select("Parameter = 'DefaultNetworkOnly'").First().Item("Value1")) = True Then
                subZapaliKomunikacija()
            Else
                subZapaliKomunikacijaSiteMrezi()
            End If
        End If

        ' Both cycle checks compare elapsed DateTime ticks, which are 100 ns units. For example,
        ' an intPullingCycle of 10,000,000 runs the pending updates at most once per second. The
        ' check is skipped entirely when there are no readers.
        If Now.Ticks - lngPullingCycleCounter > Me.intPullingCycle Then
            lngPullingCycleCounter = Now.Ticks
            If gdtReaders.Rows.Count > 0 Then
                subExecutePendingUpdate()
            End If
        End If

        ' The portal online check is rate-limited the same way by lngCycle_CheckPortals, and its
        ' counter is reset before the work, so a slow check does not shorten the next interval.
        If Now.Ticks - Me.lngCycle_CheckPortalsCounter > lngCycle_CheckPortals Then
            lngCycle_CheckPortalsCounter = Now.Ticks
            If gdtReaders.Rows.Count > 0 Then
                subCheckPortalsOnlineStatus()
            End If
        End If

        ' This is called on every tick but polls at most one portal per call, cycling through the
        ' list.
        subSendBeaconToPortals()

        Me.tmrPool.Enabled = True
    End Sub

    ''' <summary>
    ''' The client beacon is sent at most once per lngBeaconWaitTime ticks. It carries two zero
    ''' bytes, the Int32 value 8 (equal to the byte size of the two Int32 fields that follow), the
    ''' client count and the pending-update count. The status strip label is refreshed with the same
    ''' count.
    ''' </summary>
    Public Sub subSendBeacon()
        If Now.Ticks > Me.lngBeaconTimer Then
            Me.lngBeaconTimer = Now.Ticks + Me.lngBeaconWaitTime
            glistMessageForClient.Clear()
            glistMessageForClient.Add(0) 'InOutPutType BEACON
            glistMessageForClient.Add(0) 'InOutPutType BEACON
            glistMessageForClient.AddRange(System.BitConverter.GetBytes(8))
            glistMessageForClient.AddRange(System.BitConverter.GetBytes(glistClients.Count))
            glistMessageForClient.AddRange(System.BitConverter.GetBytes(listPendingUpdates.Count))
            frmMain.tsslPendingUpdates.Text = listPendingUpdates.Count.ToString
            subSendEventToAllClients()
        End If
    End Sub

    ''' <summary>
    ''' Round-robin polling: each call advances intPortalNowLoop by one and wraps to 0 past the end.
    ''' With three portals and a start of 0, successive calls visit 1, 2, 0, 1 and so on.
    ''' </summary>
    Public Sub subSendBeaconToPortals()
        Try
            If glistPortals.Count = 0 Then Exit Sub
            Me.intPortalNowLoop += 1
            If Me.intPortalNowLoop > glistPortals.Count - 1 Then
                Me.intPortalNowLoop = 0
            End If
            gstPortalNow = glistPortals(Me.intPortalNowLoop)
            If gstPortalNow.Connected = True Then
                ' LastSuccessfulCommunication holds the tick at which the next beacon is due. It
                ' is pushed forward before sending and stored back, because gstPortalNow is a copy
                ' of the list entry.
                If Now.Ticks > gstPortalNow.LastSuccessfulCommunication Then
                    gstPortalNow.LastSuccessfulCommunication = Now.Ticks + lngBeaconWaitTimeForPortal
                    glistPortals(Me.intPortalNowLoop) = gstPortalNow
                    glistInData.Clear()
                    glistMessage.Clear()
                    ' The frame is the fixed header bytes plus one byte from the current
                    ' millisecond, followed by the fnCRC_EWS checksum computed over those bytes.
                    ' The 33 start byte and 10 end byte are added after the checksum, so they lie
                    ' outside it.
                    glistMessage.AddRange(New Byte() {21, &H41, &H80, &H2, &H0, 23})
                    glistMessage.Add(CByte(Now.Millisecond And &HFF))
                    glistMessage.AddRange(fnCRC_EWS(glistMessage))
                    glistMessage.Insert(0, 33)
                    glistMessage.Add(10)
                    Dim pom As Integer = 5
                    subSendCommand(pom, gstPortalNow, 1)
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Starts a background thread running subSendLargeDataToClient for this client unless that
    ''' client's thread is still alive. A request that arrives while the previous one is running is
    ''' dropped.
    ''' </summary>
    Private Sub subStartLargeDataThread(ByVal intClient As Integer, ByVal arrQuery() As Byte)
        Try
            Dim stClientNow As modVarijabli.stClient
            stClientNow = glistClients(intClient)
            If IsNothing(stClientNow.thrdSendLargeDataToClient) OrElse stClientNow.thrdSendLargeDataToClient.IsAlive = False Then
                'nema vo tek nova move da se vineka. Reinicjaliziraj go TAKS THREAD
                stClientNow.thrdSendLargeDataToClient = New System.Threading.Thread(Sub() subSendLargeDataToClient(intClient, arrQuery))
                stClientNow.thrdSendLargeDataToClient.IsBackground = True
                stClientNow.thrdSendLargeDataToClient.Priority = System.Threading.ThreadPriority.Normal
                ' The client structure is a copy, so the new thread is stored back into the list
                ' before Start, and starting through the list entry uses that same thread object.
                glistClients(intClient) = stClientNow
                glistClients(intClient).thrdSendLargeDataToClient.Start()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads at most one command per call, from one client chosen round-robin. The wire format is a
    ''' 33 start byte, an Int32 length, that many encrypted bytes and a 10 end byte. The decrypted
    ''' payload is dispatched on its first byte (group) and second byte (action).
    ''' </summary>
    Private Sub subRecieveCommandFromClient()
        'go chita protokolot ja vishmuva odredena komanda i ja ispolnuva
        Try
            If glistClients.Count > 0 Then
                intClientNowLoop += 1
                If intClientNowLoop > glistClients.Count - 1 Then intClientNowLoop = 0
                stRecieveCommandFromClientX = glistClients(intClientNowLoop)
                ' A client without a readable stream is simply skipped for this call, and the next
                ' call moves on to the next client.
                If IsNothing(stRecieveCommandFromClientX.stream) = True OrElse stRecieveCommandFromClientX.stream.CanRead = False Then
                    Exit Sub
                Else
                    ' The counter starts at Available + 1 so the loop below can read every
                    ' available byte while searching for 33. Example: with 5 bytes available the
                    ' counter starts at 6. If none of the five bytes is 33, it ends at 0 and those
                    ' bytes are discarded. If the fifth byte is 33, it ends at 1.
                    intRecieveCommandFromClientX = stRecieveCommandFromClientX.tcpclient.Available + 1
                    If intRecieveCommandFromClientX > 1 Then
                        Do
                            intRecieveCommandFromClientX -= 1
                        Loop While intRecieveCommandFromClientX <> 0 AndAlso stRecieveCommandFromClientX.stream.ReadByte <> 33

                        If intRecieveCommandFromClientX > 0 Then
                            ' Waits until the four length bytes are available, or until the
                            ' response timer has been disabled.
                            Me.tmrClientWaitForResponse.Enabled = True
                            Do
                                System.Threading.Thread.Sleep(1)
                                System.Windows.Forms.Application.DoEvents()
                            Loop Until stRecieveCommandFromClientX.tcpclient.Available > 3 OrElse Me.tmrClientWaitForResponse.Enabled = False
                            Me.tmrClientWaitForResponse.Enabled = False
                            If stRecieveCommandFromClientX.tcpclient.Available > 3 Then
                                stRecieveCommandFromClientX.stream.Read(arrMessageLength, 0, 4)
                                intMessageLength = System.BitConverter.ToInt32(arrMessageLength, 0)
                                If intMessageLength > 0 Then
                                    ' During the body wait the timeout restarts whenever more data
                                    ' arrives, because disabling and re-enabling a Forms timer
                                    ' resets its interval. A slow but steady transfer is therefore
                                    ' not cut off. Strictly more than intMessageLength bytes are
                                    ' required so that the end byte is also present.
                                    Dim intHole As Integer = stRecieveCommandFromClientX.tcpclient.Available
                                    Me.tmrClientWaitForResponse.Enabled = True
                                    Do
                                        System.Threading.Thread.Sleep(1)
                                        System.Windows.Forms.Application.DoEvents()
                                        If intHole <> stRecieveCommandFromClientX.tcpclient.Available Then
                                            intHole = stRecieveCommandFromClientX.tcpclient.Available
                                            Me.tmrClientWaitForResponse.Enabled = False
                                            Me.tmrClientWaitForResponse.Enabled = True


                                        End If
                                    Loop Until stRecieveCommandFromClientX.tcpclient.Available > intMessageLength OrElse Me.tmrClientWaitForResponse.Enabled = False
                                    Me.tmrClientWaitForResponse.Enabled = False
                                    If stRecieveCommandFromClientX.tcpclient.Available > intMessageLength Then
                                        ' The shared buffer is resized to the exact payload length
                                        ' before the read, so the decryption below sees only this
                                        ' frame's bytes.
                                        Array.Resize(garrCommandFromClient, intMessageLength)
                                        stRecieveCommandFromClientX.stream.Read(garrCommandFromClient, 0, intMessageLength)
                                        ' A frame whose trailing byte is not 10 is dropped, but
                                        ' its bytes have already been consumed from the stream.
                                        If stRecieveCommandFromClientX.stream.ReadByte = 10 Then
                                            'decript
                                            gintClientWhoSentCommand_Operator = stRecieveCommandFromClientX.Operrator
                                            garrCommandFromClient = fnDecrypt(garrCommandFromClient, AESKEY)
                                            Select Case garrCommandFromClient(0)
                                                Case 0
                                                    Select Case garrCommandFromClient(1)
                                                        ' Group 0, action 56 is a client disconnect. Both
                                                        ' the command connection and the large-data
                                                        ' connection are disconnected, streams cleared and
                                                        ' clients closed, and then the client entry is
                                                        ' removed from the list.
                                                        Case 56
                                                            'disconnect
                                                            'Remove from customers list
                                                            With stRecieveCommandFromClientX
                                                                If IsNothing(.tcpclient) = False Then
                                                                    If .tcpclient.Client.Connected = True Then
                                                                        .tcpclient.Client.Disconnect(False)
                                                                    End If
                                                                    .stream = Nothing
                                                                    .tcpclient.Close()
                                                                    .tcpclient = Nothing
                                                                End If
                                                                If IsNothing(.tcpclientLargeData) = False Then
                                                                    If .tcpclientLargeData.Client.Connected = True Then
                                                                        .tcpclientLargeData.Client.Disconnect(False)
                                                                    End If
                                                                    .streamLargeData = Nothing
                                                                    .tcpclientLargeData.Close()
                                                                    .tcpclientLargeData = Nothing
                                                                End If
                                                                ' The event is logged before the list entry is
                                                                ' removed, because it reads the operator and PC name
                                                                ' from glistClients by index.
                                                                subWriteSistemEvent(0, 20002, glistClients(intClientNowLoop).Operrator, _
                                                                              glistClients(intClientNowLoop).PCName, _
                                                                              glistClients(intClientNowLoop).OperatorName)
                                                                glistClients(intClientNowLoop) = stRecieveCommandFromClientX
                                                                glistClients(intClientNowLoop) = Nothing
                                                                glistClients.RemoveAt(intClientNowLoop)
                                                                stRecieveCommandFromClientX = Nothing
                                                                GC.Collect()
                                                            End With

                                                        ' Group 0, action 57 is a shutdown request. It is
                                                        ' logged, every client is told the server will close
                                                        ' with bytes 0 and 15, and then the main form is
                                                        ' closed.
                                                        Case 57
                                                            subWriteSistemEvent(0, 20004, glistClients(intClientNowLoop).Operrator, "",
                                                                    glistClients(intClientNowLoop).OperatorName)
                                                            glistMessageForClient.Clear()
                                                            glistMessageForClient.Add(0) 'InOutPutType BEACON
                                                            glistMessageForClient.Add(15) 'Server will close
                                                            subSendEventToAllClients()
                                                            frmMain.Close()
                                                    End Select
                                                Case 20
                                                    Select Case garrCommandFromClient(1)
                                                        ' Group 20, action 84 replies only to the requesting
                                                        ' client with the COM port list: 20, 84, an Int32
                                                        ' count, then the glistCOMPorts bytes. Every other
                                                        ' group 20 action is handed to the large-data
                                                        ' thread.
                                                        Case 84
                                                            glistMessageForClient.Clear()
                                                            glistMessageForClient.Add(20)
                                                            glistMessageForClient.Add(84)
                                                            glistMessageForClient.AddRange(System.BitConverter.GetBytes(glistCOMPorts.Count))
                                                            glistMessageForClient.AddRange(glistCOMPorts)
                                                            subSendEventToClient(intClientNowLoop)

                                                        Case Else
                                                            subStartLargeDataThread(intClientNowLoop, garrCommandFromClient)
                                                    End Select
                                                ' The remaining groups go to handlers that read
                                                ' garrCommandFromClient, some also taking the client
                                                ' index. A group byte not listed here is ignored.
                                                Case 1
                                                    subObrabotiPortal()
                                                Case 4
                                                    subObrabotiReader()
                                                Case 110
                                                    subObrabotiAccessLevel()
                                                Case 120
                                                    subObrabotiDepartment()
                                                Case 130
                                                    subObrabotiOperator()
                                                Case 115
                                                    subObrabotiUser(intClientNowLoop)
                                                Case 220
                                                    subObrabotiWiegand(intClientNowLoop)
                                                Case 221
                                                    subObrabotiSistem(intClientNowLoop)
                                                Case 150
                                                    subObrabotiReports(intClientNowLoop)
                                                Case 10
                                                    subObrabotiFirmwareUpdate()
                                                Case 224
                                                    subObrabotiPendingUpdates(intClientNowLoop)
                                                Case 30
                                                    subObrabotiBackup(intClientNowLoop)
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Group 130 covers operators. Each handler returns its own action code on success (1 add, 2
    ''' edit, 3 delete); any other value is an error code sent back only to the requesting client.
    ''' </summary>
    Public Sub subObrabotiOperator()
        Try
            Select Case garrCommandFromClient(1)
                Case 1
                    byteServerresponse = fnOperatorAdd(garrCommandFromClient)
                    If byteServerresponse <> 1 Then
                        subSendErrorMessageToClient(intClientNowLoop, 130, byteServerresponse)
                    End If
                Case 2
                    byteServerresponse = fnOperatorEdit(garrCommandFromClient)
                    If byteServerresponse <> 2 Then
                        subSendErrorMessageToClient(intClientNowLoop, 130, byteServerresponse)
                    End If
                Case 3
                    byteServerresponse = fnOperatorDelete(garrCommandFromClient)
                    If byteServerresponse <> 3 Then
                        subSendErrorMessageToClient(intClientNowLoop, 130, byteServerresponse)
                    End If
            End Select
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Adds an operator from a serialized row in the payload. Returns 1 on success, 252 when the
    ''' name already exists, 254 when the row cannot be decoded or has a null name, and 253 for
    ''' other failures.
    ''' </summary>
    Public Function fnOperatorAdd(ByRef arrData() As Byte) As Byte
        Try
            ' Bytes 2 and 3 hold a little-endian length for the row that starts at byte 4.
            ' Example: bytes 0x10 and 0x01 give 16 + 256 = 272 bytes.
            Dim intLen As Integer = CInt(arrData(2)) + (CInt(arrData(3)) << 8)
            Dim arr(intLen - 1) As Byte
            Array.ConstrainedCopy(arrData, 4, arr, 0, intLen)

            Dim drnew As DataRow = fnDeSerializeAndDeCompressDATAROW(arr, gdtOperators)
            If IsNothing(drnew) = False Then
                If IsDBNull(drnew("Name")) = False Then
                    ' Single quotes are doubled for the DataTable filter expression, so a'b is
                    ' matched as 'a''b'.
                    Dim drKorisnik As DataRow = gdtOperators.Select("Name = '" & _
                                                           drnew.Item("Name").ToString.Replace("'", "''") & "'").FirstOrDefault
                    If IsNothing(drKorisnik) = True Then
                        gdtOperators.Rows.Add(drnew)
                        Dim strIme As String = drnew.Item("Name").ToString
                        ' After saving, the row is fetched again by name, so the event log and the
                        ' broadcast use the row as it now sits in gdtOperators, including its
                        ' RedBr.
                        subDatabaseUpdate(gdtOperators, gaccdaOperators, gsqldaOperators)
                        drKorisnik = gdtOperators.Select("Name = '" & strIme.Replace("'", "''") & "'").FirstOrDefault
                        If IsNothing(drKorisnik) = False Then
                            'SEND BROADCAST 
                            subWriteSistemEvent(CInt(drKorisnik.Item("RedBr")), 70001, glistClients(intClientNowLoop).Operrator, _
                                            drKorisnik.Item("Name").ToString, glistClients(intClientNowLoop).OperatorName)
                            'Create Message for all clients 
                            With glistMessageForClient
                                .Clear()
                                .Add(130) '0
                                .Add(1) '1
                                ' Broadcast layout: 130, 1, the sender's operator Int32, a
                                ' two-byte length written low byte first (the same order the
                                ' incoming length is read in bytes 2 and 3), then the serialized
                                ' row.
                                .AddRange(System.BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                                Dim arrSer() As Byte = fnSerializeAndCompressDATAROW(drKorisnik)
                                If IsNothing(arrSer) = False Then
                                    .Add(CByte(arrSer.Count And 255))           'Broj na redici arrakja
                                    .Add(CByte(arrSer.Count >> 8 And 255))       'Broj na redici arrakja
                                    .AddRange(arrSer)
                                    subSendEventToAllClients()
                                    Return 1
                                Else
                                    Return 253
                                End If
                            End With
                        Else
                            Return 253
                        End If
                    Else
                        Return 252
                    End If
                Else
                    Return 254
                End If
            Else
                Return 254
            End If
        Catch ex As Exception
            Return 253
        End Try
    End Function

    ''' <summary>
    ''' Edits an existing operator. Returns 252 when another row with a different RedBr already has
    ''' the new name, and 255 when no row has the given RedBr. Otherwise it merges the changes,
    ''' saves, logs the event and returns 2.
    ''' </summary>
    Public Function fnOperatorEdit(ByRef arrData() As Byte) As Byte
        Try
            Dim intLen As Integer = CInt(arrData(2)) + (CInt(arrData(3)) << 8)
            Dim arr(intLen - 1) As Byte
            Array.ConstrainedCopy(arrData, 4, arr, 0, intLen)

            Dim drnew As DataRow = fnDeSerializeAndDeCompressDATAROW(arr, gdtOperators)
            If IsNothing(drnew) = False Then
                ' RedBr from the incoming row identifies the operator, and the duplicate-name
                ' filter excludes that same RedBr so that keeping the current name is allowed.
                Dim intRedBr As Integer = CInt(drnew.Item("RedBr"))
                If IsDBNull(drnew("Name")) = False Then
                    'proveri dali vekje stoi takov korisnik do drug redbroj
                    If IsNothing(gdtOperators.Select("Name = '" & _
                                                           drnew.Item("Name").ToString.Replace("'", "''") & "' AND RedBr <> " & intRedBr.ToString).FirstOrDefault) = False Then
                        Return 252
                    End If
                End If
                ' Rows.Find searches on the table's primary key, looking it up here by the RedBr
                ' value.
                Dim drKorisnik As DataRow = gdtOperators.Rows.Find(intRedBr)
                If IsNothing(drKorisnik) = False Then
                    ' The name is captured before merging, so the log records the operator's name
                    ' as it was before the edit.
                    Dim strKorisnikIme = drKorisnik.Item("Name").ToString
                    fnHasChangesInDATAROW_GetChanges(drKorisnik, drnew)
                    subDatabaseUpdate(gdtOperators, gaccdaOperators, gsqldaOperators)

                    subWriteSistemEvent(CInt(drKorisnik.Item("RedBr")), 70002, glistClients(intClientNowLoop).Operrator, strKorisnikIme, glistClients(intClientNowLoop).OperatorName)

                    'Create Message for all clients and send it
                    With glistMessageForClient
                        .Clear()
                        .Add(130)  '0
                        .Add(2) '2
                        .AddRange(System.BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                        ' The incoming length bytes and payload are forwarded unchanged, so every
                        ' client receives the same serialized row the editor sent rather than a
                        ' re-serialized copy.
                        .Add(arrData(2))           'Broj na redici arrakja
                        .Add(arrData(3))           'Broj na redici arrakja
                        .AddRange(arr)
                        subSendEventToAllClients()
                    End With
                    Return 2
                Else
                    Return 255
                End If
            Else
                Return 254
            End If

        Catch ex As Exception
            Return 253
        End Try
    End Function
End Class
