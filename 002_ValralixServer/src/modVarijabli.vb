''' <summary>
''' Holds the server's shared state as module-level fields that the other modules read and write
''' directly: the database type and path, the portal and client lists, the TCP listeners and message
''' buffers, the session key and the table change dates. gstrDBType chooses the branch in each
''' database helper. garrTablesDate is indexed by position in garrTableNames, and subDatabaseUpdate
''' saves it to Tables.tmr.
''' </summary>
Module modVarijabli

    ''' <summary>
    ''' stPortal is a Structure, so an item read from glistPortals is a copy; a changed field must
    ''' be written back to the list.
    ''' </summary>
    Friend Structure stPortal
        Dim RedBr As Integer
        Dim strRedBr As String
        Dim Name As String
        Dim Com As String
        Dim Network As Boolean
        Dim IP As String
        Dim Port As String
        Dim ResponseTime As Integer
        Dim Connected As Boolean
        Dim TCP_Client As System.Net.Sockets.TcpClient
        Dim TCP_Stream As System.Net.Sockets.NetworkStream
        Dim LastSuccessfulCommunication As Long
    End Structure

    Friend Structure stClient
        Dim tcpclient As System.Net.Sockets.TcpClient
        Dim tcpclientLargeData As System.Net.Sockets.TcpClient
        Dim stream As System.Net.Sockets.NetworkStream
        Dim streamLargeData As System.Net.Sockets.NetworkStream
        Dim Operrator As Integer
        Dim OperatorName As String
        Dim PCName As String
        Dim ClientVersion As System.Version
        Dim thrdSendLargeDataToClient As System.Threading.Thread
    End Structure

    ''' <summary>
    ''' Only "Access" and "SQL" select a branch in the database helpers.
    ''' </summary>
    Friend gstrDBType As String = "Access"
    Friend gstrDatabasePath As String
    Friend gstrSoftwareTitle As String
    Friend gcolorTitle As Color
    Friend gstrDBSystemEvents As String
    Friend gblnKraj As Boolean

    Friend glistPortals As New List(Of stPortal)
    Friend glistClients As New List(Of stClient)
    Friend gstPortalNow As stPortal
    Friend gintPortal As Integer
    Friend gintPortalConfig As Integer
    Friend gstrPortalIP As String
    Friend gstrPortalName As String

    ''' <summary>
    ''' A tick is 100 ns, so 10,000,000 ticks make one second and 10,000 make one millisecond.
    ''' </summary>
    Friend Const glngSekundaTick As Long = 10000000
    Friend Const glngMiliSekundaTick As Long = 10000

    Friend gintPortEvents As Integer = 64321
    Friend gintPortLargeData As Integer = 64322
    Friend glist_TCPListeners As New List(Of System.Net.Sockets.TcpListener)
    Friend glist_TCPListeners_LargeData As New List(Of System.Net.Sockets.TcpListener)
    Friend glistMessageForClient As New List(Of Byte)
    Friend glistMessage As New List(Of Byte)
    Friend glistInData As New List(Of Byte)
    Friend glistThreadMessages As New List(Of Byte())
    Friend garrCommandFromClient() As Byte
    Friend gintClientWhoSentCommand_Operator As Integer

    'session key, handed to each client at login
    Friend AESKEY(15) As Byte
    Friend glistCOMPorts As New List(Of Byte)

    'the tables the clients load (index = table number of command 20) and their last change (OADate)
    Friend garrTableNames() As String = {"AccessLevels", "Department", "Operators", "Portals", "Readers", "Sistem", "Users", "Wiegand", "Events", "RType", "DesktopRType", "Users-IDs"}
    ''' <summary>
    ''' Seventeen slots (0 to 16), while subDatabaseUpdate only sets indices found in
    ''' garrTableNames, 0 to 11.
    ''' </summary>
    Friend garrTablesDate(16) As Double
    Friend strBackupRestoreFile As String
    Friend gdsReport As DataSet

End Module
