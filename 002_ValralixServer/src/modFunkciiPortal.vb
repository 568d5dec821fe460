' Frame check and reader address functions of the portal protocol. The portal stand-in
' (stubs/Portal) compiles this same file, so both sides agree byte for byte.
Partial Module modFunkcii

    ' CRC-16/CCITT-FALSE (polynomial &H1021, start &HFFFF, no reflection, no final XOR) over
    ' every byte given (the callers give address, length and data, without the leading 33
    ' and the trailing 10). Returned as two bytes, high byte first.
    Friend Function fnCRC_EWS(ByVal listData As List(Of Byte)) As Byte()
        Dim crc As Integer = &HFFFF
        For Each b As Byte In listData
            crc = crc Xor (CInt(b) << 8)
            For i As Integer = 1 To 8
                If (crc And &H8000) <> 0 Then
                    crc = ((crc << 1) Xor &H1021) And &HFFFF
                Else
                    crc = (crc << 1) And &HFFFF
                End If
            Next
        Next
        Return New Byte() {CByte(crc >> 8), CByte(crc And &HFF)}
    End Function

    ' A reply as the server keeps it (address, length, data, CRC): True when its last two bytes
    ' are fnCRC_EWS of the bytes before them.
    Friend Function fnCheck_CRC_List_Reader(ByVal listData As List(Of Byte)) As Boolean
        If listData.Count < 3 Then Return False
        Dim crc() As Byte = fnCRC_EWS(listData.GetRange(0, listData.Count - 2))
        Return crc(0) = listData(listData.Count - 2) AndAlso crc(1) = listData(listData.Count - 1)
    End Function

    ' A reader's serial (up to nine digits, dashes of the "00-00-00-000" mask allowed) is its
    ' address: the number as 24 bits, high byte first.
    Friend Function fnCalAddress(ByVal serial As String) As Byte()
        Dim value As Integer = CInt(Val(serial.Replace("-", ""))) And &HFFFFFF
        Return New Byte() {CByte(value >> 16), CByte((value >> 8) And &HFF), CByte(value And &HFF)}
    End Function

    ' The inverse of fnCalAddress: three address bytes, high first, as the nine-digit serial.
    Friend Function fnBytesArrayToSerial(ByVal b1 As Byte, ByVal b2 As Byte, ByVal b3 As Byte) As String
        Return ((CInt(b1) << 16) Or (CInt(b2) << 8) Or b3).ToString("000000000")
    End Function

End Module
