Partial Public Class frmKomunikacija
    Inherits Form

#Region "Database"

    ''' <summary>
    ''' Handles command 110 (access levels) held in garrCommandFromClient, with the subcommand in
    ''' byte 1: 1 adds, 2 updates, 3 deletes. Replies go to intClientNowLoop. Error codes are 252
    ''' for a duplicate name, 254 for an empty name or unreadable row, 255 for an unknown RedBr, 249
    ''' for a level still used by users, and 253 for anything else. Each success is logged and
    ''' broadcast to all clients as 110, the subcommand, and the sender's operator as four bytes,
    ''' followed by the payload.
    ''' </summary>
    Sub subObrabotiAccessLevel()
        Try
            Dim bCommand As Byte

            bCommand = garrCommandFromClient(1)
            Select Case bCommand
                Case 1 ' dodavanje
                    Dim intLenOfCMD As Integer
                    ' Bytes 2 and 3 give the payload length, low byte first. For example, 0x10 and
                    ' 0x01 give 16 + 256 = 272 bytes, copied from byte 4. If the command is
                    ' shorter, ConstrainedCopy throws and the Catch replies 253.
                    intLenOfCMD = garrCommandFromClient(2) + (garrCommandFromClient(3) * 256)
                    Dim arrTemp(intLenOfCMD - 1) As Byte
                    Array.ConstrainedCopy(garrCommandFromClient, 4, arrTemp, 0, intLenOfCMD)
                    Dim drTemp As DataRow
                    drTemp = fnDeSerializeAndDeCompressDATAROW(arrTemp, gdtAL) 'de serializiraj i de komprimiraj vo datarow
                    If Not IsNothing(drTemp) Then
                        'ako novoto nivo ne e prazno
                        If Not IsDBNull(drTemp("Name")) Then
                            'proveri dali ima iste vo tabelata
                            Dim drTemp2 As DataRow
                            ' Quotes in the name are doubled so the Select filter stays valid. A
                            ' match means the name is taken, and the client gets 252.
                            drTemp2 = gdtAL.Select("Name = '" & drTemp("Name").ToString.Replace("'", "''") & "'").FirstOrDefault
                            ' ako ne postoi
                            If IsNothing(drTemp2) Then
                                '1. Dodadi nov red vo tabelata
                                gdtAL.Rows.Add(drTemp)
                                Dim strName As String
                                strName = drTemp("Name").ToString
                                '2. update na tabelata vo bazata
                                subDatabaseUpdate(gdtAL, gaccdaAccessLevels, gsqldaAccessLevels)
                                '3. Najdi go site smenti pretpstavuvajki deka namino id e unikatno
                                drTemp2 = gdtAL.Select("Name = '" & strName.Replace("'", "''") & "'").FirstOrDefault
                                If Not IsNothing(drTemp2) Then
                                    '4. Zapishi vo system log
                                    subWriteSistemEvent(drTemp2("RedBr"), 60001, glistClients(intClientNowLoop).Operrator, drTemp2("Name").ToString, glistClients(intClientNowLoop).OperatorName)

                                    '5. Prati izmeni vo site klienti
                                    With glistMessageForClient
                                        .Clear()
                                        'komanda
                                        .Add(110)
                                        'sub komanda
                                        .Add(1)
                                        'client who sendet cmd
                                        .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                                        ' The broadcast carries the stored row serialised again,
                                        ' with a two-byte length (low byte first) in front, the
                                        ' same layout the client used.
                                        Dim arrTemp2() As Byte
                                        arrTemp2 = fnSerializeAndCompressDATAROW(drTemp2)
                                        If Not IsNothing(arrTemp2) Then
                                            .Add(arrTemp2.Count And 255)
                                            .Add((arrTemp2.Count >> 8) And 255)
                                            .AddRange(arrTemp2)
                                            subSendEventToAllClients()
                                        Else
                                            subSendErrorMessageToClient(intClientNowLoop, 110, 253)
                                        End If

                                    End With

                                Else
                                    'greska vo serverot ne moze da ja najde tabelata
                                    subSendErrorMessageToClient(intClientNowLoop, 110, 253)
                                End If
                            Else
                                'vekje postoi vo tabelata nema da go dodade
                                subSendErrorMessageToClient(intClientNowLoop, 110, 252)
                            End If
                            ' ako e prazno
                        Else
                            subSendErrorMessageToClient(intClientNowLoop, 110, 254)
                        End If
                    Else
                        'datarow ne moze da se de serializira
                        subSendErrorMessageToClient(intClientNowLoop, 110, 254)
                    End If

                Case 2 ' update
                    Dim intLenOfCMD As Integer
                    intLenOfCMD = garrCommandFromClient(2) + (garrCommandFromClient(3) * 256)
                    Dim arrTemp(intLenOfCMD - 1) As Byte
                    Array.ConstrainedCopy(garrCommandFromClient, 4, arrTemp, 0, intLenOfCMD)
                    Dim drTemp As DataRow
                    Dim intID As Integer
                    drTemp = fnDeSerializeAndDeCompressDATAROW(arrTemp, gdtAL) 'de serializiraj i de komprimiraj vo datarow
                    If Not IsNothing(drTemp) Then
                        intID = drTemp("RedBr")
                        If Not IsDBNull(drTemp("Name")) Then
                            ' DBNull in Name means the name is unchanged, because the client
                            ' blanks columns equal to the old row. A set name that belongs to a
                            ' different RedBr is refused with 252 before anything is changed.
                            If Not IsNothing(gdtAL.Select("Name = '" & drTemp("Name").ToString.Replace("'", "''") & "' AND RedBr <> " & intID.ToString).FirstOrDefault) Then
                                subSendErrorMessageToClient(intClientNowLoop, 110, 252)
                                Exit Sub
                            End If
                        End If

                        Dim dr As DataRow
                        dr = gdtAL.Rows.Find(intID)
                        If Not IsNothing(dr) Then
                            Dim strOldName As String
                            strOldName = dr("Name").ToString

                            ' arrReradersObr is filled from the incoming Tabela and arrReradersnOv
                            ' from the stored one, each as a comma-separated list of integers.
                            ' Both are read only when the incoming Tabela is set, that is when the
                            ' reader list was edited. The old list is taken from dr before the
                            ' changes are applied below.
                            Dim arrReradersObr(), arrReradersnOv() As Integer
                            ReDim arrReradersObr(-1), arrReradersnOv(-1)

                            If Not IsDBNull(drTemp("Tabela")) Then
                                'od if-ot proveruvame dali e prazno
                                If drTemp("Tabela").ToString.Length > 0 Then
                                    'go de komponirame Stringot vo Array of Integers i go snimame vo arrReradersObr
                                    arrReradersObr = Array.ConvertAll(Split(drTemp("Tabela").ToString, ","), AddressOf ConvertStringToInt)
                                End If
                                'proveruvame dali imalo nesto vo arrReradersnOv
                                If Not IsDBNull(dr("Tabela")) Then
                                    If dr("Tabela").ToString.Length > 0 Then
                                        arrReradersnOv = Array.ConvertAll(Split(dr("Tabela").ToString, ","), AddressOf ConvertStringToInt)
                                    End If
                                End If
                            End If
                            'proveruvame dali ima razlika megju drTemp i dr vo bazata
                            'pred da go napravime Update objektot DataRow
                            Call fnHasChangesInDATAROW_GetChanges(dr, drTemp)

                            subDatabaseUpdate(gdtAL, gaccdaAccessLevels, gsqldaAccessLevels)
                            subWriteSistemEvent(dr("RedBr"), 60002, glistClients(intClientNowLoop).Operrator, strOldName, glistClients(intClientNowLoop).OperatorName)
                            ' The old and new reader lists are joined, sorted, and stripped of
                            ' adjacent repeats, so a reader in both lists is handled once. For
                            ' example, old 3,5 and new 5,7 give 3,5,5,7, then 3,5,7. The union is
                            ' needed because both the added and the dropped readers must get
                            ' updated user data.
                            If Not IsDBNull(drTemp("Tabela")) Then
                                Dim listReaders As New List(Of Integer)
                                Dim intK As Integer
                                If arrReradersnOv.Count > 0 Then
                                    For intK = 0 To arrReradersnOv.Count - 1
                                        listReaders.Add(arrReradersnOv(intK))
                                    Next
                                End If
                                If arrReradersObr.Count > 0 Then
                                    For intK = 0 To arrReradersObr.Count - 1
                                        listReaders.Add(arrReradersObr(intK))
                                    Next
                                End If
                                If listReaders.Count > 0 Then
                                    If listReaders.Count > 1 Then
                                        listReaders.Sort()
                                        For intK = listReaders.Count - 1 To 1 Step -1
                                            If listReaders(intK) = listReaders(intK - 1) Then
                                                listReaders.RemoveAt(intK)
                                            End If
                                        Next
                                    End If
                                    Dim arrUsers() As DataRow
                                    ' Only users of this access level are touched, and only on
                                    ' readers that exist and keep users (fnIsBiometryWithUsers).
                                    arrUsers = gdtUsers.Select("AccessLevel = " & CStr(CInt(dr("RedBr"))))
                                    For Each TReader In listReaders
                                        Dim drReader As DataRow
                                        drReader = gdtReaders.Rows.Find(TReader)
                                        If Not IsNothing(drReader) AndAlso fnIsBiometryWithUsers(drReader("Type")) Then
                                            For Each drUser As DataRow In arrUsers
                                                ' The RemoveAll predicate receives only a task. The
                                                ' current reader, user and ID reach it through
                                                ' TReader, TUser and TID, so these must be set
                                                ' before the call. Any earlier task for the same
                                                ' reader and user is dropped before a new
                                                ' AddUserToBiometry task is queued.
                                                TUser = drUser("RedBr")
                                                TID = drUser("ID")
                                                listPendingUpdates.RemoveAll(AddressOf FindTaskBy_Reader_and_User_or_ID)
                                                Dim clsTempPend As stPendingUpdate
                                                clsTempPend.Reader = TReader
                                                clsTempPend.User_or_ID = TUser
                                                clsTempPend.Task = Tasks.AddUserToBiometry
                                                listPendingUpdates.Add(clsTempPend)
                                            Next
                                        End If
                                    Next
                                    ' Called once, after all tasks for all readers have been
                                    ' queued.
                                    subSaveTasks()
                                End If
                            End If
                            '4. Prati izmeni vo site klienti
                            With glistMessageForClient
                                .Clear()
                                'komanda
                                .Add(110)
                                'sub komanda
                                .Add(2)
                                'client who sendet cmd
                                .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                                ' Unlike the add case, the update broadcast echoes the received
                                ' length bytes and payload unchanged. Other clients therefore get
                                ' the sparse row, with DBNull in the unchanged columns.
                                .Add(garrCommandFromClient(2))
                                .Add(garrCommandFromClient(3))
                                .AddRange(arrTemp)
                                subSendEventToAllClients()
                            End With
                        Else
                            subSendErrorMessageToClient(intClientNowLoop, 110, 255)
                        End If
                    Else
                        'datarow ne moze da se de serializira
                        subSendErrorMessageToClient(intClientNowLoop, 110, 254)
                    End If
                Case 3 ' brishenje
                    Dim intID As Integer
                    ' The RedBr is an Int32 in bytes 2 to 5, read in the machine's byte order by
                    ' BitConverter.
                    intID = BitConverter.ToInt32(garrCommandFromClient, 2)

                    Dim dr As DataRow
                    dr = gdtAL.Rows.Find(intID)
                    If Not IsNothing(dr) Then
                        'Proveruvame dali ima kori4nici so ova nivo
                        If IsNothing(gdtUsers.Select("AccessLevel = " & intID.ToString).FirstOrDefault) Then

                            Dim strName As String
                            ' The name is read before Delete, because a deleted row's current
                            ' values can no longer be read.
                            strName = dr("Name").ToString
                            dr.Delete()

                            subDatabaseUpdate(gdtAL, gaccdaAccessLevels, gsqldaAccessLevels)
                            subWriteSistemEvent(intID, 60003, glistClients(intClientNowLoop).Operrator, strName, glistClients(intClientNowLoop).OperatorName)
                            '3. Prati izmeni vo site klienti
                            With glistMessageForClient
                                .Clear()
                                'komanda
                                .Add(110)
                                'sub komanda
                                .Add(3)
                                'client who sendet cmd
                                .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                                ' The broadcast carries only the deleted RedBr, not a row.
                                .AddRange(BitConverter.GetBytes(intID))
                                subSendEventToAllClients()
                            End With
                        Else
                            'Vekje ima korisnici. Ne moze da se izbrise
                            subSendErrorMessageToClient(intClientNowLoop, 110, 249)
                        End If

                    Else
                        'greska vo serverot ne moze da ja najde tabelata
                        subSendErrorMessageToClient(intClientNowLoop, 110, 255)
                    End If
            End Select
        Catch ex As Exception
            'greska pri de serijaliziranje
            subSendErrorMessageToClient(intClientNowLoop, 110, 253)
        End Try

    End Sub

    ''' <summary>
    ''' Handles command 115 (users), with the subcommand in byte 1: 2 updates, 1 adds, 3 deletes,
    ''' and 89 only writes a log event. Replies and log entries use intClientNowLoop. After a change
    ''' the handler stamps the table date, saves it with fnWriteTableChangeDateToFile, queues
    ''' biometric reader tasks in listPendingUpdates, and broadcasts 115, the subcommand, and the
    ''' sender's operator, followed by the row or the RedBr.
    ''' </summary>
    Friend Sub subObrabotiUser(ByVal intClient As Integer)
        Try
            Dim i As Integer
            Dim dNow As Double
            ' Taken once, so LastChange and the table date carry the same moment.
            dNow = DateTime.Now.ToOADate
            Dim bCommand As Byte
            bCommand = garrCommandFromClient(1)
            Select Case bCommand
                'azuriranje 
                Case 2
                    'ako ima promena
                    'menuvanje
                    Dim intLenOfCMD As Integer
                    intLenOfCMD = garrCommandFromClient(2) + (garrCommandFromClient(3) * 256)
                    Dim arrTemp(intLenOfCMD - 1) As Byte
                    Array.ConstrainedCopy(garrCommandFromClient, 4, arrTemp, 0, intLenOfCMD)
                    Dim drTemp As DataRow
                    Dim intID As Integer
                    drTemp = fnDeSerializeAndDeCompressDATAROW(arrTemp, gdtUsers) 'de serializiraj i de komprimiraj vo datarow
                    ' In the update case, a row that cannot be read or found gets no reply and no
                    ' broadcast.
                    If Not IsNothing(drTemp) Then
                        intID = drTemp("RedBr")
                        Dim dr As DataRow
                        'trgni ja linijata
                        dr = gdtUsers.Rows.Find(intID)
                        If Not IsNothing(dr) Then
                            Dim strOldName As String
                            Dim booTempAL, booTempID, booTempCK, booTempF As Boolean
                            strOldName = dr("Name").ToString
                            ' The old ID is kept in TID before the changes are applied. A later
                            ' task must delete that old ID from the readers.
                            TID = dr("ID")
                            ' The incoming row carries DBNull for unchanged columns, so a non-null
                            ' value means an edit. Access changes include a new level or a new
                            ' Start or Stop date.
                            booTempAL = ((Not IsDBNull(drTemp("AccessLevel"))) OrElse (Not IsDBNull(drTemp("Start"))) OrElse (Not IsDBNull(drTemp("Stop"))))
                            booTempID = Not IsDBNull(drTemp("ID"))
                            booTempCK = Not IsDBNull(drTemp("Key_Code"))

                            'proveruvame dali ima razlika megju drTemp i dr vo bazata
                            'pred da go napravime Update objektot DataRow
                            Call fnHasChangesInDATAROW_GetChanges(dr, drTemp)
                            dr("LastChange") = dNow

                            subDatabaseUpdate(gdtUsers, gaccdaUsers, gsqldaUsers)
                            subWriteSistemEvent(intID, 90002, glistClients(intClientNowLoop).Operrator, strOldName, glistClients(intClientNowLoop).OperatorName)
                            If booTempID Then
                                ' The old name is cut to 28 characters before the log text
                                ' "name|oldID>newID" is built. For example, a 30-character name
                                ' keeps its first 28 characters.
                                If strOldName.Length > 28 Then strOldName = strOldName.Remove(28, strOldName.Length - 28)
                                subWriteSistemEvent(intID, 90004, glistClients(intClientNowLoop).Operrator, strOldName & "|" & TID.ToString & ">" & dr("ID").ToString, glistClients(intClientNowLoop).OperatorName)
                            End If

                            'konecno promeni go datumot vo arrTableDate
                            garrTablesDate(6) = dNow
                            fnWriteTableChangeDateToFile()
                            'konecno napravi redosled vo dodavanje na Taskovi ako ima potreba
                            TUser = dr("RedBr")
                            ' An edit to any of F0 to F9 counts as a finger change. The loop stops
                            ' at the first one.
                            For i = 0 To 9
                                If Not IsDBNull(drTemp("F" & i.ToString)) Then
                                    booTempF = True
                                    Exit For
                                End If
                            Next
                            ' Only ID, key code, finger or access edits touch the readers. All
                            ' pending tasks for this user or ID are removed first. Then each
                            ' reader that keeps users gets DeleteIDFromBiometry for the old ID, if
                            ' the ID changed, queued before AddUserToBiometry for the user.
                            If booTempID OrElse booTempCK OrElse booTempF OrElse booTempAL Then
                                'prvo trgni gi site prethodni!!!
                                listPendingUpdates.RemoveAll(AddressOf FindTaskByID_or_User)
                                For Each drReader As DataRow In gdtReaders.Rows
                                    If fnIsBiometryWithUsers(drReader("Type")) Then
                                        'dodadi Task za Brishenje/Menuvanje/Dodavanje na Korisnicki podatoci
                                        If booTempID Then
                                            Dim clsTempPend As New stPendingUpdate
                                            clsTempPend.Reader = drReader("RedBr")
                                            clsTempPend.Task = Tasks.DeleteIDFromBiometry
                                            clsTempPend.User_or_ID = TID
                                            listPendingUpdates.Add(clsTempPend)
                                        End If
                                        Dim clsTempPend2 As New stPendingUpdate
                                        clsTempPend2.Reader = drReader("RedBr")
                                        clsTempPend2.Task = Tasks.AddUserToBiometry
                                        clsTempPend2.User_or_ID = TUser
                                        listPendingUpdates.Add(clsTempPend2)
                                    End If
                                Next
                            End If
                            '4. Prati izmeni vo site klienti
                            With glistMessageForClient
                                .Clear()
                                .Add(115)
                                .Add(2)
                                'client who sendet cmd
                                .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                                Dim arrTemp2() As Byte
                                ' The sparse incoming row is sent, not the stored row, so clients
                                ' receive only the changed columns.
                                arrTemp2 = fnSerializeAndCompressDATAROW(drTemp)
                                Dim intLen As Integer
                                intLen = arrTemp2.Count
                                glistMessageForClient.Add(intLen And 255)
                                glistMessageForClient.Add((intLen >> 8) And 255)
                                glistMessageForClient.AddRange(arrTemp2)
                                subSendEventToAllClients()
                            End With
                        End If
                    End If

                    'dodavanje 
                Case 1 ' Dodavanje
                    Dim intLenOfCMD As Integer
                    intLenOfCMD = garrCommandFromClient(2) + (garrCommandFromClient(3) * 256)
                    Dim arrTemp(intLenOfCMD - 1) As Byte
                    Array.ConstrainedCopy(garrCommandFromClient, 4, arrTemp, 0, intLenOfCMD)
                    Dim drTemp As DataRow
                    Dim strName As String
                    'de serializiraj i de komprimiraj vo datarow
                    drTemp = fnDeSerializeAndDeCompressDATAROW(arrTemp, gdtUsers)
                    If Not IsNothing(drTemp) Then
                        strName = drTemp("Name").ToString
                        'proveri dali korisnikot vekje postoi
                        If IsNothing(gdtUsers.Select("Name = '" & strName.Replace("'", "''") & "' OR ID = " & CUInt(drTemp("ID")).ToString).FirstOrDefault) Then
                            ' The incoming RedBr is replaced with 0 before the row is added and
                            ' saved.
                            drTemp("RedBr") = 0
                            drTemp("LastChange") = dNow
                            'konecno dodadi go najavenot user
                            gdtUsers.Rows.Add(drTemp)
                            'konecno azuriraj ja bazata
                            subDatabaseUpdate(gdtUsers, gaccdaUsers, gsqldaUsers)
                            garrTablesDate(6) = dNow
                            fnWriteTableChangeDateToFile()


                            ' Read back by name after the save, so the log and broadcast carry the
                            ' row as stored.
                            drTemp = gdtUsers.Select("Name = '" & strName.Replace("'", "''") & "'").FirstOrDefault

                            If Not IsNothing(drTemp) Then
                                '4. Zapishi vo system log
                                subWriteSistemEvent(drTemp("RedBr"), 90001, glistClients(intClientNowLoop).Operrator, drTemp("Name").ToString, glistClients(intClientNowLoop).OperatorName)

                                'ako gi unesel kodovite vo user-ot da mu napravi Task na site citaci vo koi ima biometrija
                                TUser = drTemp("RedBr")
                                ' Tasks are queued only when the new user has at least one finger.
                                ' Exit For stops after the first finger found, so each reader that
                                ' keeps users gets exactly one AddUserToBiometry task. Earlier
                                ' tasks are not removed here.
                                For i = 0 To 9
                                    If Not IsDBNull(drTemp("F" & i.ToString)) Then
                                        For Each drReader As DataRow In gdtReaders.Rows
                                            If fnIsBiometryWithUsers(drReader("Type")) Then
                                                'dodadi Task za Brishenje/Menuvanje/Dodavanje na Korisnicki podatoci
                                                Dim clsTempPend As New stPendingUpdate
                                                clsTempPend.Reader = drReader("RedBr")
                                                clsTempPend.Task = Tasks.AddUserToBiometry
                                                clsTempPend.User_or_ID = TUser
                                                listPendingUpdates.Add(clsTempPend)
                                            End If
                                        Next
                                        Exit For
                                    End If
                                Next

                                '4. Prati izmeni vo site klienti
                                With glistMessageForClient
                                    .Clear()
                                    'komanda
                                    .Add(115)
                                    'sub komanda
                                    .Add(1)
                                    'client who sendet cmd
                                    .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))

                                    Dim arrTemp2() As Byte
                                    Dim intLen As Integer
                                    arrTemp2 = fnSerializeAndCompressDATAROW(drTemp)
                                    intLen = arrTemp2.Count
                                    glistMessageForClient.Add(intLen And 255)
                                    glistMessageForClient.Add((intLen >> 8) And 255)
                                    glistMessageForClient.AddRange(arrTemp2)
                                    subSendEventToAllClients()
                                End With
                            End If
                        Else
                            'vekje postoi vo tabelata nema da go dodade
                            subSendErrorMessageToClient(intClientNowLoop, 115, 252)
                        End If
                    End If

                    'brisanje 
                Case 3 ' Brishenje
                    Dim intID As Integer
                    ' The RedBr is an Int32 in bytes 2 to 5. An unknown RedBr gets no reply.
                    intID = BitConverter.ToInt32(garrCommandFromClient, 2)
                    Dim dr As DataRow = gdtUsers.Rows.Find(intID)
                    If Not IsNothing(dr) Then
                        TID = dr("ID")
                        TUser = dr("RedBr")
                        ' Name, ID and RedBr are read before Delete, because a deleted row's
                        ' values can no longer be read.
                        Dim strFotos As String = dr("Name").ToString
                        dr.Delete()
                        subDatabaseUpdate(gdtUsers, gaccdaUsers, gsqldaUsers)
                        ' Delete stamps table 11 ("Users IDs"), where add and update stamp table
                        ' 6.
                        garrTablesDate(11) = dNow
                        fnWriteTableChangeDateToFile()
                        subWriteSistemEvent(intID, 90003, glistClients(intClientNowLoop).Operrator, strFotos, glistClients(intClientNowLoop).OperatorName)
                        ' Pending tasks for this user or ID are dropped. Each reader that keeps
                        ' users is then told to delete the old ID.
                        listPendingUpdates.RemoveAll(AddressOf FindTaskByID_or_User)
                        For Each drReader As DataRow In gdtReaders.Rows
                            If fnIsBiometryWithUsers(drReader("Type")) Then
                                'dodavame Task za Brishenje/Menuvanje/Dodavanje na Korisnicki podatoci adresirano na Biometrija Reader-ot
                                Dim clsTempPend As New stPendingUpdate
                                clsTempPend.Reader = drReader("RedBr")
                                clsTempPend.Task = Tasks.DeleteIDFromBiometry
                                clsTempPend.User_or_ID = TID
                                listPendingUpdates.Add(clsTempPend)
                            End If
                        Next
                        '4. Prati izmeni vo site klienti
                        With glistMessageForClient
                            .Clear()
                            'komanda
                            .Add(115)
                            'sub komanda
                            .Add(3)
                            'client who sendet cmd
                            .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))
                            .AddRange(BitConverter.GetBytes(intID))
                            subSendEventToAllClients()
                        End With

                    End If

                ' Subcommand 89 only writes event 90005, with no row, no broadcast and no reply.
                Case 89
                    subWriteSistemEvent(0, 90005, glistClients(intClientNowLoop).Operrator, "", glistClients(intClientNowLoop).OperatorName)
            End Select
        Catch ex As Exception
            subSendErrorMessageToClient(intClientNowLoop, 115, 253)
        End Try
    End Sub

#End Region

#Region "Wiegand"
    ''' <summary>
    ''' Handles command 220 (Wiegand) when byte 1 is 2. Only the Data column of the incoming row is
    ''' copied into the stored row with the same RedBr. The change is saved, logged, and broadcast
    ''' as 220/2 with the incoming row serialised again. Unlike the other handlers, errors go to
    ''' intClient rather than intClientNowLoop: 254 for an unreadable or unknown row, 253 for
    ''' anything else.
    ''' </summary>
    Friend Sub subObrabotiWiegand(ByVal intClient As Integer)
        Try
            Dim bCommand As Byte

            bCommand = garrCommandFromClient(1)
            Select Case bCommand
                Case 2 ' Editiranje
                    Dim intLenOfCMD As Integer
                    intLenOfCMD = garrCommandFromClient(2) + (garrCommandFromClient(3) * 256)

                    Dim arrTemp(intLenOfCMD - 1) As Byte
                    Array.ConstrainedCopy(garrCommandFromClient, 4, arrTemp, 0, intLenOfCMD)
                    Dim drTemp As DataRow
                    drTemp = fnDeSerializeAndDeCompressDATAROW(arrTemp, gdtWiegand)

                    If Not IsNothing(drTemp) Then
                        Dim dr As DataRow
                        ' The row is looked up with a Select on the RedBr text. A DBNull RedBr
                        ' leaves an incomplete filter, which throws and ends in 253.
                        dr = gdtWiegand.Select("RedBr = " & drTemp("RedBr").ToString).FirstOrDefault
                        If Not IsNothing(dr) Then
                            dr("Data") = drTemp("Data")
                            subDatabaseUpdate(gdtWiegand, gaccdaWiegand, gsqldaWiegand)
                            subWriteSistemEvent(dr("RedBr"), 49002, glistClients(intClientNowLoop).Operrator, dr("Name").ToString, glistClients(intClientNowLoop).OperatorName)
                            '3. Prati izmeni vo site klienti
                            With glistMessageForClient
                                .Clear()
                                'komanda
                                .Add(220)
                                'sub komanda
                                .Add(2)
                                'client who sendet cmd
                                .AddRange(BitConverter.GetBytes(gintClientWhoSentCommand_Operator))

                                Dim arrTemp2() As Byte
                                arrTemp2 = fnSerializeAndCompressDATAROW(drTemp)
                                If Not IsNothing(arrTemp2) Then
                                    .Add(arrTemp2.Count And 255)
                                    .Add((arrTemp2.Count >> 8) And 255)
                                    .AddRange(arrTemp2)
                                    subSendEventToAllClients()
                                Else
                                    subSendErrorMessageToClient(intClient, 220, 253)
                                End If
                            End With
                        Else
                            'greska vo serverot ne moze da ja najde tabelata
                            subSendErrorMessageToClient(intClient, 220, 254)
                        End If
                    Else
                        'datarow ne moze da se de serializira
                        subSendErrorMessageToClient(intClient, 220, 254)
                    End If

            End Select
        Catch ex As Exception
            'greska pri de serijaliziranje
            subSendErrorMessageToClient(intClient, 220, 253)
        End Try
    End Sub

#End Region


End Class
