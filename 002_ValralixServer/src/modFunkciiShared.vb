' Compiled by the server (module modFunkcii) and by the client (module modFunkciiClient, CLIENT defined):
' the message frame and its AES, the DataTable/DataRow serialisers, the converters and the reader-type tests.
#If CLIENT Then
Partial Module modFunkciiClient
#Else
Partial Module modFunkcii
#End If

    'login key, the same on both sides; the session key (AESKEY) comes in the login reply
    Friend AES_KEY_Predefined() As Byte = {83, 17, 201, 66, 9, 148, 230, 71, 120, 5, 187, 42, 99, 214, 30, 161}

    'frame: 33 | Int32 length | AES cipher | 10
    Friend Function fnCreateMessage(ByVal listData As List(Of Byte), ByVal arrKey() As Byte) As List(Of Byte)
        Dim arrCipher() As Byte
        Using aes As New System.Security.Cryptography.RijndaelManaged With {.Key = arrKey, .IV = arrKey}
            arrCipher = aes.CreateEncryptor.TransformFinalBlock(listData.ToArray, 0, listData.Count)
        End Using
        Dim listMessage As New List(Of Byte)
        listMessage.Add(33)
        listMessage.AddRange(BitConverter.GetBytes(arrCipher.Length))
        listMessage.AddRange(arrCipher)
        listMessage.Add(10)
        Return listMessage
    End Function

    'the padding stays on the end of the result (at least one byte); readers go by their own lengths
    Friend Function fnDecrypt(ByVal arrCipher() As Byte, ByVal arrKey() As Byte) As Byte()
        Using aes As New System.Security.Cryptography.RijndaelManaged With {.Key = arrKey, .IV = arrKey, .Padding = System.Security.Cryptography.PaddingMode.None}
            Return aes.CreateDecryptor.TransformFinalBlock(arrCipher, 0, arrCipher.Length)
        End Using
    End Function

    'XML with schema, deflated, then one spare byte: readers may cut the last byte or add one
    Friend Function fnSerializeAndCompressDATATABLE(ByVal dt As DataTable) As Byte()
        If dt.TableName = "" Then dt.TableName = "Table"
        Using ms As New System.IO.MemoryStream
            Using zip As New System.IO.Compression.DeflateStream(ms, System.IO.Compression.CompressionMode.Compress, True)
                dt.WriteXml(zip, XmlWriteMode.WriteSchema)
            End Using
            ms.WriteByte(0)
            Return ms.ToArray
        End Using
    End Function

    Friend Function fnDeSerializeAndDeCompressDATATABLE(ByVal arrData() As Byte) As DataTable
        Try
            Dim dt As New DataTable
            Using zip As New System.IO.Compression.DeflateStream(New System.IO.MemoryStream(arrData), System.IO.Compression.CompressionMode.Decompress)
                dt.ReadXml(zip)
            End Using
            Return dt
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'only the columns that hold a value travel (name, value, name, value, ...)
    Friend Function fnSerializeAndCompressDATAROW(ByVal dr As DataRow) As Byte()
        Dim listValues As New List(Of Object)
        For Each dc As DataColumn In dr.Table.Columns
            If Not IsDBNull(dr(dc)) Then
                listValues.Add(dc.ColumnName)
                listValues.Add(dr(dc))
            End If
        Next
        Using ms As New System.IO.MemoryStream
            Using zip As New System.IO.Compression.DeflateStream(ms, System.IO.Compression.CompressionMode.Compress, True)
                Call New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(zip, listValues.ToArray)
            End Using
            Return ms.ToArray
        End Using
    End Function

    'a new (detached) row of the template; the columns not sent stay DBNull
    Friend Function fnDeSerializeAndDeCompressDATAROW(ByVal arrData() As Byte, ByVal dtTemplate As DataTable) As DataRow
        Try
            Dim arrValues() As Object
            Using zip As New System.IO.Compression.DeflateStream(New System.IO.MemoryStream(arrData), System.IO.Compression.CompressionMode.Decompress)
                arrValues = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(zip)
            End Using
            Dim dr As DataRow = dtTemplate.NewRow
            For i As Integer = 0 To arrValues.Length - 2 Step 2
                If dtTemplate.Columns.Contains(arrValues(i)) Then dr(arrValues(i)) = arrValues(i + 1)
            Next
            Return dr
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'copies the non-null columns of drNew into drOld; True when something changed
    Friend Function fnHasChangesInDATAROW_GetChanges(ByVal drOld As DataRow, ByVal drNew As DataRow) As Boolean
        Dim blnChanged As Boolean = False
        For Each dc As DataColumn In drNew.Table.Columns
            If Not IsDBNull(drNew(dc)) AndAlso drOld.Table.Columns.Contains(dc.ColumnName) AndAlso
               Not StructuralComparisons.StructuralEqualityComparer.Equals(drNew(dc), drOld(dc.ColumnName)) Then
                drOld(dc.ColumnName) = drNew(dc)
                blnChanged = True
            End If
        Next
        Return blnChanged
    End Function

    Friend Function ConvertStringToInt(ByVal s As String) As Integer
        Return CInt(s)
    End Function

    Friend Function ConvertStringToByte(ByVal s As String) As Byte
        Return CByte(s)
    End Function

    'reader types (Info.txt "Readers"): 16-20 and 36-40 keep users and fingers in the reader,
    '24-28 and 41-45 read the finger from the card; 36-45 have the DigitalPersona sensor
    Friend Function fnIsBiometryWithUsers(ByVal intType As Integer) As Boolean
        Select Case intType
            Case 16 To 20, 36 To 40
                Return True
        End Select
        Return False
    End Function

    Friend Function fnIsBiometryDigitalPersona(ByVal intType As Integer) As Boolean
        Return intType >= 36 AndAlso intType <= 45
    End Function

End Module
