' Hosts the server's communication on a hidden, borderless form. InitializeComponent creates its
' timers and its single serial port. The Load handler hides the form, starts the TCP listeners,
' connects to the portals and enables the polling timer last. Listeners for the events port and
' the large-data port are opened on every local IPv4 address plus loopback and kept in global
' lists. Portals in glistPortals are reached over TCP or through the one shared comSerial, and
' each change in a portal's connected state is announced to clients through the shared
' glistMessageForClient buffer and subSendEventToAllClients. Deadlines held as Now.Ticks values
' are rebased whenever the system clock changes.
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Net
Imports System.Threading
Imports Microsoft.Win32

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmKomunikacija
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent creates every timer and comSerial, so nothing may touch them before it
    ''' has run.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' MyBase.Dispose sits in Finally so the form is released even if disposing the container
        ' throws. The timers and comSerial were created with Me.components, so disposing the
        ' container disposes them too.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tmrPool = New System.Windows.Forms.Timer(Me.components)
        Me.comSerial = New System.IO.Ports.SerialPort(Me.components)
        Me.tmrAutoTime = New System.Windows.Forms.Timer(Me.components)
        Me.tmrReconect = New System.Windows.Forms.Timer(Me.components)
        Me.tmrUsersShadowPool = New System.Windows.Forms.Timer(Me.components)
        Me.tmrEWSWaitForResponse = New System.Windows.Forms.Timer(Me.components)
        Me.tmrPendingConnectionWait = New System.Windows.Forms.Timer(Me.components)
        Me.tmrClientWaitForResponse = New System.Windows.Forms.Timer(Me.components)
        Me.tmrPortalWaitForResponse = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'tmrPool
        '
        Me.tmrPool.Interval = 1
        '
        'comSerial
        '
        Me.comSerial.BaudRate = 38400
        Me.comSerial.DtrEnable = True
        Me.comSerial.ReadTimeout = 100
        Me.comSerial.RtsEnable = True
        Me.comSerial.WriteTimeout = 2000
        '
        'tmrAutoTime
        '
        Me.tmrAutoTime.Interval = 43200000
        '
        'tmrReconect
        '
        Me.tmrReconect.Interval = 10000
        '
        'tmrUsersShadowPool
        '
        Me.tmrUsersShadowPool.Interval = 10000
        '
        'tmrEWSWaitForResponse
        '
        Me.tmrEWSWaitForResponse.Interval = 1000
        '
        'tmrPendingConnectionWait
        '
        Me.tmrPendingConnectionWait.Interval = 3000
        '
        'tmrClientWaitForResponse
        '
        Me.tmrClientWaitForResponse.Interval = 2000
        '
        'tmrPortalWaitForResponse
        '
        Me.tmrPortalWaitForResponse.Interval = 1000
        '
        'frmKomunikacija
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoValidate = System.Windows.Forms.AutoValidate.Disable
        Me.BackColor = System.Drawing.Color.Lavender
        Me.ClientSize = New System.Drawing.Size(55, 40)
        Me.ControlBox = False
        Me.ForeColor = System.Drawing.SystemColors.Control
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKomunikacija"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents comSerial As System.IO.Ports.SerialPort
    Friend WithEvents tmrPool As System.Windows.Forms.Timer
    ''' <summary>
    ''' Timer intervals are in milliseconds, so tmrAutoTime's 43200000 is twelve hours and tmrPool's
    ''' 1 makes it fire as often as the message loop allows.
    ''' </summary>
    Friend WithEvents tmrAutoTime As System.Windows.Forms.Timer
    Friend WithEvents tmrReconect As System.Windows.Forms.Timer
    Friend WithEvents tmrUsersShadowPool As System.Windows.Forms.Timer
    Private WithEvents tmrEWSWaitForResponse As System.Windows.Forms.Timer
    Private WithEvents tmrPendingConnectionWait As System.Windows.Forms.Timer
    Private WithEvents tmrClientWaitForResponse As System.Windows.Forms.Timer
    Private WithEvents tmrPortalWaitForResponse As System.Windows.Forms.Timer

#Region "Komunikacija So Citachi"

    ''' <summary>
    ''' VB array bounds are upper indices, so arrQ(2) holds 3 bytes, R(4) holds 5 and arrByteIn(512)
    ''' holds 513.
    ''' </summary>
    Private arrQ(2) As Byte
    Private W() As Byte = {14, 0, 21, 64, 1, 0, 0, 0, 0}
    Private Wx() As Byte = {5, 0, 80, 16, 0, &HBF, 0}
    Private Wq() As Byte = {14, 0, 21, 64, 22}
    Private Ws() As Byte = {&H8F, 1, 21, 64, 7}
    Private Wy() As Byte = {&H80, 1, 0, 0, 113}
    Private R(4) As Byte
    Private arrByteIn(512) As Byte
    Private strPoraka As String
    Private arrAddress(3) As Byte

    Private intSize As Integer
    Private intCommand As Integer
    Private intSendCommandX As Integer
    Private intSendCommandY As Integer

    'vo Rx
    Private intPocetok As Integer
    Private intCounter As Integer
    Private uintX As UInteger
    Private intByteIn As Integer

    'vo Tx
    Private Q As String
    Private Qx As String
    Private Qy As String

    Friend blnRestart As Boolean = False

    'transfer users
    Private m_intSentError As Integer
    Private m_strID As String

    'testiranje
    Private intClientNowLoop As Integer = 0

#End Region

#Region "Server"

    Private intMessageLength As Integer
    ''' <summary>
    ''' Four bytes, the size of an Integer.
    ''' </summary>
    Private arrMessageLength(3) As Byte
    Private listMessageForConnections As New List(Of Byte)

    Private intUploadUsersToBiometryReaderX As Integer
    Private intUploadUsersToBiometryReaderY As Integer

    Private intAddUserToReaderX As Integer
    Private intAddUserToReaderY As Integer
    Private intAddUserToReaderZ As Integer
    Private intDeleteIDFromReaderX As Integer
    Private intDeleteIDFromReaderY As Integer

    Private intSendEventsToClientsX As Integer

    Private intRecieveCommandFromClientX As Integer
    Private byteServerresponse As Byte
    Private stRecieveCommandFromClientX As stClient
    Private intOldDataRecieveCommandFromClient As Integer

    Private intTCPIndex As Integer
    Private stTCPX As stClient

    Private tcpListenerX As System.Net.Sockets.TcpListener

    Private intsubSendEventToAllClientsX As Integer
    Private intsubSendEventToAllClientsY As Integer

    Private stsubSendEventToClient As stClient

#End Region

#Region "Beacon"
    Private lngBeaconTimer As Long
    ''' <summary>
    ''' Field initializers run once when the form is constructed, so later changes to
    ''' glngSekundaTick do not affect this product.
    ''' </summary>
    Private lngBeaconWaitTime As Long = 5 * glngSekundaTick
    Private lngEWSWaitTimer As Long
    Private blnPortalWasConnected As Boolean
    Private blnCOnline As Boolean
    Private blnUse_UsersShadow As Boolean = False
    ''' <summary>
    ''' Added to Now.Ticks when a portal connects. Ticks are 100 ns, so 100000000 puts
    ''' LastSuccessfulCommunication ten seconds in the future.
    ''' </summary>
    Private lngBeaconWaitTimeForPortal As Long = 100000000
#End Region

#Region "Load Unload"

    Private intPortalNowLoop As Integer = 0
    ''' <summary>
    ''' Passed unchanged as the input buffer of IOControl with KeepAliveValues for each new portal
    ''' TcpClient.
    ''' </summary>
    Private KeepAliveTimer() As Byte = {1, 0, 0, 0, &H30, &H75, 0, 0, 1, 0, 0, 0}
    ''' <summary>
    ''' Kept in a field so the same delegate instance is available for RemoveHandler. SystemEvents
    ''' is static, so a registered handler keeps this form reachable until it is removed.
    ''' </summary>
    Private TimeHandler As EventHandler = New EventHandler(AddressOf subPromenetoVreme)

    Private Sub frmKomunikacija_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The form only hosts timers and the serial port, so it is hidden as well as minimized and
        ' kept off the taskbar.
        Me.Hide()

        subLoadTasks()

        subStartTCPListeners()

        ' A DefaultNetworkOnly row is required, because First throws when none matches.
        ' Use_UsersShadow below is optional, since FirstOrDefault returns Nothing instead.
        If CBool(gdtSistem.Select("Parameter = 'DefaultNetworkOnly'").First()("Value1")) Then

            Call subZapaliKomunikacija()

        Else

            Call subZapaliKomunikacijaSiteMrezi()

        End If

        AddHandler SystemEvents.TimeChanged, TimeHandler

        Dim dr As DataRow = gdtSistem.Select("Parameter = 'Use_UsersShadow'").FirstOrDefault()

        If Not IsNothing(dr) Then

            If CBool(dr("Value1")) Then

                Call subSetdaUsersShadow()
                blnUse_UsersShadow = True

                tmrUsersShadowPool.Enabled = True

            End If

        End If

        ' Enabled last, so its ticks begin only after the listeners, the portal connections and
        ' the shadow setting are in place.
        tmrPool.Enabled = True

    End Sub

    Private Sub subPromenetoVreme(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            ' A clock change makes stored Now.Ticks deadlines meaningless. The polling counter is
            ' moved one glngSekundaTick ahead, and the failed-biometry and beacon timers restart
            ' from the new time.
            lngPullingCycleCounter = Now.Ticks + glngSekundaTick


            lngLastTimeFailedBiometry = Now.Ticks



            lngBeaconTimer = Now.Ticks

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Start TCP listeners"

    Private Sub subStartTCPListeners()

        Try

            ' Only 4-byte (IPv4) addresses are kept. Each one is rebuilt from its raw bytes before
            ' use.
            Dim arrHosts() As IPAddress = Dns.GetHostEntry(Dns.GetHostName()).AddressList

            Dim arrIPs As New List(Of IPAddress)

            If IsNothing(arrHosts) OrElse arrHosts.Length > 0 Then

                For i As Integer = 0 To arrHosts.Length - 1

                    Dim arrBytes() As Byte = arrHosts(i).GetAddressBytes

                    If arrBytes.Length = 4 Then

                        Dim ipToAdd As New IPAddress(arrBytes)

                        arrIPs.Add(ipToAdd)

                    End If

                Next

            End If

            ' Each address gets two started listeners: one on gintPortEvents added to
            ' glist_TCPListeners, and one on gintPortLargeData added to
            ' glist_TCPListeners_LargeData.
            For i As Integer = 0 To arrIPs.Count - 1

                Dim iPEndPointX As New System.Net.IPEndPoint(arrIPs(i), gintPortEvents)

                Dim tl As New System.Net.Sockets.TcpListener(iPEndPointX)

                tl.Start()

                glist_TCPListeners.Add(tl)

                iPEndPointX = New System.Net.IPEndPoint(arrIPs(i), gintPortLargeData)

                tl = New System.Net.Sockets.TcpListener(iPEndPointX)

                tl.Start()

                glist_TCPListeners_LargeData.Add(tl)

            Next

            For Each tcpX As TcpListener In glist_TCPListeners

                If tcpX.LocalEndpoint.ToString = "127.0.0.1:" & gintPortEvents.ToString Then

                    Exit Sub

                End If

            Next

            Dim ipX As IPAddress = IPAddress.Parse("127.0.0.1")

            Dim tlX As New System.Net.Sockets.TcpListener(ipX, gintPortEvents)

            tlX.Start()

            glist_TCPListeners.Add(tlX)

            tlX = New System.Net.Sockets.TcpListener(ipX, gintPortLargeData)

            tlX.Start()

            glist_TCPListeners_LargeData.Add(tlX)

        Catch ex As System.Net.Sockets.SocketException

            ' A socket failure here, such as a port already in use, waits ten seconds and then
            ' ends the whole application. Other exception types propagate to the Load handler.
            Thread.Sleep(10000)

            End

        End Try


    End Sub

#End Region

#Region "Clients"

#Region "Start Com/LAN Ports"

    Private Sub subZapaliKomunikacija()

        If glistPortals.Count > 0 Then

            For i As Integer = 0 To glistPortals.Count - 1

                Try

                    ' The previous state is captured before any change, so a transition can be
                    ' detected after reconnecting.
                    blnPortalWasConnected = glistPortals(i).Connected

                    If glistPortals(i).Network Then

                        Dim blnNovKonektor As Boolean = False

                        ' An existing connection is reused only if the client, its socket and its
                        ' stream all exist and the socket reports connected. Any missing piece
                        ' closes the client and forces a new connection.
                        If blnPortalWasConnected Then

                            If IsNothing(glistPortals(i).TCP_Client) Then

                                blnNovKonektor = True

                            ElseIf IsNothing(glistPortals(i).TCP_Client.Client) Then

                                glistPortals(i).TCP_Client.Close()

                                blnNovKonektor = True

                            ElseIf Not glistPortals(i).TCP_Client.Client.Connected Then

                                glistPortals(i).TCP_Client.Close()

                                blnNovKonektor = True

                            ElseIf IsNothing(glistPortals(i).TCP_Stream) Then

                                glistPortals(i).TCP_Client.Close()

                                blnNovKonektor = True

                            End If

                        Else

                            blnNovKonektor = True

                        End If

                        If blnNovKonektor Then

                            Dim stPortalX As stPortal = glistPortals(i)

                            With stPortalX

                                Try

                                    If Not IsNothing(.TCP_Client) Then .TCP_Client.Close()

                                    .TCP_Client = New TcpClient

                                    .TCP_Client.ExclusiveAddressUse = False

                                    .TCP_Client.NoDelay = True

                                    .TCP_Client.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.KeepAlive, True)

                                    .TCP_Client.Client.IOControl(IOControlCode.KeepAliveValues, KeepAliveTimer, BitConverter.GetBytes(0))

                                    ' The connect is asynchronous with OnConnect as callback.
                                    ' tmrPortalWaitForResponse, restarted with the portal's
                                    ' ResponseTime, bounds the wait below.
                                    .TCP_Client.BeginConnect(.IP, .Port, New AsyncCallback(AddressOf OnConnect), .TCP_Client)

                                    tmrPortalWaitForResponse.Interval = .ResponseTime

                                    tmrPortalWaitForResponse.Enabled = True

                                    ' Busy-waits while pumping the message loop, so timer ticks
                                    ' and other UI-thread work still run. The loop ends only when
                                    ' the client connects or the timer has been disabled.
                                    Do

                                        Thread.Sleep(1)

                                        Application.DoEvents()

                                    Loop Until .TCP_Client.Connected OrElse tmrPortalWaitForResponse.Enabled = False

                                    ' Cleared in case the connection won, so a stale tick cannot
                                    ' follow.
                                    tmrPortalWaitForResponse.Enabled = False

                                    If .TCP_Client.Connected Then

                                        .TCP_Stream = .TCP_Client.GetStream

                                        ' Stream timeouts are in milliseconds: 3 s for reads and 2
                                        ' s for writes.
                                        .TCP_Stream.ReadTimeout = 3000
                                        .TCP_Stream.WriteTimeout = 2000

                                    End If

                                    .Connected = .TCP_Client.Connected

                                    ' Clients are notified only on a change. The message is byte
                                    ' 1, then 32 when connected or 33 when not, then the bytes of
                                    ' RedBr. If RedBr is the Integer 3, a new connection sends 1,
                                    ' 32, 3, 0, 0, 0 on a little-endian machine.
                                    If .Connected <> blnPortalWasConnected Then

                                        glistMessageForClient.Clear()

                                        glistMessageForClient.Add(1)

                                        If .Connected Then

                                            glistMessageForClient.Add(32)

                                            .LastSuccessfulCommunication = Now.Ticks + lngBeaconWaitTimeForPortal

                                            subWriteSistemEvent(.RedBr, 31002, 0, .Name, "")

                                        Else

                                            glistMessageForClient.Add(33)

                                            subWriteSistemEvent(.RedBr, 31001, 0, .Name, "")

                                        End If

                                        glistMessageForClient.AddRange(BitConverter.GetBytes(glistPortals(i).RedBr))

                                        subSendEventToAllClients()

                                    End If

                                    ' Changes are made on the local copy, and both this path and
                                    ' the catch store it back into glistPortals(i).
                                    glistPortals(i) = stPortalX

                                Catch ex As Exception

                                    ' A failed reconnect always broadcasts the 33 message, even
                                    ' when the portal was already disconnected.
                                    .Connected = False

                                    glistPortals(i) = stPortalX

                                    glistMessageForClient.Clear()

                                    glistMessageForClient.Add(1)

                                    glistMessageForClient.Add(33)

                                    glistMessageForClient.AddRange(BitConverter.GetBytes(glistPortals(i).RedBr))

                                    subSendEventToAllClients()

                                End Try

                            End With

                        End If 'blnNovKonektor

                    Else

                        Dim stPortalX As stPortal = glistPortals(i)

                        With stPortalX

                            ' All serial portals share one comSerial, so each one closes it and
                            ' reopens it on its own Com. After the loop, only the last serial
                            ' portal processed can have left it open.
                            If comSerial.IsOpen Then

                                comSerial.Close()

                            End If

                            comSerial.PortName = .Com

                            Try

                                comSerial.Open()

                                .Connected = True

                                glistPortals(i) = stPortalX

                                If .Connected <> blnPortalWasConnected Then

                                    If .Connected Then

                                        subWriteSistemEvent(.RedBr, 31002, 0, .Name, "")

                                    Else

                                        subWriteSistemEvent(.RedBr, 31001, 0, .Name, "")

                                    End If

                                    glistMessageForClient.Clear()

                                    glistMessageForClient.Add(1)

                                    If .Connected Then

                                        glistMessageForClient.Add(32)

                                    Else

                                        glistMessageForClient.Add(33)

                                    End If

                                    glistMessageForClient.AddRange(BitConverter.GetBytes(glistPortals(i).RedBr))

                                    subSendEventToAllClients()

                                End If

                            Catch ex As Exception

                                .Connected = False

                                glistPortals(i) = stPortalX

                                ' Unlike the LAN path, a failed serial open notifies clients only
                                ' when glistClients is not empty.
                                If glistClients.Count > 0 Then

                                    glistMessageForClient.Clear()

                                    glistMessageForClient.Add(1)

                                    glistMessageForClient.Add(33)

                                    glistMessageForClient.AddRange(BitConverter.GetBytes(glistPortals(i).RedBr))

                                    subSendEventToAllClients()

                                End If

                            End Try

                        End With

                    End If 'LAN-COM

                Catch ex As Exception

                End Try


                ' These run after every portal, so beacons, pending connections and client
                ' commands are serviced between slow connection attempts. With no portals, none of
                ' them runs here.
                subSendBeacon()

                subCheckPendingConnections()

                subRecieveCommandFromClient()

            Next

        End If

    End Sub

#End Region


#End Region

#Region "Site mreži"

    Friend listPendingUpdates As New List(Of stPendingUpdate)
    ''' <summary>
    ''' Despite its prefix, this is a Long: 20 times glngMiliSekundaTick, fixed at construction.
    ''' </summary>
    Private intPullingCycle As Long = 20 * glngMiliSekundaTick
    Private lngPullingCycleCounter As Long = 0

    Private lngCycle_CheckPortals As Long = 5 * glngSekundaTick
    Private lngCycle_CheckPortalsCounter As Long = 0

    ''' <summary>
    ''' Starts at the moment the form is constructed and is reset to the current time by the
    ''' clock-change handler.
    ''' </summary>
    Private lngLastTimeFailedBiometry As Long = Now.Ticks
    Private lngRetryTimeForBiometryUpdate As Long = 10 * glngSekundaTick
    Private blnBiometryLastUpdateFailed As Boolean

    Private TUser As UInteger
    Private TID As UInteger
    Private TReader As Integer
    Private TTask As Byte

    Private intCurrentUpdate As Integer
    Private intPortalTask As Integer
    Private rowReaderTask As DataRow
    Private rowUserTask As DataRow

#End Region

End Class
