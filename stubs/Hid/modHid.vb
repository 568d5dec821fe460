' Stands in for the Windows HID API (hid.dll, setupapi, kernel32 CreateFile) and the wrapper classes around it
' that frmUsers calls to reach the USB desk card reader: only the members called. Plain: no HID device is
' attached, so the search finds none and no handle opens.
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices

Friend Module modHidApi

    ' {4D1E55B2-F16F-11CF-88CB-001111000030}: the HID device interface class
    Friend Sub HidD_GetHidGuid(ByRef HidGuid As Guid)
        HidGuid = New Guid("4D1E55B2-F16F-11CF-88CB-001111000030")
    End Sub

    Friend Function HidD_GetAttributes(ByVal HidDeviceObject As SafeFileHandle, ByRef Attributes As modHid.HIDD_ATTRIBUTES) As Boolean
        Return False
    End Function

End Module

Friend Class HID_FileIO
    Friend Shared Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As UInt32, ByVal dwShareMode As Int32, ByVal lpSecurityAttributes As IntPtr,
                                      ByVal dwCreationDisposition As Int32, ByVal dwFlagsAndAttributes As Int32, ByVal hTemplateFile As Int32) As SafeFileHandle
        Return New SafeFileHandle(New IntPtr(-1), True)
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

    Friend Function GetDeviceCapabilities(ByVal hidHandle As SafeFileHandle) As HIDP_CAPS
        Return Capabilities
    End Function

    ' usage page and usage, e.g. "FF00 0001"
    Friend Function GetHidUsage(ByVal MyCapabilities As HIDP_CAPS) As String
        Return Hex(MyCapabilities.UsagePage).PadLeft(4, "0"c) & " " & Hex(MyCapabilities.Usage).PadLeft(4, "0"c)
    End Function

    Friend Function FlushQueue(ByVal hidHandle As SafeFileHandle) As Boolean
        Return Not hidHandle.IsInvalid
    End Function

End Class

Friend Class modHIDDeviceManagement

    ' True when the device-change message names the device at mydevicePathName
    Friend Function DeviceNameMatch(ByVal m As Message, ByVal mydevicePathName As String) As Boolean
        Return False
    End Function

    Friend Function FindDeviceFromGuid(ByVal myGuid As Guid, ByRef devicePathName() As String) As Boolean
        Return False
    End Function

    Friend Function RegisterForDeviceNotifications(ByVal devicePathName As String, ByVal formHandle As IntPtr, ByVal classGuid As Guid, ByRef deviceNotificationHandle As IntPtr) As Boolean
        Return False
    End Function

    Friend Sub StopReceivingDeviceNotifications(ByVal deviceNotificationHandle As IntPtr)
        deviceNotificationHandle = IntPtr.Zero
    End Sub

End Class
