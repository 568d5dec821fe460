' Configures and queries readers by building command frames, sending them on the reader's portal
' and reporting each outcome to connected clients. Most exchanges follow the same path. The portal
' is looked up into gintPortalConfig, and the frame is assembled in glistMessage: address from
' fnCalAddress, then payload, then fnCRC_EWS checksum, then a 0x21 start byte and a 0x0A end byte.
' glistInData is cleared, subSendCommand is called, and the reply is judged by its length and
' leading bytes. Outcomes are packed into glistMessageForClient, starting with 0xFE, an event code
' and the reader's RedBr as four bytes. The frame, reply and client buffers and the portal index
' are form-level fields shared by all these methods, so one call must finish before another
' starts.
Imports System
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.IO.Ports
Imports System.Data
Imports System.Data.SqlClient
Imports System.EventArgs

Partial Public Class frmKomunikacija
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Sub"


    ''' <summary>
    ''' Pushes one reader's stored settings to the device as a sequence of framed commands. When
    ''' clients are connected, each step is followed by a 0xFE 0x73 event carrying RedBr, a 1/0
    ''' status and the step number. Steps run in order: EWS settings (1), security level (2), the
    ''' biometric and sensitivity frames (3 to 5) unless fnIsBiometryDigitalPersona is True for the
    ''' type, then the Wiegand format (6). Step 2 goes out only when step 1 returned exactly one
    ''' byte.
    ''' </summary>
    Friend Sub subConfigure_Readers(ByVal intClient As Integer, ByRef rowR As DataRow)

        ' Any statement that throws ends the configuration at that point, so a failing row read or
        ' Add stops before the frame being built is sent.
        On Error GoTo ErrConfigure

        ' gintPortal is written just before FindIndex, which receives only the predicate. The
        ' matched index lands in gintPortalConfig, and a negative result skips every frame and
        ' every client event.
        gintPortal = rowR.Item("Portal")
        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
        If gintPortalConfig >= 0 Then

            ' The Type value chooses both the entry-mode byte and the last payload byte of the EWS
            ' frame below.
            Dim intType As Integer = rowR.Item("Type")

            Dim l_int As Integer

            'EWS
            With glistMessage
                ' glistMessage is reused for every frame in this file, so it is cleared before
                ' each build. The bytes fnCalAddress returns for the Serial text always lead the
                ' payload.
                .Clear()
                .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
                .Add(30) 'COMMAND
                .Add(0)
                .Add(81)
                .Add(16) 'SUBCOMMAND
                .Add(0)
                .Add(40) 'REFERENCE NUMBER
                .Add(0) 'REFERENCE NUMBER
                ' The key length comes from the first gdtSistem row with Parameter 'KeyLenght'.
                ' With no such row, First throws, the jump to ErrConfigure happens, and nothing is
                ' sent.
                .Add(gdtSistem.Select("Parameter = 'KeyLenght'").First.Item("Value1"))
                .Add(rowR.Item("BuzzerLevel"))
                Select Case intType
                    Case 10 'T20
                        ' Example: an EntryMode of 100 is sent as 4.
                        .Add(rowR.Item("EntryMode") - 96) 'Mod
                    Case 16, 19, 24, 27, 36, 39, 41, 44 'TFT
                        .Add(&HF0)
                    ' Compact types pass 172 unchanged and send 252 as 238. Any other stored
                    ' EntryMode falls back to 0xF0 (240).
                    Case 17, 18, 25, 26, 37, 38, 42, 43 'COMPACT
                        Select Case rowR.Item("EntryMode")
                            Case 172
                                .Add(172)
                            Case 252
                                .Add(238)
                            Case Else
                                .Add(&HF0)
                        End Select
                    Case 20, 28, 40, 45  'Xtouch
                        ' The same two EntryMode values map differently depending on
                        ' WiegandOutput. With 1, 170 becomes 74 and 255 becomes 142; otherwise 170
                        ' stays 170 and 255 becomes 238. Other values send 0xF0 in both branches.
                        If rowR.Item("WiegandOutput") = 1 Then
                            Select Case rowR.Item("EntryMode")
                                Case 170
                                    .Add(74)
                                Case 255
                                    .Add(142)
                                Case Else
                                    .Add(&HF0)
                            End Select
                        Else
                            Select Case rowR.Item("EntryMode")
                                Case 170
                                    .Add(170)
                                Case 255
                                    .Add(238)
                                Case Else
                                    .Add(&HF0)
                            End Select
                        End If


                    Case Else
                        ' Any type not listed sends the stored EntryMode unchanged.
                        .Add(rowR.Item("EntryMode"))
                End Select
                .Add(rowR.Item("SendWrongFinger"))
                ' Each 32-bit ID is written as four bytes, lowest first, by masking with 0xFF and
                ' shifting right 8 bits per pass. uintX is a shared field reused for all four IDs.
                ' Example: 258 goes out as 2, 1, 0, 0.
                uintX = rowR.Item("WrongFingerID")
                For l_int = 1 To 4
                    .Add(uintX And &HFF)
                    uintX >>= 8
                Next
                .Add(rowR.Item("SendWrongKeycode"))
                uintX = rowR.Item("WrongKeycodeID")
                For l_int = 1 To 4
                    .Add(uintX And &HFF)
                    uintX >>= 8
                Next
                .Add(rowR.Item("ASendWiegand"))
                uintX = rowR.Item("AID")
                For l_int = 1 To 4
                    .Add(uintX And &HFF)
                    uintX >>= 8
                Next
                .Add(rowR.Item("BSendWiegand"))
                uintX = rowR.Item("BID")
                For l_int = 1 To 4
                    .Add(uintX And &HFF)
                    uintX >>= 8
                Next
                .Add(rowR.Item("Backlight"))
                Select Case intType
                    ' Only this subset of the TFT types gets 255 as the last payload byte. Every
                    ' other type, including the remaining TFT codes, gets 0.
                    Case 19, 27, 39, 44 'TFT
                        .Add(255)
                    Case Else
                        .Add(0)
                End Select


                ' The checksum is taken over address plus payload. The 0x21 start byte is inserted
                ' at index 0 and 0x0A appended only afterwards, so neither framing byte is covered
                ' by it.
                .AddRange(fnCRC_EWS(glistMessage))
                .Insert(0, &H21)
                .Add(&HA)


                'Abolished the passible error code
                glistInData.Clear()

                l_int = 5
                ' subSendCommand is given 1000 more than the portal's ResponseTime. Its reply is
                ' read from glistInData, which was cleared just before so that bytes from an
                ' earlier frame are not taken as this step's answer.
                subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 1000)

                ' Event layout: 0xFE, 0x73, the four bytes BitConverter makes from RedBr
                ' (little-endian on x86), a status byte, then the step number. Status is 1 only
                ' when the reply is exactly one byte equal to 255. An empty, longer or different
                ' reply gives 0.
                If glistClients.Count > 0 Then
                    glistMessageForClient.Clear()
                    glistMessageForClient.Add(&HFE) 'HEADER
                    glistMessageForClient.Add(&H73)
                    glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowR.Item("RedBr")))) '<---RedBr---->
                    If glistInData.Count = 1 Then
                        If glistInData.Item(0) = 255 Then
                            glistMessageForClient.Add(1)
                        Else
                            glistMessageForClient.Add(0)
                        End If
                    Else
                        glistMessageForClient.Add(0)
                    End If
                    glistMessageForClient.Add(1) 'Command EWS
                    subSendEventToClient(intClient)

                End If

                'Security Level
                If glistInData.Count = 1 Then
                    With glistMessage
                        .Clear()
                        .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
                        .Add(6) 'COMMAND
                        .Add(0)
                        .Add(81)
                        .Add(62) 'SUBCOMMAND
                        .Add(0) 'REFERENCE NUMBER
                        .Add(62) 'REFERENCE NUMBER
                        .Add(0) 'REFERENCE NUMBER
                        ' The row's SecurityLevel is the only variable byte in this frame.
                        .Add(rowR.Item("SecurityLevel"))
                        .AddRange(fnCRC_EWS(glistMessage))
                        .Insert(0, &H21)
                        .Add(&HA)
                    End With

                    'Abolished the passible error code
                    glistInData.Clear()

                    l_int = 5
                    subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 1000)
                    If glistClients.Count > 0 Then
                        glistMessageForClient.Clear()
                        glistMessageForClient.Add(&HFE) 'HEADER
                        glistMessageForClient.Add(&H73)
                        glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowR.Item("RedBr")))) '<---RedBr---->

                        If glistInData.Count = 1 Then
                            If glistInData.Item(0) = 255 Then
                                glistMessageForClient.Add(1)
                            Else
                                glistMessageForClient.Add(0)
                            End If
                        Else
                            glistMessageForClient.Add(0)
                        End If
                        glistMessageForClient.Add(2) 'Command EWS
                        subSendEventToClient(intClient)
                    End If
                End If

                ' For types where fnIsBiometryDigitalPersona returns True, steps 3 to 5 are
                ' skipped, so clients see only steps 1, 2 and 6.
                If fnIsBiometryDigitalPersona(intType) = False Then

                    'Biometry Login
                    With glistMessage
                        .Clear()
                        .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
                        ' Wx supplies the fixed leading command bytes. SecurityLevel appears
                        ' twice, once raw and once offset by 167; a SecurityLevel of 3 gives 3 and
                        ' 170.
                        .AddRange(Wx)
                        .Add(rowR.Item("SecurityLevel"))
                        .Add(0) 'UNKNOWN
                        .Add(0) 'UNKNOWN
                        .Add(0) 'UNKNOWN
                        .Add(102) 'SUBCOMMAND
                        .Add(167 + rowR.Item("SecurityLevel"))
                        .Add(10)
                        .AddRange(fnCRC_EWS(glistMessage))
                        .Insert(0, &H21)
                        .Add(&HA)
                    End With

                    'Abolished the passible error code
                    glistInData.Clear()
                    ' This frame expects a longer reply than the one-byte acknowledgements.
                    ' Success is judged only by a reply of exactly 21 bytes; no byte values are
                    ' checked.
                    l_int = 20
                    subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 1000)

                    If glistClients.Count > 0 Then
                        glistMessageForClient.Clear()
                        glistMessageForClient.Add(&HFE) 'HEADER
                        glistMessageForClient.Add(&H73)
                        glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowR.Item("RedBr")))) '<---RedBr---->

                        If glistInData.Count = 21 Then
                            glistMessageForClient.Add(1) 'OK
                        Else
                            glistMessageForClient.Add(0) 'NOK
                        End If

                        glistMessageForClient.Add(3) 'Command EWS
                        subSendEventToClient(intClient)
                    End If

                    'SENSITIVITY EWS
                    With glistMessage
                        .Clear()
                        .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
                        .Add(6) 'COMMAND
                        .Add(0)
                        .Add(81)
                        .Add(47) 'SUBCOMMAND
                        .Add(0)
                        .Add(47) 'REFERENCE NUMBER
                        .Add(0)
                        ' Sensitivity is sent offset by 48, so a stored 5 goes out as 53.
                        .Add(rowR.Item("Sensitivity") + 48)
                        .AddRange(fnCRC_EWS(glistMessage))
                        .Insert(0, &H21)
                        .Add(&HA)
                    End With

                    'Abolished the passible error code
                    glistInData.Clear()

                    l_int = 5
                    subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 1000)

                    glistMessageForClient.Clear()
                    glistMessageForClient.Add(&HFE) 'HEADER
                    glistMessageForClient.Add(&H73)
                    glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowR.Item("RedBr")))) '<---RedBr---->

                    If glistInData.Count = 1 Then
                        If glistInData.Item(0) = 255 Then
                            glistMessageForClient.Add(1)
                        Else
                            glistMessageForClient.Add(0)
                        End If
                    Else
                        glistMessageForClient.Add(0)
                    End If

                    ' Step 4 reports the sensitivity frame using the same one-byte 255 rule as
                    ' steps 1 and 2.
                    glistMessageForClient.Add(4) 'Command EWS
                    subSendEventToClient(intClient)

                    'Biometry EMP2
                    With glistMessage
                        .Clear()
                        .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
                        ' W, not Wx, leads this frame. Sensitivity appears as the raw value plus
                        ' 48 and again as 241 plus the raw value, so a stored 5 gives 53 and 246.
                        .AddRange(W)
                        .Add(rowR.Item("Sensitivity") + 48)
                        .Add(0)
                        .Add(0) 'UNKNOWN
                        .Add(0) 'UNKNOWN
                        .Add(128) 'SUBCOMMAND
                        .Add(241 + rowR.Item("Sensitivity"))
                        .Add(10)
                        .AddRange(fnCRC_EWS(glistMessage))
                        .Insert(0, &H21)
                        .Add(&HA)
                    End With

                    'Abolished the passible error code
                    glistInData.Clear()
                    l_int = 20
                    subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 1000)

                    If glistClients.Count > 0 Then
                        glistMessageForClient.Clear()
                        glistMessageForClient.Add(&HFE) 'HEADER
                        glistMessageForClient.Add(&H73)
                        glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowR.Item("RedBr")))) '<---RedBr---->

                        ' As in step 3, only a reply length of 21 decides OK or NOK.
                        If glistInData.Count = 21 Then
                            glistMessageForClient.Add(1) 'OK
                        Else
                            glistMessageForClient.Add(0) 'NOK
                        End If

                        glistMessageForClient.Add(5) 'Command EWS
                        subSendEventToClient(intClient)
                    End If

                End If

                'WIEGAND
                With glistMessage
                    .Clear()
                    .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
                    ' The Wiegand frame is sent for every reader type, whether or not the
                    ' biometric steps ran.
                    .Add(&H45) 'COMMAND
                    .Add(0)
                    .Add(81)
                    .Add(&H80)
                    .Add(0)
                    .Add(&HBF)
                    .Add(0)

                    ' The Wiegand format bytes come from the gdtWiegand row whose key is WType.
                    ' Its Data text is split on commas and each item goes through
                    ' ConvertStringToByte. Rows.Find needs a primary key on gdtWiegand. If no row
                    ' matches, this statement fails and the Wiegand frame is not sent.
                    glistMessage.AddRange(Array.ConvertAll(Split(gdtWiegand.Rows.Find(CInt(rowR.Item("WType"))).Item("Data").ToString, ",", , CompareMethod.Binary), New Converter(Of String, Byte)(AddressOf ConvertStringToByte)))

                    .AddRange(fnCRC_EWS(glistMessage))
                    .Insert(0, &H21)
                    .Add(&HA)
                End With

                'Abolished the passible error code
                glistInData.Clear()

                l_int = 5
                ' Step 6 reports with the same one-byte 255 rule and is the last event a complete
                ' run sends.
                subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 1000)

                If glistClients.Count > 0 Then
                    glistMessageForClient.Clear()
                    glistMessageForClient.Add(&HFE) 'HEADER
                    glistMessageForClient.Add(&H73)
                    glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowR.Item("RedBr")))) '<---RedBr---->

                    If glistInData.Count = 1 Then
                        If glistInData.Item(0) = 255 Then
                            glistMessageForClient.Add(1)
                        Else
                            glistMessageForClient.Add(0)
                        End If
                    Else
                        glistMessageForClient.Add(0)
                    End If

                    glistMessageForClient.Add(6) 'Command EWS
                    subSendEventToClient(intClient)
                End If
            End With
        End If

        Exit Sub
' A failure at any step ends the run silently. The current and all later steps send no frame and
' no client event, and the caller sees no error.
ErrConfigure:
        Exit Sub
    End Sub

    ''' <summary>
    ''' Sends only the key-length setting to one reader and reports it to every connected client as
    ''' a 0xFE 0x75 event whose last byte is 1. Unlike subConfigure_Readers, errors do not stop the
    ''' run: each failing statement is skipped and execution continues.
    ''' </summary>
    Private Sub subConfigure_Readers_Keylenght(ByVal rowR As DataRow)

        On Error Resume Next

        gintPortal = rowR.Item("Portal")
        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)

        If gintPortalConfig > -1 Then

            Dim l_int As Integer

            'KEY LENGHT
            With glistMessage
                .Clear()
                .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
                .Add(6) 'COMMAND
                .Add(0)
                .Add(81)
                ' Subcommand 16 also appears in the full EWS frame, where the reference byte is 40
                ' and many settings follow. Here the reference is 16 and only the key length is
                ' carried.
                .Add(16) 'SUBCOMMAND
                .Add(0)
                .Add(16) 'REFERENCE NUMBER
                .Add(0)
                ' If gdtSistem has no KeyLenght row, this Add is skipped under Resume Next and the
                ' frame is sent without the value byte.
                .Add(gdtSistem.Select("Parameter = 'KeyLenght'").First.Item("Value1"))
                .AddRange(fnCRC_EWS(glistMessage))
                .Insert(0, &H21)
                .Add(&HA)
            End With
            glistInData.Clear()
            l_int = 5
            subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 1000)

            If glistClients.Count > 0 Then
                glistMessageForClient.Clear()
                glistMessageForClient.Add(&HFE) 'HEADER
                glistMessageForClient.Add(&H75)
                glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowR.Item("RedBr")))) '<---RedBr---->
                If glistInData.Count = 1 Then
                    If glistInData.Item(0) = 255 Then
                        glistMessageForClient.Add(1)
                    Else
                        glistMessageForClient.Add(0)
                    End If
                Else
                    glistMessageForClient.Add(0)
                End If
                glistMessageForClient.Add(1)
                ' The result goes to all clients, since this method takes no client number.
                subSendEventToAllClients()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Asks the reader for a free template slot, then polls up to 14 times for a 393-byte template
    ''' captured from a swipe. Returns True as soon as a reply passes the type's check, otherwise
    ''' False. intPortal, not the row's Portal column, selects the portal.
    ''' </summary>
    Friend Function fnGet_Template_By_Swipe(ByRef rowR As DataRow, ByRef intPortal As Integer) As Boolean

        On Error Resume Next

        Dim l_int As Integer
        Dim bReturn As Boolean = False
        glistInData.Clear()

        'GET NOT USED TEMPLATE
        With glistMessage
            .Clear()
            .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
            .Add(1) 'COMMAND
            .Add(0)
            ' Only a reply whose first byte is 255 starts the polling; any other reply, or none,
            ' returns False at once.
            .Add(79) 'SUBCOMMAND
            .AddRange(fnCRC_EWS(glistMessage))
            .Insert(0, &H21)
            .Add(&HA)
        End With

        gintPortal = intPortal
        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)

        If gintPortalConfig >= 0 Then
            l_int = 5
            subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime)
            If glistInData.Count > 0 Then
                If glistInData.Item(0) = 255 Then
                    'ID HEADER
                    glistInData.Clear()

                    With glistMessage
                        .Clear()
                        ' The poll frame is a 0 byte followed by the reader address, with no
                        ' checksum and none of the 0x21/0x0A framing used elsewhere.
                        .Add(0) 'HEADER
                        .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
                    End With
                    ' intCounter is a shared field counting the remaining polls, 14 in total.
                    intCounter = 14
                    Do
                        ' Each poll first arms tmrEWSWaitForResponse for 2000 ms and pumps
                        ' messages with DoEvents until Enabled is cleared, so the form keeps
                        ' responding while this method waits. Over 14 polls the waiting alone is
                        ' about 28 seconds before False is returned.
                        tmrEWSWaitForResponse.Interval = 2000
                        tmrEWSWaitForResponse.Enabled = True
                        Do
                            Thread.Sleep(1)
                            Application.DoEvents()
                        Loop While tmrEWSWaitForResponse.Enabled

                        intCounter -= 1

                        l_int = 394
                        subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime)

                        ' Only a reply of exactly 393 bytes is examined; any other length counts
                        ' as a failed poll.
                        If glistInData.Count = 393 Then
                            If fnIsBiometryDigitalPersona(rowR.Item("Type")) Then
                                ' For these types, byte 6 must equal 201.
                                If glistInData.Item(6) = 201 Then
                                    bReturn = True
                                    Exit Do
                                End If
                            Else
                                ' For other types, byte 6 must lie in 0 to 100 and byte 7 must be
                                ' 68, 69 or 70. For example, 40 and 69 pass, but 101 and 69 do
                                ' not.
                                Select Case glistInData.Item(6)
                                    Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24, 25, 26, 27, 28, 29, 30, 31, 32, 33, 34, 35, 36, 37, 38, 39, 40, 41, 42, 43, 44, 45, 46, 47, 48, 49, 50, 51, 52, 53, 54, 55, 56, 57, 58, 59, 60, 61, 62, 63, 64, 65, 66, 67, 68, 69, 70, 71, 72, 73, 74, 75, 76, 77, 78, 79, 80, 81, 82, 83, 84, 85, 86, 87, 88, 89, 90, 91, 92, 93, 94, 95, 96, 97, 98, 99, 100
                                        Select Case glistInData.Item(7)
                                            Case 68, 69, 70
                                                bReturn = True
                                                Exit Do
                                        End Select
                                End Select
                            End If
                        End If
                    Loop Until intCounter < 1
                End If
            End If
        End If
        Return bReturn
    End Function
    ''' <summary>
    ''' Reads the biometric module's stored settings and forwards part of them to one client as a
    ''' 0xFE 0x72 event. Nothing reaches the client unless the reply is exactly 188 bytes.
    ''' </summary>
    Private Sub subRead_Properties_From_BiometryReader(ByVal intClient As Integer, ByRef rowR As DataRow)

        On Error Resume Next

        'READ PROPERTIES FROM Biometry MODULE
        With glistMessage
            .Clear()
            .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
            ' The request is only the address plus the Wx bytes, the same prefix that starts the
            ' biometry-login frame in subConfigure_Readers.
            .AddRange(Wx)
            .AddRange(fnCRC_EWS(glistMessage))
            .Insert(0, &H21)
            .Add(&HA)
        End With
        glistInData.Clear()

        gintPortal = rowR.Item("Portal")
        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)

        If gintPortalConfig >= 0 Then
            Dim l_int As Integer = 189
            subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime)
            If glistInData.Count = 188 Then

                glistMessageForClient.Clear()
                glistMessageForClient.Add(&HFE) 'HEADER
                glistMessageForClient.Add(&H72)
                glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowR.Item("RedBr")))) '<---RedBr---->
                ' Reply bytes 10, 11 and 12 go first, then bytes 36 through 58 (23 bytes). With
                ' the header and four RedBr bytes, the event is 32 bytes long.
                glistMessageForClient.Add(glistInData.Item(10))  'Log.EntryMode
                glistMessageForClient.Add(glistInData.Item(11))  'Log.SecurityLevel
                glistMessageForClient.Add(glistInData.Item(12))  'Log.Timeout
                For l_int = 36 To 58  '23
                    glistMessageForClient.Add(glistInData.Item(l_int))
                Next 'Wiegand ID
                subSendEventToClient(intClient)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Pings one reader and, once the portal is found, always answers the client with a 0xFE 0x71
    ''' event, whether or not the reader replied.
    ''' </summary>
    Private Sub subCheckReaderOnline(ByVal intClient As Integer, ByRef rowR As DataRow)

        On Error Resume Next

        'CHECK IF READER IS ONLINE
        gintPortal = rowR.Item("Portal")
        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
        If gintPortalConfig >= 0 Then

            Dim l_int As Integer

            With glistMessage
                .Clear()
                .AddRange(fnCalAddress(rowR.Item("Serial").ToString))
                .Add(1) 'COMMAND
                .Add(0)
                .Add(20) 'SUBCOMMAND
                .AddRange(fnCRC_EWS(glistMessage))
                .Insert(0, &H21)
                .Add(&HA)
            End With

            'Abolished the passible error code
            glistInData.Clear()

            ' An online reader is recognised only by an 11-byte reply; the status byte then holds
            ' 11, otherwise 0.
            l_int = 12
            subSendCommand(l_int, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 1000)

            glistMessageForClient.Clear()
            glistMessageForClient.Add(&HFE) 'HEADER
            glistMessageForClient.Add(&H71)
            glistMessageForClient.AddRange(BitConverter.GetBytes(CInt(rowR.Item("RedBr")))) '<---RedBr---->
            If glistInData.Count = 11 Then
                glistMessageForClient.Add(11)
            Else
                glistMessageForClient.Add(0)
            End If

            ' The three bytes from reply positions 6 to 8 are appended only for an 11-byte reply.
            ' The event is therefore 10 bytes when the reader answered and 7 when it did not.
            If glistInData.Count = 11 Then
                glistMessageForClient.Add(glistInData.Item(6)) 'yy
                glistMessageForClient.Add(glistInData.Item(7)) 'mm
                glistMessageForClient.Add(glistInData.Item(8)) 'dd
            End If

            subSendEventToClient(intClient)
        End If

    End Sub

#End Region

End Class
