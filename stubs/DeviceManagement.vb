' STAND-IN for the Windows HID API's setupapi.dll wrapper (DeviceManagement: device search and
' removal notifications), used by src/usb.vb together with the hid.dll and kernel32.dll
' stand-ins in Hid.vb and FileIO.vb. It is NOT the real wrapper and calls no Windows API: it has
' only what usb.vb calls, written from those calls.
'
' There is one device, the stand-in display (StandInDisplay.vb), which the first search starts.

Public Class DeviceManagement

    ''' <summary>
    ''' For the HID interface class GUID, starts the stand-in display (the first time in the
    ''' process), puts its device path in devicePathName(0) and returns True. Returns False for any
    ''' other GUID, or when the display cannot be started (the reason goes to standard error).
    ''' </summary>
    Public Function FindDeviceFromGuid(myGuid As Guid, ByRef devicePathName() As String) As Boolean
        If myGuid <> Hid.HidGuid Then Return False
        Dim path As String = StandInDisplay.Start()
        If path Is Nothing Then Return False
        If devicePathName Is Nothing OrElse devicePathName.Length = 0 Then ReDim devicePathName(0)
        devicePathName(0) = path
        Return True
    End Function

    ''' <summary>Always succeeds; no notification is ever sent.</summary>
    Public Function RegisterForDeviceNotifications(devicePathName As String, formHandle As IntPtr, classGuid As Guid,
                                                   ByRef deviceNotificationHandle As IntPtr) As Boolean
        deviceNotificationHandle = New IntPtr(1)
        Return True
    End Function

End Class
