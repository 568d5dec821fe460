Imports System.Net.Sockets
Imports Microsoft.VisualBasic.Strings
''' <summary>
''' Hidden form that owns both TCP channels to the server and the timer that polls them. fnConnect
''' opens the event channel, authorizes on it to get the session AES key and the large-data port,
''' opens the large-data channel, then syncs the cached tables. After that, tmrEvents_Tick drains
''' frames from both channels and hands each one, by its first decrypted byte, to a subObrabotiX
''' handler. Every frame read here is a 33 marker byte, a four-byte length, that many encrypted
''' bytes and a closing 10 byte.
''' </summary>
Public Class frmKomunikacija

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Q As String, Qx As String, Qy As String, m_strID As String
    ''' <summary>
    ''' Event channel, used for small commands and notifications in both directions. Every Write in
    ''' this class goes to its stream, including the table sync requests and the chunked uploads of
    ''' fnSendLargeDataToServer.
    ''' </summary>
    Private tcpclientEvents As System.Net.Sockets.TcpClient
    Private streamEvents As NetworkStream
    ''' <summary>
    ''' Large-data channel. It connects to the port the server hands out during authorization, and
    ''' this class only reads from it: startup tables, backups and report results.
    ''' </summary>
    Private tcpClientLargeData As TcpClient
    Private streamLargeData As NetworkStream
    Private portLargeData As Integer
    ''' <summary>
    ''' Length of the frame currently being read on each channel, taken from the four-byte header.
    ''' The fields are reused for every frame, so they are meaningful only while one frame is being
    ''' parsed.
    ''' </summary>
    Private intMessageLength As Integer, intMessageLengthLargeData As Integer
    ''' <summary>
    ''' Four-byte buffers (upper bound 3) that receive the frame length header before BitConverter
    ''' turns it into an Int32.
    ''' </summary>
    Private arrMessageLength(3) As Byte, arrMessageLengthLargeData(3) As Byte
    ''' <summary>
    ''' Decrypted payload of the last complete event frame. The handlers read this field directly
    ''' instead of taking it as a parameter, so it must stay unchanged until the dispatching handler
    ''' returns.
    ''' </summary>
    Private arrEventFromServer() As Byte
    ''' <summary>
    ''' Decrypted payload of the last large-data frame. fnObrabotiDatatableRecieved,
    ''' subObrabotiBackup and subObrabotiReports read it directly.
    ''' </summary>
    Private arrEventFromServerLargeData() As Byte
    ''' <summary>
    ''' Byte size of the compressed data row inside add/change messages, assembled from payload
    ''' bytes 6 (low) and 7 (high).
    ''' </summary>
    Private inDataRowSize As Integer
    Private listMessageForServerLargeData As New List(Of Byte)
    ''' <summary>
    ''' Countdown that stops the marker search in subCheckEventsDataIncoming after the bytes that
    ''' were available when the search began.
    ''' </summary>
    Private intEvents_Tick As Integer
    Private intObrabotiPodatociX As Integer
    Private intLargeData_TickX As Integer
    ''' <summary>
    ''' Deadline and idle gap for event frames. lngEventWaitTime is 2 glngSekundaTick units of
    ''' Now.Ticks. The gap applies both while waiting for the header and between growths of the
    ''' receive buffer.
    ''' </summary>
    Private lngEventTimer As Long, lngEventWaitTime As Long = 2 * glngSekundaTick
    Private ArrivedDataEvents As Integer
    ''' <summary>
    ''' Beacon deadline. It is pushed lngBeaconWaitTime (30 glngSekundaTick units) ahead after each
    ''' successful connect and each complete event frame. Once Now.Ticks passes it, tmrEvents_Tick
    ''' reconnects. Setting it to 0 forces that on the next tick.
    ''' </summary>
    Private lngBeaconTimer As Long, lngBeaconWaitTime As Long = 30 * glngSekundaTick
    Private strServerVersion As String
    ''' <summary>
    ''' Server version parsed from the authorization reply. subObrabotiBeacon reads the counters
    ''' only when it is above 1.0.3.0.
    ''' </summary>
    Friend ServerVersion As System.Version

    ''' <summary>
    ''' The form is never shown. It is loaded only to host the channel state, the timer and the
    ''' message handlers.
    ''' </summary>
    Private Sub frmKomunikacija_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Hide()
    End Sub

#Region " *** KOMUNIKACIJA *** "
    ''' <summary>
    ''' Ja zapocnuva funkcijata za vspostavuvanje na komunikacijata so serverot i zatoa vrakja True dokolku uspeala.
    ''' </summary>
    Friend Function fnConnect() As Boolean
        ' Resume Next covers only the teardown of a previous session, so that a failure closing
        ' one stale stream or client still lets the others be released. From the On Error GoTo
        ' below, errors go to L0 instead.
        On Error Resume Next
        If Not IsNothing(streamEvents) Then
            streamEvents.Close()
            streamEvents.Dispose()
            streamEvents = Nothing
        End If
        If Not IsNothing(tcpclientEvents) Then
            tcpclientEvents.Close()
            tcpclientEvents = Nothing
        End If
        If Not IsNothing(streamLargeData) Then
            streamLargeData.Dispose()
            streamLargeData.Close()
            streamLargeData = Nothing
        End If
        If Not IsNothing(tcpClientLargeData) Then
            tcpClientLargeData.Close()
            tcpClientLargeData = Nothing
        End If
        ' Every global table is dropped so nothing from an earlier server survives.
        ' fnLoadTablesAtStartup refills them from the cache or from the server.
        gdtUsers = Nothing
        gdtDepartments = Nothing
        gdtReaders = Nothing
        gdtWiegand = Nothing
        gdtAL = Nothing
        gdtOperators = Nothing
        gdtRType = Nothing
        gdtDesktopRType = Nothing
        gdtSistem = Nothing
        gdtPortals = Nothing
        gdtReports = Nothing
        gdtEvents = Nothing

        On Error GoTo L0
        frmMain.tssEventsConnected.Text = My.Resources.ServerConnection_Connecting
        ' Retries the event connect until it succeeds or gblnDisconnect or gblnKRAJ becomes set.
        ' Each attempt waits for its own timeout inside fnZapaliKomunikacijaEventi. DoEvents keeps
        ' the UI responsive, and it is also what lets those flags change while this loop runs.
        Do
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop Until gblnDisconnect OrElse gblnKRAJ OrElse fnZapaliKomunikacijaEventi()
        If gblnDisconnect Or gblnKRAJ Then Return False
        frmMain.tssEventsConnected.Text = My.Resources.ServerConnection_TCP_Connected

        ' Authorization has to finish before the large-data connect, because it sets
        ' gintPortLargeData and AESKey, which that connect and every later frame depend on. A
        ' False result always shows ServerRefusedConnection here, even when
        ' fnAuthorizationEventChannel has already shown a more specific notice.
        If Not fnAuthorizationEventChannel() Then
            gimgIcon = My.Resources.Client_Icon_Exclamation
            gblnNotificationAutomaticallyCloses = False
            gstrNotificationText = My.Resources.ServerRefusedConnection
            NotificationStyle = 3
            Dim frmN As New frmNotification
            frmN.ShowDialog()
            Return False
        End If
        If gblnDisconnect Or gblnKRAJ Then Return False
        frmMain.tssEventsConnected.Text = My.Resources.ConnectingDataChannel

        ' Same retry pattern for the large-data port, which only exists once authorization has
        ' returned it.
        Do
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop Until gblnDisconnect OrElse gblnKRAJ OrElse fnZapaliKomunikacijaLargeData()

        If gblnDisconnect Or gblnKRAJ Then Return False
        frmMain.tssEventsConnected.Text = My.Resources.ServerConnection_Connected & "  V." & strServerVersion

        '----Inicijalizacija
        Dim dblDate As Double = 0
        For intCnt = 0 To garrTableNames.Count - 1
            garrTablesLocalDate(intCnt) = dblDate
        Next

        ' Tables.tmr holds an Int32 count followed by one Double per table. It is used only when
        ' both the size and the count match. With 12 tables the file must be 4 + 8 × 12 = 100
        ' bytes and start with 12; anything else leaves the zero dates in place.
        If gblnUseCache Then
            Dim strPath As String = String.Concat(My.Application.Info.DirectoryPath, "\Servers\", frmMain.tsmiServerName.Text)
            If Not IO.Directory.Exists(strPath) Then
                IO.Directory.CreateDirectory(strPath)
            End If
            strPath &= "\Tables.tmr"
            'Proverka dali postoi
            If IO.File.Exists(strPath) Then
                Using fs As New System.IO.FileStream(strPath, IO.FileMode.Open)
                    Dim br As New System.IO.BinaryReader(fs)
                    If fs.Length = 4 + 8 * garrTablesLocalDate.Length AndAlso br.ReadInt32() = garrTablesLocalDate.Length Then
                        For intCnt = 0 To garrTablesLocalDate.Length - 1
                            garrTablesLocalDate(intCnt) = br.ReadDouble()
                        Next
                    End If
                End Using
            Else
                ' With no cache file present, one is written holding the zero dates. Later runs
                ' then find a file whose size and count pass the check above.
                Using fs As New System.IO.FileStream(strPath, IO.FileMode.OpenOrCreate)
                    Dim bw As New System.IO.BinaryWriter(fs)
                    bw.Write(garrTablesLocalDate.Length)
                    For Each dblDatum As Double In garrTablesLocalDate
                        bw.Write(dblDatum)
                    Next
                    bw.Flush()
                End Using
            End If
        End If

        ' The beacon deadline is armed only after the tables have loaded, so the timer does not
        ' start a reconnect in the middle of the initial sync.
        If fnLoadTablesAtStartup() Then
            lngBeaconTimer = Now.Ticks + lngBeaconWaitTime
            Return True
        Else
            ' When the load stopped because gblnDisconnect was set, no failure notice is shown;
            ' the caller gets False either way.
            If gblnDisconnect = False Then
                gimgIcon = My.Resources.Client_Icon_Exclamation
                gblnNotificationAutomaticallyCloses = False
                gstrNotificationText = My.Resources.DatatablesNotRecieved
                NotificationStyle = 3
                Dim frmN As New frmNotification
                frmN.ShowDialog()
            End If

            Return False
        End If

' Any runtime error after the teardown lands here, and subDisconnect resets the connection state,
' the UI and the tables.
L0:
        subDisconnect()
        Return False

    End Function
    ''' <summary>
    ''' Opens the event connection. It starts an asynchronous connect and polls Connected for up to
    ''' 3 glngSekundaTick units, pumping messages meanwhile. On timeout or exception the fields are
    ''' cleared and False lets fnConnect retry with a fresh TcpClient. On success, the read and
    ''' write timeouts (3000 and 2000 ms) bound every later blocking Read, ReadByte and Write on
    ''' this channel.
    ''' </summary>
    Public Function fnZapaliKomunikacijaEventi() As Boolean
        Try
            'Zapocnuvanje na komunikacija so serverot za prakjanje i primanje eventi
            tcpclientEvents = New TcpClient
            ' 1 MiB receive buffer, so a burst of event frames can queue while the UI thread is
            ' busy between timer ticks.
            tcpclientEvents.ReceiveBufferSize = 1024 * 1024
            ' gstrPortEventi is a string converted with CInt. A non-numeric value throws, and the
            ' Catch turns that into a failed attempt.
            tcpclientEvents.BeginConnect(gstrServerIPAddress, CInt(gstrPortEventi), AddressOf OnConnect, _
                                         tcpclientEvents)

            Dim lngTimeOut As Long = Now.Ticks + (3 * glngSekundaTick)
            Do
                Threading.Thread.Sleep(1)
                System.Windows.Forms.Application.DoEvents()
                If tcpclientEvents.Connected Then Exit Do
            Loop Until Now.Ticks > lngTimeOut

            If Not tcpclientEvents.Connected Then
                tcpclientEvents = Nothing
                Return False
            End If

            'inicijalizacija na vlez i izlez Streamovi
            streamEvents = tcpclientEvents.GetStream
            streamEvents.ReadTimeout = 3000
            streamEvents.WriteTimeout = 2000
            Return True

        Catch
            tcpclientEvents = Nothing
            streamEvents = Nothing
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sends the login frame on the event channel, encrypted with AES_KEY_Predefined because no
    ''' session key exists yet, and parses the one reply. Only result code eSe10 returns True, after
    ''' filling AESKey, gintPortLargeData, ServerVersion and garrTablesDate. Every other code, a
    ''' malformed or short frame, a timeout or an exception returns False.
    ''' </summary>
    Public Function fnAuthorizationEventChannel() As Boolean
        Try
            '----
            '0.28 - -
            'Authorization Code
            '1 byte - UserName length
            '? bytes - UserName 
            '1 byte - Password length
            '? bytes - Password 
            '1 byte - Computer Name length
            '? bytes - Computer Name
            '1 bytes - Major Version
            '1 bytes - Minor Version
            '1 bytes - Build Version
            '1 bytes - Revision Version
            '4 bytes - Rockey ID
            'Odgovor od Ciljniot program:
            '0.10 - Avtorizacija prifatena. - AES Key + int32 PortLargeData
            '0.12 - Konekcija Odbiena - Nepoznat operator
            '----
            glistMessageForServer.Clear()
            glistMessageForServer.Add(0) : glistMessageForServer.Add(28)
            ' Each string goes out as UTF-8 prefixed by one length byte. Adding the Integer length
            ' to a List(Of Byte) converts it implicitly, so a UTF-8 form longer than 255 bytes
            ' throws, and the Catch returns False.
            Dim arrPW As Byte() = System.Text.Encoding.UTF8.GetBytes(gstrLoginName)
            glistMessageForServer.Add(arrPW.Length)
            glistMessageForServer.AddRange(arrPW)

            arrPW = System.Text.Encoding.UTF8.GetBytes(gstrLoginPassword)
            glistMessageForServer.Add(arrPW.Length)
            glistMessageForServer.AddRange(arrPW)

            arrPW = System.Text.Encoding.UTF8.GetBytes(My.Computer.Name)
            glistMessageForServer.Add(arrPW.Length)
            glistMessageForServer.AddRange(arrPW)

            'Verzija na programot!
            glistMessageForServer.Add(My.Application.Info.Version.Major)
            glistMessageForServer.Add(My.Application.Info.Version.Minor)
            glistMessageForServer.Add(My.Application.Info.Version.Build)
            glistMessageForServer.Add(My.Application.Info.Version.Revision)

            ' The four bytes BitConverter produces for the Integer identifier close the login
            ' payload.
            glistMessageForServer.AddRange(BitConverter.GetBytes(HID_Rockey))

            ' fnCreateMessage returns the framed, encrypted message, which replaces the list
            ' contents that were just built.
            glistMessageForServer = fnCreateMessage(glistMessageForServer, AES_KEY_Predefined)

            streamEvents.Write(glistMessageForServer.ToArray, 0, glistMessageForServer.Count)

            ' Waits up to 10 glngSekundaTick units for at least 5 bytes: the 33 marker plus the
            ' four-byte length.
            Dim lngTimeOut As Long = Now.Ticks + (10 * glngSekundaTick)
            Do
                Application.DoEvents()
                Threading.Thread.Sleep(1)
                If tcpclientEvents.Available > 4 Then Exit Do
            Loop Until Now.Ticks > lngTimeOut

            If tcpclientEvents.Available < 5 Then Return False

            ' Reads the frame as marker, length, payload, end byte. When fewer than length + 1
            ' bytes are buffered, it waits once for 100 ms. It then requires the payload plus the
            ' closing 10 byte to be present; otherwise the login fails.
            If streamEvents.ReadByte = 33 Then
                streamEvents.Read(arrMessageLength, 0, 4)
                intMessageLength = BitConverter.ToInt32(arrMessageLength, 0)
                If intMessageLength > 0 Then
                    If tcpclientEvents.Available < intMessageLength + 1 Then
                        Threading.Thread.Sleep(100)
                    End If
                    If tcpclientEvents.Available > intMessageLength Then
                        Array.Resize(arrEventFromServer, intMessageLength)
                        streamEvents.Read(arrEventFromServer, 0, intMessageLength)

                        If streamEvents.ReadByte = 10 Then
                            arrEventFromServer = fnDecrypt(arrEventFromServer, AES_KEY_Predefined)

                            ' A reply payload starts with 0; byte 1 is the result code, compared
                            ' against SetupKomunikaciska values.
                            If arrEventFromServer(0) = 0 Then
                                Select Case arrEventFromServer(1)
                                    Case SetupKomunikaciska.eSe12 'Bad username or password
                                        gimgIcon = My.Resources.Client_Icon_Exclamation
                                        gblnNotificationAutomaticallyCloses = False
                                        gstrNotificationText = My.Resources.ServerConnection_InvalidOperatorNamePassword
                                        NotificationStyle = 3
                                        Dim frmN As New frmNotification
                                        frmN.ShowDialog()

                                        Return False
                                    Case SetupKomunikaciska.eSe11 'user already logged in
                                        gimgIcon = My.Resources.Client_Icon_Exclamation
                                        gblnNotificationAutomaticallyCloses = False
                                        gstrNotificationText = My.Resources.ServerConnection_OperatorAlreadyLoggedIn
                                        NotificationStyle = 3
                                        Dim frmN As New frmNotification
                                        frmN.ShowDialog()
                                        Return False

                                    Case SetupKomunikaciska.eSe10   'Avtorizacija prifatena.
                                        ' eSe10 payload layout: bytes 2–17 are the 16-byte session
                                        ' key, 18–21 the large-data port, 22–25 the server
                                        ' version, then one Double per table from offset 26. For
                                        ' example, table 3's date sits at 26 + 3 × 8 = 50.
                                        Array.ConstrainedCopy(arrEventFromServer, 2, AESKey, 0, 16) 'AES Key
                                        gintPortLargeData = BitConverter.ToInt32(arrEventFromServer, 18)
                                        frmMain.tsslLogin.Text = gstrLoginName
                                        ServerVersion = New Version(CInt(arrEventFromServer(22)), CInt(arrEventFromServer(23)), CInt(arrEventFromServer(24)), CInt(arrEventFromServer(25)))
                                        strServerVersion = ServerVersion.ToString

                                        Dim intCntX As Integer
                                        For intCntX = 0 To garrTableNames.Count - 1
                                            garrTablesDate(intCntX) = BitConverter.ToDouble(arrEventFromServer, intCntX * 8 + 26)
                                        Next

                                        ' Only the Minor components are compared here. A mismatch
                                        ' shows a non-modal notice saying which side should
                                        ' update, and the login still succeeds.
                                        If My.Application.Info.Version.Minor < ServerVersion.Minor Then
                                            gimgIcon = My.Resources.Client_Icon_Info
                                            gblnNotificationAutomaticallyCloses = False
                                            gstrNotificationText = My.Resources.VersionMismatch_MinorVer_UpdateClient _
                                            & vbNewLine & vbNewLine & My.Resources.VersionMismatch_ClientVersion & " " & My.Application.Info.Version.ToString _
                                            & vbNewLine & "***************************" & vbNewLine & My.Resources.VersionMismatch_ServerVersion & " " & ServerVersion.ToString & vbNewLine & "***************************"
                                            NotificationStyle = 3
                                            Dim frmN As New frmNotification
                                            frmN.Show()
                                        ElseIf My.Application.Info.Version.Minor > ServerVersion.Minor Then
                                            gimgIcon = My.Resources.Client_Icon_Info
                                            gblnNotificationAutomaticallyCloses = False
                                            gstrNotificationText = My.Resources.VersionMismatch_MinorVer_UpdateServer _
                                            & vbNewLine & vbNewLine & My.Resources.VersionMismatch_ClientVersion & " " & My.Application.Info.Version.ToString _
                                            & vbNewLine & "***************************" & vbNewLine & My.Resources.VersionMismatch_ServerVersion & " " & ServerVersion.ToString & vbNewLine & "***************************"
                                            NotificationStyle = 3
                                            Dim frmN As New frmNotification
                                            frmN.Show()
                                        End If
                                    Case SetupKomunikaciska.eSe13
                                        ' eSe13 carries only the server version in bytes 2–5. The
                                        ' Major comparison decides which side the notice tells to
                                        ' update, and the login fails in both branches.
                                        Dim ServerVersionX As New System.Version(CInt(arrEventFromServer(2)), CInt(arrEventFromServer(3)), CInt(arrEventFromServer(4)), CInt(arrEventFromServer(5)))
                                        If My.Application.Info.Version.Major < ServerVersionX.Major Then
                                            gimgIcon = My.Resources.Client_Icon_Exclamation
                                            gblnNotificationAutomaticallyCloses = False
                                            gstrNotificationText = My.Resources.VersionMismatch_MajorVer_UpdateClient _
                                            & vbNewLine & vbNewLine & My.Resources.VersionMismatch_ClientVersion & " " & My.Application.Info.Version.ToString _
                                            & vbNewLine & "***************************" & vbNewLine & My.Resources.VersionMismatch_ServerVersion & " " & ServerVersionX.ToString & vbNewLine & "***************************"
                                            NotificationStyle = 3
                                            Dim frmN As New frmNotification
                                            frmN.Show()

                                        Else
                                            gimgIcon = My.Resources.Client_Icon_Exclamation
                                            gblnNotificationAutomaticallyCloses = False
                                            gstrNotificationText = My.Resources.VersionMismatch_MajorVer_UpdateServer _
                                            & vbNewLine & vbNewLine & My.Resources.VersionMismatch_ClientVersion & " " & My.Application.Info.Version.ToString _
                                            & vbNewLine & "***************************" & vbNewLine & My.Resources.VersionMismatch_ServerVersion & " " & ServerVersionX.ToString & vbNewLine & "***************************"
                                            NotificationStyle = 3
                                            Dim frmN As New frmNotification
                                            frmN.Show()

                                        End If
                                        Return False
                                    Case Else
                                        Return False
                                End Select
                            Else
                                Return False
                            End If

                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If

            ' Reached only through the eSe10 branch, since every other path returns earlier.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Opens the large-data connection with the same asynchronous connect and 3-unit polling as the
    ''' event channel, but to gintPortLargeData and with a 100 MiB receive buffer for whole tables
    ''' and backups. It depends on fnAuthorizationEventChannel having set that port first.
    ''' </summary>
    Public Function fnZapaliKomunikacijaLargeData() As Boolean
        Try
            'Zapocnuvanje na komunikacija so serverot za prakjanje i primanje eventi
            tcpClientLargeData = New TcpClient
            tcpClientLargeData.ReceiveBufferSize = 1024 * 1024 * 100
            tcpClientLargeData.BeginConnect(gstrServerIPAddress, gintPortLargeData, AddressOf OnConnect, _
                                            tcpClientLargeData)

            Dim lngTimeOut As Long = Now.Ticks + (3 * glngSekundaTick)
            Do
                Threading.Thread.Sleep(1)
                System.Windows.Forms.Application.DoEvents()
                If tcpClientLargeData.Connected Then Exit Do
            Loop Until Now.Ticks > lngTimeOut

            If Not tcpClientLargeData.Connected Then
                tcpClientLargeData = Nothing
                Return False
            End If

            'inicijalizacija na vlez i izlez Streamovi
            streamLargeData = tcpClientLargeData.GetStream
            streamLargeData.ReadTimeout = 3000
            streamLargeData.WriteTimeout = 2000

            Return True
        Catch
            tcpClientLargeData = Nothing
            streamLargeData = Nothing
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Syncs every table at startup. A table whose server date equals its cached date is loaded
    ''' from its .tla file. Otherwise a sync request goes out on the event channel and the reply is
    ''' read from the large-data channel before the next table is handled, so only one table is in
    ''' flight at a time. The dates are saved at the end, and the result is False on any failed
    ''' table or on disconnect.
    ''' </summary>
    Public Function fnLoadTablesAtStartup() As Boolean
        Try
            frmMain.pbLoadingTables.Value = 0
            frmMain.pbLoadingTables.Visible = True
            frmMain.pbLoadingTables.Maximum = glistDataTablesFromServer.Count
            For intTable = 0 To glistDataTablesFromServer.Count - 1
                ' Table 6 is loaded from cache even when its date differs. Its request then
                ' carries the local date, and fnObrabotiDatatableRecieved merges the reply into
                ' that cached gdtUsers. A failed cache read resets the local date to 0, which
                ' forces a full download of that table.
                If garrTablesDate(intTable) = garrTablesLocalDate(intTable) OrElse intTable = 6 Then
                    If fnLoadTableFromFile(intTable) Then

                        frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                      "", "Load from cache", garrTableNames(intTable), "", "", "", "", frmMain.ilIkoni.Images("server"), "", ""})

                    Else
                        garrTablesLocalDate(intTable) = 0
                    End If

                End If

                ' Still runs after a successful cache load for table 6, because that load does not
                ' change the local date.
                If garrTablesDate(intTable) <> garrTablesLocalDate(intTable) Then

                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                  "", "Receiving...", garrTableNames(intTable), "", "", "", "", frmMain.ilIkoni.Images("server"), "", ""})

                    glistMessageForServer.Clear()
                    glistMessageForServer.Add(20) 'Baranje za Sinhronizacija
                    glistMessageForServer.Add(intTable)
                    ' Table 6 adds its local date as 8 bytes and table 8 adds the language number
                    ' as one byte. Every other table is requested with just the two bytes 20 and
                    ' the table index.
                    Select Case intTable
                        Case 6
                            glistMessageForServer.AddRange(BitConverter.GetBytes(garrTablesLocalDate(intTable)))
                        Case 8
                            glistMessageForServer.Add(CByte(gstrLanguageNumber))
                    End Select
                    glistMessageForServer = fnCreateMessage(glistMessageForServer, AESKey)
                    streamEvents.Write(glistMessageForServer.ToArray, 0, glistMessageForServer.Count)

                    ' One failed table ends the whole load with False, before Tables.tmr is
                    ' rewritten for this run. Tables already received keep the .tla files written
                    ' for them.
                    If fnReadLargeDataAtStartup() = False Then Return False
                    Threading.Thread.Sleep(1)
                    Application.DoEvents()

                End If
                frmMain.pbLoadingTables.Value += 1
                ' On disconnect the loop stops, the dates of the tables handled so far are still
                ' saved, and the False result tells fnConnect the load is incomplete.
                If gblnDisconnect Then
                    Exit For
                End If
            Next
            subZapisiTableDateToFile()
            frmMain.pbLoadingTables.Value = 0
            frmMain.pbLoadingTables.Visible = False
            Return gblnDisconnect = False
        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                            "frmKomunikacija", "subLoadTablesAtStartup", "arrEventFromServerLargeData(0)", ex.Message, arrEventFromServerLargeData(0).ToString, _
                                            "arrEventFromServerLargeData(1)", arrEventFromServerLargeData(1).ToString, frmMain.ilIkoni.Images("Exception"), "", ""})
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads exactly one frame from the large-data channel. It waits up to 30 glngSekundaTick units
    ''' for the header, then for the body with a 10-unit idle timeout that restarts whenever
    ''' Available changes. A large table arriving slowly is therefore not cut off, while one that
    ''' stalls gives up after 10 idle units. Only type 20 is accepted; everything else yields False.
    ''' </summary>
    Private Function fnReadLargeDataAtStartup() As Boolean
        Try
            Dim lngTimeOut As Long = Now.Ticks + (30 * glngSekundaTick)
            Do
                Threading.Thread.Sleep(1)
                Application.DoEvents()
                If tcpClientLargeData.Available > 4 Then Exit Do
            Loop Until Now.Ticks > lngTimeOut

            If tcpClientLargeData.Available < 5 Then Return False

            ' Logs how many bytes beyond the five header bytes have arrived so far.
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                      "", "First packet", (tcpClientLargeData.Available - 5).ToString, "", "", "", "", frmMain.ilIkoni.Images("server"), "", ""})

            If streamLargeData.ReadByte = 33 Then
                streamLargeData.Read(arrMessageLengthLargeData, 0, 4)
                intMessageLengthLargeData = BitConverter.ToInt32(arrMessageLengthLargeData, 0)
                If intMessageLengthLargeData > 0 Then
                    lngTimeOut = Now.Ticks + (10 * glngSekundaTick)
                    Dim intAvailable As Integer = tcpClientLargeData.Available

                    Do
                        Threading.Thread.Sleep(1)
                        Application.DoEvents()
                        If intAvailable <> tcpClientLargeData.Available Then
                            intAvailable = tcpClientLargeData.Available
                            lngTimeOut = Now.Ticks + (10 * glngSekundaTick)
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          "", "Receiving...", (intAvailable).ToString, "of", intMessageLengthLargeData.ToString, "", "", frmMain.ilIkoni.Images("server"), "", ""})

                        End If
                        ' Stops once at least length + 1 bytes are buffered (payload plus closing
                        ' 10 byte), on idle timeout, or on disconnect.
                        If tcpClientLargeData.Available > intMessageLengthLargeData OrElse Now.Ticks > lngTimeOut OrElse gblnDisconnect Then Exit Do
                    Loop

                    If gblnDisconnect Then Return False

                    If tcpClientLargeData.Available > intMessageLengthLargeData Then
                        Array.Resize(arrEventFromServerLargeData, intMessageLengthLargeData)
                        streamLargeData.Read(arrEventFromServerLargeData, 0, intMessageLengthLargeData)
                        If streamLargeData.ReadByte = 10 Then
                            ' The payload is decrypted with the session key from authorization;
                            ' byte 0 of the result is the message type.
                            arrEventFromServerLargeData = fnDecrypt(arrEventFromServerLargeData, AESKey)

                            Select Case arrEventFromServerLargeData(0)

                                Case 20 'Datatable Recieved
                                    Return fnObrabotiDatatableRecieved()
                            End Select
                        End If
                    End If
                End If

            End If
            Return False
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                           "frmKomunikacija", "fnReadLargeDataAtStartup", "Exception", ex.Message, "arrEventFromServer(0) = " & arrEventFromServerLargeData(0).ToString, _
                                           "arrEventFromServer(1) = " & arrEventFromServerLargeData(1).ToString, "", frmMain.ilIkoni.Images("Exception"), "", ""})
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decodes a type 20 payload: byte 1 is the table index, bytes 2–5 the length, and the
    ''' serialized table starts at offset 6. It stores the table in its global, rewrites the cache
    ''' file and sets the local date to the server date. It returns False on an out-of-range length,
    ''' a failed deserialization or an unknown index.
    ''' </summary>
    Function fnObrabotiDatatableRecieved() As Boolean
        Dim dt As New DataTable
        Try
            Dim intTabela As Int32 = arrEventFromServerLargeData(1)
            Dim lngLenghtDaDaniTabelata As Int32 = BitConverter.ToInt32(arrEventFromServerLargeData, 2)
            ' The declared length must fit after the six header bytes with a byte to spare. A
            ' 1000-byte payload accepts at most 993.
            If lngLenghtDaDaniTabelata < 0 OrElse lngLenghtDaDaniTabelata > arrEventFromServerLargeData.Length - 7 Then Return False
            Dim arrZaTabela(lngLenghtDaDaniTabelata) As Byte
            Array.ConstrainedCopy(arrEventFromServerLargeData, 6, arrZaTabela, 0, arrZaTabela.Length)

            'sozdavanje Datatable
            dt = fnDeSerializeAndDeCompressDATATABLE(arrZaTabela)
            If Not IsNothing(dt) Then

                Select Case intTabela
                    Case 0
                        gdtAL = dt
                    Case 1
                        gdtDepartments = dt
                    Case 2
                        gdtOperators = dt
                    Case 3
                        gdtPortals = dt
                    Case 4
                        gdtReaders = dt
                    Case 5
                        gdtSistem = dt
                    Case 6
                        ' Table 6 is replaced outright when there is no gdtUsers yet or the local
                        ' date is 0. Otherwise each received row overwrites the row with the same
                        ' RedBr or is imported as new. Rows.Find requires RedBr to be gdtUsers'
                        ' primary key.
                        If IsNothing(gdtUsers) OrElse garrTablesLocalDate(intTabela) = 0 Then
                            gdtUsers = dt
                        Else
                            Dim drX As DataRow
                            For Each dr As DataRow In dt.Rows
                                drX = gdtUsers.Rows.Find(CInt(dr("RedBr")))
                                If Not IsNothing(drX) Then
                                    drX.ItemArray = dr.ItemArray
                                Else
                                    gdtUsers.ImportRow(dr)
                                End If
                            Next
                        End If
                        gdtUsers.AcceptChanges()
                    ' Table 11 is not stored as a table of its own. Each gdtUsers row whose RedBr
                    ' is missing from it is deleted, and AcceptChanges then removes those rows.
                    ' Rows already accepted are only marked by Delete, which is what keeps the
                    ' Rows collection from shrinking during this loop.
                    Case 11
                        For Each dr As DataRow In gdtUsers.Rows
                            If IsNothing(dt.Rows.Find(CInt(dr("RedBr")))) Then dr.Delete()
                        Next
                        gdtUsers.AcceptChanges()
                    Case 7
                        gdtWiegand = dt
                    Case 8
                        gdtEvents = dt
                    Case 9
                        gdtRType = dt
                    Case 10
                        gdtDesktopRType = dt
                    Case Else
                        dt = Nothing
                        Return False

                End Select

                ' After table 6 or 11, the cache file 6.tla is written from the merged gdtUsers
                ' rather than from the received bytes, so the cached users file holds the full
                ' table.
                If intTabela = 6 OrElse intTabela = 11 Then
                    arrZaTabela = fnSerializeAndCompressDATATABLE(gdtUsers)
                    subZapisiTabelaVoFajl(arrZaTabela, 6)
                Else
                    subZapisiTabelaVoFajl(arrZaTabela, intTabela)
                End If

                ' The local date is set only here, after a successful store, so a failed table
                ' keeps its old date and is requested again next time.
                garrTablesLocalDate(intTabela) = garrTablesDate(intTabela)
                frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                      "", "Datatable Recieved", dt.TableName, "", "", "", "", frmMain.ilIkoni.Images("server"), "", ""})

                arrZaTabela = Nothing
                dt.Dispose()
                dt = Nothing
                Return True
            Else
                dt = Nothing
                frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                             "", My.Resources.DatatableRecieveFailed, "", "arrEventFromServerLargeData(1)", intTabela.ToString, "", "", Nothing, "", ""})

                Return False
            End If
        Catch ex As Exception
            dt = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rewrites Tables.tmr in the layout fnConnect checks: an Int32 count, then one Double per
    ''' table. FileMode.Create truncates any older, longer file. It is skipped when gblnUseCache is
    ''' off, and IO errors are swallowed, so a failed write only means tables are downloaded again
    ''' next start.
    ''' </summary>
    Sub subZapisiTableDateToFile()
        If gblnUseCache Then
            Try
                Dim strPath As String = String.Concat(My.Application.Info.DirectoryPath, "\Servers\", frmMain.tsmiServerName.Text)
                If Not IO.Directory.Exists(strPath) Then
                    IO.Directory.CreateDirectory(strPath)

                End If
                strPath &= "\Tables.tmr"
                Using fs As New System.IO.FileStream(strPath, IO.FileMode.Create)
                    Dim bw As New System.IO.BinaryWriter(fs)
                    bw.Write(garrTablesLocalDate.Length)
                    For Each dblDatum As Double In garrTablesLocalDate
                        bw.Write(dblDatum)
                    Next
                    bw.Flush()
                End Using
            Catch
            End Try

        End If

    End Sub
    ''' <summary>
    ''' Stores one serialized table as &lt;index&gt;.tla in the folder named after the server menu
    ''' text under the application's Servers directory, overwriting any earlier copy. It writes
    ''' whether or not gblnUseCache is set, and IO errors are ignored.
    ''' </summary>
    Sub subZapisiTabelaVoFajl(ByRef arrTabela() As Byte, ByVal intTabela As Integer)
        Try
            Dim strPath As String = String.Concat(My.Application.Info.DirectoryPath, "\Servers\", frmMain.tsmiServerName.Text)
            If Not IO.Directory.Exists(strPath) Then
                IO.Directory.CreateDirectory(strPath)
            End If

            strPath &= "\" & intTabela.ToString & ".tla"
            Using fs As New System.IO.FileStream(strPath, IO.FileMode.Create)
                fs.Write(arrTabela, 0, arrTabela.Length)
            End Using
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Loads a cached table from &lt;index&gt;.tla into its global. A missing folder or file, a
    ''' read error, or a failed deserialization gives False, and the caller then resets that table's
    ''' date. An index outside 0–10 assigns nothing but still returns True.
    ''' </summary>
    Function fnLoadTableFromFile(ByVal intTabela As Integer) As Boolean
        Try

            Dim strPath As String = String.Concat(My.Application.Info.DirectoryPath, "\Servers\", frmMain.tsmiServerName.Text)
            If Not IO.Directory.Exists(strPath) Then
                Return False
            End If

            strPath &= "\" & intTabela.ToString & ".tla"

            If Not IO.File.Exists(strPath) Then
                Return False
            End If

            Using fs As New System.IO.FileStream(strPath, IO.FileMode.Open, IO.FileAccess.Read)

                Dim intLenghtDaDaniTabelata As Integer = CInt(fs.Length) - 1
                Dim arrZaTabela(intLenghtDaDaniTabelata) As Byte
                fs.Read(arrZaTabela, 0, intLenghtDaDaniTabelata)

                Dim dt As New DataTable

                dt = fnDeSerializeAndDeCompressDATATABLE(arrZaTabela)
                If IsNothing(dt) Then
                    Return False
                End If

                Select Case intTabela
                    Case 0
                        gdtAL = dt
                    Case 1
                        gdtDepartments = dt
                    Case 2
                        gdtOperators = dt
                    Case 3
                        gdtPortals = dt
                    Case 4
                        gdtReaders = dt
                    Case 5
                        gdtSistem = dt
                    Case 6
                        gdtUsers = dt
                    Case 7
                        gdtWiegand = dt
                    Case 8
                        gdtEvents = dt
                    Case 9
                        gdtRType = dt
                    Case 10
                        gdtDesktopRType = dt
                End Select
                Return True
            End Using

        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Completion callback shared by both BeginConnect calls. It calls EndConnect only when the
    ''' socket already reports Connected, and Resume Next swallows any error there, because the
    ''' connect methods judge success by polling Connected, not by this callback.
    ''' </summary>
    Private Sub OnConnect(ByVal AR As IAsyncResult)
        On Error Resume Next
        Dim sender As TcpClient = TryCast(AR.AsyncState, TcpClient)

        If Not IsNothing(sender.Client) AndAlso sender.Connected Then sender.EndConnect(AR)

    End Sub

    ''' <summary>
    ''' Ends the session. It does nothing while gblnKRAJ is set. Otherwise it first sends the
    ''' deregistration command (0, 56) while the event stream is still open, and sleeps 100 ms so
    ''' the frame can leave before both channels are closed. It then clears credentials, UI state
    ''' and every table.
    ''' </summary>
    Friend Sub subDisconnect()
        On Error Resume Next
        If gblnKRAJ Then Exit Sub
        'Prakjanje do serverot da ja deregistrira komunikacijata so ovojot klient!!!
        glistMessageForServer.Clear()
        glistMessageForServer.Add(0)
        glistMessageForServer.Add(56)
        fnSendCommandToServer()
        Threading.Thread.Sleep(100)
        If Not IsNothing(streamEvents) Then streamEvents.Close() : streamEvents = Nothing
        If Not IsNothing(tcpclientEvents) Then tcpclientEvents.Close() : tcpclientEvents = Nothing
        If Not IsNothing(streamLargeData) Then streamLargeData.Close() : streamLargeData.Dispose() : streamLargeData = Nothing
        If Not IsNothing(tcpClientLargeData) Then tcpClientLargeData.Close() : tcpClientLargeData = Nothing

        ' Resetting gblnDisconnect is what lets the retry loops of the next fnConnect run instead
        ' of ending at their first check.
        gblnDisconnect = False
        gstrServerIPAddress = ""
        gstrPortEventi = ""
        gstrLoginName = ""
        gstrLoginPassword = ""

        gintClientWhoSentCommandToServer = 0
        gstrClientWhoSentCommandToServer_Operator = ""
        With frmMain
            .tsmiDisconnect.Enabled = False
            .tsmiConnectToServer.Enabled = True
            .tsmiServerName.Text = My.Resources.NoServerSet
            .dgvEvents.Rows.Clear()
            .tvSystem.Nodes.Clear()
            .tvUsers.Nodes.Clear()
            .tvSystem.Enabled = False
            .tvUsers.Enabled = False
            .tsslLogin.Text = My.Resources.NoOperatorLogged
            .tssEventsConnected.Text = My.Resources.ServerConnection_DisconectedFromServer
            .tssConnectedClients.Text = ":"
            .tssPendingUpdates.Text = ":"
            .tssPendingUpdates.Font = New System.Drawing.Font(frmMain.tssPendingUpdates.Font, _
                                                                  System.Drawing.FontStyle.Regular)
            .tssPendingUpdates.BackColor = System.Drawing.Color.Transparent
        End With
        '========== Cistema DATABASE ======================================================================================
        gintLogin = 0
        gdtUsers = Nothing
        gdtDepartments = Nothing
        gdtReaders = Nothing
        gdtWiegand = Nothing
        gdtAL = Nothing
        gdtOperators = Nothing
        gdtRType = Nothing
        gdtDesktopRType = Nothing
        gdtSistem = Nothing
        gdtPortals = Nothing
        gdtReports = Nothing
        gdtEvents = Nothing

        subEnableMenu()

        GC.Collect()

    End Sub
    ''' <summary>
    ''' Re-runs connect, authorize and large-data connect without reloading the tables. Each failed
    ''' round closes whatever was opened, waits 5 glngSekundaTick units while pumping messages, and
    ''' tries again. The loop ends on success, with the beacon deadline re-armed, or when
    ''' gblnDisconnect is set. A runtime error falls through to subDisconnect.
    ''' </summary>
    Sub subReconnect()
        On Error GoTo L0

        Do
            If Not IsNothing(streamEvents) Then
                streamEvents.Close()
                streamEvents = Nothing
            End If
            If Not IsNothing(tcpclientEvents) Then
                tcpclientEvents.Close()
                tcpclientEvents = Nothing
            End If
            If Not IsNothing(streamLargeData) Then
                streamLargeData.Close()
                streamLargeData = Nothing
            End If
            If Not IsNothing(tcpClientLargeData) Then
                tcpClientLargeData.Close()
                tcpClientLargeData = Nothing
            End If

            frmMain.tssEventsConnected.Text = My.Resources.ServerConnection_Connecting
            If fnZapaliKomunikacijaEventi() Then
                frmMain.tssEventsConnected.Text = My.Resources.ServerConnection_TCP_Connected
                If fnAuthorizationEventChannel() Then
                    frmMain.tssEventsConnected.Text = My.Resources.ConnectingDataChannel

                    If fnZapaliKomunikacijaLargeData() Then
                        frmMain.tssEventsConnected.Text = My.Resources.ServerConnection_Connected & "  V." & strServerVersion
                        lngBeaconTimer = Now.Ticks + lngBeaconWaitTime
                        Exit Do
                    End If
                End If

            End If

            Dim lngTimeOut As Long = Now.Ticks + (5 * glngSekundaTick)
            Do
                My.Application.DoEvents()
                Threading.Thread.Sleep(1)
            Loop Until Now.Ticks > lngTimeOut OrElse gblnDisconnect OrElse gblnKRAJ
        Loop Until gblnDisconnect

        Exit Sub
L0:
        subDisconnect()
    End Sub

#Region "Incoming Data Checking"

    ''' <summary>
    ''' The timer is disabled while its tick runs, because the handlers call DoEvents, which could
    ''' otherwise deliver another tick in the middle of a frame. It is re-enabled at the end unless
    ''' gblnKRAJ is set. Order per tick: pending disconnect, one event frame, one large-data frame,
    ''' then the beacon check.
    ''' </summary>
    Private Sub tmrEvents_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrEvents.Tick
        tmrEvents.Enabled = False

        If gblnDisconnect Then
            subDisconnect()
            Exit Sub
        End If

        subCheckEventsDataIncoming()
        subCheckLargeDataIncoming()

        ' The deadline passes when no valid event frame has arrived for lngBeaconWaitTime, or when
        ' a failed send has zeroed it. The channels are then rebuilt before the (1, 59) command is
        ' sent.
        If Now.Ticks > lngBeaconTimer Then
            subReconnect()
            glistMessageForServer.Clear()
            glistMessageForServer.Add(1) : glistMessageForServer.Add(59)
            fnSendCommandToServer()
        End If

        tmrEvents.Enabled = Not gblnKRAJ

    End Sub
    ''' <summary>
    ''' Reads at most one event frame per call. It skips bytes until a 33 marker, waits for the
    ''' four-byte length, then waits for the body with an idle timeout that restarts while data
    ''' keeps arriving. Each complete frame with a closing 10 byte refreshes the beacon deadline, is
    ''' decrypted with AESKey, sets the sender globals and is dispatched on byte 0. Frames without
    ''' that closing byte are dropped unprocessed.
    ''' </summary>
    Private Sub subCheckEventsDataIncoming()
        Try
            If tcpclientEvents.Available > 0 Then
                ' Countdown that caps the search at the bytes available now. With 3 bytes
                ' available it starts at 4, and the loop reads at most 3 bytes before reaching 0.
                ' A remaining count above 0 means a marker was found.
                intEvents_Tick = tcpclientEvents.Available + 1
                If intEvents_Tick > 1 Then
                    Do
                        intEvents_Tick -= 1
                    Loop Until intEvents_Tick = 0 OrElse streamEvents.ReadByte = 33

                    If intEvents_Tick > 0 Then

                        lngEventTimer = Now.Ticks + lngEventWaitTime
                        Do
                            Threading.Thread.Sleep(1)
                            System.Windows.Forms.Application.DoEvents()
                            If tcpclientEvents.Available > 3 Then Exit Do
                        Loop Until Now.Ticks > lngEventTimer

                        If tcpclientEvents.Available > 3 Then
                            streamEvents.Read(arrMessageLength, 0, 4)
                            intMessageLength = BitConverter.ToInt32(arrMessageLength, 0)
                            If intMessageLength > 0 Then
                                lngEventTimer = Now.Ticks + lngEventWaitTime
                                ArrivedDataEvents = tcpclientEvents.Available
                                Do
                                    Threading.Thread.Sleep(1)
                                    System.Windows.Forms.Application.DoEvents()
                                    ' The idle timeout is restarted whenever the buffer grows, so
                                    ' only lngEventWaitTime of silence abandons a frame.
                                    If ArrivedDataEvents <> tcpclientEvents.Available Then
                                        ArrivedDataEvents = tcpclientEvents.Available
                                        lngEventTimer = Now.Ticks + lngEventWaitTime
                                    End If
                                    If tcpclientEvents.Available > intMessageLength Then Exit Do
                                Loop Until Now.Ticks > lngEventTimer
                                If tcpclientEvents.Available > intMessageLength Then

                                    Array.Resize(arrEventFromServer, intMessageLength)
                                    streamEvents.Read(arrEventFromServer, 0, intMessageLength)

                                    If streamEvents.ReadByte = 10 Then
                                        lngBeaconTimer = Now.Ticks + lngBeaconWaitTime
                                        arrEventFromServer = fnDecrypt(arrEventFromServer, AESKey)

                                        'Najnapred se zema ovojot ipid koj go ispratil baranjeto
                                        Select Case arrEventFromServer(0)
                                            Case 0, 20, 150
                                                gstrClientWhoSentCommandToServer_Operator = My.Resources.Server
                                            Case 255
                                            Case Else
                                                gintClientWhoSentCommandToServer = BitConverter.ToInt32(arrEventFromServer, 2)
                                                If gintClientWhoSentCommandToServer <> 0 Then
                                                    Dim rowX As DataRow
                                                    rowX = gdtOperators.Rows.Find(gintClientWhoSentCommandToServer)
                                                    If Not IsNothing(rowX) Then
                                                        gstrClientWhoSentCommandToServer_Operator = rowX("Name").ToString
                                                    Else
                                                        gstrClientWhoSentCommandToServer_Operator = "?"
                                                    End If

                                                Else
                                                    gstrClientWhoSentCommandToServer_Operator = My.Resources.Server
                                                End If

                                        End Select

                                        Select Case arrEventFromServer(0)
                                            Case 0 'EventTypes.etServer
                                                Select Case arrEventFromServer(1)
                                                    Case 0 'ServerMessages.srvBeacon
                                                        subObrabotiBeacon()
                                                    Case 15
                                                        gimgIcon = My.Resources.Client_Icon_Info
                                                        gblnNotificationAutomaticallyCloses = False
                                                        gstrNotificationText = My.Resources.ServerIsRestarting
                                                        NotificationStyle = 3
                                                        Dim frmN As New frmNotification
                                                        frmN.Show()
                                                End Select
                                            Case 20 'EventTypes.etDataTables
                                                Select Case arrEventFromServer(1)
                                                    ' COM port list: the count is in bytes 2–5, followed
                                                    ' by one byte per port from offset 6.
                                                    Case 84
                                                        Dim intBrojNaCom As Integer = BitConverter.ToInt32(arrEventFromServer, 2)
                                                        glistCOMPorts.Clear()
                                                        If intBrojNaCom > 0 Then
                                                            For inCtr = 0 To intBrojNaCom - 1
                                                                glistCOMPorts.Add(arrEventFromServer(inCtr + 6))
                                                            Next
                                                        End If

                                                End Select
                                            Case 254
                                                '========== HardwareResponses
                                                subObrabotiHardwareResponse()
                                            Case 1
                                                '===========eventTypes.etPortal
                                                subObrabotiPortal()
                                            Case 4
                                                '============eventTypes.etReader
                                                subObrabotiReader()
                                            Case 110 'eventTypes.etAccessLevel
                                                subObrabotiAccessLevel()
                                            Case 115
                                                subObrabotiUser()
                                            Case 120
                                                subObrabotiDepartment()
                                            Case 130 'eventtettypes.etOperator
                                                subObrabotiOperator()

                                            Case 220
                                                subObrabotiWiegand()
                                            Case 221
                                                subObrabotiSistem()

                                            Case 10
                                                subObrabotiFirmwareUpdate()
                                            Case 224 'eventTypes.etServerTasks
                                                subObrabotiPendingUpdates()
                                            Case Else
                                        End Select

                                    End If

                                End If

                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                          "frmKomunikacija", "subCheckEventsDataIncoming", "Exception", ex.Message, "arrEventFromServer(0) = " & arrEventFromServer(0).ToString, _
                                          "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub
    ''' <summary>
    ''' Reads at most one large-data frame per tick, with the same framing as the event channel. It
    ''' waits up to 5 glngSekundaTick units for the header, and the body gets a 30-unit idle timeout
    ''' that restarts whenever the buffer grows. Type 30 goes to subObrabotiBackup and type 150 to
    ''' subObrabotiReports; other types are discarded, and the beacon deadline is not touched here.
    ''' </summary>
    Private Sub subCheckLargeDataIncoming()
        Try
            If tcpClientLargeData.Available > 0 Then
                intLargeData_TickX = tcpClientLargeData.Available + 1
                If intLargeData_TickX > 1 Then
                    Do
                        intLargeData_TickX -= 1
                    Loop Until intLargeData_TickX = 0 OrElse streamLargeData.ReadByte = 33

                    If intLargeData_TickX > 0 Then
                        Dim lngTimeOut As Long = Now.Ticks + (5 * glngSekundaTick)
                        Do
                            System.Threading.Thread.Sleep(1)
                            System.Windows.Forms.Application.DoEvents()
                            If tcpClientLargeData.Available > 3 Then Exit Do
                        Loop Until Now.Ticks > lngTimeOut

                        If tcpClientLargeData.Available > 3 Then
                            streamLargeData.Read(arrMessageLengthLargeData, 0, 4)
                            intMessageLengthLargeData = BitConverter.ToInt32(arrMessageLengthLargeData, 0)
                            If intMessageLengthLargeData > 0 Then
                                lngTimeOut = Now.Ticks + (30 * glngSekundaTick)
                                Dim intAvailable As Integer = tcpClientLargeData.Available
                                Do
                                    System.Threading.Thread.Sleep(1)
                                    System.Windows.Forms.Application.DoEvents()
                                    If intAvailable <> tcpClientLargeData.Available Then
                                        intAvailable = tcpClientLargeData.Available
                                        lngTimeOut = Now.Ticks + (30 * glngSekundaTick)
                                    End If
                                    If tcpClientLargeData.Available > intMessageLengthLargeData OrElse Now.Ticks > lngTimeOut Then Exit Do
                                Loop

                                If tcpClientLargeData.Available > intMessageLengthLargeData Then
                                    Array.Resize(arrEventFromServerLargeData, intMessageLengthLargeData)
                                    streamLargeData.Read(arrEventFromServerLargeData, 0, intMessageLengthLargeData)
                                    If streamLargeData.ReadByte = 10 Then
                                        arrEventFromServerLargeData = fnDecrypt(arrEventFromServerLargeData, AESKey)
                                        Select Case arrEventFromServerLargeData(0)
                                            Case 30
                                                subObrabotiBackup()
                                            Case 150
                                                subObrabotiReports()
                                        End Select
                                    End If
                                End If

                            End If

                        End If
                    End If
                End If
            End If

        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                          "tmrLargeData", "Tick", "Exception", ex.Message, "arrEventFromServer(0) = " & arrEventFromServer(0).ToString, _
                                          "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub

#End Region
#End Region
#Region " *** KOMUNIKACIJATA PREKU OVOJ PROGRAM SO CILJNIOT *** "
    ''' <summary>
    ''' Frames the command the caller has already put in glistMessageForServer, encrypting it with
    ''' the session key and replacing the list contents with the framed bytes, then writes it on the
    ''' event channel. A failed write zeroes lngBeaconTimer, so the next timer tick reconnects.
    ''' </summary>
    Friend Function fnSendCommandToServer() As Boolean
        Try

            glistMessageForServer = fnCreateMessage(glistMessageForServer, AESKey)
            streamEvents.Write(glistMessageForServer.ToArray, 0, glistMessageForServer.Count)
            Return True
        Catch ex As Exception
            lngBeaconTimer = 0
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Frames glistMessageForServer with the session key and writes it on the event channel in
    ''' chunks of at most 1 MiB. When the unframed list is 1 MiB or more, a 2.5 MiB framed message
    ''' goes out as 1 MiB, 1 MiB and 0.5 MiB writes. A smaller unframed list is written in one call.
    ''' Failure zeroes lngBeaconTimer, as in fnSendCommandToServer.
    ''' </summary>
    Friend Function fnSendLargeDataToServer() As Boolean
        Try
            Dim arrIn() As Byte = fnCreateMessage(glistMessageForServer, AESKey).ToArray

            Dim intWrite As Integer
            Dim intLimit As Integer = (1024 * 1024)
            If glistMessageForServer.Count >= intLimit Then
                intWrite = intLimit
            Else
                intWrite = arrIn.Length
            End If
            Dim intCurrentPos As Integer = 0
            Do While intCurrentPos < arrIn.Length
                streamEvents.Write(arrIn, intCurrentPos, intWrite)
                intCurrentPos += intWrite
                intWrite = arrIn.Length - intCurrentPos
                If intWrite > intLimit Then intWrite = intLimit
                If intCurrentPos >= arrIn.Length Then Return True
            Loop
            Return True
        Catch ex As Exception
            lngBeaconTimer = 0
            Return False
        End Try
    End Function
#End Region
#Region " *** Obrabotki Procedures *** "

    ''' <summary>
    ''' Ja prima porakata od serverot i i go azurira brojot vo statusbarot vo formata frmMain
    ''' </summary>
    Sub subObrabotiBeacon()
        Try
            If ServerVersion > New Version("1.0.3.0") Then
                Dim intPendingUpdates As Integer = 0, intConnectedClients As Integer = 0
                ' Bytes 2–5 give the length of the beacon data; at least 8 bytes are needed for
                ' the connected-clients count at 6 and the pending-updates count at 10.
                If BitConverter.ToInt32(arrEventFromServer, 2) >= 8 Then
                    intConnectedClients = BitConverter.ToInt32(arrEventFromServer, 6)
                    intPendingUpdates = BitConverter.ToInt32(arrEventFromServer, 10)
                    frmMain.tssConnectedClients.Text = My.Resources.frmMain_tssConnectedClients_Text & " " & intConnectedClients.ToString
                    frmMain.tssPendingUpdates.Text = My.Resources.frmMain_tssPendingUpdates_Text & " " & intPendingUpdates.ToString
                    ' A non-zero pending-updates count turns the status field yellow and bold;
                    ' zero restores the transparent, regular look that subDisconnect also sets.
                    If intPendingUpdates = 0 Then
                        frmMain.tssPendingUpdates.BackColor = Color.Transparent
                        frmMain.tssPendingUpdates.Font = New System.Drawing.Font(frmMain.tssPendingUpdates.Font, _
                                                  System.Drawing.FontStyle.Regular)
                    Else
                        frmMain.tssPendingUpdates.BackColor = Color.Yellow
                        frmMain.tssPendingUpdates.Font = New System.Drawing.Font(frmMain.tssPendingUpdates.Font, _
                                                  System.Drawing.FontStyle.Bold)
                    End If

                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Hardware response procedura na server za status
    ''' </summary>
    Sub subObrabotiHardwareResponse()
        ' Shows reader responses in the events grid. Each subtype reads the reader id from bytes
        ' 2–5 and finds it in gdtReaders, then locates the reader's portal in glistPortals. Only
        ' when both are found is anything shown. Byte 6 carries the result for subtypes 113, 115,
        ' 116 and 117.
        Try

            Select Case arrEventFromServer(1)
                Case 113 'hardwareResponse.responseDevice

                    Dim intCode As Integer = BitConverter.ToInt32(arrEventFromServer, 2)
                    Dim drReader As DataRow = gdtReaders.Rows.Find(intCode)
                    If Not IsNothing(drReader) Then
                        ' FindPortalBy_RedBr takes its search key from gintPortal, so the global
                        ' has to be set to the portal id immediately before each FindIndex call.
                        gintPortal = drReader("Portal")
                        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                        If gintPortalConfig >= 0 Then
                            ' Result 0 shows a red no-response row. Result 11 shows the device
                            ' online, with the type name looked up from byte 7 and the version
                            ' built from bytes 8 and 9. Other results add no row.
                            Select Case arrEventFromServer(6)
                                Case 0
                                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                  glistPortals(gintPortalConfig).Name, "", drReader("Name").ToString, "", My.Resources.NoResponse, "", "", frmMain.ilIkoni.Images("Reader" & drReader("Type").ToString), "", ""})
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Red
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.White

                                Case 11
                                    Q = My.Resources.Unknown
                                    ' The type name comes from gdtRType's row whose Pcode equals
                                    ' byte 7; when no row matches, the Unknown text stays.
                                    If gdtRType.Select("Pcode = " & arrEventFromServer(7).ToString).Count > 0 Then Q = gdtRType.Select("Pcode = " & arrEventFromServer(7).ToString).First()("Name").ToString
                                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                 glistPortals(gintPortalConfig).Name, "", drReader("Name").ToString, "", My.Resources.DeviceOnline, My.Resources.Type & ": " & Q & " " & My.Resources.Version & ": " & arrEventFromServer(8).ToString & "." & arrEventFromServer(9).ToString, "", frmMain.ilIkoni.Images("Reader" & drReader("Type").ToString), "", ""})
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow

                            End Select
                        End If
                    End If
                Case 114
                    Dim intCode As Integer = BitConverter.ToInt32(arrEventFromServer, 2)
                    Dim drReader As DataRow = gdtReaders.Rows.Find(intCode)
                    If Not IsNothing(drReader) Then

                        gintPortal = drReader("Portal")
                        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                        If gintPortalConfig >= 0 Then
                            Q = drReader("Name").ToString
                            Qy = "Reader" & drReader("Type").ToString

                            ' Each parameter is inserted at row 0, so the grid shows them in
                            ' reverse of this order, with the template size on top.
                            With frmMain.dgvEvents.Rows
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.DeviceID, drReader("Serial"), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.Keylenght, arrEventFromServer(6).ToString, "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.BuzzerLevel, arrEventFromServer(7).ToString, "", frmMain.ilIkoni.Images(Qy), "", ""})
                                ' For the one reader model named in this Select, the entry-mode
                                ' byte is shifted by 96 before building the resource key, so byte
                                ' 1 looks up EntryMode97. Other models use the byte as it is.
                                Select Case CType(drReader("Type"), MODELS)
                                    Case MODELS.INGENICO_DESK_3500
                                        .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.SecurityMode, My.Resources.ResourceManager.GetString("EntryMode" & (arrEventFromServer(8) + 96).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                    Case Else
                                        .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.SecurityMode, My.Resources.ResourceManager.GetString("EntryMode" & arrEventFromServer(8).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})

                                End Select

                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.SensorType, My.Resources.ResourceManager.GetString("SupremaSensorType" & arrEventFromServer(9).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.AutoResponse, My.Resources.ResourceManager.GetString("SupremaAutoResponse" & arrEventFromServer(10).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.ResponseDelay, My.Resources.ResourceManager.GetString("SupremaResponseDelay" & arrEventFromServer(11).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.ScanSuccessMsg, My.Resources.ResourceManager.GetString("SupremaScanSuccessMsg" & arrEventFromServer(12).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.FreeScanMode, My.Resources.ResourceManager.GetString("SupremaFreeScanMode" & arrEventFromServer(13).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})

                                ' These numeric settings are shown as the byte minus 48; a byte of
                                ' 53 is shown as 5.
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.Sensitivity, (arrEventFromServer(14) - 48).ToString, "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.TimeoutPeriod, (arrEventFromServer(15) - 48).ToString, "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.WatchDog, My.Resources.ResourceManager.GetString("SupremaWatchDog" & arrEventFromServer(16).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})

                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.EnrollDisplacement, My.Resources.Above & " " & (arrEventFromServer(17) - 48).ToString, "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.EnrollMode, My.Resources.ResourceManager.GetString("SupremaEnrollMode" & arrEventFromServer(18).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.FastMode, My.Resources.ResourceManager.GetString("SupremaFastMode" & arrEventFromServer(19).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.FreeScanDelay, (arrEventFromServer(20) - 48).ToString, "", frmMain.ilIkoni.Images(Qy), "", ""})

                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.ImageFormat, My.Resources.ResourceManager.GetString("SupremaImageFormat" & arrEventFromServer(21).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.ImageQuality, My.Resources.ResourceManager.GetString("SupremaImageQuality" & arrEventFromServer(22).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.LightingCondition, My.Resources.ResourceManager.GetString("SupremaLightingCondition" & arrEventFromServer(23).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.MatchingTimeout, (arrEventFromServer(24) - 48).ToString, "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.PassWhenEmptyDB, My.Resources.ResourceManager.GetString("SupremaPassWhenEmptyDB" & arrEventFromServer(25).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.ProvisionalEnroll, My.Resources.ResourceManager.GetString("SupremaProvisionalEnroll" & arrEventFromServer(26).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.RotateImage, My.Resources.ResourceManager.GetString("SupremaRotateImage" & arrEventFromServer(27).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.MatchingRotation, My.Resources.ResourceManager.GetString("SupremaMatchingRotation" & arrEventFromServer(28).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.SecurityLevel, My.Resources.ResourceManager.GetString("SupremaSecurityLevel" & arrEventFromServer(29).ToString), "", frmMain.ilIkoni.Images(Qy), "", ""})

                                ' Template size is two bytes, low first; bytes 128 and 1 give 128
                                ' + 1 × 256 = 384.
                                .Insert(0, New Object() {Now, glistPortals(gintPortalConfig).Name, "", Q, "", My.Resources.TemplateSize, (arrEventFromServer(30) + (arrEventFromServer(31) * 256)).ToString, "", frmMain.ilIkoni.Images(Qy), "", ""})

                            End With

                        End If
                    End If

                Case 115, 117
                    Dim intCode As Integer = BitConverter.ToInt32(arrEventFromServer, 2)
                    Dim drReader As DataRow = gdtReaders.Rows.Find(intCode)
                    If Not IsNothing(drReader) Then
                        gintPortal = drReader("Portal")
                        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                        If gintPortalConfig >= 0 Then
                            Dim strX As String = ""
                            ' Byte 7 names the settings group that was configured, with the extra
                            ' suffix "2" on two of the labels; values outside 1–6 leave the text
                            ' empty. Byte 6 then gives the result: 0 for no response, 1 for
                            ' success.
                            Select Case arrEventFromServer(7)
                                Case 1
                                    strX = My.Resources.ConfigureParameters
                                Case 2
                                    strX = My.Resources.ConfigureFlexibility
                                Case 3
                                    strX = My.Resources.ConfigureFlexibility & "2"
                                Case 4
                                    strX = My.Resources.ConfigureSensitivity
                                Case 5
                                    strX = My.Resources.ConfigureSensitivity & "2"
                                Case 6
                                    strX = My.Resources.ConfigureWiegand
                            End Select

                            Select Case arrEventFromServer(6)
                                Case 0
                                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                  glistPortals(gintPortalConfig).Name, "", drReader("Name").ToString, "", strX, My.Resources.NoResponse, "", frmMain.ilIkoni.Images("Reader" & drReader("Type").ToString), "", ""})
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Crimson
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.White
                                Case 1
                                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                  glistPortals(gintPortalConfig).Name, "", drReader("Name").ToString, "", strX, My.Resources.Succes, "", frmMain.ilIkoni.Images("Reader" & drReader("Type").ToString), "", ""})
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow

                            End Select
                        End If
                    End If
                Case 116
                    Dim intCode As Integer = BitConverter.ToInt32(arrEventFromServer, 2)
                    Dim drReader As DataRow = gdtReaders.Rows.Find(intCode)
                    If Not IsNothing(drReader) Then
                        gintPortal = drReader("Portal")
                        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                        If gintPortalConfig >= 0 Then
                            ' Subtype 116 result: 0 means no response (red), 21 means the
                            ' calibration was saved (yellow); other values add no row.
                            Select Case arrEventFromServer(6)
                                Case 0
                                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                  glistPortals(gintPortalConfig).Name, "", drReader("Name").ToString, "", My.Resources.NoResponse, "", "", frmMain.ilIkoni.Images("Reader" & drReader("Type").ToString), "", ""})
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Red
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.White
                                Case 21
                                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                  glistPortals(gintPortalConfig).Name, "", drReader("Name").ToString, "", My.Resources.CalibrationSaved, "", "", frmMain.ilIkoni.Images("Reader" & drReader("Type").ToString), "", ""})
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow

                            End Select
                        End If
                    End If
            End Select
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                        "frmKomunikacija", "subObrabotiHardwareResponse", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                        "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub
    ''' <summary>
    ''' Applies portal events to glistPortals, the portal nodes of tvSystem and the events grid,
    ''' dispatched on byte 1. Add, change and delete carry the portal id at bytes 6–9, while online
    ''' and offline carry it at bytes 2–5. Unknown subtypes show a notice whose resource key is
    ''' "ServerMessage_1" plus the subtype.
    ''' </summary>
    Sub subObrabotiPortal()
        Try

            Select Case arrEventFromServer(1)
                ' Add layout: byte 10 is the network flag, bytes 11–14 the TCP port, byte 15 the
                ' COM number, bytes 16–19 the response time, byte 20 the name length followed by
                ' the UTF-8 name, and for network portals an IP length byte followed by the IP
                ' text.
                Case 1
                    'Portal Add, Portal ID Integer, Start
                    gintPortal = BitConverter.ToInt32(arrEventFromServer, 6)
                    Dim intPortalConfig As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                    ' The portal is added only when it is not already listed, so a repeated add
                    ' event creates no second list entry or tree node.
                    If intPortalConfig < 0 Then
                        Dim stPortalX As New stPortal
                        stPortalX.RedBr = gintPortal
                        stPortalX.strRedBr = gintPortal.ToString
                        stPortalX.Network = arrEventFromServer(10) <> 0
                        ' Only the field that matches the portal kind is read from the message;
                        ' the other gets the fixed default "COM1" or "4001".
                        If stPortalX.Network Then
                            Dim intPort As Integer = BitConverter.ToInt32(arrEventFromServer, 11)
                            stPortalX.Port = intPort.ToString
                            stPortalX.Com = "COM1"
                        Else
                            stPortalX.Com = "COM" & arrEventFromServer(15).ToString
                            stPortalX.Port = "4001"

                        End If
                        stPortalX.ResponseTime = BitConverter.ToInt32(arrEventFromServer, 16)
                        Dim intPositionOnMessage As Integer = 20
                        ' Example: a name length of 4 at offset 20 means the name is bytes 21–24
                        ' and the IP length byte sits at 25.
                        Dim arrName(arrEventFromServer(intPositionOnMessage) - 1) As Byte
                        Dim intCntX As Integer
                        For intCntX = 0 To arrEventFromServer(intPositionOnMessage) - 1
                            arrName(intCntX) = arrEventFromServer(intCntX + intPositionOnMessage + 1)
                        Next
                        stPortalX.Name = System.Text.Encoding.UTF8.GetString(arrName)

                        If stPortalX.Network Then
                            intPositionOnMessage = intPositionOnMessage + (arrEventFromServer(intPositionOnMessage) + 1)
                            Dim arrIP(arrEventFromServer(intPositionOnMessage) - 1) As Byte
                            For intCnt = 0 To arrEventFromServer(intPositionOnMessage) - 1
                                arrIP(intCnt) = arrEventFromServer(intCnt + intPositionOnMessage + 1)
                            Next
                            stPortalX.IP = System.Text.Encoding.UTF8.GetString(arrIP)
                        Else
                            stPortalX.IP = ""
                        End If
                        glistPortals.Add(stPortalX)
                        If stPortalX.Network Then
                            ' The tree node key is strRedBr, the portal id as text; change,
                            ' delete, online and offline all find the node by that key.
                            frmMain.tvSystem.Nodes("Portals").Nodes.Add(stPortalX.strRedBr, stPortalX.Name, "Network", "Network")
                        Else
                            frmMain.tvSystem.Nodes("Portals").Nodes.Add(stPortalX.strRedBr, stPortalX.Name, "Serial", "Serial")
                        End If
                        frmMain.tvSystem.Nodes("Portals").Nodes(stPortalX.strRedBr).ContextMenuStrip = frmMain.cmsPortal
                        If stPortalX.Network Then
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          stPortalX.Name, "", "", "", My.Resources.Portal_Added, "", "", frmMain.ilIkoni.Images("Network"), "", gstrClientWhoSentCommandToServer_Operator})
                        Else
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          stPortalX.Name, "", "", "", My.Resources.Portal_Added, "", "", frmMain.ilIkoni.Images("Serial"), "", gstrClientWhoSentCommandToServer_Operator})
                        End If
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow

                    End If
                Case 2
                    'Portal Change, Portal ID Integer, Start
                    gintPortal = BitConverter.ToInt32(arrEventFromServer, 6)
                    Dim intPortalConfig As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                    If intPortalConfig >= 0 Then
                        Dim stPortalX As New stPortal
                        ' Starts from the listed entry and overwrites its fields; the result is
                        ' stored back at the same index further down.
                        stPortalX = glistPortals(intPortalConfig)
                        stPortalX.RedBr = gintPortal
                        stPortalX.strRedBr = gintPortal.ToString
                        stPortalX.Network = arrEventFromServer(10) <> 0
                        If stPortalX.Network Then
                            Dim intI As Integer = 0
                            Dim intM As Integer = 0
                            Do
                                ' Builds the port from bytes 11–14, low byte first. Bytes 145, 15,
                                ' 0, 0 give 145 + 15 × 256 = 3985.
                                intI = intI + (CInt(arrEventFromServer(intM + 11)) << intM * 8)
                                intM += 1
                            Loop Until intM > 3
                            stPortalX.Port = intI.ToString
                            stPortalX.Com = "COM1"
                        Else
                            stPortalX.Com = "COM" & arrEventFromServer(15).ToString
                            stPortalX.Port = "4001"

                        End If
                        stPortalX.ResponseTime = BitConverter.ToInt32(arrEventFromServer, 16)
                        Dim intPositionOnMessage As Integer = 20
                        Dim arrName(arrEventFromServer(intPositionOnMessage) - 1) As Byte
                        Dim intCntX As Integer
                        For intCntX = 0 To arrEventFromServer(intPositionOnMessage) - 1
                            arrName(intCntX) = arrEventFromServer(intCntX + intPositionOnMessage + 1)
                        Next
                        stPortalX.Name = System.Text.Encoding.UTF8.GetString(arrName)

                        If stPortalX.Network Then
                            intPositionOnMessage = intPositionOnMessage + (arrEventFromServer(intPositionOnMessage) + 1)
                            Dim arrIP(arrEventFromServer(intPositionOnMessage) - 1) As Byte
                            For intCnt = 0 To arrEventFromServer(intPositionOnMessage) - 1
                                arrIP(intCnt) = arrEventFromServer(intCnt + intPositionOnMessage + 1)
                            Next
                            stPortalX.IP = System.Text.Encoding.UTF8.GetString(arrIP)
                        Else
                            stPortalX.IP = ""
                        End If

                        glistPortals(intPortalConfig) = stPortalX
                        If stPortalX.Network Then
                            frmMain.tvSystem.Nodes("Portals").Nodes(stPortalX.strRedBr).ImageKey = "Network"
                            frmMain.tvSystem.Nodes("Portals").Nodes(stPortalX.strRedBr).SelectedImageKey = "Network"
                        Else
                            frmMain.tvSystem.Nodes("Portals").Nodes(stPortalX.strRedBr).ImageKey = "Serial"
                            frmMain.tvSystem.Nodes("Portals").Nodes(stPortalX.strRedBr).SelectedImageKey = "Serial"
                        End If
                        frmMain.tvSystem.Nodes("Portals").Nodes(stPortalX.strRedBr).Text = stPortalX.Name

                        If stPortalX.Network Then
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          stPortalX.Name, "", "", "", My.Resources.Portal_Changed, "", "", frmMain.ilIkoni.Images("Network"), "", gstrClientWhoSentCommandToServer_Operator})
                        Else
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          stPortalX.Name, "", "", "", My.Resources.Portal_Changed, "", "", frmMain.ilIkoni.Images("Serial"), "", gstrClientWhoSentCommandToServer_Operator})
                        End If
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow

                    End If
                Case 3
                    'Portal Delete, Portal ID integer, Start
                    gintPortal = BitConverter.ToInt32(arrEventFromServer, 6)
                    Dim intPortalConfig As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                    If intPortalConfig >= 0 Then
                        ' The tree node and the log row are handled before RemoveAt, because the
                        ' log reads the portal's name and kind from its list entry.
                        frmMain.tvSystem.Nodes("Portals").Nodes(gintPortal.ToString).Remove()
                        If glistPortals(intPortalConfig).Network Then
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          glistPortals(intPortalConfig).Name, "", "", "", My.Resources.Portal_Deleted, "", "", frmMain.ilIkoni.Images("Network"), "", gstrClientWhoSentCommandToServer_Operator})
                        Else
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          glistPortals(intPortalConfig).Name, "", "", "", My.Resources.Portal_Deleted, "", "", frmMain.ilIkoni.Images("Serial"), "", gstrClientWhoSentCommandToServer_Operator})
                        End If
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                        glistPortals.RemoveAt(intPortalConfig)
                    End If
                Case 32
                    'Portal Online, ID.Integer
                    gintPortal = BitConverter.ToInt32(arrEventFromServer, 2)
                    Dim intPortalConfig As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                    ' Online switches the node icon back to the plain kind, while offline uses the
                    ' X variant with a red row. Events for portals not in the list are ignored.
                    If intPortalConfig > -1 Then
                        If glistPortals(intPortalConfig).Network Then
                            frmMain.tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).ImageKey = "Network"
                            frmMain.tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).SelectedImageKey = "Network"
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          glistPortals(intPortalConfig).Name, "", "", "", My.Resources.PortalOnline, "", "", frmMain.ilIkoni.Images("Network"), ""})
                        Else
                            frmMain.tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).ImageKey = "Serial"
                            frmMain.tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).SelectedImageKey = "Serial"
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          glistPortals(intPortalConfig).Name, "", "", "", My.Resources.PortalOnline, "", "", frmMain.ilIkoni.Images("Serial"), ""})
                        End If
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                    End If
                Case 33
                    'Portal Offline, ID.Integer
                    gintPortal = BitConverter.ToInt32(arrEventFromServer, 2)
                    Dim intPortalConfig As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                    If intPortalConfig > -1 Then
                        If glistPortals(intPortalConfig).Network Then
                            frmMain.tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).ImageKey = "NetworkX"
                            frmMain.tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).SelectedImageKey = "NetworkX"
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          glistPortals(intPortalConfig).Name, "", "", "", My.Resources.PortalOffline, "", "", frmMain.ilIkoni.Images("NetworkX"), ""})
                        Else
                            frmMain.tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).ImageKey = "SerialX"
                            frmMain.tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).SelectedImageKey = "SerialX"
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          glistPortals(intPortalConfig).Name, "", "", "", My.Resources.PortalOffline, "", "", frmMain.ilIkoni.Images("SerialX"), ""})
                        End If
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Red
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.White
                    End If
                Case 45
                    ' Subtype 45 is a portal search result: the length is in bytes 6–9 and the
                    ' serialized table starts at 10. It is shown only while frmSearchPortals is
                    ' visible with its timeout label showing; otherwise it is dropped. A row's Tag
                    ' becomes True when the found device has no name.
                    Dim intLenghtDataTable As Integer = BitConverter.ToInt32(arrEventFromServer, 6)
                    If intLenghtDataTable < 0 OrElse intLenghtDataTable > arrEventFromServer.Length - 10 Then Exit Select
                    Dim arrDataTable(intLenghtDataTable - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 10, arrDataTable, 0, arrDataTable.Length)
                    Dim dt As DataTable = fnDeSerializeAndDeCompressDATATABLE(arrDataTable)
                    If Not IsNothing(dt) Then
                        With frmSearchPortals
                            If .Visible AndAlso .lblTimeOut.Visible Then
                                .lblTimeOut.Tag = "Stopped"
                                .dgvIP.Rows.Clear()
                                For Each dr As DataRow In dt.Rows
                                    .dgvIP.Rows.Add({dr("IP").ToString, dr("Name").ToString, dr("Delay").ToString, dr("LocalIP").ToString})
                                    .dgvIP.Rows(.dgvIP.Rows.Count - 1).Tag = dr("Name").ToString.Length = 0
                                Next
                            End If
                        End With
                    End If
                Case 46 'setup portal resp.
                    ' Subtype 46: byte 6 non-zero means the portal returned its settings, with the
                    ' length at bytes 7–10 and the table from 11, opened in a new
                    ' frmSetupPortalOnline. Zero shows a notice instead.
                    Select Case CBool(arrEventFromServer(6))
                        Case True
                            Dim intLenghtDataTable As Integer = BitConverter.ToInt32(arrEventFromServer, 7)
                            If intLenghtDataTable < 0 OrElse intLenghtDataTable > arrEventFromServer.Length - 11 Then Exit Select
                            Dim arrDataTable(intLenghtDataTable - 1) As Byte
                            Array.ConstrainedCopy(arrEventFromServer, 11, arrDataTable, 0, arrDataTable.Length)
                            Dim dt As DataTable = fnDeSerializeAndDeCompressDATATABLE(arrDataTable)
                            If Not IsNothing(dt) Then
                                With New frmSetupPortalOnline
                                    .dtPortalSettings = dt
                                    .Show()
                                End With
                            End If
                        Case Else
                            gimgIcon = My.Resources.Client_Icon_Exclamation
                            gblnNotificationAutomaticallyCloses = False
                            gstrNotificationText = My.Resources.NoResponse_Password ''ne e dobar prevod za ova
                            NotificationStyle = 3
                            Dim frmN As New frmNotification
                            frmN.Show()
                    End Select

                Case 47 'setupPortalResponse.
                    ' Subtype 47 result byte: 0 OK, 1 bad value, 2 no response; other values add
                    ' no row.
                    Select Case arrEventFromServer(6)
                        Case 0
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                    "", "", "", "", My.Resources.SetupPortal & " " & My.Resources.SetupOK, "", "", frmMain.ilIkoni.Images("Network"), "", gstrClientWhoSentCommandToServer_Operator})
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow

                        Case 1
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                    "", "", "", "", My.Resources.SetupPortal & " " & My.Resources.BadValue, "", "", frmMain.ilIkoni.Images("Network"), "", gstrClientWhoSentCommandToServer_Operator})
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow

                        Case 2
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                    "", "", "", "", My.Resources.SetupPortal & " " & My.Resources.NoResponse, "", "", frmMain.ilIkoni.Images("Network"), "", gstrClientWhoSentCommandToServer_Operator})
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow

                    End Select
                Case 34
                    subObrabotiPortalsControllersStatus(arrEventFromServer)
                Case Else
                    gimgIcon = My.Resources.Client_Icon_Exclamation
                    gblnNotificationAutomaticallyCloses = False
                    gstrNotificationText = My.Resources.ResourceManager.GetString("ServerMessage_1" & arrEventFromServer(1).ToString)
                    NotificationStyle = 3

                    Dim frmN As New frmNotification
                    frmN.Show()

            End Select

        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                        "frmKomunikacija", "subObrabotiPortal", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                        "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub
    ''' <summary>
    ''' Applies reader events to gdtReaders, the reader nodes under each portal in tvSystem and the
    ''' events grid, dispatched on byte 1. AcceptChanges at the end commits whatever the chosen
    ''' branch added or changed. Unknown subtypes notify only the operator whose login sent the
    ''' command.
    ''' </summary>
    Sub subObrabotiReader()
        Try
            Dim intKod As Integer

            Select Case arrEventFromServer(1)
                Case 1
                    'Reader Add, Name byte/255, SerialNumber byte/13, Address integer, Portal Ineger, ReaderType Byte
                    subReader_ADD(arrEventFromServer)
                    '*********
                Case 3
                    'Reader Delete
                    Dim intCode As Integer = BitConverter.ToInt32(arrEventFromServer, 6)
                    ' The reader name is copied before Delete, because a deleted row's fields can
                    ' no longer be read; the row is then committed and its tree node removed.
                    Dim drReader As DataRow = gdtReaders.Rows.Find(intCode)
                    If Not drReader Is Nothing Then
                        Dim strNameReader As String = drReader("Name").ToString
                        gintPortal = drReader("Portal")
                        Dim intPortal As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                        If intPortal > -1 Then
                            Dim strNamePortal As String = glistPortals(intPortal).Name
                            drReader.Delete()
                            gdtReaders.AcceptChanges()
                            frmMain.tvSystem.Nodes("Portals").Nodes(glistPortals(intPortal).strRedBr).Nodes(intCode.ToString).Remove()
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          strNamePortal, "", strNameReader, "", My.Resources.ServerMessage_4003, "", "", frmMain.ilIkoni.Images("Reader1"), "", gstrClientWhoSentCommandToServer_Operator})
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                        End If

                    End If

                    '**************
                Case 2

                    'Reader Change, Name byte/255, Serial byte/13, Address Integer, Portal Integer, ReaderType Byte
                    inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                    Dim arrDataRow(inDataRowSize - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 8, arrDataRow, 0, inDataRowSize)
                    Dim dr As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtReaders)
                    If Not IsNothing(dr) Then
                        Dim rowX As DataRow = gdtReaders.Rows.Find(CInt(dr("RedBr")))
                        If Not IsNothing(rowX) Then
                            ' The tree node and the log row are refreshed only when
                            ' fnHasChangesInDATAROW_GetChanges returns True, and the node update
                            ' is skipped only when the received row has both Name and Type as
                            ' DBNull. The node is then filled from rowX, the stored row.
                            If fnHasChangesInDATAROW_GetChanges(rowX, dr) Then

                                If Not (IsDBNull(dr("Name")) AndAlso IsDBNull(dr("Type"))) Then
                                    Dim trX As TreeNode = frmMain.tvSystem.Nodes("Portals").Nodes(rowX("Portal").ToString).Nodes(rowX("RedBr").ToString)
                                    trX.Text = rowX("Name").ToString
                                    trX.ImageKey = "Reader" & rowX("Type").ToString
                                    trX.SelectedImageKey = "Reader" & rowX("Type").ToString
                                    trX.Tag = rowX("Type").ToString
                                End If

                                gintPortal = rowX("Portal")
                                Dim pX As stPortal = glistPortals.Find(AddressOf FindPortalBy_RedBr)
                                If Not IsNothing(pX) Then
                                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                           pX.Name, "", rowX("Name").ToString, "", My.Resources.ServerMessage_4002, "", "", frmMain.ilIkoni.Images("Reader" & rowX("Type").ToString), "", gstrClientWhoSentCommandToServer_Operator})
                                End If
                            End If
                        End If
                    End If

                Case 48
                    '48, Search Devices, Success,  ReaderAddress Int32, NumberOfSeenDevices int32, (arrDevice 1|arrDevices 2|arrType 3|^...)

                    subObrabotiSearchDevices()

                Case 49
                    '49, Save Enrolled Fingers, reader Address .int32, EnrolledFingers.Int32
                    ' cnt Int32, enrolling(readeraddress, User Serial Number, EnrolledFingers)
                    intKod = BitConverter.ToInt32(arrEventFromServer, 6)
                    ' Subtype 49 with id 0 is a list for frmReadersMemory: the entry count is in
                    ' bytes 10–13, then 8-byte entries from 14, each a reader id and a user count.
                    ' Entry 2 starts at 14 + 2 × 8 = 30. A non-zero id reports one reader, with
                    ' its finger count at bytes 10–13.
                    If intKod = 0 Then
                        With frmReadersMemory
                            If .Visible AndAlso .lblTimeOut.Visible Then
                                .lblTimeOut.Tag = "Stopped"
                                .dgvReaders.Rows.Clear()
                                Dim intBrojNaUredi As Integer = BitConverter.ToInt32(arrEventFromServer, 10)
                                Dim intIme As Integer = 0
                                Dim intPosition As Integer = 0
                                For intCnt = 0 To intBrojNaUredi - 1

                                    intPosition = intCnt * 8 + 14
                                    intIme = BitConverter.ToInt32(arrEventFromServer, intPosition)

                                    Dim drReader As DataRow = gdtReaders.Rows.Find(intIme)

                                    If Not IsNothing(drReader) Then
                                        gintPortal = drReader("Portal")
                                        ' intIme is reused here: it held the reader id for Find
                                        ' and now holds the portal's list index.
                                        intIme = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                                        If intIme > -1 Then

                                            Dim strUsers As String = BitConverter.ToInt32(arrEventFromServer, intPosition + 4).ToString
                                            .dgvReaders.Rows.Add(New Object() {glistPortals(intIme).Name, "", drReader("Name").ToString, strUsers})
                                        End If
                                    End If
                                Next
                            End If
                        End With
                    Else
                        Dim drX As DataRow = gdtReaders.Rows.Find(intKod)
                        If Not IsNothing(drX) Then
                            gintPortal = drX("Portal")
                            intKod = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                            If intKod > -1 Then
                                Dim intEnrolledFingers As Integer = BitConverter.ToInt32(arrEventFromServer, 10)
                                ' Int32.MaxValue in the finger count is shown as no response, in
                                ' red.
                                If intEnrolledFingers = Int32.MaxValue Then
                                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          glistPortals(intKod).Name, "", drX("Name").ToString, "", My.Resources.NoResponse, "", "", frmMain.ilIkoni.Images("Reader" & drX("Type").ToString), "", ""})
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Red
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.White
                                Else

                                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          glistPortals(intKod).Name, "", drX("Name").ToString, "", My.Resources.EnrolledFingers & intEnrolledFingers.ToString, "", "", frmMain.ilIkoni.Images("Reader" & drX("Type").ToString), "", ""})
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                                End If

                            End If
                        End If
                    End If

                Case 50, 51
                    '50, Delete All Templates, ReaderAddress Int32, Success Res Byte
                    '51, Delete All AccessCards, ReaderAddress Int32, Success Res Byte

                    intKod = BitConverter.ToInt32(arrEventFromServer, 6)
                    Dim drReader As DataRow = gdtReaders.Rows.Find(intKod)

                    If Not IsNothing(drReader) Then
                        gintPortal = drReader("Portal")
                        intKod = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                        If intKod > -1 Then
                            Dim strX As String = ""

                            Dim clrBkg As System.Drawing.Color = Color.White
                            Dim clrFore As System.Drawing.Color = Color.Black

                            ' Subtype 50 reports deleting templates and 51 deleting key codes;
                            ' byte 10 equal to 0 means failure (red), any other value success
                            ' (yellow).
                            Select Case arrEventFromServer(1)
                                Case 50
                                    Select Case arrEventFromServer(10)
                                        Case 0
                                            strX = My.Resources.DeleteAllTemplatesFail
                                            clrBkg = Color.Red
                                            clrFore = Color.White
                                        Case Else
                                            strX = My.Resources.AllTemplatesDeleted
                                            clrBkg = Color.Yellow
                                            clrFore = Color.Black
                                    End Select

                                Case 51
                                    Select Case arrEventFromServer(10)
                                        Case 0
                                            strX = My.Resources.AllKeycodesDeleteFail
                                            clrBkg = Color.Red
                                            clrFore = Color.White
                                        Case Else
                                            strX = My.Resources.AllKeycodesDeleted
                                            clrBkg = Color.Yellow
                                            clrFore = Color.Black
                                    End Select
                            End Select
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                  glistPortals(intKod).Name, "", drReader("Name").ToString, "", _
                                                  strX & " " & drReader("Name").ToString, "", "", _
                                                  frmMain.ilIkoni.Images("Reader" & drReader("Type").ToString), "", gstrClientWhoSentCommandToServer_Operator})
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = clrBkg
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = clrFore
                        End If
                    End If
                Case 52 'Upload All Users To One Reader
                    intKod = BitConverter.ToInt32(arrEventFromServer, 6)
                    Dim drX As DataRow = gdtReaders.Rows.Find(intKod)
                    If Not IsNothing(drX) Then
                        gintPortal = drX("Portal")
                        intKod = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                        If intKod > -1 Then
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                           glistPortals(intKod).Name, "", drX("Name").ToString, "", My.Resources.UploadAllUsersToReader & drX("Name").ToString, "", "", frmMain.ilIkoni.Images("Reader" & drX("Type").ToString), "", gstrClientWhoSentCommandToServer_Operator})
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black

                        End If
                    End If
                Case 90 'UploadAllUsersToAllReaders
                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                             My.Resources.AllPortals, "", My.Resources.AllReaders, "", My.Resources.UploadAllUsersToAllReaders, "", "", frmMain.ilIkoni.Images("Reader16"), "", gstrClientWhoSentCommandToServer_Operator})
                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                Case 56
                    '56,DeleteExpiredUsers, Success, ReaderAddress Int32}
                    Dim intX As Integer = BitConverter.ToInt32(arrEventFromServer, 3)
                    Dim drX As DataRow = gdtReaders.Rows.Find(intX)
                    If Not IsNothing(drX) Then
                        gintPortal = drX("Portal")
                        intKod = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)

                        If intKod > -1 Then
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                           glistPortals(intKod).Name, "", drX("Name").ToString, "", My.Resources.ResourceManager.GetString("Result_" & arrEventFromServer(2).ToString), My.Resources.DeleteExpiredUsers, "", frmMain.ilIkoni.Images("Reader" & drX("Type").ToString), "", gstrClientWhoSentCommandToServer_Operator})

                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black

                        End If

                    End If
                Case Else
                    ' Failures are shown only to the operator who sent the command; the resource
                    ' key is "ServerMessage_4" plus the subtype, so subtype 5 reads
                    ' "ServerMessage_45".
                    If gintClientWhoSentCommandToServer = gintLogin Then

                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ResourceManager.GetString("ServerMessage_4" & arrEventFromServer(1).ToString)
                        NotificationStyle = 3
                        Dim frmN As New frmNotification
                        frmN.Show()
                    End If
            End Select
            gdtReaders.AcceptChanges()
        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                           "frmKomunikacija", "subObrabotiReader", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                           "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try

    End Sub
    ''' <summary>
    ''' Adds a reader from an add message: bytes 6–7 give the row size, low byte first, and the
    ''' compressed row starts at offset 8. The row is added only when its portal is listed, and its
    ''' node goes under that portal's node, keyed by RedBr and tagged with the reader type. The
    ''' array is passed ByRef but not modified.
    ''' </summary>
    Friend Sub subReader_ADD(ByRef arrData() As Byte)
        Try

            Dim intDataRowSize As Integer = 0
            intDataRowSize = arrData(6)
            intDataRowSize = intDataRowSize + (CInt(arrData(7)) << 8)
            Dim arrDataRow(intDataRowSize - 1) As Byte
            Array.ConstrainedCopy(arrData, 8, arrDataRow, 0, intDataRowSize)
            Dim strIKONA_Name As String = ""

            Dim rowNew As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtReaders)
            If Not IsNothing(rowNew) Then
                gintPortal = rowNew("Portal")
                Dim intPortalKonfiguracija As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                If intPortalKonfiguracija >= 0 Then
                    gdtReaders.Rows.Add(rowNew)
                    With frmMain.tvSystem.Nodes("Portals").Nodes(rowNew("Portal").ToString)
                        strIKONA_Name = "Reader" & rowNew("Type").ToString
                        .Nodes.Add(rowNew("RedBr").ToString, _
                                   rowNew("Name").ToString, strIKONA_Name, strIKONA_Name)
                        .Nodes(rowNew("RedBr").ToString).ContextMenuStrip = frmMain.cmsReaderItem
                        .Nodes(rowNew("RedBr").ToString).Tag = rowNew("Type").ToString
                    End With
                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                  glistPortals(intPortalKonfiguracija).Name, "", "", "", _
                                                  My.Resources.ServerMessage_4001, "", "", _
                                                  frmMain.ilIkoni.Images(strIKONA_Name), "", gstrClientWhoSentCommandToServer_Operator})
                End If

            End If

        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                          "modFunkciiClient", "subReader_ADD", "Exception", ex.Message, "arrEventFromServer(1) = " & arrData(1).ToString, _
                                          "", "", frmMain.ilIkoni.Images("Exception"), "", ""})

        End Try
    End Sub
    ''' <summary>
    ''' Applies access-level add, change and delete to gdtAL, the AccessLevel branch of tvUsers and
    ''' the events grid. AcceptChanges at the end commits the add or the delete, so the deleted row
    ''' leaves the table only there.
    ''' </summary>
    Sub subObrabotiAccessLevel()
        Try

            Select Case arrEventFromServer(1)
                Case 1
                    'Access Level Add, Name byte/255, kaj posto ovaa tabela ima 2 podatoci nema potreba od dopolnitelni podatoci
                    inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                    Dim arrDataRow(inDataRowSize - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 8, arrDataRow, 0, inDataRowSize)
                    Dim rowNew As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtAL)
                    If Not IsNothing(rowNew) Then
                        gdtAL.Rows.Add(rowNew)
                        frmMain.tvUsers.Nodes("AccessLevel").Nodes.Add(rowNew("RedBr").ToString, _
                                   rowNew("Name").ToString, "UserGroup", "UserGroup")
                        frmMain.tvUsers.Nodes("AccessLevel").Nodes(rowNew("RedBr").ToString).ContextMenuStrip = _
                            frmMain.cmsAccessLevel
                        frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                     "", "", "", My.Resources.ServerMessage_110001, rowNew("Name").ToString, _
                                                     "", "", frmMain.ilIkoni.Images("UserGroup"), "", gstrClientWhoSentCommandToServer_Operator})
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                        ' While frmImport is open, each import row whose access-level name matches
                        ' the added row is marked as added and coloured green.
                        With frmImport '------------------------------------------------------------------------------------------------/
                            If .Visible Then
                                For Each dgvRow As DataGridViewRow In .dgvAccessLevels.Rows
                                    If dgvRow.Cells(My.Resources.AccessLevel).Value.ToString = rowNew("Name").ToString Then
                                        dgvRow.Cells(My.Resources.Action).Value = My.Resources.importAction_ADDED
                                        dgvRow.DefaultCellStyle.BackColor = Color.SpringGreen
                                    End If
                                Next
                            End If
                        End With '--------------------------------------------------------------------------------------------------------------------------------------------/
                    End If
                Case 2
                    'Access Level Change, RedBr.Integer, Name Byte/255, Tabela Byte/255
                    inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                    Dim arrDataRow(inDataRowSize - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 8, arrDataRow, 0, inDataRowSize)
                    Dim dr As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtAL)
                    If Not IsNothing(dr) Then
                        Dim rowX As DataRow = gdtAL.Rows.Find(CInt(dr("RedBr")))
                        If Not IsNothing(rowX) Then
                            ' Only fields that are not DBNull in the received row are copied, so a
                            ' change message can update Name, Tabela or both.
                            If Not IsDBNull(dr("Name")) Then
                                rowX("Name") = dr("Name")
                                frmMain.tvUsers.Nodes("AccessLevel").Nodes(dr("RedBr").ToString).Text = dr("Name").ToString
                            End If
                            If Not IsDBNull(dr("Tabela")) Then rowX("Tabela") = dr("Tabela")
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                 "", "", "", My.Resources.ServerMessage_110002, dr("Name").ToString, _
                                                                 "", "", frmMain.ilIkoni.Images("UserGroup"), "", gstrClientWhoSentCommandToServer_Operator})
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                        End If
                    End If
                Case 3
                    'Access Level Delete, ID.Integer
                    Dim intKod As Integer = BitConverter.ToInt32(arrEventFromServer, 6)
                    Dim drX As DataRow
                    drX = gdtAL.Rows.Find(intKod)
                    If Not drX Is Nothing Then
                        ' The log row reads drX("Name"), so it is written before drX.Delete(); a
                        ' deleted row's fields cannot be read.
                        frmMain.tvUsers.Nodes("AccessLevel").Nodes(intKod.ToString).Remove()
                        frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                     "", "", "", My.Resources.ServerMessage_110003, drX("Name").ToString, _
                                                     "", "", frmMain.ilIkoni.Images("UserGroup"), "", gstrClientWhoSentCommandToServer_Operator})
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                        drX.Delete()
                    End If
                Case Else
                    If gintClientWhoSentCommandToServer = gintLogin Then
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ResourceManager.GetString("ServerMessage_110" & arrEventFromServer(1).ToString)
                        NotificationStyle = 3
                        Dim frmN As New frmNotification
                        frmN.Show()
                    End If
            End Select
            gdtAL.AcceptChanges()
        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                          "frmKomunikacija", "subObrabotiAccessLevel", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                          "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try

    End Sub
    ''' <summary>
    ''' Applies department add, change and delete to gdtDepartments, the Departments branch of
    ''' tvUsers and the events grid, with the same row layout and commit order as the access-level
    ''' handler.
    ''' </summary>
    Sub subObrabotiDepartment()
        Try
            Select Case arrEventFromServer(1)
                Case 1
                    'Department Add, Name byte/255
                    inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                    Dim arrDataRow(inDataRowSize - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 8, arrDataRow, 0, inDataRowSize)
                    Dim rowNew As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtDepartments)
                    If Not IsNothing(rowNew) Then
                        gdtDepartments.Rows.Add(rowNew)
                        frmMain.tvUsers.Nodes("Departments").Nodes.Add(rowNew("RedBr").ToString, _
                                   rowNew("Name").ToString, "Users", "Users")
                        frmMain.tvUsers.Nodes("Departments").Nodes(rowNew("RedBr").ToString).ContextMenuStrip = _
                          frmMain.cmsDepartment
                        frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                       "", "", "", "", My.Resources.ServerMessage_120001, rowNew("Name").ToString, _
                                                                       "", frmMain.ilIkoni.Images("Users"), "", gstrClientWhoSentCommandToServer_Operator})
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                        With frmImport '------------------------------------------------------------------------------------------------/
                            If .Visible Then
                                For Each dgvRow As DataGridViewRow In .dgvDepartments.Rows
                                    If dgvRow.Cells(My.Resources.frmUsers_lblDepartment_Text).Value.ToString = rowNew("Name").ToString Then
                                        dgvRow.Cells(My.Resources.Action).Value = My.Resources.importAction_ADDED
                                        dgvRow.DefaultCellStyle.BackColor = Color.SpringGreen
                                    End If
                                Next
                            End If
                        End With '--------------------------------------------------------------------------------------------------------------------------------------------/
                    End If
                Case 2
                    'Department Change ID.Integer, Name byte/255
                    inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                    Dim arrDataRow(inDataRowSize - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 8, arrDataRow, 0, inDataRowSize)
                    Dim dr As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtDepartments)
                    If Not IsNothing(dr) Then
                        Dim rowX As DataRow = gdtDepartments.Rows.Find(CInt(dr("RedBr")))
                        If Not IsNothing(rowX) Then
                            rowX("Name") = dr("Name")
                            frmMain.tvUsers.Nodes("Departments").Nodes(dr("RedBr").ToString).Text = dr("Name").ToString
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                  "", "", "", "", My.Resources.ServerMessage_120002, dr("Name").ToString, _
                                                                  "", frmMain.ilIkoni.Images("Users"), "", gstrClientWhoSentCommandToServer_Operator})
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                        End If
                    End If
                Case 3
                    'Department Delete, RedBr.Integer
                    Dim intKod As Integer = 0
                    Dim drX As DataRow
                    ' Builds the id from bytes 6–9, low byte first: 5, 1, 0, 0 give 5 + 256 = 261.
                    For intCnt = 0 To 3
                        intKod = intKod + (CInt(arrEventFromServer(intCnt + 6)) << intCnt * 8)
                    Next
                    drX = gdtDepartments.Rows.Find(intKod)
                    If Not drX Is Nothing Then
                        frmMain.tvUsers.Nodes("Departments").Nodes(intKod.ToString).Remove()
                        frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                     "", "", "", "", My.Resources.ServerMessage_120003, drX("Name").ToString, _
                                                                     "", frmMain.ilIkoni.Images("Users"), "", gstrClientWhoSentCommandToServer_Operator})
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                        drX.Delete()
                    End If
                Case Else
                    If gintClientWhoSentCommandToServer = gintLogin Then
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ResourceManager.GetString("ServerMessage_120" & arrEventFromServer(1).ToString)
                        NotificationStyle = 3
                        Dim frmN As New frmNotification
                        frmN.Show()
                    End If
            End Select
            gdtDepartments.AcceptChanges()
        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                          "frmKomunikacija", "subObrabotiDepartment", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                          "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub
    ''' <summary>
    ''' Applies operator add, change and delete to gdtOperators, the Operators branch of tvUsers and
    ''' the events grid. gdtOperators is also the table subCheckEventsDataIncoming searches to name
    ''' the sender of each command.
    ''' </summary>
    Sub subObrabotiOperator()
        Try
            Select Case arrEventFromServer(1)
                Case 1
                    'Operator Add, Name byte/255|PassWord Integer, Level byte/1
                    inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                    Dim arrDataRow(inDataRowSize - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 8, arrDataRow, 0, inDataRowSize)
                    Dim rowNew As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtOperators)
                    If Not IsNothing(rowNew) Then

                        gdtOperators.Rows.Add(rowNew)
                        frmMain.tvUsers.Nodes("Operators").Nodes.Add(rowNew("RedBr").ToString, _
                                   rowNew("Name").ToString, "Operator", "Operator")
                        frmMain.tvUsers.Nodes("Operators").Nodes(rowNew("RedBr").ToString).ContextMenuStrip = _
                            frmMain.cmsOperator
                        frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                       "", "", "", "", My.Resources.ServerMessage_130001, rowNew("Name").ToString, _
                                                                       "", frmMain.ilIkoni.Images("Operator"), "", gstrClientWhoSentCommandToServer_Operator})
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                    End If
                Case 2
                    'Operator change, RedBr.Integer, Name byte/255|PassWord Integer, Level byte/1
                    inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                    Dim arrDataRow(inDataRowSize - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 8, arrDataRow, 0, inDataRowSize)
                    Dim dr As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtOperators)
                    If Not IsNothing(dr) Then
                        Dim rowX As DataRow = gdtOperators.Rows.Find(CInt(dr("RedBr")))
                        If Not IsNothing(rowX) Then
                            ' The tree text and the log row are refreshed from rowX whatever this
                            ' call returns, unlike the reader change, which depends on the result.
                            fnHasChangesInDATAROW_GetChanges(rowX, dr)
                            frmMain.tvUsers.Nodes("Operators").Nodes(rowX("RedBr").ToString).Text = rowX("Name").ToString
                            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                           "", "", "", "", My.Resources.ServerMessage_130002, rowX("Name").ToString, _
                                                                           "", frmMain.ilIkoni.Images("Operator"), "", gstrClientWhoSentCommandToServer_Operator})
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                            frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                        End If
                    End If

                Case 3
                    'Operator Delete, ID.Integer
                    Dim intKod As Integer = 0
                    Dim drX As DataRow
                    ' Same low-byte-first id assembly from bytes 6–9 as the department delete.
                    For intCnt = 0 To 3
                        intKod = intKod + (CInt(arrEventFromServer(intCnt + 6)) << intCnt * 8)
                    Next
                    drX = gdtOperators.Rows.Find(intKod)
                    If Not drX Is Nothing Then
                        frmMain.tvUsers.Nodes("Operators").Nodes(intKod.ToString).Remove()
                        frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                                       "", "", "", "", My.Resources.ServerMessage_130003, drX("Name").ToString, _
                                                                       "", frmMain.ilIkoni.Images("Operator"), "", gstrClientWhoSentCommandToServer_Operator})
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                        frmMain.dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                        drX.Delete()
                    End If
                Case Else
                    If gintClientWhoSentCommandToServer = gintLogin Then
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ResourceManager.GetString("ServerMessage_130" & arrEventFromServer(1).ToString)
                        NotificationStyle = 3
                        Dim frmN As New frmNotification
                        frmN.Show()
                    End If

            End Select
            gdtOperators.AcceptChanges()
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                         "frmKomunikacija", "subObrabotiOperator", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                         "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub
    ''' <summary>
    ''' Applies user events to gdtUsers and, when they are open, to frmUsers and frmImport. Subtypes
    ''' 1–3 add, change and delete rows. 86 and 87 carry fingerprint enrollment results for
    ''' frmUsers. AcceptChanges at the end commits the add and the change.
    ''' </summary>
    Sub subObrabotiUser()

        'Byte 10 - Vo Ispratenoto e Promena vo listata od Kartici od-do.
        Try

            Select Case arrEventFromServer(1)
                Case 2
                    inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                    Dim arrDataRow(inDataRowSize - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 8, arrDataRow, 0, inDataRowSize)
                    Dim dr As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtUsers)
                    If Not IsNothing(dr) Then
                        ' the echo of a user change is what frmSistemParameters' delete-all-fingers loop waits for
                        frmSistemParameters.intUserEditedRedBr = CInt(dr("RedBr"))
                        Dim intX As Integer
                        Dim rowX As DataRow = gdtUsers.Rows.Find(CInt(dr("RedBr")))
                        If Not IsNothing(rowX) Then
                            If fnHasChangesInDATAROW_GetChanges(rowX, dr) Then
                                intX = rowX("RedBr")
                                If frmUsers.Visible Then
                                    For Each dgvRow As DataGridViewRow In frmUsers.dgvUsers.Rows
                                        ' Grid rows keep the user's RedBr in Tag, stored as text
                                        ' by the add branch below and compared here after CInt.
                                        If CInt(dgvRow.Tag) = intX Then
                                            dgvRow.Cells("Ime").Value = rowX("Name").ToString
                                            dgvRow.DefaultCellStyle.BackColor = Color.Green
                                            dgvRow.DefaultCellStyle.ForeColor = Color.White
                                            Exit For
                                        End If
                                    Next
                                End If
                                With frmImport '------------------------------------------------------------------------------------------------/
                                    If .Visible Then
                                        For Each dgvRow As DataGridViewRow In .dgvUsers.Rows
                                            If dgvRow.Cells("User").Value.ToString = rowX("Name").ToString Then
                                                dgvRow.Cells("Action").Value = My.Resources.importAction_EDITED
                                                dgvRow.DefaultCellStyle.BackColor = Color.SpringGreen
                                                .dgvUsers.FirstDisplayedScrollingRowIndex = dgvRow.Index
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End With '--------------------------------------------------------------------------------------------------------------------------------------------/
                            End If
                        End If
                    End If
                Case 1
                    'User Add

                    inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                    Dim arrDataRow(inDataRowSize - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 8, arrDataRow, 0, inDataRowSize)

                    Dim rowNew As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtUsers)
                    If Not IsNothing(rowNew) Then
                        gdtUsers.Rows.Add(rowNew)
                        Dim intUserId As Integer = rowNew("RedBr")
                        If frmUsers.Visible Then
                            Dim dgvRowX As New DataGridViewRow
                            dgvRowX.CreateCells(frmUsers.dgvUsers)
                            dgvRowX.Cells(0).Value = rowNew("Name").ToString
                            dgvRowX.Tag = rowNew("RedBr").ToString
                            dgvRowX.DefaultCellStyle.BackColor = Color.Blue
                            dgvRowX.DefaultCellStyle.ForeColor = Color.White
                            frmUsers.dgvUsers.Rows.Add(dgvRowX)
                            ' The title shows the grid row count and the gdtUsers row count, e.g.
                            ' "… 120 / 350" while a filter is active.
                            frmUsers.Text = My.Resources.UsersTitle & frmUsers.dgvUsers.Rows.Count.ToString & " / " & gdtUsers.Rows.Count.ToString

                            frmUsers.cboxSearch.Items.Add(rowNew("Name").ToString)
                            frmUsers.cboxSearchByID.Items.Add(rowNew("ID").ToString)

                        End If

                        With frmImport '------------------------------------------------------------------------------------------------/
                            If .Visible Then
                                For Each dgvRow As DataGridViewRow In .dgvUsers.Rows
                                    If dgvRow.Cells("User").Value.ToString = rowNew("Name").ToString Then
                                        dgvRow.Cells("Action").Value = My.Resources.importAction_ADDED
                                        dgvRow.DefaultCellStyle.BackColor = Color.SpringGreen
                                        .dgvUsers.FirstDisplayedScrollingRowIndex = dgvRow.Index
                                        Exit For
                                    End If
                                Next
                            End If
                        End With '--------------------------------------------------------------------------------------------------------------------------------------------/
                    End If

                Case 3
                    'User Delete, RedBr.Integer
                    Dim intKod As Integer = BitConverter.ToInt32(arrEventFromServer, 6)
                    Dim drX As DataRow
                    drX = gdtUsers.Rows.Find(intKod)
                    If Not drX Is Nothing Then
                        If frmUsers.Visible Then
                            For Each dgvRow As DataGridViewRow In frmUsers.dgvUsers.Rows
                                If CInt(dgvRow.Tag) = intKod Then
                                    frmUsers.dgvUsers.Rows.Remove(dgvRow)
                                    Exit For
                                End If
                            Next
                            frmUsers.cboxSearch.Items.Remove(drX("Name").ToString)
                            frmUsers.cboxSearchByID.Items.Remove(drX("ID").ToString)
                        End If

                        drX.Delete()
                        ' a deleted row is counted until AcceptChanges
                        gdtUsers.AcceptChanges()
                        frmUsers.Text = My.Resources.UsersTitle & frmUsers.dgvUsers.Rows.Count.ToString & " / " & gdtUsers.Rows.Count.ToString
                    End If

                ' An enrollment result is used only while frmUsers is visible and its timer label
                ' shows. Byte 6 is the finger index, byte 7 its quality, and bytes 8–391 the
                ' 384-byte template. Id 0 goes to a user still being added; any other id only to
                ' the user selected in the grid.
                Case 86 'EnrollFinger_One_Finger_Result. for user
                    With frmUsers
                        If .Visible AndAlso .lblTime.Visible Then
                            .lblTime.Tag = "Stopped"
                            Dim intCode As Integer = BitConverter.ToInt32(arrEventFromServer, 2)
                            If intCode = 0 Then
                                If .blnAddingUser Then
                                    .arrFingersQuality(arrEventFromServer(6)) = arrEventFromServer(7)
                                    Dim arrFING(383) As Byte
                                    Array.ConstrainedCopy(arrEventFromServer, 8, arrFING, 0, arrFING.Length)
                                    .arrFingers(arrEventFromServer(6)) = arrFING
                                    ' Finds the label for the finger by name: finger index 3 gives
                                    ' "lblF3", searched through nested controls.
                                    Dim lblX As Label = .gbTabBiometry.Controls.Find("lblF" & arrEventFromServer(6).ToString, True).OfType(Of Label)().First()
                                    lblX.Text = arrEventFromServer(7).ToString
                                    lblX.ImageKey = "FingerON"
                                End If
                            Else
                                If .dgvUsers.RowCount > 0 Then
                                    If CInt(.dgvUsers.CurrentRow.Tag) = intCode Then
                                        .arrFingersQuality(arrEventFromServer(6)) = arrEventFromServer(7)
                                        Dim arrFING(383) As Byte
                                        Array.ConstrainedCopy(arrEventFromServer, 8, arrFING, 0, arrFING.Length)
                                        .arrFingers(arrEventFromServer(6)) = arrFING
                                        Dim lblX As Label = .gbTabBiometry.Controls.Find("lblF" & arrEventFromServer(6).ToString, True).OfType(Of Label)().First()
                                        lblX.Text = arrEventFromServer(7).ToString
                                        lblX.ImageKey = "FingerON"
                                    End If
                                End If
                            End If

                        End If

                    End With
                Case 87 'enrollUserResponse.ko vrakja Zavrsena registracija resp
                    With frmUsers
                        If .Visible AndAlso .lblTime.Visible Then
                            .lblTime.Tag = "Stopped"
                            Dim intCode As Integer = BitConverter.ToInt32(arrEventFromServer, 2)
                            ' Int32.MaxValue in bytes 2–5 adds the reader-not-found line to the
                            ' failure notice; any other value shows the plain failure text.
                            If intCode = Int32.MaxValue Then

                                gimgIcon = My.Resources.Client_Icon_Exclamation
                                gblnNotificationAutomaticallyCloses = False
                                gstrNotificationText = My.Resources.EnrollFailedTryAgain & vbNewLine & My.Resources.ReaderNotFoundInDatabase
                                NotificationStyle = 3
                                Dim frmN As New frmNotification
                                frmN.Show()

                            Else
                                gimgIcon = My.Resources.Client_Icon_Exclamation
                                gblnNotificationAutomaticallyCloses = False
                                gstrNotificationText = My.Resources.EnrollFailedTryAgain
                                NotificationStyle = 3
                                Dim frmN As New frmNotification
                                frmN.Show()

                            End If
                        End If
                    End With
            End Select
            gdtUsers.AcceptChanges()
        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                         "frmKomunikacija", "subObrabotiUser", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                         "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub
    ''' <summary>
    ''' Subtype 2 updates only the Data column of the gdtWiegand row with the same RedBr. Other
    ''' subtypes notify only the operator who sent the command.
    ''' </summary>
    Sub subObrabotiWiegand()
        Try
            With frmWiegand
                Select Case arrEventFromServer(1)
                    Case 2

                        inDataRowSize = arrEventFromServer(6) + (CInt(arrEventFromServer(7)) << 8)
                        Dim arrDataRow(inDataRowSize - 1) As Byte
                        Array.ConstrainedCopy(arrEventFromServer, 8, arrDataRow, 0, inDataRowSize)

                        Dim Dr As DataRow = fnDeSerializeAndDeCompressDATAROW(arrDataRow, gdtWiegand)
                        If Not IsNothing(Dr) Then
                            Dim rowX As DataRow = gdtWiegand.Rows.Find(CInt(Dr("RedBr")))
                            If Not IsNothing(rowX) Then
                                rowX("data") = Dr("Data")
                                gdtWiegand.AcceptChanges()
                            End If

                        End If
                    Case Else
                        If gintClientWhoSentCommandToServer = gintLogin Then
                            gimgIcon = My.Resources.Client_Icon_Exclamation
                            gblnNotificationAutomaticallyCloses = False
                            gstrNotificationText = My.Resources.ResourceManager.GetString("ServerMessage_220" & arrEventFromServer(1).ToString)
                            NotificationStyle = 3
                            Dim frmN As New frmNotification
                            frmN.Show()
                        End If
                End Select
            End With
        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                         "frmKomunikacija", "subObrabotiWiegand", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                         "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub
    Sub subObrabotiSistem()
        Try

            Select Case arrEventFromServer(1)
                Case 41
                    'Sistemski parametri 
                    'KeyLenght Int32
                    'DefaultNetworkOnly Boolean (True|False)
                    'FOC_MODE Boolean (True|False)
                    'CardType Int32
                    'MifareConversion Boolean (True|False)
                    Dim DXval As Integer = BitConverter.ToInt32(arrEventFromServer, 6)
                    Dim dr As DataRow = (From drX In gdtSistem.Select("Parameter = 'KeyLenght'") Select drX).First
                    dr("Value1") = DXval
                    dr = (From drX In gdtSistem.Select("Parameter = 'DefaultNetworkOnly'") Select drX).First
                    dr("Value1") = (CBool(arrEventFromServer(10))).ToString

                    dr = (From drX In gdtSistem.Select("Parameter = 'FOC_MODE'") Select drX).FirstOrDefault
                    ' gblnFOC_Mode and gblnConvertMifare7Bytes are set from the message before the
                    ' table is touched, so the globals change even when the row has to be created.
                    gblnFOC_Mode = CBool(arrEventFromServer(11))
                    If Not IsNothing(dr) Then
                        dr("Value1") = gblnFOC_Mode.ToString
                    Else
                        ' New rows get 0 as their first column, followed by the parameter name and
                        ' its value as text.
                        gdtSistem.Rows.Add(0, "FOC_MODE", gblnFOC_Mode.ToString)
                    End If

                    DXval = BitConverter.ToInt32(arrEventFromServer, 12)
                    dr = (From drX In gdtSistem.Select("Parameter = 'CardType'") Select drX).FirstOrDefault
                    If Not IsNothing(dr) Then
                        dr("Value1") = DXval.ToString
                    Else
                        gdtSistem.Rows.Add(0, "CardType", DXval.ToString)
                    End If

                    gblnConvertMifare7Bytes = CBool(arrEventFromServer(16))
                    dr = (From drX In gdtSistem.Select("Parameter = 'MifareConversion'") Select drX).FirstOrDefault
                    If Not IsNothing(dr) Then
                        dr("Value1") = gblnConvertMifare7Bytes.ToString
                    Else
                        gdtSistem.Rows.Add(0, "MifareConversion", gblnConvertMifare7Bytes.ToString)
                    End If

                    gdtSistem.AcceptChanges()

                    frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                    "", "", "", "", My.Resources.ServerMessage_SystemParamChanged, "", "", My.Resources.System_param, "", gstrClientWhoSentCommandToServer_Operator})
                    frmMain.dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow

            End Select
        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                         "frmKomunikacija", "subObrabotiSistem", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                         "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub

    ''' <summary>
    ''' Handles report results from the large-data channel. Bytes 2–5 give the SQL text length, the
    ''' UTF-8 query follows from offset 6, then four bytes give the table length and the serialized
    ''' table follows. With a 20-byte query, the table length is at 26 and the table starts at 30.
    ''' Subtype 28 goes to subSystemReport; other subtypes notify the sending operator.
    ''' </summary>
    Sub subObrabotiReports()

        Try
            Dim intLenghtOfSQLString As Integer = BitConverter.ToInt32(arrEventFromServerLargeData, 2)
            ' Both lengths are checked against the payload before any copy, and an out-of-range
            ' length ends the handler silently.
            If intLenghtOfSQLString < 0 OrElse intLenghtOfSQLString > arrEventFromServerLargeData.Length - 10 Then Exit Sub
            Dim arrSQLString(intLenghtOfSQLString - 1) As Byte
            Array.ConstrainedCopy(arrEventFromServerLargeData, 6, arrSQLString, 0, intLenghtOfSQLString)
            Dim strSQLQuery As String = System.Text.Encoding.UTF8.GetString(arrSQLString)

            'Ja zema datatablata koja ja vrakja serverot od izvrsen strSQLQuery
            Dim dt As New DataTable
            Dim intLenghtDaDaniTabelata As Integer = BitConverter.ToInt32(arrEventFromServerLargeData, 6 + intLenghtOfSQLString) 'Int32
            If intLenghtDaDaniTabelata < 0 OrElse intLenghtDaDaniTabelata > arrEventFromServerLargeData.Length - 10 - intLenghtOfSQLString Then Exit Sub
            Dim arrZaTabela(intLenghtDaDaniTabelata - 1) As Byte
            Array.ConstrainedCopy(arrEventFromServerLargeData, 10 + intLenghtOfSQLString, arrZaTabela, 0, intLenghtDaDaniTabelata) 'Byte Array for Datatable
            dt = fnDeSerializeAndDeCompressDATATABLE(arrZaTabela)

            If Not IsNothing(dt) Then
                Select Case arrEventFromServerLargeData(1)
                    Case 28
                        subSystemReport(strSQLQuery, dt)

                    Case Else
                        If gintClientWhoSentCommandToServer = gintLogin Then
                            gimgIcon = My.Resources.Client_Icon_Exclamation
                            gblnNotificationAutomaticallyCloses = False
                            gstrNotificationText = My.Resources.ResourceManager.GetString("ServerMessage_150" & arrEventFromServerLargeData(1).ToString)
                            NotificationStyle = 3
                            Dim frmN As New frmNotification
                            frmN.Show()
                        End If
                End Select
            End If
        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                "frmKomunikacija", "subObrabotiReports", "Exception", ex.Message, _
                                "arrEventFromServer(1) = " & arrEventFromServerLargeData(1).ToString, "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes portal icons from a status list. Bytes 2–5 hold the count, followed by 5-byte
    ''' entries from offset 6, each a portal id and a status byte (32 online, 33 offline). The list
    ''' is walked from the last entry down: with a count of 2, positions 11 and then 6.
    ''' </summary>
    Private Sub subObrabotiPortalsControllersStatus(ByVal arrEventFromSrv() As Byte)
        Try
            With frmMain
                Dim arrEventFromServerX() As Byte = arrEventFromSrv
                Dim intBrojNaPortali As Integer = 0
                Dim ARRPosition As Integer = 0
                intBrojNaPortali = BitConverter.ToInt32(arrEventFromServerX, 2)
                If intBrojNaPortali > 0 Then

                    Do Until intBrojNaPortali <= 0
                        ARRPosition = intBrojNaPortali * 5 + 1
                        gintPortal = BitConverter.ToInt32(arrEventFromServerX, ARRPosition)
                        Dim intPortalConfig As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                        If intPortalConfig > -1 Then
                            If glistPortals(intPortalConfig).Network Then
                                Select Case arrEventFromServerX(ARRPosition + 4)
                                    Case 32 'PortalOnline, ID.Integer
                                        .tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).ImageKey = "Network"
                                        .tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).SelectedImageKey = "Network"
                                    Case 33 '33 PortalOffline, ID.Integer
                                        .tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).ImageKey = "NetworkX"
                                        .tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).SelectedImageKey = "NetworkX"
                                End Select
                            Else
                                Select Case arrEventFromServerX(ARRPosition + 4)
                                    Case 32 'PortalOnline, ID.Integer
                                        .tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).ImageKey = "Serial"
                                        .tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).SelectedImageKey = "Serial"
                                    Case 33 '33 PortalOffline, ID.Integer
                                        .tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).ImageKey = "SerialX"
                                        .tvSystem.Nodes("Portals").Nodes(glistPortals(intPortalConfig).strRedBr).SelectedImageKey = "SerialX"
                                End Select
                            End If
                        End If
                        intBrojNaPortali -= 1
                    Loop
                    intBrojNaPortali = BitConverter.ToInt32(arrEventFromServerX, 2)
                End If
            End With
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                          "frmKomunikacija", "subObrabotiPortalsControllersStatus", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                          "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub
    Private Sub subObrabotiFirmwareUpdate()
        Try
            ' Once a firmware update starts (byte 6 equal to 78), the beacon deadline moves 300
            ' glngSekundaTick units ahead, so a quiet device update does not trigger a reconnect.
            If arrEventFromServer(6) = 78 Then lngBeaconTimer = Now.Ticks + 300 * glngSekundaTick
            Dim strCekor As String = ""

            ' Byte 1 says whether the id in bytes 7–10 is a portal (1) or a reader (4). Byte 6 is
            ' the step: 78 started, 79 finished, with byte 11 non-zero for success. Any other step
            ' logs an empty text.
            Dim intRedBr As Integer = BitConverter.ToInt32(arrEventFromServer, 7)

            With frmMain

                Select Case arrEventFromServer(1)
                    Case 1 'portal
                        gintPortal = intRedBr
                        Dim intPortalConfig As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                        If intPortalConfig <> -1 Then
                            Dim strDevice As String = ""
                            If glistPortals(intPortalConfig).Network Then
                                strDevice = "Network"
                            Else
                                strDevice = "Serial"
                            End If

                            Select Case arrEventFromServer(6)
                                Case 78
                                    strCekor = My.Resources.FirmwareUpdateStarted
                                Case 79
                                    If arrEventFromServer(11) <> 0 Then
                                        strCekor = My.Resources.FirmwareSuccess
                                    Else
                                        strCekor = My.Resources.FirmwareFail
                                    End If
                            End Select
                            .dgvEvents.Rows.Insert(0, New Object() {Now, _
                                                          glistPortals(intPortalConfig).Name, "", "", "", strCekor, "", "", .ilIkoni.Images(strDevice), "", gstrClientWhoSentCommandToServer_Operator})
                            .dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                            .dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                        End If

                    Case 4 'reader
                        Dim dr As DataRow = gdtReaders.Rows.Find(intRedBr)
                        If Not IsNothing(dr) Then
                            Select Case arrEventFromServer(6)
                                Case 78
                                    strCekor = My.Resources.FirmwareUpdateStarted
                                Case 79
                                    If arrEventFromServer(11) <> 0 Then
                                        strCekor = My.Resources.FirmwareSuccess
                                    Else
                                        strCekor = My.Resources.FirmwareFail
                                    End If
                            End Select
                            gintPortal = dr("Portal")
                            Dim intPortalConfig As Integer = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                            If intPortalConfig >= 0 Then
                                Q = glistPortals(intPortalConfig).Name
                            Else
                                Q = "Unknown"
                            End If
                            .dgvEvents.Rows.Insert(0, New Object() {Now, Q, "", dr("Name").ToString, "", strCekor, "", "", .ilIkoni.Images("Reader" & dr("Type").ToString), "", gstrClientWhoSentCommandToServer_Operator})
                            .dgvEvents.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                            .dgvEvents.Rows(0).DefaultCellStyle.ForeColor = Color.Black
                        End If
                End Select
            End With
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                          "frmKomunikacija", "subObrabotiFirmwareUpdate", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                          "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try
    End Sub
    ''' <summary>
    ''' Fills frmSearchDevices with the devices a reader found, only while that form is visible and
    ''' waiting. Bytes 6–9 give the length and UTF-8 text follows from 10: records split by "^",
    ''' fields by "|". Each record needs at least three fields, otherwise the Catch logs the error.
    ''' </summary>
    Private Sub subObrabotiSearchDevices()

        Try

            With frmSearchDevices
                If .Visible AndAlso .lblTimeOut.Visible Then
                    .lblTimeOut.Tag = "Stopped"
                    .dgvDevices.Rows.Clear()

                    Dim intLenghtDevicesData As Integer = BitConverter.ToInt32(arrEventFromServer, 6)
                    If intLenghtDevicesData < 0 OrElse intLenghtDevicesData > arrEventFromServer.Length - 10 Then Exit Sub
                    Dim arrDevices(intLenghtDevicesData - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServer, 10, arrDevices, 0, arrDevices.Length)
                    Dim lstDevices As List(Of String) = Split(System.Text.Encoding.UTF8.GetString(arrDevices), "^").ToList

                    Dim strDevice() As String
                    For Each dat As String In lstDevices
                        strDevice = Split(dat, "|")
                        ' Dashes are removed from the reported serial before it is matched against
                        ' the Serial column, so 12-34-56 is looked up as 123456.
                        Dim drReader As DataRow = gdtReaders.Select("Serial = " & Replace(strDevice(0), "-", "", 1, -1, CompareMethod.Binary)).FirstOrDefault
                        Dim strReaderName As String = ""
                        If Not IsNothing(drReader) Then strReaderName = drReader("Name").ToString
                        .dgvDevices.Rows.Add(New Object() {strDevice(0), strDevice(1), strDevice(2), strReaderName})

                        ' Devices with no matching reader get AddNew in the last column instead of
                        ' a name.
                        If strReaderName = "" Then .dgvDevices.Rows(.dgvDevices.Rows.Count - 1).Cells(.dgvDevices.Columns.Count - 1).Value = My.Resources.AddNew
                    Next
                End If
            End With
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                          "frmKomunikacija", "subObrabotiSearchDevices", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                          "", "", frmMain.ilIkoni.Images("Exception"), "", ""})

        End Try
    End Sub
    ''' <summary>
    ''' Fills frmPendingUpdates while it is visible. The total count is in bytes 6–9 and a value
    ''' count in bytes 14–17. From offset 18 come 8-byte pairs of reader id and pending count, read
    ''' up to 18 + 4 × that count: a count of 4 ends at 34 and reads the pairs at 18 and 26. Readers
    ''' missing from gdtReaders are skipped.
    ''' </summary>
    Private Sub subObrabotiPendingUpdates()
        Try

            Select Case arrEventFromServer(1)
                Case 53
                    Dim frmPU As frmPendingUpdates = frmPendingUpdates

                    If frmPU.Visible Then
                        frmPU.dgvPendingUpdates.Rows.Clear()
                        Dim intCntX As Integer = 0
                        Dim intTotal As Integer = 0

                        Dim intDeviceID As Integer = 0
                        Dim intPendingUpdatesXCnt As Integer = BitConverter.ToInt32(arrEventFromServer, 6)

                        Dim intDevicesCnt As Integer = BitConverter.ToInt32(arrEventFromServer, 14)
                        If intDevicesCnt > 0 Then

                            frmPU.dgvPendingUpdates.Rows.Add({My.Resources.Reader, ""})
                            intCntX = frmPU.dgvPendingUpdates.RowCount - 1
                            frmPU.dgvPendingUpdates.Rows(intCntX).DefaultCellStyle.BackColor = Color.Yellow
                            frmPU.dgvPendingUpdates.Rows(intCntX).DefaultCellStyle.ForeColor = Color.Black

                            intTotal += 18

                            intDevicesCnt = intTotal + (4 * intDevicesCnt)
                            Dim drDevice As DataRow
                            For intByte = intTotal To intDevicesCnt - 1 Step 8

                                intDeviceID = BitConverter.ToInt32(arrEventFromServer, intByte)
                                drDevice = gdtReaders.Rows.Find(intDeviceID)

                                If Not IsNothing(drDevice) Then
                                    intDeviceID = BitConverter.ToInt32(arrEventFromServer, intByte + 4)

                                    frmPU.dgvPendingUpdates.Rows.Add({drDevice("Name").ToString, intDeviceID})

                                End If

                            Next

                        End If
                        ' The total row is inserted at index 0 after the per-reader rows, so it
                        ' sits above the reader heading.
                        frmPU.dgvPendingUpdates.Rows.Insert(0, New Object() {My.Resources.TotalPendingUpdates, intPendingUpdatesXCnt})
                        frmPU.dgvPendingUpdates.Rows(0).DefaultCellStyle.BackColor = Color.Yellow
                        frmPU.dgvPendingUpdates.Rows(0).DefaultCellStyle.ForeColor = Color.Black

                        ' The loading form's close timer starts only once the data is in the grid.
                        If frmPU.frmLoadingPendingUpdates.Visible Then frmPU.frmLoadingPendingUpdates.tmrCloseForm.Enabled = True

                    End If

            End Select
        Catch ex As Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                         "frmKomunikacija", "subObrabotiServerTasks", "Exception", ex.Message, "arrEventFromServer(1) = " & arrEventFromServer(1).ToString, _
                                         "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try

    End Sub
    ''' <summary>
    ''' Subtype 90 carries a backup file: bytes 2–5 give its length and the bytes follow from offset
    ''' 6. The operator picks the target in a save dialog that opens in the Backup folder, which is
    ''' created when missing, and the file is written only on OK. Other subtypes notify the operator
    ''' who sent the command.
    ''' </summary>
    Private Sub subObrabotiBackup()
        Try

            Select Case arrEventFromServerLargeData(1)
                Case 90 'UploadBackup

                    Dim intLenghtBackupFile As Integer = BitConverter.ToInt32(arrEventFromServerLargeData, 2)
                    ' The length must fit in the payload after the six header bytes; otherwise
                    ' nothing is saved and no notice is shown.
                    If intLenghtBackupFile < 0 OrElse intLenghtBackupFile > arrEventFromServerLargeData.Length - 6 Then Exit Select

                    Dim arrBackupFile(intLenghtBackupFile - 1) As Byte
                    Array.ConstrainedCopy(arrEventFromServerLargeData, 6, arrBackupFile, 0, intLenghtBackupFile)
                    If Not IO.Directory.Exists(My.Application.Info.DirectoryPath & "\Backup") Then
                        IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Backup")
                    End If

                    With New SaveFileDialog
                        .AddExtension = True
                        .DefaultExt = "bmbackup"
                        .Filter = "Backup|*.bmbackup"
                        .FileName = "Valralix Backup " & Format(Now, "yyyy_MM_dd HH-mm-ss")
                        .InitialDirectory = My.Application.Info.DirectoryPath & "\Backup"
                        .SupportMultiDottedExtensions = True
                        .Title = frmMain.tsmiCreateBackup.Text
                        .ValidateNames = True
                        If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                            IO.File.WriteAllBytes(.FileName, arrBackupFile)
                        End If
                    End With
                Case Else
                    If gintClientWhoSentCommandToServer = gintLogin Then
                        gimgIcon = My.Resources.Client_Icon_Exclamation
                        gblnNotificationAutomaticallyCloses = False
                        gstrNotificationText = My.Resources.ResourceManager.GetString("ServerMessage_150" & arrEventFromServerLargeData(1).ToString)
                        NotificationStyle = 3
                        Dim frmN As New frmNotification
                        frmN.Show()
                    End If
            End Select
        Catch ex As System.Exception
            frmMain.dgvEvents.Rows.Insert(0, New Object() {Now, _
                                "frmKomunikacija", "subObrabotiReports", "Exception", ex.Message, _
                                "arrEventFromServer(1) = " & arrEventFromServerLargeData(1).ToString, "", "", frmMain.ilIkoni.Images("Exception"), "", ""})
        End Try

    End Sub
#End Region

End Class
