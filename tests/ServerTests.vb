Imports System.Net.Sockets
Imports Srv = Valralix_Server

' The server as it starts (Sistem and Operators from Database\BMSistem.accdb), with its hidden
' window (listeners and tmrPool) running on a thread of its own. The client ports are moved to
' free ones so that a running server does not clash.
Public Class ServerFixture

    ''' <summary>
    ''' Loads the server's settings and operators, then replaces both listening ports with free ones
    ''' before the server window is created, so its listeners use those ports.
    ''' </summary>
    Public Sub New()
        Srv.subStartupInitialization()
        Srv.subSetdaOperators()
        Srv.gintPortEvents = ServerProcessFixture.fnFreePort()
        Srv.gintPortLargeData = ServerProcessFixture.fnFreePort()
        ' The server window needs a message loop of its own, and Application.Run keeps this thread
        ' pumping it; IsBackground lets the test process exit without stopping the thread.
        Dim thrServer As New Threading.Thread(Sub()
                                                  Call New Srv.frmKomunikacija().Show()
                                                  Application.Run()
                                              End Sub)
        thrServer.IsBackground = True
        thrServer.Start()
        ' Waits up to ten seconds for a large-data listener to appear; after that the constructor
        ' returns anyway and the tests fail when they connect.
        Dim tEnd As Date = Now.AddSeconds(10)
        Do While Srv.glist_TCPListeners_LargeData.Count = 0 AndAlso Now < tEnd
            Threading.Thread.Sleep(50)
        Loop
    End Sub

End Class

' A TCP client on 127.0.0.1 speaking the client program's side of the protocol.
<Trait("Part", "Server")>
Public Class ServerTests
    Implements IClassFixture(Of ServerFixture)

    ''' <summary>
    ''' The version the client side sends at login and expects back, taken from the assembly that
    ''' holds frmMain.
    ''' </summary>
    Private ReadOnly verServer As Version = GetType(Srv.frmMain).Assembly.GetName.Version

    ''' <summary>
    ''' Empty: the fixture parameter only makes xUnit start one server for all tests of the class.
    ''' </summary>
    Public Sub New(ByVal fixture As ServerFixture)
    End Sub

    ''' <summary>
    ''' NetworkStream.Read may return fewer bytes than asked for, so it is called until intCount
    ''' bytes are in, e.g. 3 and then 1 for a count of 4; a return of 0 means the peer closed and
    ''' raises EndOfStreamException.
    ''' </summary>
    Private Shared Function fnRead(ByVal stream As NetworkStream, ByVal intCount As Integer) As Byte()
        Dim arr(intCount - 1) As Byte
        Dim intRead As Integer = 0
        Do While intRead < intCount
            Dim n As Integer = stream.Read(arr, intRead, intCount - intRead)
            If n = 0 Then Throw New IO.EndOfStreamException
            intRead += n
        Loop
        Return arr
    End Function

    Private Shared Sub subSend(ByVal stream As NetworkStream, ByVal arrData() As Byte, ByVal arrKey() As Byte)
        ' fnCreateMessage builds the whole frame from the plain bytes and the key, so the markers
        ' and length are never written here.
        Dim arrFrame() As Byte = Srv.modFunkcii.fnCreateMessage(New List(Of Byte)(arrData), arrKey).ToArray
        stream.Write(arrFrame, 0, arrFrame.Length)
    End Sub

    ' one frame: 33 | Int32 length | cipher | 10, decrypted
    Private Shared Function fnReceive(ByVal stream As NetworkStream, ByVal arrKey() As Byte) As Byte()
        ' The timeout makes a missing reply fail the test instead of blocking it.
        stream.ReadTimeout = 15000
        Assert.Equal(33, stream.ReadByte)
        ' The four bytes after the start byte give the cipher's length, and exactly that many
        ' bytes are then read.
        Dim arrCipher() As Byte = fnRead(stream, BitConverter.ToInt32(fnRead(stream, 4), 0))
        Assert.Equal(10, stream.ReadByte)
        Return Srv.modFunkcii.fnDecrypt(arrCipher, arrKey)
    End Function

    ''' <summary>
    ''' Connects to the events port and sends the login under the predefined key; an intMajor of
    ''' zero or more replaces only the major version, so a version mismatch can be tried.
    ''' </summary>
    Private Function fnLogin(ByVal client As TcpClient, ByVal strName As String, ByVal strPassword As String, ByVal strPC As String, Optional ByVal intMajor As Integer = -1) As Byte()
        client.Connect("127.0.0.1", Srv.gintPortEvents)
        ' Name, password and PC name each follow as a length byte and their UTF-8 bytes, so each
        ' must be at most 255 bytes or CByte throws.
        Dim listLogin As New List(Of Byte) From {0, 28}
        For Each s As String In {strName, strPassword, strPC}
            Dim arr() As Byte = Text.Encoding.UTF8.GetBytes(s)
            listLogin.Add(CByte(arr.Length))
            listLogin.AddRange(arr)
        Next
        listLogin.AddRange({CByte(If(intMajor < 0, verServer.Major, intMajor)), CByte(verServer.Minor), CByte(verServer.Build), CByte(verServer.Revision)})
        ' An Int32 0 ends the message.
        listLogin.AddRange(BitConverter.GetBytes(0))
        subSend(client.GetStream, listLogin.ToArray, Srv.AES_KEY_Predefined)
        Return fnReceive(client.GetStream, Srv.AES_KEY_Predefined)
    End Function

    ''' <summary>
    ''' Logins and logouts register asynchronously, so the client list is polled every 20 ms for up
    ''' to ten seconds before the count is asserted.
    ''' </summary>
    Private Shared Sub subWaitForClients(ByVal intCount As Integer)
        Dim tEnd As Date = Now.AddSeconds(10)
        Do While Srv.glistClients.Count <> intCount AndAlso Now < tEnd
            Threading.Thread.Sleep(20)
        Loop
        Assert.Equal(intCount, Srv.glistClients.Count)
    End Sub

    ' login accepted, large-data channel joined, the Operators table asked for and read as the client reads it, logout
    <Fact>
    Public Sub AdminLogsInAndGetsTheOperatorsTable()
        Using client As New TcpClient, clientLD As New TcpClient
            Dim arrReply() As Byte = fnLogin(client, "Admin", "admin", "TestPC")
            Assert.Equal(New Byte() {0, 10}, arrReply.Take(2).ToArray)
            ' Bytes 2 to 17 of the reply are the session key for every later message, bytes 18 to
            ' 21 the large-data port and bytes 22 to 25 the server version.
            Dim arrKey() As Byte = arrReply.Skip(2).Take(16).ToArray
            Assert.Equal(Srv.gintPortLargeData, BitConverter.ToInt32(arrReply, 18))
            Assert.Equal(verServer, New Version(arrReply(22), arrReply(23), arrReply(24), arrReply(25)))
            ' After those 26 bytes come at least 8 bytes for each table name.
            Assert.True(arrReply.Length >= 26 + 8 * Srv.garrTableNames.Length)
            ' The server's client list gains the session only once this second connection is made.
            clientLD.Connect("127.0.0.1", Srv.gintPortLargeData)
            subWaitForClients(1)
            Assert.Equal("TestPC", Srv.glistClients(0).PCName)

            subSend(client.GetStream, {20, 2}, arrKey)
            ' The table request goes out on the events connection, but the table comes back on the
            ' large-data one.
            Dim arrTable() As Byte = fnReceive(clientLD.GetStream, arrKey)
            Assert.Equal(New Byte() {20, 2}, arrTable.Take(2).ToArray)
            ' frmKomunikacija.fnObrabotiDatatableRecieved of the client: length + 1 bytes from offset 6
            Dim intLength As Integer = BitConverter.ToInt32(arrTable, 2)
            ' A VB array's bound is its last index, so intLength + 1 bytes are copied from offset
            ' 6 and must fit; a 100-byte message allows intLength up to 93.
            Assert.True(intLength <= arrTable.Length - 7)
            Dim arrZaTabela(intLength) As Byte
            Array.ConstrainedCopy(arrTable, 6, arrZaTabela, 0, arrZaTabela.Length)
            Dim dt As DataTable = Srv.modFunkcii.fnDeSerializeAndDeCompressDATATABLE(arrZaTabela)
            Assert.Equal("admin", dt.Rows.Find(1)("Lozinka"))

            ' The logout message; the client list must then be empty.
            subSend(client.GetStream, {0, 56}, arrKey)
            subWaitForClients(0)
        End Using
    End Sub

    ' Access inserts return no row: callers look the new row up by name right after the update and read its RedBr
    <Fact>
    Public Sub NewRowGetsTheRedBrTheDatabaseGave()
        Dim strCopy As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.File.Copy(Srv.gstrDatabasePath & "BMSistem.accdb", strCopy)
        Dim strConnection As String = Srv.gaccConnection.ConnectionString
        Try
            ' Only the database file in the connection string is swapped for the copy, and Finally
            ' restores it, so the insert goes to the copy.
            Srv.gaccConnection.ConnectionString = strConnection.Replace(Srv.gstrDatabasePath & "BMSistem.accdb", strCopy)
            Srv.subSetdaAccessLevels()
            ' The new row is expected to get the number after the current maximum: a highest RedBr
            ' of 7 gives 8.
            Dim intMax As Integer = Srv.gdtAL.Compute("MAX(RedBr)", "")
            ' RedBr 0 is a placeholder; after subDatabaseUpdate the row in gdtAL must hold the
            ' number the database gave.
            Srv.gdtAL.Rows.Add(0, "New level", "")
            Srv.subDatabaseUpdate(Srv.gdtAL, Srv.gaccdaAccessLevels, Srv.gsqldaAccessLevels)
            Assert.Equal(intMax + 1, CInt(Srv.gdtAL.Select("Name = 'New level'").Single()("RedBr")))
        Finally
            Srv.gaccConnection.ConnectionString = strConnection
            IO.File.Delete(strCopy)
        End Try
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Using client As New TcpClient
            ' The password is compared with case: Admin instead of admin is refused with {0, 12},
            ' and no client is registered.
            Assert.Equal(New Byte() {0, 12}, fnLogin(client, "Admin", "Admin", "TestPC").Take(2).ToArray)
        End Using
        Assert.Empty(Srv.glistClients)
    End Sub

    <Fact>
    Public Sub OperatorLoggedInElsewhereIsRefused()
        Using client As New TcpClient, clientLD As New TcpClient, client2 As New TcpClient
            Dim arrReply() As Byte = fnLogin(client, "Admin", "admin", "FirstPC")
            clientLD.Connect("127.0.0.1", Srv.gintPortLargeData)
            subWaitForClients(1)
            ' While the first session is live, the same operator logging in from another PC gets
            ' {0, 11}.
            Assert.Equal(New Byte() {0, 11}, fnLogin(client2, "Admin", "admin", "SecondPC").Take(2).ToArray)
            subSend(client.GetStream, {0, 56}, arrReply.Skip(2).Take(16).ToArray)
            subWaitForClients(0)
        End Using
    End Sub

    <Fact>
    Public Sub OtherMajorVersionIsRefusedWithTheServerVersion()
        Using client As New TcpClient
            Dim arrReply() As Byte = fnLogin(client, "Admin", "admin", "TestPC", verServer.Major + 1)
            ' The refusal {0, 13} carries the server's own four version numbers in bytes 2 to 5.
            Assert.Equal(New Integer() {0, 13, verServer.Major, verServer.Minor, verServer.Build, verServer.Revision}, arrReply.Take(6).Select(Function(b) CInt(b)).ToArray)
        End Using
        Assert.Empty(Srv.glistClients)
    End Sub

End Class
