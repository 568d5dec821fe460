' Pushes calibration, user enrolment, user deletion and memory-status requests to biometric
' readers over their portal connections, and reports results back to clients. Each method looks up
' the reader's portal by setting gintPortal and searching glistPortals with FindPortalBy_RedBr. It
' builds a frame in the shared glistMessage, sends it with subSendCommand, and judges the reply by
' the byte count left in glistInData. Client replies are assembled in glistMessageForClient and
' sent with subSendEventToClient. All of them share these global buffers and index variables, so
' only one reader exchange can be in progress at a time.
Imports Valralix_Server.modConstants
Imports Valralix_Server.modVarijabli
Imports Valralix_Server.modFunkcii
Imports Valralix_Server.modDatabase
Imports Valralix_Server.modSQL
Imports Valralix_Server.modUserEnrollSample
Imports Valralix_Server.frmMain
Imports Valralix_Server.frmDiag
Imports Valralix_Server.modFSS
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.IO.Ports
Imports System.Text

Partial Public Class frmKomunikacija
    Inherits System.Windows.Forms.Form

#Region " Specific fssFS_4500 functions "
    ''' <summary>
    ''' Sends two fixed command blocks to one reader: first the reset, then the sensor command. It
    ''' waits about two seconds between them and then tells client intClient whether the second
    ''' command got a 21-byte reply.
    ''' </summary>
    Private Sub subCalibrateSensor(ByVal intClient As Integer, ByRef rowR As DataRow)
        'fssFS_4500 sensor (EWS and Sonar) reset
        On Error Resume Next
        ' gintPortal is assigned before FindIndex runs, and the search uses FindPortalBy_RedBr
        ' with no other argument, so these two lines must stay in this order.
        gintPortal = CInt(rowR("Portal"))
        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
        ' If the reader's portal is not in glistPortals, nothing is sent and the client gets no
        ' reply at all.
        If gintPortalConfig >= 0 Then

            ' The CRC is computed over the address and payload only. The leading 33 and trailing
            ' 10 are added afterwards, so they are outside the checksum.
            With glistMessage
                .Clear()
                .AddRange(fnCalAddress(rowR("Serial").ToString))
                .AddRange(New Byte() {14, 0, 21, 64, 26, 0, 0, 0, 0, 0, 0, 0, 0, 0, 90, 10}) 'komanda za resetowanje fssFS_4500
                .AddRange(fnCRC_EWS(glistMessage))
                .Insert(0, 33)
                .Add(10)
            End With

            ' The inbound buffer is emptied before each send, so its count afterwards reflects
            ' only this command's reply.
            glistInData.Clear()
            Call subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 1000)

            ' Nothing in this loop clears Enabled, so the wait ends only when the timer's own
            ' event handling switches it off. DoEvents keeps those events and the UI running while
            ' the thread sleeps in 1 ms steps.
            tmrEWSWaitForResponse.Interval = 2000
            tmrEWSWaitForResponse.Enabled = True
            Do
                Thread.Sleep(1)
                Application.DoEvents()
            Loop While tmrEWSWaitForResponse.Enabled

            'Komanda za kalibraciju senzora
            With glistMessage
                .Clear()
                .AddRange(fnCalAddress(rowR("Serial").ToString))
                .AddRange(New Byte() {14, 0, 21, 64, 2, 0, 0, 0, 0, 0, 0, 0, 0, 0, 66, 10}) 'komanda za resetovanje senzora
                .AddRange(fnCRC_EWS(glistMessage))
                .Insert(0, 33)
                .Add(10)
            End With

            ' As before, clearing here keeps bytes from the reset exchange from being counted as
            ' the calibration reply.
            glistInData.Clear()
            Call subSendCommand(22, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 1000)

            ' The client message is 254, 116, the reader's RedBr as four little-endian bytes, and
            ' one status byte.
            With glistMessageForClient
                .Clear()
                .Add(254)
                .Add(116)
                .AddRange(BitConverter.GetBytes(CInt(rowR("RedBr"))))
                ' The status byte is 21 only when exactly 21 bytes came back. Any shorter, longer
                ' or missing reply reports 0.
                If glistInData.Count = 21 Then
                    .Add(21)
                Else
                    .Add(0)
                End If
            End With

            Call subSendEventToClient(intClient)
        End If
    End Sub

    ''' <summary>
    ''' Writes one user to one reader and returns True only if every reader reply has the expected
    ''' shape. It first sends the ID frame, then each qualifying fingerprint template, then, for the
    ''' listed reader types, either the card/PIN code or a delete of the ID.
    ''' </summary>
    Private Function fnAddUserToReader(ByRef rowUser As DataRow, ByRef rowReader As DataRow) As Boolean
        ' Runtime errors do not leave this function; execution resumes at the following statement.
        On Error Resume Next
        gintPortal = CInt(rowReader("Portal"))
        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
        If gintPortalConfig >= 0 Then
            If glistPortals(gintPortalConfig).Connected = True Then

                Dim ok As Boolean = False
                ' ok means the user may use this reader. Stop must be later than this moment
                ' yesterday, the access level must exist in gdtAL and not be 2, and the level is
                ' either 1 (every reader) or a list in Tabela that contains this reader's RedBr.
                If CDate(rowUser("Stop")) > (Now.AddDays(-1)) Then
                    Dim rowAL As DataRow = gdtAL.Rows.Find(CInt(rowUser("AccessLevel")))
                    If Not (rowAL Is Nothing) And Not (CInt(rowUser("AccessLevel")) = 2) Then
                        If CInt(rowUser("AccessLevel")) = 1 Then
                            ok = True
                        ElseIf rowAL("Tabela").ToString.Length > 0 Then
                            ' Tabela holds comma-separated reader numbers. For example, "3,7,12"
                            ' with a reader RedBr of 7 sets ok to True.
                            Dim arrPortals() As Integer = Array.ConvertAll(Split(rowAL("Tabela").ToString, ","), AddressOf ConvertStringToInt)
                            For intAddUserToReaderY = 0 To arrPortals.Count - 1
                                If arrPortals(intAddUserToReaderY) = CInt(rowReader("RedBr")) Then
                                    ok = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If


                ' The reader type picks the frame layout here and decides whether the card/PIN
                ' step runs further down.
                Dim t As Integer = CInt(rowReader("Type"))

                'dodaj osobu na čitač
                With glistMessage
                    ' This first frame is built the same way as the first frame in
                    ' fnDeleteIDFromReader, and it is sent even when ok is False.
                    .Clear()
                    glistInData.Clear()
                    .AddRange(fnCalAddress(rowReader("Serial").ToString))
                    If fnIsBiometryDigitalPersona(t) Then
                        .Add(5)
                        .Add(0)
                        .Add(27)
                        .AddRange(BitConverter.GetBytes(CUInt(rowUser("ID"))))
                        .AddRange(fnCRC_EWS(glistMessage))
                        .Insert(0, 33)
                        .Add(10)

                        glistInData.Clear()
                        Call subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 2000)
                        ' For this reader family a correct reply is exactly one byte; anything
                        ' else aborts with False.
                        If Not (glistInData.Count = 1) Then
                            Return False
                        End If
                    Else
                        ' The other family appends Wq, the four ID bytes and R. It then adds a
                        ' one-byte sum of list positions 6 to 11, taken modulo 256, before the
                        ' CRC.
                        .AddRange(Wq)
                        .AddRange(BitConverter.GetBytes(CUInt(rowUser("ID"))))
                        .AddRange(R)
                        intAddUserToReaderY = 0
                        For intAddUserToReaderX = 6 To 11
                            intAddUserToReaderY += glistMessage(intAddUserToReaderX)
                        Next
                        ' For example, if positions 6 to 11 add up to 300, the byte appended is
                        ' 44.
                        .Add(CByte(intAddUserToReaderY Mod 256))
                        .Add(10)
                        .AddRange(fnCRC_EWS(glistMessage))
                        .Insert(0, 33)
                        .Add(10)

                        glistInData.Clear()
                        Call subSendCommand(20, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 2000)
                        ' This family must answer with exactly 21 bytes; any other count aborts
                        ' with False.
                        If Not (glistInData.Count = 21) Then
                            Return False
                        End If
                    End If

                    'dodaj otiske (jedan po jedan):
                    If ok Then
                        'Za sve ostale biometrijske uređaje
                        For intFinger As Integer = 0 To 9
                            ' Fingers 0 to 9 are read from columns Q0–Q9 (quality) and F0–F9
                            ' (template). A finger is sent only with quality above zero and a
                            ' non-null template.
                            Dim intQuality As Integer = CInt(rowUser("Q" & intFinger.ToString))
                            'ako je QN > 0 i ako je otisak snimljen, dodaj otisak u čitač
                            If intQuality > 0 And Not IsDBNull(rowUser("F" & intFinger.ToString)) Then
                                ' Only templates of exactly 384 bytes are sent. Other sizes are
                                ' skipped silently and do not cause a False result.
                                If CType(rowUser("F" & intFinger.ToString), Byte()).Length = 384 Then
                                    .Clear()
                                    glistInData.Clear()
                                    If fnIsBiometryDigitalPersona(t) Then
                                        ' In this family only templates whose quality value is
                                        ' exactly 201 are uploaded; every other positive quality
                                        ' is skipped.
                                        If intQuality = 201 Then
                                            .AddRange(fnCalAddress(rowReader("Serial").ToString))
                                            .Add(133)
                                            .Add(1)
                                            .Add(26)
                                            .AddRange(BitConverter.GetBytes(CUInt(rowUser("ID"))))
                                            .AddRange(CType(rowUser("F" & intFinger.ToString), Byte()))
                                            .AddRange(fnCRC_EWS(glistMessage))
                                            .Insert(0, 33)
                                            .Add(10)

                                            Call subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 2000)
                                            If Not (glistInData.Count = 1) Then
                                                Return False
                                            End If
                                            ' Any single-byte reply below 255 counts as a
                                            ' rejection, so only 255 lets the loop go on to the
                                            ' next finger.
                                            Select Case glistInData(0)
                                                Case Is < 255 : Return False
                                            End Select
                                        End If
                                    Else


                                        ' In the other family, qualities 1 to 100 are uploaded and
                                        ' 101 or above are skipped.
                                        If intQuality < 101 Then
                                            .AddRange(fnCalAddress(rowReader("Serial").ToString))
                                            .AddRange(Ws)
                                            .AddRange(BitConverter.GetBytes(CUInt(rowUser("ID"))))
                                            .AddRange(Wy)
                                            ' This sum starts at 313 and adds positions 8 to 11.
                                            ' If those four bytes are 1, 0, 0, 0, the total is 314
                                            ' and the byte appended is 314 mod 256 = 58.
                                            intAddUserToReaderX = 313
                                            For intAddUserToReaderZ = 8 To 11
                                                intAddUserToReaderX += glistMessage(intAddUserToReaderZ)
                                            Next
                                            .Add(CByte(intAddUserToReaderX Mod 256))
                                            .Add(10)
                                            .AddRange(CType(rowUser("F" & intFinger.ToString), Byte()))
                                            .Add(10)
                                            .AddRange(fnCRC_EWS(glistMessage))
                                            .Insert(0, 33)
                                            .Add(10)

                                            Call subSendCommand(20, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 2000)
                                            If Not (glistInData.Count = 21) Then
                                                Return False
                                            End If
                                            ' Byte 16 of the 21-byte reply is checked. Only 104
                                            ' aborts; every other value is accepted.
                                            Select Case glistInData(16)
                                                Case 104 ' database full
                                                    Return False
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Only these reader types get the card/PIN step; for all other types the
                    ' function ends after the fingerprints.
                    Select Case t
                        Case 2, 3, 10, 20, 28, 40, 45
                            If ok Then
                                'dodaj karticu/PIN u čitač
                                intAddUserToReaderZ = CInt(rowUser("Key_Code"))
                                ' A Key_Code of zero or below sends no card frame and leaves the
                                ' result True.
                                If intAddUserToReaderZ > 0 Then
                                    ' The code is zero-padded to eight digits and each digit is
                                    ' sent as its numeric value. For example, 1234 becomes
                                    ' "00001234" and is sent as bytes 0,0,0,0,1,2,3,4.
                                    Q = Format(intAddUserToReaderZ, "00000000")
                                    .Clear()
                                    glistInData.Clear()
                                    .AddRange(fnCalAddress(rowReader("Serial").ToString))
                                    .Add(13)
                                    .Add(0)
                                    .Add(70)
                                    For intAddUserToReaderY = 1 To 8
                                        .Add(CByte(Mid(Q, intAddUserToReaderY, 1)))
                                    Next
                                    .AddRange(BitConverter.GetBytes(CUInt(rowUser("ID"))))
                                    .AddRange(fnCRC_EWS(glistMessage))
                                    .Insert(0, 33)
                                    .Add(10)

                                    Call subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 2000)
                                    ' The card frame succeeds only with a single reply byte equal
                                    ' to 255.
                                    If Not ((glistInData.Count = 1) AndAlso (glistInData(0) = 255)) Then

                                        Return False
                                    End If
                                End If
                            Else
                                'briši ID iz čitača
                                .Clear()
                                ' A user who is not allowed on this reader has the ID removed
                                ' instead. Here a one-byte reply of any value is accepted.
                                glistInData.Clear()
                                .AddRange(fnCalAddress(rowReader("Serial").ToString))
                                .Add(5)
                                .Add(0)
                                .Add(76)
                                .AddRange(BitConverter.GetBytes(CUInt(rowUser("ID"))))
                                .AddRange(fnCRC_EWS(glistMessage))
                                .Insert(0, 33)
                                .Add(10)

                                Call subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 2000)
                                If Not (glistInData.Count = 1) Then
                                    Return False
                                End If
                            End If
                    End Select
                End With
            Else
                Return False
            End If
        Else
            Return False
        End If
        ' This line is reached only when no check above returned False. Because errors resume at
        ' the next line, it can also be reached after a failed step.
        Return True
    End Function

    ''' <summary>
    ''' Removes uintID from one reader using the same two steps as fnAddUserToReader's first and
    ''' last frames, with no fingerprint uploads. It returns False when the portal is missing or
    ''' disconnected, or when any reply count is wrong.
    ''' </summary>
    Private Function fnDeleteIDFromReader(ByRef rowReader As DataRow, ByVal uintID As UInteger) As Boolean
        On Error Resume Next

        gintPortal = CInt(rowReader("Portal"))
        gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
        If gintPortalConfig >= 0 Then
            If glistPortals(gintPortalConfig).Connected = True Then


                Dim t As Integer = CInt(rowReader("Type"))

                With glistMessage
                    .Clear()
                    glistInData.Clear()
                    .AddRange(fnCalAddress(rowReader("Serial").ToString))
                    ' The reply must be one byte for this family and 21 bytes for the other, the
                    ' same as in fnAddUserToReader.
                    If fnIsBiometryDigitalPersona(t) Then
                        .Add(5)
                        .Add(0)
                        .Add(27)
                        .AddRange(BitConverter.GetBytes(uintID))
                        .AddRange(fnCRC_EWS(glistMessage))
                        .Insert(0, 33)
                        .Add(10)

                        glistInData.Clear()
                        Call subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 2000)
                        If Not (glistInData.Count = 1) Then
                            Return False
                        End If
                    Else
                        ' The sum of positions 6 to 11, modulo 256, is computed exactly as in
                        ' fnAddUserToReader, so the two frames stay identical.
                        .AddRange(Wq)
                        .AddRange(BitConverter.GetBytes(uintID))
                        .AddRange(R)
                        intDeleteIDFromReaderY = 0
                        For intDeleteIDFromReaderX = 6 To 11
                            intDeleteIDFromReaderY += glistMessage(intDeleteIDFromReaderX)
                        Next
                        .Add(CByte(intDeleteIDFromReaderY Mod 256))
                        .Add(10)
                        .AddRange(fnCRC_EWS(glistMessage))
                        .Insert(0, 33)
                        .Add(10)

                        glistInData.Clear()
                        Call subSendCommand(20, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 2000)
                        If Not (glistInData.Count = 21) Then
                            Return False
                        End If
                    End If

                    ' The extra delete frame goes only to the listed types; for other types the
                    ' first frame alone does the removal.
                    Select Case t
                        Case 2, 3, 10, 20, 28, 40, 45
                            'briši ID iz čitača
                            .Clear()
                            glistInData.Clear()
                            .AddRange(fnCalAddress(rowReader("Serial").ToString))
                            .Add(5)
                            .Add(0)
                            .Add(76)
                            .AddRange(BitConverter.GetBytes(uintID))
                            .AddRange(fnCRC_EWS(glistMessage))
                            .Insert(0, 33)
                            .Add(10)

                            Call subSendCommand(5, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime + 2000)
                            If Not (glistInData.Count = 1) Then
                                Return False
                            End If
                    End Select
                End With
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Asks one reader, or every reader, for its stored user count and sends the counts to client
    ''' intClient. Any exception is caught and ends the method without sending anything.
    ''' </summary>
    Private Sub subReadersMemoryStatus(ByVal intClient As Integer)
        'Prihvatni uređaj sa serijskim brojem xxxxxxxx, vraća status njegove memorije.
        'Povratna poruka: 
        ' [AP][IP][db]~[Portal][UID]1[RedBr]
        '                      0[N][NAreaInUse1][RedBr]...[NAreaInUsen][RedBr]
        ' dB = 1 + 2 + 1 + N*8
        Dim intNumberOfUsers As Integer
        Try
            Dim strWhere As String

            ' The reader number is read as a four-byte integer starting at offset 2 of the client
            ' command. Zero selects all rows of gdtReaders because the filter is then empty.
            Dim intReaderNumber As Integer = BitConverter.ToInt32(garrCommandFromClient, 2)
            If intReaderNumber = 0 Then
                strWhere = ""
            Else
                strWhere = ("RedBr = " & intReaderNumber.ToString)
            End If

            'sig = {red_br, occupied}
            Dim listSig As New List(Of Integer)
            ' intNumberOfUsers is reset for each reader, so after the loop it holds the result of
            ' the last reader processed. With a single reader that is the only one; if no row
            ' matches, it stays 0.
            For Each rowReader As DataRow In gdtReaders.Select(strWhere)
                Dim t As Integer = CInt(rowReader("Type"))
                intNumberOfUsers = 0
                gintPortal = CInt(rowReader("Portal"))
                gintPortalConfig = glistPortals.FindIndex(AddressOf FindPortalBy_RedBr)
                ' A reader whose portal is missing is marked Integer.MaxValue and left out of
                ' listSig.
                If gintPortalConfig < 0 Then
                    intNumberOfUsers = Integer.MaxValue
                    Continue For
                End If
                If fnIsBiometryDigitalPersona(t) Then
                    With glistMessage
                        .Clear()
                        .AddRange(fnCalAddress(rowReader("Serial").ToString))
                        .Add(1)
                        .Add(0)
                        .Add(29)
                        .AddRange(fnCRC_EWS(glistMessage))
                        .Insert(0, 33)
                        .Add(10)
                    End With
                    glistInData.Clear()
                    Call subSendCommand(13, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime)
                    If glistInData.Count = 12 Then
                        ' The count is three little-endian bytes. For example, reply bytes 6–8 of
                        ' 16, 1, 0 give 16 + 256 = 272 users.
                        intNumberOfUsers = glistInData(6) + glistInData(7) * 256 + glistInData(8) * 65536
                        listSig.AddRange(New Integer() {CInt(rowReader("RedBr")), intNumberOfUsers})
                    Else
                        intNumberOfUsers = Integer.MaxValue
                    End If
                Else
                    'paketić u memoriji čitača je broj 3
                    With glistMessage
                        .Clear()
                        .AddRange(fnCalAddress(rowReader("Serial").ToString))
                        ' For the other family the reply must be 21 bytes, and the count comes
                        ' from bytes 12 to 14, in the same three-byte order.
                        .AddRange(New Byte() {14, 0, 21, 64, 3, 0, 0, 0, 0, 0, 0, 0, 0, 115, 182, 10})
                        .AddRange(fnCRC_EWS(glistMessage))
                        .Insert(0, 33)
                        .Add(10)
                    End With
                    glistInData.Clear()
                    Call subSendCommand(22, glistPortals(gintPortalConfig), glistPortals(gintPortalConfig).ResponseTime)
                    If glistInData.Count = 21 Then
                        ' Only readers that answered correctly are added to listSig as a pair of
                        ' RedBr and count; failed readers are left out entirely.
                        intNumberOfUsers = glistInData(12) + glistInData(13) * 256 + glistInData(14) * 65536
                        listSig.AddRange(New Integer() {CInt(rowReader("RedBr")), intNumberOfUsers})
                    Else
                        intNumberOfUsers = Integer.MaxValue
                    End If
                End If

            Next

            'napravi poruku za klijenta
            With glistMessageForClient
                ' The reply starts with 4, 49, the operator client id, and the requested reader
                ' number, each integer as four little-endian bytes.
                .Clear()
                .Add(4)
                .Add(49)
                .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                ' In all-readers mode a pair count follows and then each RedBr/count pair. For
                ' example, two answering readers add 4 + 2×8 bytes after the reader number.
                If intReaderNumber = 0 Then
                    .AddRange(BitConverter.GetBytes(intReaderNumber))
                    Dim intx As Integer = listSig.Count \ 2
                    .AddRange(BitConverter.GetBytes(intx))
                    For Each li As Integer In listSig
                        .AddRange(BitConverter.GetBytes(li))
                    Next
                Else
                    .AddRange(BitConverter.GetBytes(intReaderNumber))
                    ' In single-reader mode a failed or unreachable reader is reported as
                    ' Integer.MaxValue rather than being left out.
                    .AddRange(BitConverter.GetBytes(intNumberOfUsers))
                End If
            End With
            ' The message goes to intClient, while the operator id placed inside it comes from
            ' gintClientWhoSentCommand_Operator.
            Call subSendEventToClient(intClient)

        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
