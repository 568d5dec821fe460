' The functions the client shares with the server (frame, AES, serialisers, converters) are in
' 002_ValralixServer\src\modFunkciiShared.vb, the other part of this module.
Partial Module modFunkciiClient

    Friend Enum SetupKomunikaciska
        eSe10 = 10 'login accepted
        eSe11 = 11 'operator already logged in
        eSe12 = 12 'bad operator name or password
        eSe13 = 13 'major version mismatch
    End Enum

    Friend Enum BADGE_TYPES
        EM = 1
        MIFARE = 2
        HID = 4
        AWID = 8
        NXT = 16
    End Enum

    ' reader Type codes that need their own handling (Info.txt "Readers" list)
    Friend Enum MODELS
        INGENICO_DESK_3500 = 30
    End Enum

    Friend Enum ProtokolClienta
        Bio_Enroll = 44
    End Enum

    Friend Enum ProtokolServera
        RenewAccess_SendUserForRenewal = 4
    End Enum

    Friend Enum Command
        SubClassControllers = 1
        SubClassDevices = 4
        UpgradeFirmware = 10
    End Enum

    '=== Reader types: 16-20 and 36-40 keep users and fingers in the reader, 24-28 and 41-45 read the finger from
    '    the card; the Keypad types are 10, 18, 26, 38, 43 and the Backlight types 19, 27, 39, 44
    Friend Function fnIsBiometryNOT_FOC(ByVal intType As Integer) As Boolean
        Return fnIsBiometryWithUsers(intType)
    End Function

    Friend Function fnIsFOCBiometry(ByVal intType As Integer) As Boolean
        Select Case intType
            Case 24 To 28, 41 To 45
                Return True
        End Select
        Return False
    End Function

    Friend Function fnIsWithKeypadBacklight(ByVal intType As Integer) As Boolean
        Select Case intType
            Case 10, 18, 26, 38, 43
                Return True
        End Select
        Return False
    End Function

    Friend Function fnIsWithProgrammableBacklight(ByVal intType As Integer) As Boolean
        Select Case intType
            Case 19, 27, 39, 44
                Return True
        End Select
        Return False
    End Function

    '=== Rows sent for an edit: columns equal to the old row become DBNull (the server keeps them), RedBr stays
    Friend Function fnHasChangesInDATAROW_PutNULLs(ByVal drOld As DataRow, ByVal drNew As DataRow) As Boolean
        Dim blnChanged As Boolean = False
        For Each dc As DataColumn In drNew.Table.Columns
            If dc.ColumnName = "RedBr" Then Continue For
            If StructuralComparisons.StructuralEqualityComparer.Equals(drNew(dc), drOld(dc.ColumnName)) Then
                drNew(dc) = DBNull.Value
            Else
                blnChanged = True
            End If
        Next
        Return blnChanged
    End Function

    ' CRC-16/CCITT of a finger template, as 4 hex digits (checks finger cells in Excel export/import)
    Friend Function fnCRC_Finger(ByVal arrData() As Byte) As String
        Dim intCRC As Integer = &HFFFF
        For Each b As Byte In arrData
            intCRC = intCRC Xor (CInt(b) << 8)
            For i As Integer = 0 To 7
                intCRC = If((intCRC And &H8000) <> 0, (intCRC << 1) Xor &H1021, intCRC << 1) And &HFFFF
            Next
        Next
        Return intCRC.ToString("X4")
    End Function

    Friend Function ConvertByteToString(ByVal b As Byte) As String
        Return b.ToString
    End Function

    ' True drops the key: characters that would break the quoted names in the tables' Select filters and files
    Friend Function fnCheckNameBoxKeypress(ByVal chKey As Char) As Boolean
        Return "'""|\;".Contains(chKey)
    End Function

    ' a reader serial from the masked box "00-00-00-000": all nine digits
    Friend Function fnCheckSerial(ByVal strSerial As String) As Boolean
        Dim strDigits As String = strSerial.Replace("-", "")
        Return strDigits.Length = 9 AndAlso strDigits.All(Function(c) Char.IsDigit(c))
    End Function

    Friend Function fnImageFromBytes(ByVal objBytes As Object) As Image
        If IsDBNull(objBytes) OrElse IsNothing(objBytes) OrElse CType(objBytes, Byte()).Length = 0 Then Return Nothing
        Using ms As New IO.MemoryStream(CType(objBytes, Byte()))
            Return New Bitmap(Image.FromStream(ms))
        End Using
    End Function

    '=== inifile.xml beside the exe: the Parameter table (Language, StyleSkin, StyleShadow, UseCache)
    Friend Sub subUpdateIniFile()
        gdtIniFile.Rows.Find("Language").Item("Value") = gstrLanguageNumber
        gdtIniFile.Rows.Find("UseCache").Item("Value") = gblnUseCache.ToString
        gdtIniFile.WriteXml(My.Application.Info.DirectoryPath & "\inifile.xml")
        gdtIniFile.AcceptChanges()
    End Sub

    ' Info.txt lines between "Configuration" and "End Configuration", each Name=Value:
    '   KeylengthFROM=<n>, KeylengthTO=<n> (the key lengths offered in the system parameters, at most 8)
    ' other names are skipped
    Friend Sub subSetConfigurationFromInfoFile(ByVal listLines As List(Of String))
        For Each strLine As String In listLines
            Dim arrParts() As String = strLine.Split("="c)
            If arrParts.Length <> 2 Then Continue For
            Select Case arrParts(0).Trim
                Case "KeylengthFROM"
                    gintKeylengthFROM = CInt(arrParts(1))
                Case "KeylengthTO"
                    gintKeylengthTO = Math.Min(CInt(arrParts(1)), 8)
            End Select
        Next
    End Sub

    '=== Users window list (frmUsers.dgvUsers: one Name column, the row Tag holds RedBr; the two search boxes hold
    '    the names and IDs shown) and its filter
    Friend Sub subResetUsersFilter()
        stUsersFilter = New stUsersFilterValues With {.strAccessLevelName = "", .strDepartmentName = "", .strUserName = "",
                                                      .dateValidStartDate = Today, .dateValidityEndDate = Today}
    End Sub

    Friend Sub subLoadUsers()
        Dim listFilter As New List(Of String)
        With stUsersFilter
            If .blnAccessLevel Then listFilter.Add("AccessLevel = " & .intAccessLevel)
            If .blnDepartment Then listFilter.Add("Department = " & .intDepartment)
            If .blnUserName Then listFilter.Add("Name LIKE '%" & .strUserName.Replace("'", "''").Replace("[", "[[]").Replace("%", "[%]").Replace("*", "[*]") & "%'")
            If .blnValidityStartFilter Then listFilter.Add("Start " & If(.blnValidityStartAfter, ">=", "<=") & " #" & .dateValidStartDate.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#")
            If .blnValidityEndFilter Then listFilter.Add("Stop " & If(.blnValidityEndAfter, ">=", "<=") & " #" & .dateValidityEndDate.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#")
        End With
        With frmUsers
            .dgvUsers.Rows.Clear()
            .cboxSearch.Items.Clear()
            .cboxSearchByID.Items.Clear()
            For Each dr As DataRow In gdtUsers.Select(String.Join(" AND ", listFilter), "Name")
                ' the Tag before the row is added: adding the first row enters its cell, and dgvUsers_CellEnter reads it
                Dim dgvRow As New DataGridViewRow With {.Tag = dr("RedBr")}
                dgvRow.CreateCells(.dgvUsers, dr("Name").ToString)
                .dgvUsers.Rows.Add(dgvRow)
                .cboxSearch.Items.Add(dr("Name").ToString)
                .cboxSearchByID.Items.Add(dr("ID").ToString)
            Next
        End With
    End Sub

End Module
