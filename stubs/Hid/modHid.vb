' Stands in for the Windows HID API (hid.dll, setupapi, kernel32 CreateFile/ReadFile/WriteFile) and the wrapper
' classes around it that frmUsers calls to reach the USB desk card reader: only the members called.
' The desk reader (VID 1240, PID 63895) is simulated in DeskReader below. It is plugged in while the file
' DeskReader.txt lies beside the exe; its lines (key=value, each optional) set it up and are read at every report:
'   Card=<card ID, decimal>      the card on the reader (none: no card)
'   CardType=<1 EM, 2 MIFARE, 4 HID, 8 AWID, 16 NXT>   default 2 (MIFARE Classic 1K, the card that holds fingers)
'   Product=<4 or 5>             the product code it reports (desktop reader types 4, 5), default 5
' A MIFARE card keeps the fingers written to it (slots 1 and 2) while the program runs; Format/Uninstall clear them.
' Reports (byte 0 report ID, 1 address, 2 length, 3 command, checksum at the length's index = low byte of the
' sum of bytes 1 to length-1). Replies: byte 2 is 36 (card ID), 54 (finger block), 255 (done), 180 (place the
' finger), or an error code: 1 no card of the asked type, 2 checksum wrong. An enrolment takes the finger 3 s
' after it starts (unless cancelled).
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices

Friend Module modHidApi

    ' {4D1E55B2-F16F-11CF-88CB-001111000030}: the HID device interface class
    Friend Sub HidD_GetHidGuid(ByRef HidGuid As Guid)
        HidGuid = New Guid("4D1E55B2-F16F-11CF-88CB-001111000030")
    End Sub

    Friend Function HidD_GetAttributes(ByVal HidDeviceObject As SafeFileHandle, ByRef Attributes As modHid.HIDD_ATTRIBUTES) As Boolean
        If HidDeviceObject.IsInvalid OrElse HidDeviceObject.IsClosed Then Return False
        Attributes.VendorID = DeskReader.VID
        Attributes.ProductID = DeskReader.PID
        Return True
    End Function

End Module

Friend Class HID_FileIO
    ' the desk reader's path opens (a handle that owns no OS handle); any other path does not
    Friend Shared Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As UInt32, ByVal dwShareMode As Int32, ByVal lpSecurityAttributes As IntPtr,
                                      ByVal dwCreationDisposition As Int32, ByVal dwFlagsAndAttributes As Int32, ByVal hTemplateFile As Int32) As SafeFileHandle
        If lpFileName = DeskReader.Path AndAlso DeskReader.fnPlugged() Then Return New SafeFileHandle(New IntPtr(1), False)
        Return New SafeFileHandle(New IntPtr(-1), False)
    End Function
End Class

Friend Class modHid

    <StructLayout(LayoutKind.Sequential)>
    Friend Structure HIDD_ATTRIBUTES
        Friend Size As Int32
        Friend VendorID As UInt16
        Friend ProductID As UInt16
        Friend VersionNumber As UInt16
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Friend Structure HIDP_CAPS
        Friend Usage As Int16
        Friend UsagePage As Int16
        Friend InputReportByteLength As Int16
        Friend OutputReportByteLength As Int16
        Friend FeatureReportByteLength As Int16
    End Structure

    Friend DeviceAttributes As HIDD_ATTRIBUTES
    Friend Capabilities As HIDP_CAPS

    ' vendor-defined usage page FF00, usage 1; reports of 64 bytes after the report ID
    Friend Function GetDeviceCapabilities(ByVal hidHandle As SafeFileHandle) As HIDP_CAPS
        Return New HIDP_CAPS With {.UsagePage = &HFF00S, .Usage = 1, .InputReportByteLength = 65, .OutputReportByteLength = 65}
    End Function

    ' usage page and usage, e.g. "FF00 0001"
    Friend Function GetHidUsage(ByVal MyCapabilities As HIDP_CAPS) As String
        Return Hex(MyCapabilities.UsagePage).PadLeft(4, "0"c) & " " & Hex(MyCapabilities.Usage).PadLeft(4, "0"c)
    End Function

    ' drops the input reports waiting to be read
    Friend Function FlushQueue(ByVal hidHandle As SafeFileHandle) As Boolean
        If hidHandle.IsInvalid Then Return False
        SyncLock DeskReader.queueInput
            DeskReader.queueInput.Clear()
        End SyncLock
        Return True
    End Function

    Friend Class OutputReportViaInterruptTransfer
        Friend Function Write(ByVal outputReportBuffer() As Byte, ByVal writeHandle As SafeFileHandle) As Boolean
            If writeHandle Is Nothing OrElse writeHandle.IsInvalid OrElse writeHandle.IsClosed OrElse Not DeskReader.fnPlugged() Then Return False
            DeskReader.subReport(outputReportBuffer)
            Return True
        End Function
    End Class

    Friend Class InputReportViaInterruptTransfer
        ' waits for the reader's next input report (up to 30 s, as long as the reader waits for a finger)
        Friend Sub Read(ByVal hidHandle As SafeFileHandle, ByVal readHandle As SafeFileHandle, ByVal writeHandle As SafeFileHandle, ByRef myDeviceDetected As Boolean, ByRef inputReportBuffer() As Byte, ByRef success As Boolean)
            success = False
            If readHandle Is Nothing OrElse readHandle.IsInvalid Then Exit Sub
            Dim tEnd As Date = Now.AddSeconds(30)
            SyncLock DeskReader.queueInput
                Do While DeskReader.queueInput.Count = 0
                    If readHandle.IsClosed OrElse Now > tEnd Then Exit Sub
                    Threading.Monitor.Wait(DeskReader.queueInput, 100)
                Loop
                Dim arrReport() As Byte = DeskReader.queueInput.Dequeue
                Array.Copy(arrReport, inputReportBuffer, Math.Min(arrReport.Length, inputReportBuffer.Length))
            End SyncLock
            success = True
        End Sub
    End Class

End Class

Friend Class modHIDDeviceManagement

    ' True when the device-change message names the device at mydevicePathName (no such messages here)
    Friend Function DeviceNameMatch(ByVal m As Message, ByVal mydevicePathName As String) As Boolean
        Return False
    End Function

    Friend Function FindDeviceFromGuid(ByVal myGuid As Guid, ByRef devicePathName() As String) As Boolean
        If Not DeskReader.fnPlugged() Then Return False
        devicePathName(0) = DeskReader.Path
        Return True
    End Function

    Friend Function RegisterForDeviceNotifications(ByVal devicePathName As String, ByVal formHandle As IntPtr, ByVal classGuid As Guid, ByRef deviceNotificationHandle As IntPtr) As Boolean
        deviceNotificationHandle = New IntPtr(1)
        Return True
    End Function

    Friend Sub StopReceivingDeviceNotifications(ByVal deviceNotificationHandle As IntPtr)
        deviceNotificationHandle = IntPtr.Zero
    End Sub

End Class

' The simulated desk reader: answers each output report with input reports, from the card DeskReader.txt puts on it.
Friend Class DeskReader
    Friend Const VID As UInt16 = 1240
    Friend Const PID As UInt16 = 63895
    Friend Const Path As String = "\\?\hid#vid_04d8&pid_f997#1&0000#{4d1e55b2-f16f-11cf-88cb-001111000030}"
    Friend Shared ReadOnly queueInput As New Queue(Of Byte())
    ' fingers written to each card: slot 1 and 2, 384 bytes each
    Friend Shared ReadOnly dicCards As New Dictionary(Of UInteger, Byte()())
    Private Shared arrTemplate(383) As Byte
    Private Shared intQuality As Byte
    Private Shared intEnrollment As Integer
    Private Shared ReadOnly rnd As New Random

    Private Shared Function fnFile() As String
        Return IO.Path.Combine(My.Application.Info.DirectoryPath, "DeskReader.txt")
    End Function

    Friend Shared Function fnPlugged() As Boolean
        Return IO.File.Exists(fnFile())
    End Function

    Private Shared Function fnSetting(ByVal strKey As String, ByVal strDefault As String) As String
        For Each strLine As String In IO.File.ReadAllLines(fnFile())
            If strLine.StartsWith(strKey & "=") AndAlso strLine.Length > strKey.Length + 1 Then Return strLine.Substring(strKey.Length + 1).Trim
        Next
        Return strDefault
    End Function

    Private Shared Sub subAnswer(ByVal bytAddress As Byte, ByVal bytCode As Byte, ByVal bytCommand As Byte, ParamArray arrData() As Byte)
        Dim arrReport(64) As Byte
        arrReport(1) = bytAddress : arrReport(2) = bytCode : arrReport(3) = bytCommand
        arrData.CopyTo(arrReport, 4)
        SyncLock queueInput
            queueInput.Enqueue(arrReport)
            Threading.Monitor.PulseAll(queueInput)
        End SyncLock
    End Sub

    Friend Shared Sub subReport(ByVal arrOut() As Byte)
        Dim bytCommand As Byte = arrOut(3), intLength As Integer = arrOut(2), intSum As Integer = 0
        For i As Integer = 1 To Math.Min(intLength, arrOut.Length) - 1 : intSum += arrOut(i) : Next
        If intLength >= arrOut.Length OrElse (intSum And 255) <> arrOut(intLength) Then subAnswer(arrOut(1), 2, bytCommand) : Exit Sub

        Dim strCard As String = fnSetting("Card", ""), bytType As Byte = CByte(fnSetting("CardType", "2"))
        Dim lngCard As UInteger = If(strCard = "", 0UI, CUInt(strCard))
        If strCard <> "" AndAlso bytType = 2 AndAlso Not dicCards.ContainsKey(lngCard) Then dicCards(lngCard) = {Nothing, New Byte(383) {}, New Byte(383) {}}
        ' the commands on the card: a card of the asked type (ID), a MIFARE card (fingers)
        Dim blnCard As Boolean = strCard <> "" AndAlso If(bytCommand = 7, (bytType And arrOut(4)) <> 0, bytType = 2)

        Select Case bytCommand
            Case 1 ' product code and firmware 2.10
                subAnswer(arrOut(1), 7, 1, CByte(fnSetting("Product", "5")), 2, 10)
            Case 7 ' card ID: type, UID length, MIFARE SAK, ID at 7 (at 11 for MIFARE)
                If Not blnCard Then subAnswer(arrOut(1), 1, 7) : Exit Sub
                Dim arrData(10) As Byte
                arrData(0) = bytType
                arrData(1) = If(bytType = 2, 4, 5)
                arrData(2) = If(bytType = 2, 8, 0)
                BitConverter.GetBytes(lngCard).CopyTo(arrData, If(bytType = 2, 7, 3))
                subAnswer(arrOut(1), 36, 7, arrData)
            Case 10 ' read a block of a finger slot
                If Not blnCard Then subAnswer(arrOut(1), 1, 10) : Exit Sub
                Dim arrData(49) As Byte
                arrData(0) = arrOut(4) : arrData(1) = arrOut(5)
                Array.Copy(dicCards(lngCard)(arrOut(4)), arrOut(5) * 48, arrData, 2, 48)
                subAnswer(arrOut(1), 54, 10, arrData)
            Case 9 ' write a block of a finger slot
                If Not blnCard Then subAnswer(arrOut(1), 1, 9) : Exit Sub
                Array.Copy(arrOut, 6, dicCards(lngCard)(arrOut(4)), arrOut(5) * 48, 48)
                subAnswer(arrOut(1), 255, 9)
            Case 14, 15 ' uninstall the finger application / format: the fingers are gone
                If Not blnCard Then subAnswer(arrOut(1), 1, bytCommand) : Exit Sub
                dicCards(lngCard) = {Nothing, New Byte(383) {}, New Byte(383) {}}
                subAnswer(arrOut(1), 255, bytCommand)
            Case 32 ' enrol: block 0 starts a scan (the finger comes 3 s later), the others send the scanned template
                If arrOut(5) = 0 Then
                    Dim intThis As Integer = Threading.Interlocked.Increment(intEnrollment)
                    subAnswer(arrOut(1), 180, 32)
                    Dim thr As New Threading.Thread(Sub()
                                                        Threading.Thread.Sleep(3000)
                                                        If intThis <> intEnrollment Then Exit Sub
                                                        subScanFinger()
                                                        subAnswer(1, 54, 32, fnBlock(0))
                                                    End Sub) With {.IsBackground = True}
                    thr.Start()
                Else
                    subAnswer(arrOut(1), 54, 32, fnBlock(arrOut(5)))
                End If
            Case 8 ' cancel: a scan under way is dropped
                Threading.Interlocked.Increment(intEnrollment)
                subAnswer(arrOut(1), 255, 8)
        End Select
    End Sub

    ' a finger on the sensor: a template (first byte &H45) and its quality
    Private Shared Sub subScanFinger()
        SyncLock rnd
            rnd.NextBytes(arrTemplate)
            arrTemplate(0) = &H45
            intQuality = CByte(rnd.Next(40, 100))
        End SyncLock
    End Sub

    Private Shared Function fnBlock(ByVal bytBlock As Byte) As Byte()
        Dim arrData(49) As Byte
        arrData(0) = intQuality : arrData(1) = bytBlock
        Array.Copy(arrTemplate, bytBlock * 48, arrData, 2, 48)
        Return arrData
    End Function

End Class
