' Stand-in for the door controllers ("portals") and the readers behind them, which the server
' drives over TCP with its frame protocol, and for the portals' UDP setup protocol.
' Start:  mono Portal.exe PORT SERIAL:TYPE [SERIAL:TYPE ...] [PORT SERIAL:TYPE ...]
' Each PORT is one portal listening on 127.0.0.1:PORT; the SERIAL:TYPE entries after it are its
' readers (serial up to nine digits, type = the reader's type code). The setup protocol answers on
' 127.0.0.1:8000. Frames: 33 | address(3) | length(2) | data | CRC(2) | 10, CRC and address by the
' server's own modFunkciiPortal.vb. Every reader keeps what it is sent (settings, key length,
' Wiegand format, user templates and key codes) and answers from that.
' Setup record (answer to "READ?" + password, 48 bytes): "READ:" | IP(4) | mask(4) | gateway(4) |
' TCP port(2, low first) | setup port(2) | password(8 digits) | name(19). A write is the same record
' with "WRITE" in place of "READ:"; the answer is "WRITE$" (taken) or "WRITE!" (refused).
Module modPortal

    Const intCapacity As Integer = 1900 'templates one reader holds
    Const SUCCESS As Byte = 97, NOT_FOUND As Byte = 105, MEM_FULL As Byte = 104

    Class clsReader
        Public Address() As Byte
        Public PCode As Byte
        Public VerMaj As Byte = 1, VerMin As Byte = 0
        Public Settings As New List(Of Byte)  'configure step 1: 81,16,0,40,0, key length, buzzer, mode, ...
        Public KeyLength, SecurityLevel, Sensitivity, ModuleLevel, ModuleSensitivity As Byte
        Public Timeout As Byte = 10
        Public Wiegand As New List(Of Byte)
        Public Templates As New List(Of KeyValuePair(Of UInteger, Byte()))
        Public KeyCodes As New Dictionary(Of UInteger, String)
        Public Calibrated As Boolean
        Public FirmwareHeader As New List(Of Byte)
        Public FirmwareRows As Integer
        Public Swipes As Integer
    End Class

    Class clsPortal
        Public Port As Integer
        Public Device As New clsReader With {.Address = {0, 250, 250}, .PCode = 1}
        Public Readers As New List(Of clsReader)
    End Class

    Private listPortals As New List(Of clsPortal)
    Private arrSetup() As Byte

    Sub Main(ByVal args() As String)
        For Each strArg As String In args
            If strArg.Contains(":") Then
                Dim parts() As String = strArg.Split(":"c)
                listPortals.Last.Readers.Add(New clsReader With {.Address = fnCalAddress(parts(0)), .PCode = CByte(parts(1))})
            Else
                listPortals.Add(New clsPortal With {.Port = CInt(strArg)})
            End If
        Next
        If listPortals.Count = 0 Then
            subLog("usage: Portal.exe PORT SERIAL:TYPE [SERIAL:TYPE ...] [PORT ...]")
            Return
        End If
        For Each p As clsPortal In listPortals
            Dim listener As New TcpListener(IPAddress.Loopback, p.Port)
            listener.Start()
            subLog("portal on 127.0.0.1:" & p.Port & ", readers " & String.Join(" ", p.Readers.Select(Function(r) fnBytesArrayToSerial(r.Address(0), r.Address(1), r.Address(2)) & ":" & r.PCode)))
            Dim t As New Thread(Sub() subAccept(p, listener)) With {.IsBackground = True}
            t.Start()
        Next
        subSetup()
    End Sub

    'the output is only a log: a closed output stream does not stop the portals
    Private Sub subLog(ByVal strLine As String)
        Try
            Console.WriteLine(strLine)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub subAccept(ByVal p As clsPortal, ByVal listener As TcpListener)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            subLog(p.Port & ": server connected")
            Dim t As New Thread(Sub() subConnection(p, client)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    'one server connection: frames in, answers out; answers a reader gives later (a swiped finger,
    'the end of a firmware load) wait in listPush until their time
    Private Sub subConnection(ByVal p As clsPortal, ByVal client As TcpClient)
        Dim stream As NetworkStream = client.GetStream
        Dim listIn As New List(Of Byte)
        Dim listPush As New List(Of KeyValuePair(Of Date, Byte()))
        Dim arrRead(4095) As Byte
        Try
            Do
                If client.Available > 0 Then
                    Dim n As Integer = stream.Read(arrRead, 0, arrRead.Length)
                    listIn.AddRange(arrRead.Take(n))
                    subTakeFrames(p, listIn, stream, listPush)
                ElseIf client.Client.Poll(0, SelectMode.SelectRead) Then
                    Exit Do 'closed by the server
                ElseIf listPush.Count > 0 AndAlso listPush(0).Key <= Now Then
                    stream.Write(listPush(0).Value, 0, listPush(0).Value.Length)
                    listPush.RemoveAt(0)
                Else
                    Thread.Sleep(5)
                End If
            Loop
        Catch ex As Exception
        End Try
        client.Close()
        subLog(p.Port & ": server disconnected")
    End Sub

    Private Sub subTakeFrames(ByVal p As clsPortal, ByVal listIn As List(Of Byte), ByVal stream As NetworkStream, ByVal listPush As List(Of KeyValuePair(Of Date, Byte())))
        Do While listIn.Count > 0
            If listIn(0) = 33 Then
                Dim intEnd As Integer = fnFrameEnd(listIn)
                If intEnd < 0 Then
                    If listIn.Count < 600 Then Exit Do 'not all here yet
                    listIn.RemoveAt(0)
                Else
                    Dim listFrame As List(Of Byte) = listIn.GetRange(0, intEnd + 1)
                    listIn.RemoveRange(0, intEnd + 1)
                    Dim arrAnswer() As Byte
                    SyncLock listPortals
                        arrAnswer = fnAnswer(p, listFrame, listPush)
                    End SyncLock
                    If arrAnswer IsNot Nothing Then stream.Write(arrAnswer, 0, arrAnswer.Length)
                End If
            ElseIf listIn(0) = 0 AndAlso listIn.Count >= 4 Then
                listIn.RemoveRange(0, 4) 'a poll (0, address): what is pending is pushed anyway
            ElseIf listIn(0) = 0 Then
                Exit Do
            Else
                listIn.RemoveAt(0)
            End If
        Loop
    End Sub

    'index of the closing 10: where the length field says, else the first 10 after a valid CRC
    '(the biometry login and Wiegand frames carry more or less data than their length fields say)
    Private Function fnFrameEnd(ByVal listIn As List(Of Byte)) As Integer
        If listIn.Count < 9 Then Return -1
        Dim k As Integer = 8 + listIn(4) + listIn(5) * 256
        If k < listIn.Count AndAlso listIn(k) = 10 AndAlso fnCheck_CRC_List_Reader(listIn.GetRange(1, k - 1)) Then Return k
        For k = 8 To listIn.Count - 1
            If listIn(k) = 10 AndAlso fnCheck_CRC_List_Reader(listIn.GetRange(1, k - 1)) Then Return k
        Next
        Return -1
    End Function

    Private Function fnStatus(ByVal arrAddress() As Byte, ByVal bytStatus As Byte) As Byte()
        Return {33, arrAddress(0), arrAddress(1), arrAddress(2), bytStatus, 10}
    End Function

    Private Function fnFrame(ByVal arrAddress() As Byte, ByVal listData As List(Of Byte)) As Byte()
        Dim listOut As New List(Of Byte)(arrAddress)
        listOut.Add(CByte(listData.Count And &HFF))
        listOut.Add(CByte(listData.Count >> 8))
        listOut.AddRange(listData)
        listOut.AddRange(fnCRC_EWS(listOut))
        listOut.Insert(0, 33)
        listOut.Add(10)
        Return listOut.ToArray
    End Function

    Private Function fnAnswer(ByVal p As clsPortal, ByVal listFrame As List(Of Byte), ByVal listPush As List(Of KeyValuePair(Of Date, Byte()))) As Byte()
        Dim arrAddress() As Byte = listFrame.GetRange(1, 3).ToArray
        Dim d As List(Of Byte) = listFrame.GetRange(6, listFrame.Count - 9)
        If d.Count = 0 Then Return Nothing
        subLog(p.Port & ": " & fnBytesArrayToSerial(arrAddress(0), arrAddress(1), arrAddress(2)) & " command " & d(0))
        If arrAddress.SequenceEqual({CByte(21), CByte(65), CByte(128)}) Then Return Nothing 'beacon
        If arrAddress.SequenceEqual({CByte(0), CByte(242), CByte(242)}) Then
            'device search: every reader's version frame
            Return p.Readers.SelectMany(Function(r) fnFrame(r.Address, New List(Of Byte) From {20, r.PCode, r.VerMaj, r.VerMin})).ToArray
        End If
        Dim rd As clsReader = If(arrAddress.SequenceEqual(p.Device.Address), p.Device, p.Readers.Find(Function(r) r.Address.SequenceEqual(arrAddress)))
        If rd Is Nothing Then Return Nothing 'no such reader on this portal: silence
        Dim uintID As UInteger
        If d.Count >= 5 Then uintID = BitConverter.ToUInt32(d.ToArray, 1)
        Select Case d(0)
            Case 20 'version
                Return fnFrame(rd.Address, New List(Of Byte) From {20, rd.PCode, rd.VerMaj, rd.VerMin})
            Case 81 'write a setting: 81, what, 0, reference, 0, value...
                Select Case d(3)
                    Case 40 : rd.Settings = d : rd.KeyLength = d(5)
                    Case 16 : rd.KeyLength = d(5)
                    Case 62 : rd.SecurityLevel = d(5)
                    Case 47 : rd.Sensitivity = CByte(d(5) - 48)
                    Case &HBF : rd.Wiegand = d.GetRange(5, d.Count - 5)
                End Select
                Return fnStatus(rd.Address, 255)
            Case 80
                If d.Count = 5 Then 'read properties: 80,16,0,BF,0, mode, level, timeout, settings.., Wiegand at 31
                    Dim listProp As New List(Of Byte)(d)
                    listProp.Add(If(rd.Settings.Count > 7, rd.Settings(7), CByte(0)))
                    listProp.Add(rd.SecurityLevel)
                    listProp.Add(rd.Timeout)
                    listProp.AddRange(rd.Settings.Skip(5).Take(23))
                    Do While listProp.Count < 31 : listProp.Add(0) : Loop
                    listProp.AddRange(rd.Wiegand.Take(23))
                    Do While listProp.Count < 181 : listProp.Add(0) : Loop
                    Return fnFrame(rd.Address, listProp)
                End If
                rd.ModuleLevel = d(5) 'biometry login: level in the module
                Return fnFrame(rd.Address, fnModuleAnswer(d(0), 102, 0, 0, SUCCESS))
            Case 21 'a packet for the fingerprint module: 21, 64, command, param(4), size(4), flag, sum, 10
                Return fnFrame(rd.Address, fnModule(rd, d))
            Case 27 'DigitalPersona: take the user's ID (its old templates go)
                rd.Templates.RemoveAll(Function(t) t.Key = uintID)
                Return fnStatus(rd.Address, 255)
            Case 26
                If rd.Templates.Count >= intCapacity Then Return fnStatus(rd.Address, 254)
                rd.Templates.Add(New KeyValuePair(Of UInteger, Byte())(uintID, d.Skip(5).ToArray))
                Return fnStatus(rd.Address, 255)
            Case 28
                rd.Templates.Clear()
                Return fnStatus(rd.Address, 255)
            Case 29
                Dim arrN() As Byte = BitConverter.GetBytes(rd.Templates.Count)
                Return fnFrame(rd.Address, New List(Of Byte) From {29, arrN(0), arrN(1), arrN(2), 0})
            Case 70 'key code: 8 digits, ID
                rd.KeyCodes(BitConverter.ToUInt32(d.ToArray, 9)) = String.Join("", d.GetRange(1, 8))
                Return fnStatus(rd.Address, 255)
            Case 76
                Return fnStatus(rd.Address, If(rd.KeyCodes.Remove(uintID), CByte(255), CByte(254)))
            Case 77 'after delete all: the key codes go too
                rd.KeyCodes.Clear()
                Return fnStatus(rd.Address, 255)
            Case 79 'template by swipe: a finger comes a second later
                rd.Swipes += 1
                Dim rnd As New Random(BitConverter.ToInt32({rd.Address(0), rd.Address(1), rd.Address(2), 0}, 0) * 31 + rd.Swipes)
                Dim arrTpl(383) As Byte
                rnd.NextBytes(arrTpl)
                Dim bytQuality As Byte = CByte(40 + rnd.Next(60))
                If fnIsBiometryDigitalPersona(rd.PCode) Then
                    bytQuality = 201
                Else
                    arrTpl(0) = CByte(68 + rd.Swipes Mod 3)
                End If
                Dim listTpl As New List(Of Byte) From {79, bytQuality}
                listTpl.AddRange(arrTpl)
                listPush.Add(New KeyValuePair(Of Date, Byte())(Now.AddSeconds(1), fnFrame(rd.Address, listTpl)))
                Return fnStatus(rd.Address, 255)
            Case 100, 101 'firmware header, then 64-byte rows; a pause after the last one starts the init
                If d(0) = 100 Then
                    rd.FirmwareHeader = d.GetRange(1, d.Count - 1)
                    rd.FirmwareRows = 0
                Else
                    rd.FirmwareRows += 1
                End If
                listPush.Clear()
                listPush.Add(New KeyValuePair(Of Date, Byte())(Now.AddMilliseconds(300), fnStatus(rd.Address, 255)))
                listPush.Add(New KeyValuePair(Of Date, Byte())(Now.AddMilliseconds(1300), fnFrame(rd.Address, New List(Of Byte) From {102, CByte(rd.FirmwareRows And &HFF), CByte(rd.FirmwareRows >> 8)})))
                Return fnStatus(rd.Address, 255)
        End Select
        Return Nothing
    End Function

    Private Function fnModule(ByVal rd As clsReader, ByVal d As List(Of Byte)) As List(Of Byte)
        Dim uintParam As UInteger = BitConverter.ToUInt32(d.ToArray, 3)
        Dim uintSize As UInteger = 0
        Dim bytFlag As Byte = SUCCESS
        Select Case d(2)
            Case 1 'system parameter write (sensitivity)
                rd.ModuleSensitivity = CByte(d(7) - 48)
            Case 2 'calibrate
                rd.Calibrated = True
            Case 3 'enrolled count
                uintSize = CUInt(rd.Templates.Count)
            Case 7 'enroll a template for the ID
                If rd.Templates.Count >= intCapacity Then
                    bytFlag = MEM_FULL
                Else
                    rd.Templates.Add(New KeyValuePair(Of UInteger, Byte())(uintParam, d.GetRange(14, 384).ToArray))
                End If
            Case 22 'delete the ID's templates
                If rd.Templates.RemoveAll(Function(t) t.Key = uintParam) = 0 Then bytFlag = NOT_FOUND
            Case 23 'delete all
                rd.Templates.Clear()
            Case 26 'reset
                rd.Calibrated = False
        End Select
        Return fnModuleAnswer(d(0), d(2), uintParam, uintSize, bytFlag)
    End Function

    Private Function fnModuleAnswer(ByVal bytCommand As Byte, ByVal bytModule As Byte, ByVal uintParam As UInteger, ByVal uintSize As UInteger, ByVal bytFlag As Byte) As List(Of Byte)
        Dim listOut As New List(Of Byte) From {64, bytModule}
        listOut.AddRange(BitConverter.GetBytes(uintParam))
        listOut.AddRange(BitConverter.GetBytes(uintSize))
        listOut.Add(bytFlag)
        listOut.Add(CByte(listOut.Sum(Function(b) CInt(b)) Mod 256))
        listOut.Add(10)
        listOut.Insert(0, bytCommand)
        Return listOut
    End Function

    'UDP setup protocol on 127.0.0.1:8000
    Private Sub subSetup()
        Dim udp As UdpClient
        Try
            udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, 8000))
        Catch ex As Exception
            subLog("setup port 8000 in use: no setup protocol")
            Thread.Sleep(Timeout.Infinite)
            Return
        End Try
        Dim listSetup As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("READ:"))
        listSetup.AddRange({127, 0, 0, 1, 255, 0, 0, 0, 127, 0, 0, 1})
        listSetup.AddRange(BitConverter.GetBytes(CUShort(listPortals(0).Port)))
        listSetup.AddRange(BitConverter.GetBytes(CUShort(8000)))
        listSetup.AddRange(Text.Encoding.ASCII.GetBytes("00000000" & "Portal".PadRight(19)))
        arrSetup = listSetup.ToArray
        Do
            Dim ep As New IPEndPoint(IPAddress.Any, 0)
            Dim arrIn() As Byte = udp.Receive(ep)
            Dim strIn As String = Text.Encoding.ASCII.GetString(arrIn)
            Dim arrOut() As Byte = Nothing
            If strIn = "AYT??" Then
                arrOut = {127, 0, 0, 1, 2, 0, 0, 0, 0, 1}
            ElseIf strIn.StartsWith("READ?") Then
                If strIn.Substring(5) = Text.Encoding.ASCII.GetString(arrSetup, 21, 8) Then arrOut = arrSetup
            ElseIf strIn.StartsWith("WRITE") Then
                If arrIn.Length = arrSetup.Length Then
                    Array.Copy(arrIn, 5, arrSetup, 5, arrSetup.Length - 5)
                    arrOut = Text.Encoding.ASCII.GetBytes("WRITE$")
                Else
                    arrOut = Text.Encoding.ASCII.GetBytes("WRITE!")
                End If
            End If
            subLog("setup: " & strIn.Substring(0, Math.Min(5, strIn.Length)) & If(arrOut Is Nothing, " (no answer)", ""))
            If arrOut IsNot Nothing Then udp.Send(arrOut, arrOut.Length, ep)
        Loop
    End Sub

End Module
