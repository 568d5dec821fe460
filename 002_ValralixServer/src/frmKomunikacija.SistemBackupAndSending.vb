Partial Public Class frmKomunikacija
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Incoming Commands"

    Friend Sub subObrabotiSistem(ByVal intClient As Integer)
        Try
            ' Any other group byte falls through the Select, so nothing is stored and no reply is
            ' sent.
            Dim bytType As Byte = garrCommandFromClient(1)
            Select Case bytType
                Case 41
                    Dim blnKeyLenghtChanged As Boolean = False
                    ' Bytes 2 to 5 hold the key length in BitConverter order. The change flag is
                    ' set before the stored value is overwritten below.
                    Dim intKeylenght As Integer = BitConverter.ToInt32(garrCommandFromClient, 2)
                    If intKeylenght <> CInt(gdtSistem.Select("Parameter = 'KeyLenght'")(0)("Value1")) Then
                        blnKeyLenghtChanged = True
                    End If
                    ' A missing KeyLenght or DefaultNetworkOnly row throws here, so the error
                    ' reply is sent. The flags are stored as the text "True" or "False".
                    gdtSistem.Select("Parameter = 'KeyLenght'")(0)("Value1") = intKeylenght
                    gdtSistem.Select("Parameter = 'DefaultNetworkOnly'")(0)("Value1") = (garrCommandFromClient(6) <> 0).ToString()

                    ' FOC_MODE and the later optional parameters are created when absent. The new
                    ' row's values are given as 0, the parameter name and the value, in that
                    ' column order.
                    Dim drFound As DataRow = gdtSistem.Select("Parameter = 'FOC_MODE'").FirstOrDefault
                    If Not IsNothing(drFound) Then
                        drFound("Value1") = (garrCommandFromClient(7) <> 0).ToString
                    Else
                        gdtSistem.Rows.Add(New Object() {0, "FOC_MODE", (garrCommandFromClient(7) <> 0).ToString()})
                    End If

                    Dim strVersion As String = ""
                    ' This is the upper bound of the echo array, so the echo holds one more byte
                    ' than the number. 5 copies bytes 2 to 7, 9 copies bytes 2 to 11 with the card
                    ' type, and 10 copies bytes 2 to 12 with the Mifare flag.
                    Dim intNewDataLenght As Integer = 5

                    If glistClients(intClient).ClientVersion > New Version("1.0.1.0") Then
                        Dim intCardType As Integer = BitConverter.ToInt32(garrCommandFromClient, 8)
                        drFound = gdtSistem.Select("Parameter = 'CardType'").FirstOrDefault
                        If Not IsNothing(drFound) Then
                            drFound("Value1") = intCardType.ToString
                        Else
                            gdtSistem.Rows.Add(New Object() {0, "CardType", intCardType.ToString})
                        End If
                        strVersion = intCardType.ToString
                        intNewDataLenght = 9
                    End If

                    If glistClients(intClient).ClientVersion > New Version("1.0.4.0") Then
                        Dim blnMifareConversion As Boolean = garrCommandFromClient(12) <> 0
                        drFound = gdtSistem.Select("Parameter = 'MifareConversion'").FirstOrDefault
                        If Not IsNothing(drFound) Then
                            drFound("Value1") = blnMifareConversion.ToString
                        Else
                            gdtSistem.Rows.Add(New Object() {0, "MifareConversion", blnMifareConversion.ToString})
                        End If
                        intNewDataLenght = 10
                    End If


                    ' Saving happens once, after every row change, and before the broadcast.
                    subDatabaseUpdate(gdtSistem, gaccdaSistem, gsqldaSistem)
                    subWriteSistemEvent(0, 12002, glistClients(intClientNowLoop).Operrator, intKeylenght.ToString & ", " & (garrCommandFromClient(6) <> 0).ToString & ", " & (garrCommandFromClient(7) <> 0).ToString & ", " & strVersion, glistClients(intClientNowLoop).OperatorName)

                    ' Broadcast layout: &HDD, &H29 (41), the operator as 4 bytes, then the echoed
                    ' settings bytes.
                    glistMessageForClient.Clear()
                    glistMessageForClient.Add(&HDD)
                    glistMessageForClient.Add(&H29)
                    glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                    Dim bytCommand(intNewDataLenght) As Byte
                    ' A command too short for the echo throws here. At that point the settings are
                    ' already saved, so the client gets the error reply while the changes stay
                    ' stored.
                    Array.ConstrainedCopy(garrCommandFromClient, 2, bytCommand, 0, bytCommand.Length)
                    glistMessageForClient.AddRange(bytCommand)

                    subSendEventToAllClients()

                    ' Readers are reconfigured only when the value really differs from the stored
                    ' one, and only after every client has the broadcast.
                    If blnKeyLenghtChanged Then
                        subSetKeylengthToAllReaders()
                    End If

            End Select
        Catch ex As Exception
            subSendErrorMessageToClient(intClient, &HDD, &HFD)

        End Try
    End Sub

    ''' <summary>
    ''' All report work runs in subStartLargeDataThread. Only a failure to start it gives the
    ''' &amp;H96 error.
    ''' </summary>
    Friend Sub subObrabotiReports(ByVal intClient As Integer)
        Try
            subStartLargeDataThread(intClient, garrCommandFromClient)
        Catch ex As Exception
            subSendErrorMessageToClient(intClient, &H96, &HFD)
        End Try
    End Sub


    ''' <summary>
    ''' Error reply layout: the command byte, the error byte and the operator as 4 bytes, sent to
    ''' one client. Send failures are ignored.
    ''' </summary>
    Friend Sub subSendErrorMessageToClient(ByVal intClient As Integer, ByVal CommandForItemX As Byte, ByVal ServerResponseError As Byte)
        On Error Resume Next

        glistMessageForClient.Clear()
        glistMessageForClient.Add(CommandForItemX)
        glistMessageForClient.Add(ServerResponseError)
        glistMessageForClient.AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
        subSendEventToClient(intClient)
    End Sub

    ''' <summary>
    ''' Returns 2 on success, 255 when no reader has the row's RedBr, 254 when the row cannot be
    ''' decoded and &amp;HFD on any exception.
    ''' </summary>
    Friend Function fnReaderEdit(ByVal intClient As Integer, ByRef arrData() As Byte) As Byte
        Dim blnSetKey As Boolean = False
        Try

            ' The payload length is little-endian in bytes 2 and 3, so 16 and 1 give 16 + 256 =
            ' 272 bytes, copied from byte 4.
            Dim intLenght As Integer = arrData(2) + (CInt(arrData(3)) << 8)

            Dim arrbytData(intLenght - 1) As Byte
            Array.ConstrainedCopy(arrData, 4, arrbytData, 0, intLenght)

            Dim drReaderNew As DataRow = fnDeSerializeAndDeCompressDATAROW(arrbytData, gdtReaders)
            If Not IsNothing(drReaderNew) Then
                Dim intReader As Integer = CInt(drReaderNew("RedBr"))
                ' Rows.Find looks the reader up by its RedBr key.
                Dim drReaderOld As DataRow = gdtReaders.Rows.Find(intReader)
                If Not IsNothing(drReaderOld) Then
                    ' The name is taken before the copy loop can overwrite it, so the event
                    ' records the name the reader had before the edit.
                    Dim arrReaderName As String = drReaderOld("Name").ToString
                    For Each myColumn As DataColumn In gdtReaders.Columns
                        Dim strField As String = myColumn.ColumnName
                        ' DBNull fields and RedBr are never copied, so a client can leave a field
                        ' unchanged by sending it as null.
                        If Not IsDBNull(drReaderNew(strField)) AndAlso strField <> "RedBr" Then
                            ' Any non-null field from this list triggers a reconfiguration, even
                            ' when its value is unchanged. A Type change also clears
                            ' LastTimeFailed.
                            Select Case strField
                                Case "Type", "WType", "EntryMode", "Serial", "BuzzerLevel", "SendWrongFinger", "WrongFingerID",
                                     "SendWrongKeycode", "WrongKeycodeID", "ASendWiegand", "BSendWiegand", "AID", "BID", "SecurityLevel",
                                    "Sensitivity", "Backlight", "WiegandOutput"
                                    If strField = "Type" Then
                                        blnSetKey = True
                                        drReaderOld("LastTimeFailed") = False
                                    ElseIf strField = "WType" Or strField = "EntryMode" Then
                                        blnSetKey = True
                                    Else
                                        blnSetKey = True
                                    End If

                            End Select
                            drReaderOld(strField) = drReaderNew(strField)

                        End If
                    Next
                    subDatabaseUpdate(gdtReaders, gaccdaReaders, gsqldaReaders)

                    subWriteSistemEvent(CInt(drReaderOld("RedBr")), 46002, glistClients.Item(intClientNowLoop).Operrator, arrReaderName, glistClients.Item(intClientNowLoop).OperatorName)

                    ' Every client gets &H04, &H02, the operator, and the original length bytes
                    ' and packed row unchanged.
                    With glistMessageForClient
                        .Clear()
                        .Add(&H4)
                        .Add(&H2)
                        .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                        .Add(arrData(2))
                        .Add(arrData(3))
                        .AddRange(arrbytData)
                    End With
                    subSendEventToAllClients()

                    ' The reader is configured after the save and the broadcast. drReaderOld then
                    ' already holds the new values.
                    If blnSetKey Then
                        subConfigure_Readers(intClient, drReaderOld)
                    End If
                    Return 2

                Else
                    Return 255
                End If
            Else
                Return 254 ' Decompressing Error
            End If
        Catch ex As Exception
            Return &HFD
        End Try
    End Function

#End Region

#Region "Backup and Restore"

    ''' <summary>
    ''' &amp;H5A starts a backup in the large-data thread. &amp;H5B takes an Int32 size at bytes 2
    ''' to 5, writes that many bytes from byte 6 over strBackupRestoreFile, then closes frmMain.
    ''' Errors echo command byte 0 with &amp;HFD.
    ''' </summary>
    Public Sub subObrabotiBackup(ByVal intClient As Integer)
        Try
            Dim bytType As Byte = garrCommandFromClient(1)
            Select Case bytType
                Case &H5A
                    subStartLargeDataThread(intClient, garrCommandFromClient)

                Case &H5B
                    Dim intReceivedBackupDataSize As Integer = BitConverter.ToInt32(garrCommandFromClient, 2)
                    ' A size of 0 gives an empty array, so an empty file is written.
                    Dim arrReceivedBackupData(intReceivedBackupDataSize - 1) As Byte
                    Array.ConstrainedCopy(garrCommandFromClient, 6, arrReceivedBackupData, 0, intReceivedBackupDataSize)
                    If System.IO.File.Exists(strBackupRestoreFile) Then
                        System.IO.File.Delete(strBackupRestoreFile)
                    End If
                    System.IO.File.WriteAllBytes(strBackupRestoreFile, arrReceivedBackupData)
                    frmMain.Close()

            End Select

        Catch ex As Exception
            subSendErrorMessageToClient(intClient, garrCommandFromClient(0), &HFD)
        End Try

    End Sub

#End Region

#Region "Communication with Readers"

    ''' <summary>
    ''' Chooses the TCP or the serial path from the portal's Network flag. The frame to send must
    ''' already be in glistMessage. The reply is appended to glistInData, which is not cleared here,
    ''' so callers clear it first. The wait ends once more than intBytesToReceiveMinusOne bytes are
    ''' pending or the timer turns off. For example, 5 waits for at least 6 bytes.
    ''' </summary>
    Friend Sub subSendCommand(ByRef intBytesToReceiveMinusOne As Integer, ByRef stPortalY As stPortal, ByVal WaitTime As Integer)
        If stPortalY.Network Then
            subSendCommand_Network(intBytesToReceiveMinusOne, stPortalY, WaitTime)
        Else
            subSendCommand_Serial(intBytesToReceiveMinusOne, stPortalY, WaitTime)
        End If
    End Sub

    ''' <summary>
    ''' If the portal's COM port differs, the port is switched. If it is still closed after one more
    ''' Open, nothing is sent or read. On Error Resume Next lets a failing Open reach that check.
    ''' </summary>
    Private Sub subSendCommand_Serial(ByRef intMSize As Integer, ByRef stPortalY As stPortal, ByVal WaitTime As Integer)
        On Error Resume Next

        If comSerial.PortName <> stPortalY.Com Then
            comSerial.Close()
            comSerial.PortName = stPortalY.Com
            comSerial.Open()

        End If
        If Not comSerial.IsOpen Then
            comSerial.Open()
            If Not comSerial.IsOpen Then Exit Sub
        End If


        ' Frames of 4 bytes or fewer are not written, but the wait and the read still run. Pending
        ' input is dropped first, so stale bytes are not taken as the reply.
        If glistMessage.Count > 4 Then
            comSerial.DiscardInBuffer()
            comSerial.Write(glistMessage.ToArray, 0, glistMessage.Count)
        End If

        ' A WaitTime of 0 means send only, and glistInData is left untouched.
        If WaitTime = 0 Then Exit Sub

        tmrEWSWaitForResponse.Interval = WaitTime
        tmrEWSWaitForResponse.Enabled = True

        ' DoEvents keeps messages running, so the timer can turn itself off and end the wait.
        Do While comSerial.BytesToRead <= intMSize AndAlso tmrEWSWaitForResponse.Enabled
            System.Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop
        tmrEWSWaitForResponse.Enabled = False

        ' After a short settle, parsing needs more than 5 pending bytes. Bytes before the first
        ' &H21 are read and dropped.
        System.Threading.Thread.Sleep(20)
        If comSerial.BytesToRead > 5 Then
            For intSendCommandX = 1 To comSerial.BytesToRead
                intPocetok = comSerial.ReadByte
                If (intPocetok = &H21) Then
                    If comSerial.BytesToRead > 2 Then
                        ' The three bytes after &H21 must equal bytes 1 to 3 of the sent frame.
                        ' Otherwise the scan ends and nothing is stored.
                        intSendCommandY = comSerial.Read(arrByteIn, 0, 3)

                        'Buzerot,tipot i dolzinata ne gi zema vo pred'nosta pa moram da ja vratam... 
                        If (glistMessage(1) = arrByteIn(0)) And (glistMessage(2) = arrByteIn(1)) And (glistMessage(3) = arrByteIn(2)) Then
                            If comSerial.BytesToRead > 1 Then
                                ' A first length byte of &HE9 to &HFF is a one-byte status. It is
                                ' stored alone, which is why callers test Count = 1 and the value
                                ' 255.
                                intSize = comSerial.ReadByte()
                                Select Case intSize
                                    Case &HE9 To &HFF
                                        glistInData.Add(intSize)
                                        Exit For
                                End Select
                                ' Otherwise the length is two bytes, low byte first, so 16 and 1
                                ' give 272. The timer restarts with the same interval to wait for
                                ' the payload and two more bytes.
                                intSize += CInt(comSerial.ReadByte()) * &H100
                                tmrEWSWaitForResponse.Enabled = True
                                Do While comSerial.BytesToRead <= intSize + 2 AndAlso tmrEWSWaitForResponse.Enabled
                                    System.Threading.Thread.Sleep(1)
                                    Application.DoEvents()
                                Loop
                                tmrEWSWaitForResponse.Enabled = False
                                ' Stored: 3 address bytes, 2 length bytes and intSize + 2 bytes. A
                                ' 393-byte result therefore means intSize 386, and 21 bytes means
                                ' intSize 14. A failed CRC clears the list, so callers see Count
                                ' 0.
                                If comSerial.BytesToRead > intSize + 2 Then
                                    glistInData.Add(arrByteIn(0))
                                    glistInData.Add(arrByteIn(1))
                                    glistInData.Add(arrByteIn(2))
                                    glistInData.Add(intSize And &HFF)
                                    glistInData.Add(intSize >> 8)
                                    For intSendCommandY = 1 To intSize + 2
                                        glistInData.Add(comSerial.ReadByte())
                                    Next
                                    If Not fnCheck_CRC_List_Reader(glistInData) Then
                                        glistInData.Clear()
                                    End If
                                    ' Reads the byte that follows the block so it is not left
                                    ' pending for the next command.
                                    intSize = comSerial.ReadByte()
                                End If
                            End If
                        End If
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the serial path over the portal's stream. It does nothing without a stream. Any
    ''' exception closes the portal's TCP client.
    ''' </summary>
    Private Sub subSendCommand_Network(ByVal intMSize As Integer, ByRef stPortalY As stPortal, ByVal WaitTime As Integer)

        Try

            If IsNothing(stPortalY.TCP_Stream) Then Exit Sub

            If glistMessage.Count > 4 Then
                ' Pending bytes are drained with one read of up to 512 bytes, so an old reply is
                ' not matched to this frame.
                If stPortalY.TCP_Client.Available > 0 Then stPortalY.TCP_Stream.Read(arrByteIn, 0, 512)
                stPortalY.TCP_Stream.Write(glistMessage.ToArray, 0, glistMessage.Count)
            End If
            If WaitTime = 0 Then Exit Sub

            tmrEWSWaitForResponse.Interval = WaitTime
            tmrEWSWaitForResponse.Enabled = True

            ' The loop body runs before the test, so there is at least a 1 ms wait even when the
            ' reply is already pending.
            Do
                System.Threading.Thread.Sleep(1)
                Application.DoEvents()
            Loop While stPortalY.TCP_Client.Available <= intMSize AndAlso tmrEWSWaitForResponse.Enabled
            tmrEWSWaitForResponse.Enabled = False

            If stPortalY.TCP_Client.Available > 5 Then
                For intSendCommandX = 1 To stPortalY.TCP_Client.Available
                    intPocetok = stPortalY.TCP_Stream.ReadByte
                    If (intPocetok = &H21) Then
                        If stPortalY.TCP_Client.Available > 2 Then
                            intSendCommandY = stPortalY.TCP_Stream.Read(arrByteIn, 0, 3)
                            If (glistMessage(1) = arrByteIn(0)) And (glistMessage(2) = arrByteIn(1)) And (glistMessage(3) = arrByteIn(2)) Then
                                If stPortalY.TCP_Client.Available > 1 Then
                                    intSize = stPortalY.TCP_Stream.ReadByte
                                    Select Case intSize
                                        Case &HE9 To &HFF
                                            glistInData.Add(intSize)
                                            Exit For
                                    End Select
                                    intSize += CInt(stPortalY.TCP_Stream.ReadByte()) * &H100
                                    tmrEWSWaitForResponse.Enabled = True
                                    Do
                                        System.Threading.Thread.Sleep(1)
                                        Application.DoEvents()
                                    Loop While stPortalY.TCP_Client.Available <= intSize + 2 AndAlso tmrEWSWaitForResponse.Enabled
                                    tmrEWSWaitForResponse.Enabled = False
                                    If stPortalY.TCP_Client.Available > intSize + 2 Then
                                        glistInData.Add(arrByteIn(0))
                                        glistInData.Add(arrByteIn(1))
                                        glistInData.Add(arrByteIn(2))
                                        glistInData.Add(intSize And &HFF)
                                        glistInData.Add(intSize >> 8)
                                        For intSendCommandY = 1 To intSize + 2
                                            glistInData.Add(stPortalY.TCP_Stream.ReadByte())
                                        Next
                                        If Not fnCheck_CRC_List_Reader(glistInData) Then
                                            glistInData.Clear()
                                        End If
                                        intSize = stPortalY.TCP_Stream.ReadByte

                                    End If
                                End If
                            End If

                        End If
                        Exit For
                    End If
                Next

            End If


        Catch ex As Exception
            stPortalY.TCP_Client.Close()

        End Try
    End Sub

#End Region

#Region "Sending Events"
    ''' <summary>
    ''' The list is replaced by its encrypted form, so it must be rebuilt before the next send.
    ''' Clients are walked from last to first because subSendEvent removes a failing client and
    ''' shifts the later ones down.
    ''' </summary>
    Friend Sub subSendEventToAllClients()

        glistMessageForClient = fnCreateMessage(glistMessageForClient, AESKEY)

        intsubSendEventToAllClientsY = glistClients.Count - 1
        For intsubSendEventToAllClientsX = intsubSendEventToAllClientsY To 0 Step -1
            subSendEvent(intsubSendEventToAllClientsX)
        Next
    End Sub

    Friend Sub subSendEventToClient(ByVal intClient As Integer)
        On Error Resume Next
        ' The message is encrypted here, so callers pass plain bytes in glistMessageForClient.
        glistMessageForClient = fnCreateMessage(glistMessageForClient, AESKEY)
        subSendEvent(intClient)
    End Sub

    ''' <summary>
    ''' A failed write closes both of the client's streams and connections, then removes the client
    ''' at this index from glistClients.
    ''' </summary>
    Friend Sub subSendEvent(ByVal intClient As Integer)
        On Error Resume Next
        stsubSendEventToClient = glistClients(intClient)
        On Error GoTo myError
        stsubSendEventToClient.stream.Write(glistMessageForClient.ToArray, 0, glistMessageForClient.Count)
        Exit Sub
myError:
        On Error Resume Next
        If Not IsNothing(stsubSendEventToClient.stream) Then stsubSendEventToClient.stream.Close()
        stsubSendEventToClient.stream = Nothing
        If Not IsNothing(stsubSendEventToClient.tcpclient) Then stsubSendEventToClient.tcpclient.Close()
        stsubSendEventToClient.tcpclient = Nothing
        If Not IsNothing(stsubSendEventToClient.streamLargeData) Then stsubSendEventToClient.streamLargeData.Close()
        stsubSendEventToClient.streamLargeData = Nothing
        If Not IsNothing(stsubSendEventToClient.tcpclientLargeData) Then stsubSendEventToClient.tcpclientLargeData.Close()
        stsubSendEventToClient.tcpclientLargeData = Nothing
        stsubSendEventToClient = Nothing
        glistClients.Item(intClient) = stsubSendEventToClient
        glistClients.RemoveAt(intClient)
        GC.Collect()
    End Sub

#End Region

End Class
