' STAND-IN for the .NET wrapper of FTDI's D2XX driver (FTD2XX_NET.FTDI) and, behind it, the
' engine controller. Neither is the real thing: this wrapper talks to no USB device or driver, it
' has only the members brateLor calls (from src/frmCom.vb and src/frmUsbConfig.vb), written from
' those calls, and every call goes to the one stand-in controller in StandInController.vb, in the
' same process.
'
' The stand-in has one device, at location StandInController.LocationId (index 0). Every FTDI
' instance sees that same device; whether it is open is kept per instance. Calls that need an
' open device return FT_DEVICE_NOT_OPENED otherwise. Write hands its bytes to the controller,
' which queues its answer at once; Read never waits and returns what is queued, up to the count
' asked for (as a real read that timed out would). Purge of TX has nothing to drop, since every
' write was delivered at once.

Namespace FTD2XX_NET

    Public Class FTDI

        Public Enum FT_STATUS
            FT_OK = 0
            FT_DEVICE_NOT_FOUND = 2
            FT_DEVICE_NOT_OPENED = 3
            FT_IO_ERROR = 4
            FT_INVALID_PARAMETER = 6
        End Enum

        <Flags>
        Public Enum FT_PURGE
            FT_PURGE_RX = 1
            FT_PURGE_TX = 2
        End Enum

        ''' <summary>One entry of GetDeviceList.</summary>
        Public Class FT_DEVICE_INFO_NODE
            Public Description As String = ""
            Public SerialNumber As String = ""
            Public LocId As UInteger
        End Class

        ''' <summary>
        ''' The EEPROM fields brateLor reads and writes. A new structure has empty strings, both
        ''' flags False and the IDs the stand-in device starts with.
        ''' </summary>
        Public Class FT_XSERIES_EEPROM_STRUCTURE
            Public Description As String = ""
            Public Manufacturer As String = ""
            Public ManufacturerID As String = ""
            Public SerialNumber As String = ""
            Public SerNumEnable As Boolean
            Public SelfPowered As Boolean
            Public VendorID As UShort = StandInController.DefaultVendorId
            Public ProductID As UShort = StandInController.DefaultProductId
        End Class

        Private ReadOnly device As StandInController = StandInController.Device
        Private opened As Boolean

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return opened
            End Get
        End Property

        ' ---- Finding and opening the device ----

        Public Function GetNumberOfDevices(ByRef devcount As UInteger) As FT_STATUS
            devcount = 1
            Return FT_STATUS.FT_OK
        End Function

        ''' <summary>Fills entry 0 with the device's description, serial number and location.</summary>
        Public Function GetDeviceList(ByVal devicelist As FT_DEVICE_INFO_NODE()) As FT_STATUS
            If devicelist Is Nothing OrElse devicelist.Length < 1 Then Return FT_STATUS.FT_INVALID_PARAMETER
            Dim ee As New FT_XSERIES_EEPROM_STRUCTURE
            device.ReadEeprom(ee)
            devicelist(0) = New FT_DEVICE_INFO_NODE With {
                .Description = ee.Description,
                .SerialNumber = ee.SerialNumber,
                .LocId = StandInController.LocationId}
            Return FT_STATUS.FT_OK
        End Function

        Public Function OpenByLocation(ByVal location As UInteger) As FT_STATUS
            If location <> StandInController.LocationId Then Return FT_STATUS.FT_DEVICE_NOT_FOUND
            opened = True
            Return FT_STATUS.FT_OK
        End Function

        Public Function OpenByIndex(ByVal index As UInteger) As FT_STATUS
            If index <> 0 Then Return FT_STATUS.FT_DEVICE_NOT_FOUND
            opened = True
            Return FT_STATUS.FT_OK
        End Function

        Public Function Close() As FT_STATUS
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            opened = False
            Return FT_STATUS.FT_OK
        End Function

        ' ---- Port settings: accepted and not kept ----

        Public Function SetLatency(ByVal latency As Byte) As FT_STATUS
            Return OpenStatus()
        End Function

        Public Function SetTimeouts(ByVal readTimeout As UInteger, ByVal writeTimeout As UInteger) As FT_STATUS
            Return OpenStatus()
        End Function

        Public Function SetFlowControl(ByVal flowControl As UShort, ByVal xon As Byte, ByVal xoff As Byte) As FT_STATUS
            Return OpenStatus()
        End Function

        Public Function SetBaudRate(ByVal baudRate As UInteger) As FT_STATUS
            Return OpenStatus()
        End Function

        Public Function SetDataCharacteristics(ByVal dataBits As Byte, ByVal stopBits As Byte, ByVal parity As Byte) As FT_STATUS
            Return OpenStatus()
        End Function

        ' ---- Serial data ----

        Public Function Write(ByVal dataBuffer As Byte(), ByVal numBytesToWrite As UInteger, ByRef numBytesWritten As UInteger) As FT_STATUS
            numBytesWritten = 0
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            If dataBuffer Is Nothing Then Return FT_STATUS.FT_INVALID_PARAMETER
            Dim count As Integer = CInt(Math.Min(CLng(numBytesToWrite), dataBuffer.Length))
            device.Receive(dataBuffer, count)
            numBytesWritten = CUInt(count)
            Return FT_STATUS.FT_OK
        End Function

        Public Function Read(ByVal dataBuffer As Byte(), ByVal numBytesToRead As UInteger, ByRef numBytesRead As UInteger) As FT_STATUS
            numBytesRead = 0
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            If dataBuffer Is Nothing Then Return FT_STATUS.FT_INVALID_PARAMETER
            Dim count As Integer = CInt(Math.Min(CLng(numBytesToRead), dataBuffer.Length))
            numBytesRead = CUInt(device.Send(dataBuffer, count))
            Return FT_STATUS.FT_OK
        End Function

        Public Function GetRxBytesAvailable(ByRef RxQueue As UInteger) As FT_STATUS
            RxQueue = 0
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            RxQueue = CUInt(device.Waiting)
            Return FT_STATUS.FT_OK
        End Function

        Public Function Purge(ByVal purgemask As FT_PURGE) As FT_STATUS
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            If (purgemask And FT_PURGE.FT_PURGE_RX) <> 0 Then device.DropWaiting()
            Return FT_STATUS.FT_OK
        End Function

        ' ---- EEPROM ----

        Public Function ReadXSeriesEEPROM(ByVal ee232x As FT_XSERIES_EEPROM_STRUCTURE) As FT_STATUS
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            If ee232x Is Nothing Then Return FT_STATUS.FT_INVALID_PARAMETER
            device.ReadEeprom(ee232x)
            Return FT_STATUS.FT_OK
        End Function

        ''' <summary>Stores the fields; a string too long for its place is refused with nothing written.</summary>
        Public Function WriteXSeriesEEPROM(ByVal ee232x As FT_XSERIES_EEPROM_STRUCTURE) As FT_STATUS
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            If ee232x Is Nothing OrElse Not device.WriteEeprom(ee232x) Then Return FT_STATUS.FT_INVALID_PARAMETER
            Return FT_STATUS.FT_OK
        End Function

        ''' <summary>Reads one 16-bit word of the EEPROM image; the address counts words.</summary>
        Public Function ReadEEPROMLocation(ByVal Address As UInteger, ByRef EEValue As UShort) As FT_STATUS
            EEValue = 0
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            If Not device.ReadEepromWord(Address, EEValue) Then Return FT_STATUS.FT_INVALID_PARAMETER
            Return FT_STATUS.FT_OK
        End Function

        Public Function EEUserAreaSize(ByRef UASize As UInteger) As FT_STATUS
            UASize = 0
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            UASize = CUInt(StandInController.UserAreaSize)
            Return FT_STATUS.FT_OK
        End Function

        ''' <summary>Reads as much of the user area as the buffer holds.</summary>
        Public Function EEReadUserArea(ByVal UserAreaDataBuffer As Byte(), ByRef numBytesRead As UInteger) As FT_STATUS
            numBytesRead = 0
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            If UserAreaDataBuffer Is Nothing Then Return FT_STATUS.FT_INVALID_PARAMETER
            numBytesRead = CUInt(device.ReadUserArea(UserAreaDataBuffer))
            Return FT_STATUS.FT_OK
        End Function

        ''' <summary>Writes the bytes at the start of the user area; more than it holds is refused.</summary>
        Public Function EEWriteUserArea(ByVal UserAreaDataBuffer As Byte()) As FT_STATUS
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            If UserAreaDataBuffer Is Nothing OrElse Not device.WriteUserArea(UserAreaDataBuffer) Then Return FT_STATUS.FT_INVALID_PARAMETER
            Return FT_STATUS.FT_OK
        End Function

        ' ---- Reset ----

        ''' <summary>Resets the USB side: the receive queue is emptied. The controller keeps its state.</summary>
        Public Function ResetDevice() As FT_STATUS
            If Not opened Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            device.DropWaiting()
            Return FT_STATUS.FT_OK
        End Function

        ''' <summary>Succeeds when the IDs are those in the device's EEPROM; needs no open device.</summary>
        Public Function Reload(ByVal VendorID As UShort, ByVal ProductID As UShort) As FT_STATUS
            Dim ee As New FT_XSERIES_EEPROM_STRUCTURE
            device.ReadEeprom(ee)
            If VendorID <> ee.VendorID OrElse ProductID <> ee.ProductID Then Return FT_STATUS.FT_DEVICE_NOT_FOUND
            Return FT_STATUS.FT_OK
        End Function

        Private Function OpenStatus() As FT_STATUS
            If opened Then Return FT_STATUS.FT_OK
            Return FT_STATUS.FT_DEVICE_NOT_OPENED
        End Function

    End Class

End Namespace
