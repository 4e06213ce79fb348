' STAND-IN for the Windows HID API's hid.dll wrapper (Hid), used by src/usb.vb together with the
' setupapi.dll and kernel32.dll stand-ins in DeviceManagement.vb and FileIO.vb. It is NOT the real
' wrapper and calls no Windows API: it has only what usb.vb calls, written from those calls.
'
' A handle that FileIO.CreateFile opened on the stand-in display (StandInDisplay.vb) reports
' vendor &H4D8 and product &H3C, and 65-byte input and output reports (the report ID byte
' included). Any other handle fails HidD_GetAttributes and has no reports.

Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

Public Class Hid

    ''' <summary>The device's attributes. Size is set by the caller before HidD_GetAttributes.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure HIDD_ATTRIBUTES
        Public Size As Integer
        Public VendorID As UShort
        Public ProductID As UShort
    End Structure

    ''' <summary>The device's report lengths in bytes, the report ID byte included.</summary>
    Public Structure HIDP_CAPS
        Public InputReportByteLength As Short
        Public OutputReportByteLength As Short
    End Structure

    ' The GUID of the HID device interface class, which the stand-in display belongs to.
    Private Shared ReadOnly hidInterfaceGuid As New Guid("4d1e55b2-f16f-11cf-88cb-001111000030")

    Public DeviceAttributes As HIDD_ATTRIBUTES
    Public Capabilities As HIDP_CAPS

    ' Windows starts a HID device with 32 input report buffers.
    Private numberOfInputBuffersValue As Integer = 32

    ''' <summary>Gives the GUID of the HID device interface class.</summary>
    Public Shared Sub HidD_GetHidGuid(ByRef HidGuid As Guid)
        HidGuid = hidInterfaceGuid
    End Sub

    Friend Shared ReadOnly Property HidGuid As Guid
        Get
            Return hidInterfaceGuid
        End Get
    End Property

    ''' <summary>
    ''' Fills in the vendor and product IDs of the stand-in display and returns True for a handle
    ''' that FileIO.CreateFile opened on it; returns False, leaving Attributes as it was, for any
    ''' other handle.
    ''' </summary>
    Public Shared Function HidD_GetAttributes(HidDeviceObject As SafeFileHandle, ByRef Attributes As HIDD_ATTRIBUTES) As Boolean
        If Not FileIO.IsDisplayHandle(HidDeviceObject) Then Return False
        Attributes.VendorID = StandInDisplay.VendorId
        Attributes.ProductID = StandInDisplay.ProductId
        Return True
    End Function

    ''' <summary>The stand-in display's report lengths; zero lengths for any other handle.</summary>
    Public Function GetDeviceCapabilities(hidHandle As SafeFileHandle) As HIDP_CAPS
        Dim caps As New HIDP_CAPS()
        If FileIO.IsDisplayHandle(hidHandle) Then
            caps.InputReportByteLength = StandInDisplay.ReportLength
            caps.OutputReportByteLength = StandInDisplay.ReportLength
        End If
        Return caps
    End Function

    ''' <summary>Describes the device's top-level usage.</summary>
    Public Function GetHidUsage(MyCapabilities As HIDP_CAPS) As String
        Return "stand-in display (vendor-defined usage)"
    End Function

    ''' <summary>Gives the number of input report buffers, as last set (32 to begin with).</summary>
    Public Function GetNumberOfInputBuffers(hidDeviceObject As SafeFileHandle, ByRef numberOfInputBuffers As Integer) As Boolean
        If Not FileIO.IsDisplayHandle(hidDeviceObject) Then Return False
        numberOfInputBuffers = numberOfInputBuffersValue
        Return True
    End Function

    ''' <summary>Sets the number of input report buffers; at least 2, as on Windows.</summary>
    Public Function SetNumberOfInputBuffers(hidDeviceObject As SafeFileHandle, numberBuffers As Integer) As Boolean
        If Not FileIO.IsDisplayHandle(hidDeviceObject) OrElse numberBuffers < 2 Then Return False
        numberOfInputBuffersValue = numberBuffers
        Return True
    End Function

    ''' <summary>Discards any input reports waiting to be read on the handle.</summary>
    Public Function FlushQueue(hidHandle As SafeFileHandle) As Boolean
        If Not FileIO.IsDisplayHandle(hidHandle) Then Return False
        Return StandInDisplay.DiscardWaitingInput(hidHandle)
    End Function

End Class
