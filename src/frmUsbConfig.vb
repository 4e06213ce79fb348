' Walks an operator through setting up an FTDI USB device from a form: it lists the steps, finds
' and opens a device, writes its EEPROM and resets it. Each action works on the shared ftDevice
' handle and its last ftStatus, and later steps rely on earlier ones having opened the device. The
' Write EEprom button stays disabled until a device search finds at most one device. Output goes
' line by line to the txtResult box through myPrint.
Imports FTD2XX_NET
Imports FTD2XX_NET.FTDI


Public Class frmUsbConfig

    Public Sub New()

        InitializeComponent()
        ' The read button is hidden, so readEEprom is not reached from this form as built.
        btnReadEEprom.Visible = False

        Me.Text = "Maximizer 6 USB Config"

    End Sub

    Private Sub frmUsbConfig_Load(sender As Object, e As EventArgs) Handles Me.Load
        myCls()
        myPrint("1 - Find Devices")
        myPrint("2 - Write EEprom")
        myPrint("3 - Reset")
        myPrint("4 - Power Cycle Device and reload Maximizer to this screen")
        myPrint("5 - Find Devices (description should be Maximizer 6)")

        ' Writing is blocked until findDevicesMerge has run and judged the device count.
        WriteEEprom.Enabled = False
    End Sub

    Private Sub btnFindDevices_Click(sender As Object, e As EventArgs) Handles btnFindDevices.Click
        findDevicesMerge()
    End Sub

    Private Sub findDevicesMerge()
        Dim numDevices As UInteger
        ' Determine the number of FTDI devices connected to the machine
        ftStatus = ftDevice.GetNumberOfDevices(numDevices)

        ' Check status
        If (ftStatus = FT_STATUS.FT_OK) Then
            myPrint("Devices " + numDevices.ToString())

            ' Allocate storage for device info list
            ReDim ftList(numDevices - 1)

            ' Populate our device list
            ftStatus = ftDevice.GetDeviceList(ftList)

            ' If several descriptions contain "Maximizer", the last match wins, since deviceId is
            ' overwritten on each hit.
            If numDevices <> 0 Then
                For i As Integer = 0 To UBound(ftList)
                    If (ftList(i).Description.Contains("Maximizer")) Then
                        deviceId = ftList(i).LocId
                    End If
                    myPrint("Description " + ftList(i).Description)
                    myPrint("Serial Number " + ftList(i).SerialNumber)
                Next

            End If
        End If

        ' Example: 2 devices found gives a warning and keeps writing disabled. 0 or 1 enables it.
        ' That includes a failed count, which leaves numDevices at 0.
        If numDevices > 1 Then
            myPrint("---- Only Use This if one device is found.")
            WriteEEprom.Enabled = False
        Else
            WriteEEprom.Enabled = True

        End If
        ' The message after findTheEcu reflects whatever ftStatus that call leaves behind.
        If deviceId > 0 Then
            findTheEcu(False, True)
            If (ftStatus = FT_STATUS.FT_OK) Then
                myPrint("Device 1 - Open")
            Else
                myPrint("Open Fail")
            End If
        Else
            ' Open first device in our list
            If (ftStatus = FT_STATUS.FT_OK) Then
                ' Closing first avoids opening over a handle left open by an earlier search.
                If ftDevice.IsOpen Then ftDevice.Close()
                ftStatus = ftDevice.OpenByIndex(0)
                If (ftStatus = FT_STATUS.FT_OK) Then
                    myPrint("Device 1 - Open")
                Else
                    myPrint("Open Fail")
                End If
            Else
                myPrint("Open Fail")
            End If
        End If
    End Sub

    Private Sub myCls()
        ' Logic :Clear the Text field
        ' Args: None
        ' Rets: None
        txtResult.Text = ""
    End Sub
    ''' <summary>
    ''' Passing newLine False lets callers build one output line from several pieces, as the hex
    ''' dump in keepThis does.
    ''' </summary>
    Private Sub myPrint(text As String, Optional newLine As Boolean = True)
        ' Logic :Write text to the Text field
        ' Args: [IN] Text to be sent (as a String)
        ' Rets: None
        txtResult.AppendText(text)
        ' Check newline
        If (newLine = True) Then
            ' String takes CRLF
            txtResult.AppendText(vbCrLf)
        End If
    End Sub


    Private Sub readEEprom()
        ' The fields below are printed even when the read is skipped, so a bad status shows
        ' whatever ftData held before.
        If ftStatus = FT_STATUS.FT_OK Then
            ' Read EEPROM contents
            ftDevice.ReadXSeriesEEPROM(ftData)

        End If
        myPrint("------------------ Read EEPROM ------------------")
        myPrint("Description " + ftData.Description)
        myPrint("Manufacturer " + ftData.Manufacturer)
        myPrint("Serial Number " + ftData.SerialNumber)
        myPrint("Manufacturer ID " + ftData.ManufacturerID)
        myPrint("SelfPowered " + CStr(ftData.SelfPowered))
        myPrint("Serial Number Enabled " + CStr(ftData.SerNumEnable))
        myPrint("Product ID " + Hex(ftData.ProductID))
        myPrint("Vendor ID " + Hex(ftData.VendorID))
    End Sub




    ''' <summary>
    ''' Dumps the raw EEPROM, then overwrites the user area with a test pattern.
    ''' </summary>
    Private Sub keepThis()
        Dim EEData(100) As Byte

        Dim val As UShort
        Dim bytePair As Byte = 0

        ' read whole eeprom (& more)
        For k = 0 To 79
            If ftStatus = FT_STATUS.FT_OK Then
                ftStatus = ftDevice.ReadEEPROMLocation(k, val)
                myPrint(hex1(LowByteUI(val)) + hex1(HighByteUI(val)) + " ", False)
            End If
            bytePair = bytePair + 1
            If bytePair = 8 Then
                myPrint("")
                bytePair = 0
            End If
        Next


        Dim uAreaSz As UShort, numBytes As UShort
        If ftStatus = FT_STATUS.FT_OK Then
            ftStatus = ftDevice.EEUserAreaSize(uAreaSz)
            ' The buffer is sized to the user area the device reports before reading into it.
            ReDim EEData(uAreaSz - 1)
            myPrint("UAsize " & uAreaSz, True)

            ftStatus = ftDevice.EEReadUserArea(EEData, numBytes)
            myPrint("numBytes " & numBytes, True)

            For k = 0 To numBytes - 1
                myPrint(hex1(k) & " " & hex1(EEData(k)), True)
            Next

            ' Fills each byte with its own index. For a 10-byte area, that writes 00 through 09.
            For k = 0 To UBound(EEData)
                EEData(k) = k
            Next

            If ftStatus = FT_STATUS.FT_OK Then
                ftStatus = ftDevice.EEWriteUserArea(EEData)
                If ftStatus = FT_STATUS.FT_OK Then
                    myPrint("Write EEprom Success" & ftStatus.ToString(), True)
                Else
                    myPrint("Write EEprom Fail" & ftStatus.ToString(), True)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Pads to two hex digits: 10 gives "0A" and 200 gives "C8".
    ''' </summary>
    Function hex1(ByVal x As Byte) As String
        If x < 16 Then
            hex1 = "0" + Hex(x)
        Else
            hex1 = Hex(x)
        End If
    End Function

    ''' <summary>
    ''' &amp;H1234 gives &amp;H34.
    ''' </summary>
    Function LowByteUI(ByVal data As UInt16) As Byte
        LowByteUI = CByte(data And 255)
    End Function

    ''' <summary>
    ''' Integer division drops the low byte: &amp;H1234 gives &amp;H12.
    ''' </summary>
    Function HighByteUI(ByVal data As UInt16) As Byte
        HighByteUI = CByte(data \ 256)
    End Function

    Private Sub WriteEEprom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WriteEEprom.Click
        ' The write itself is delegated to frmCom, and only its True/False result is reported
        ' here.
        If frmCom.WriteEEprom() = True Then
            myPrint("Write Success")
        Else
            myPrint("Write Fail")
        End If
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' The usb device will stop functioning and must be reloaded.
        ' This will happen on the next screen.
        ftDevice.ResetDevice()
        ' Records that a raw reset was issued for code that runs after this screen.
        ft_raw_reset = True
        ' Reload uses the vendor and product IDs currently held in ftData. These are only
        ' refreshed when the EEPROM is read into it.
        ftStatus = ftDevice.Reload(ftData.VendorID, ftData.ProductID)
        If ftStatus = FT_STATUS.FT_OK Then
            myPrint("Reload" + ftStatus.ToString())
        Else
            myPrint("Reload Fail" + ftStatus.ToString())
        End If
    End Sub

End Class
