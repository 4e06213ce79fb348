' Drives a USB-attached controller through the FTD2XX_NET driver wrapper. One-byte commands go out
' and fixed-length framed replies come back; their bytes are unpacked into the shared engineData
' and realTimeData records, or packed from them for writes. OpenUsbPort opens and configures the
' device, and findTheEcu sends the hello command and sets ecuOnline, ecuFoundFlag and the
' boot-mode flag; most read and write methods then test ecuOnline before going through
' sendReceiveEcuData. Framed replies start with "P","E" and end with the two sync bytes that
' checkSync tests, and configuration writes send a command, wait for a one-byte "Z" reply, and
' only then send the full frame with sendEcuData. Every method shares the module-level inputData
' and outputData buffers, so exchanges must not overlap, and a reply timeout clears ecuOnline,
' which later calls use to report a timeout or an offline state.
Imports FTD2XX_NET
Imports System.Threading
Imports Newtonsoft
Imports log4net

Module frmCom

    ''' <summary>
    ''' Single driver handle shared by every method here. OpenUsbPort closes and reopens it, and all
    ''' reads, writes, purges and EEPROM writes go through it, so only one device is talked to at a
    ''' time.
    ''' </summary>
    Public ftDevice As New FTDI
    ''' <summary>
    ''' Module-level status that OpenUsbPort, saveData and WriteEEprom store into. Several methods
    ''' declare a local ftStatus that shadows it, so their results never reach this field;
    ''' WriteEEprom writes only while this still holds FT_OK from the last stored call.
    ''' </summary>
    Public ftStatus As FTDI.FT_STATUS
    ''' <summary>
    ''' Filled by OpenUsbPort from the driver's device list and resized to the reported device count
    ''' on every open.
    ''' </summary>
    Public ftList() As FTDI.FT_DEVICE_INFO_NODE
    Public ftData As FTDI.FT_XSERIES_EEPROM_STRUCTURE
    ''' <summary>
    ''' Location id passed to OpenByLocation. It is reset to 0 on each open and then set to the
    ''' LocId of the last listed device whose description matches.
    ''' </summary>
    Public deviceId As Integer
    ''' <summary>
    ''' Shared 512-byte receive buffer. The write methods also build their outgoing frames here
    ''' after the "Z" acknowledgement, so any reply data held here is overwritten by a write. Every
    ''' frame length used in this module (up to 260) must stay within these 512 bytes.
    ''' </summary>
    Private inputData(511) As Byte
    ''' <summary>
    ''' Shared command buffer. Byte 0 carries the one-byte command code, and the short six- and
    ''' eight-byte frames of writeDiagnosticMode, manageTune and readFramArray are built here as
    ''' well.
    ''' </summary>
    Private outputData(511) As Byte

    ''' <summary>
    ''' Logger named after the module's own type, so its entries can be filtered by that name.
    ''' </summary>
    Private ReadOnly log As ILog = log4net.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Sends the hello command and waits for 16 bytes without decoding them. Its only lasting
    ''' effects come through sendReceiveEcuData, which clears ecuOnline and shows a message on a
    ''' timeout and purges the driver buffers after a read.
    ''' </summary>
    Public Sub checkForEcu()
        outputData(0) = INPUT_COMMAND_HELLO
        sendReceiveEcuData(outputData, 1, inputData, 16)
    End Sub
    ''' <summary>
    ''' Reconnects through findTheEcu without messages or a status-bar update, asks for the hello
    ''' reply again, and formats bytes 3 to 5 as a dotted version; for example, bytes 2, 1 and 7
    ''' give "2.1.7". When the controller is not found, is in boot mode, or byte 3 is 3 or less, it
    ''' returns "N/A" or "In Boot" instead. An exception sets UpdateErrorException and returns an
    ''' empty string.
    ''' </summary>
    Public Function getECUVersion() As String
        Dim outString As String
        Dim noVersionText As String

        Try
            noVersionText = "N/A"
            ' This is chosen before findTheEcu runs, so it reflects the boot flag left by the
            ' previous connection attempt.
            If ecuInBootModeFlag Then noVersionText = "In Boot"
            ' findTheEcu returns True once the port opens, even if the reply lacked the "PE"
            ' header, so ecuFoundFlag is tested as well.
            If findTheEcu(False, False) And ecuFoundFlag Then
                outputData(0) = INPUT_COMMAND_HELLO
                sendReceiveEcuData(outputData, 1, inputData, 16)
                ' This is a single-line If with an Else If chain. A byte 3 of 3 or less, or boot
                ' mode, gives the fallback text; otherwise bytes 3, 4 and 5 are joined with dots.
                If inputData(3) <= 3 Then outString = noVersionText Else If ecuInBootModeFlag Then outString = noVersionText Else outString = inputData(3).ToString & "." & inputData(4).ToString & "." & inputData(5).ToString
            Else
                outString = noVersionText
            End If

        Catch ex As Exception
            ' Records the failure in the shared error text for the caller to show. The GoTo skips
            ' the normal return, so an empty string comes back.
            UpdateErrorException = "Failed to read ECU version"
            GoTo myExit
        End Try

        Return outString
myExit:
        Return String.Empty
    End Function
    ''' <summary>
    ''' Clears ecuFoundFlag and ecuOnline, opens and configures the port, sends the hello command
    ''' and classifies the reply. A reply starting with "P","E" sets ecuFoundFlag; a third byte of
    ''' "E" means normal mode and the reply is decoded, while any other third byte means boot mode.
    ''' The return value says whether the port opened, not whether the controller answered, so
    ''' callers that need the device also check ecuFoundFlag. Without the USB driver loaded, it only
    ''' clears ecuOnline.
    ''' </summary>
    Public Function findTheEcu(Optional displayMessageFlag As Boolean = True, Optional updateStatusBar As Boolean = True) As Boolean
        Dim ack As Boolean
        ecuFoundFlag = False
        ecuOnline = False
        ack = False
        Dim replyLength As UInt16
        If usbDriverLoadedFlag Then
            ack = OpenUsbPort()
            If ack Then
                ' ecuOnline is set before the hello exchange so that sendReceiveEcuData can clear
                ' it on a timeout. The checks below then see the cleared flag and skip decoding.
                ecuOnline = True
                outputData(0) = INPUT_COMMAND_HELLO
                ' decodeHello uses the reply length to decide whether byte 14 is present.
                sendReceiveEcuData(outputData, 1, inputData, 16, replyLength)
            Else
                If usbDriverLoadedFlag Then
                    ' Returns before the status-bar update, so a failed open leaves the status bar
                    ' as it was.
                    If displayMessageFlag Then frmMain.myMsgBox("Controller Not Found.", myMsgBoxType.Critical)
                    Return False
                End If

            End If
            If ecuOnline Then
                ' The first two reply bytes form the "PE" header used by all framed replies. Any
                ' other header leaves ecuFoundFlag False while the method still returns True.
                If inputData(0) = AscW("P") And inputData(1) = AscW("E") Then
                    ecuFoundFlag = True
                    ' A third byte of "E" marks normal mode. Any other value is treated as boot
                    ' mode, where decodeHello is skipped and the version globals keep their
                    ' earlier values.
                    If inputData(2) = AscW("E") Then
                        ecuInBootModeFlag = False
                        log.Info("ECU found.")
                        Debug.WriteLine("ecuInBootModeFlag = False")
                        decodeHello(inputData, displayMessageFlag, replyLength)
                        outputData(0) = INPUT_COMMAND_COMM_VERSION


                    Else
                        ecuInBootModeFlag = True
                        Debug.WriteLine("ecuInBootModeFlag = True")
                        log.Info("ECU found in boot mode.")
                    End If
                End If
            End If
        Else
            ecuOnline = False
        End If
        If updateStatusBar Then frmMain.updateStatusBar()
        Return ack
    End Function
    ''' <summary>
    ''' Copies fields from the hello reply into shared version globals: the build date from bytes 6
    ''' to 8, the boot loader version from bytes 10 to 12, and the hardware revision from byte 13.
    ''' Byte 9 is not used. With the default dataLength of 16, the communication interface revision
    ''' is forced to 0, so a caller must pass the real reply length for byte 14 to be read.
    ''' </summary>
    Public Sub decodeHello(ByVal data() As Byte, ByVal displayMessageFlag As Boolean, Optional ByVal dataLength As UInt16 = 16)
        buildDate(0) = data(6)
        buildDate(1) = data(7)
        buildDate(2) = data(8)
        bootLoader(0) = data(10)
        bootLoader(1) = data(11)
        bootLoader(2) = data(12)
        hardwareRevLevel = data(13)
        ' For example, a 17-byte reply takes byte 14 as commInterfaceRevLevel, while a reply of
        ' exactly 16 bytes sets it to 0.
        If dataLength > 16 Then commInterfaceRevLevel = data(14) Else commInterfaceRevLevel = 00
        Debug.Print("Build Date " & buildDate(0) & "-" & buildDate(1) & "-" & buildDate(2))
        Debug.Print("BootLoaderVersion " & bootLoader(0) & "." & bootLoader(1) & "." & bootLoader(2))
        Debug.Print("HardwareRevLevel " & hardwareRevLevel)

        ' Only the success message is shown here; the not-found message comes from findTheEcu.
        If displayMessageFlag Then frmMain.myMsgBox("Controller Found.", myMsgBoxType.Ok)

    End Sub
    ''' <summary>
    ''' Closes any open handle, enumerates the devices the driver reports, and opens the one whose
    ''' description contains the expected name string, the same string WriteEEprom writes. It then
    ''' sets latency, timeouts, flow control, baud rate and framing, each step running only if the
    ''' previous one returned FT_OK. True is returned only when the whole chain succeeds; any
    ''' failure falls through to the function's default of False.
    ''' </summary>
    Public Function OpenUsbPort() As Boolean
        Dim numDevs As UInt32
        OpenUsbPort = False
        Debug.Print("OpenUsbPort " & ftDevice.IsOpen)
        ' Closing first lets this be called repeatedly, as findTheEcu does on every connection
        ' attempt.
        If ftDevice.IsOpen Then ftStatus = ftDevice.Close()
        ftStatus = ftDevice.GetNumberOfDevices(numDevs)
        If ftStatus = FTDI.FT_STATUS.FT_OK Then
            Debug.Print("devices " & numDevs.ToString)
            ReDim ftList(numDevs - 1)
            ftStatus = ftDevice.GetDeviceList(ftList)
            If numDevs <> 0 Then
                Dim i As UInteger
                deviceId = 0
                ' When several devices match, the last one in the list wins. With no match,
                ' deviceId stays 0 and location 0 is opened.
                For i = 0 To UBound(ftList)
                    Debug.Print(ftList(i).Description)
                    If ftList(i).Description.Contains("Maximizer 6") Then deviceId = ftList(i).LocId
                Next
            End If


            ftStatus = ftDevice.OpenByLocation(CUInt(deviceId))

            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                ' A 5 ms latency timer makes the driver hand short replies to the host within
                ' about 5 ms.
                ftStatus = ftDevice.SetLatency(5)
            End If
            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                ' Sets driver read and write timeouts of 2000 ms. saveData later changes these and
                ' leaves them at 1000 ms each.
                ftStatus = ftDevice.SetTimeouts(2000, 2000)
            End If
            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                ' Configures no flow control and 115200 baud, then 8 data bits with the library's
                ' one-stop-bit and no-parity values, both 0.
                ftStatus = ftDevice.SetFlowControl(0, 0, 0)
            End If
            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                ftStatus = ftDevice.SetBaudRate(115200)
            End If
            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
                ftStatus = ftDevice.SetDataCharacteristics(8, 0, 0)
            End If
            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then Return True
        End If
    End Function
    ''' <summary>
    ''' The request and response exchange behind most commands. It writes outDataLength bytes, then
    ''' polls the receive queue until at least expectedInDataLength bytes are waiting or about two
    ''' seconds pass. It then reads everything waiting into inData and purges both driver buffers. A
    ''' timeout clears ecuOnline, refreshes the status bar and shows "Communication Lost.";
    ''' readStage, readConfig and similar callers detect this by testing ecuOnline afterwards. The
    ''' return value is True only if the write succeeded and no timeout occurred; a failed read is
    ''' only logged.
    ''' </summary>
    Public Function sendReceiveEcuData(ByVal outData As Byte(), ByVal outDataLength As UInt32, ByRef inData As Byte(), ByVal expectedInDataLength As UInt32, Optional ByRef actualInDataLength As UInt32 = Nothing) As Boolean
        Dim numBytesAvailable As UInt32
        Dim numBytesWritten As UInt32
        Dim numBytesRead As UInt32
        Dim ack As Boolean
        Dim timeOutFlag As Boolean
        Dim ftStatus As FTDI.FT_STATUS
        timeOutFlag = False
        sendReceiveEcuData = False
        ' ack becomes True only on a successful write; the wait below runs either way.
        ftStatus = ftDevice.Write(outData, outDataLength, numBytesWritten)
        If ftStatus = FTDI.FT_STATUS.FT_OK Then
            ack = True
        Else
            log.Warn("FTDI failed to write data to Max6")
        End If

        numBytesAvailable = 0
        Dim startTime As DateTime
        startTime = Now()
        ' This is a busy loop with no sleep, so it occupies the calling thread until enough bytes
        ' arrive or DateDiff reports more than 2 seconds since startTime.
        While numBytesAvailable < expectedInDataLength And Not timeOutFlag
            ftDevice.GetRxBytesAvailable(numBytesAvailable)
            Dim currentTime As DateTime = Now()
            Dim diff As Long = DateDiff(DateInterval.Second, startTime, currentTime)
            If diff > 2 Then
                timeOutFlag = True
                log.Warn("FTDI Timeout on read of acknowledge byte from Max6 for command: " & CStr(outData(0)))
            End If
        End While
        If timeOutFlag Then
            ack = False
            ecuOnline = False
            frmMain.updateStatusBar()
            frmMain.myMsgBox("Communication Lost.", myMsgBoxType.Critical)
        Else
            ' Reads numBytesAvailable bytes, which can exceed expectedInDataLength, so inData
            ' receives everything that arrived. The purge then drops anything that came in after
            ' the read, so the next exchange starts with empty driver buffers.
            ftStatus = ftDevice.Read(inData, numBytesAvailable, numBytesRead)
            flushUsbBuffer()
            If ftStatus <> FTDI.FT_STATUS.FT_OK Then
                log.Warn("FTDI failed to read requested data from Max6")
            End If
        End If

        ' Reports the number of bytes actually read, which stays 0 on a timeout. findTheEcu passes
        ' this to decodeHello to tell a 16-byte hello reply from a longer one.
        If Not IsNothing(actualInDataLength) Then actualInDataLength = numBytesRead
        Return ack
    End Function
    ''' <summary>
    ''' Writes bytes without waiting for any reply, and serves as the second half of the write
    ''' handshakes. It returns True when the driver write reports FT_OK, even if fewer than length
    ''' bytes were written; that case is only printed to the debug output. Without the USB driver
    ''' loaded, it shows "FTD Error." and returns False.
    ''' </summary>
    Public Function sendEcuData(data() As Byte, ByVal length As UInt32) As Boolean
        If usbDriverLoadedFlag Then

            sendEcuData = False
            Dim writeCount As UInt32
            Dim ftStatus As FTDI.FT_STATUS
            ftStatus = ftDevice.Write(data, length, writeCount)
            If length <> writeCount Then Debug.Print("sendEcuData: Error  " & CStr(length) & " " & CStr(writeCount))
            If ftStatus = FTDI.FT_STATUS.FT_OK Then sendEcuData = True
        Else
            sendEcuData = False
            frmMain.myMsgBox("FTD Error.", myMsgBoxType.Critical)
        End If
    End Function
    ''' <summary>
    ''' Writes bytes after any waitForBytes call in progress has finished. While the flag is set, it
    ''' spins on Application.DoEvents, so other UI events, including timer ticks, run during the
    ''' wait. The flag is cleared only by waitForBytes itself.
    ''' </summary>
    Public Function sendEcuDataWaitDEL(data() As Byte, ByVal length As UInt32) As Boolean
        Dim writeCount As UInt32
        Dim ftStatus As FTDI.FT_STATUS
        sendEcuDataWaitDEL = False

        If waitForBytesFlag Then
            Debug.Print("Wait")
            While waitForBytesFlag
                Application.DoEvents()

            End While
            Debug.Print("Wait End")
        End If


        ftStatus = ftDevice.Write(data, length, writeCount)
        If ftStatus = FTDI.FT_STATUS.FT_OK Then sendEcuDataWaitDEL = True

    End Function
    ''' <summary>
    ''' Polls the receive queue up to 50 times, calling frmMain.DelayMs(1) between polls, and
    ''' returns True as soon as at least length bytes are waiting; it does not read them.
    ''' waitForBytesFlag is raised for the whole wait so that sendEcuDataWaitDEL holds back its
    ''' write. For example, length 1 with a byte already queued returns True on the first poll, with
    ''' no delay.
    ''' </summary>
    Public Function waitForBytes(ByVal length As UInt32) As Boolean
        Dim retry As Boolean
        Dim retryCount As Integer
        Dim bytesAvailable As UInt32
        waitForBytes = False
        retry = False
        retryCount = 0
        waitForBytesFlag = True

        While Not retry And retryCount < 50
            ftDevice.GetRxBytesAvailable(bytesAvailable)

            If bytesAvailable >= length Then
                retry = True
                waitForBytes = True
            Else
                retryCount += 1
                frmMain.DelayMs(1)
            End If
        End While
        waitForBytesFlag = False
    End Function
    ''' <summary>
    ''' Waits through waitForBytes and then reads exactly length bytes into data, returning True
    ''' only if all of them arrived. Timer3 is disabled for the duration and restored to its
    ''' previous Enabled state afterwards, so its Tick handler does not run during the wait.
    ''' </summary>
    Public Function getEcuData(data() As Byte, ByVal length As UInt32) As Boolean
        Dim ftStatus As FTDI.FT_STATUS
        Dim numBytesRead As UInt32
        Dim timer3State As Boolean
        timer3State = frmMain.Timer3.Enabled
        frmMain.Timer3.Enabled = False

        getEcuData = waitForBytes(length)
        If getEcuData Then
            ' No purge follows this read, unlike in sendReceiveEcuData, so bytes beyond length
            ' stay queued for the next read.
            ftStatus = ftDevice.Read(data, length, numBytesRead)
            If numBytesRead = length Then
                getEcuData = True
            Else
                getEcuData = False
                Debug.Print("NumBytesRead " & CStr(numBytesRead) & "  expected " & CStr(length))
            End If
        Else
            Debug.Print("Fail")
        End If
        frmMain.Timer3.Enabled = timer3State
    End Function
    ''' <summary>
    ''' Reads a single byte into data(0) with no wait loop, so it relies on the driver read timeout
    ''' set in OpenUsbPort or saveData. True reflects only that the driver status was FT_OK.
    ''' </summary>
    Public Function getEcuByte(data() As Byte) As Boolean
        Dim ftStatus As FTDI.FT_STATUS
        Dim numBytesRead As UInt32
        ftStatus = ftDevice.Read(data, 1, numBytesRead)
        If ftStatus = FTDI.FT_STATUS.FT_OK Then
            getEcuByte = True
        Else
            getEcuByte = False
        End If

    End Function
    ''' <summary>
    ''' Sends the erase-boot-sector command only while the controller is not in boot mode, and reads
    ''' no reply.
    ''' </summary>
    Public Sub eraseBootSector()
        If Not ecuInBootModeFlag Then
            outputData(0) = INPUT_COMMAND_ERASE_BOOT_SECTOR
            sendEcuData(outputData, 1)
        End If
    End Sub
    ''' <summary>
    ''' Sends the reboot command and reads no acknowledgement; ecuOnline is left as it was.
    ''' </summary>
    Public Sub reBoot()
        outputData(0) = INPUT_COMMAND_REBOOT
        sendEcuData(outputData, 1)
    End Sub
    ''' <summary>
    ''' Sends the erase command, waits with frmMain.Delay(20), then expects a one-byte
    ''' acknowledgement through getEcuData. It returns False if the send fails or the byte does not
    ''' arrive within the 50 polls of waitForBytes; the byte's value is not checked.
    ''' </summary>
    Public Function eraseFlash() As Boolean
        eraseFlash = False
        outputData(0) = INPUT_COMMAND_ERASE_FLASH
        eraseFlash = sendEcuData(outputData, 1)
        frmMain.Delay(20)
        If eraseFlash Then eraseFlash = getEcuData(inputData, 1)
    End Function
    ''' <summary>
    ''' Follows the same pattern as eraseFlash, with a shorter Delay(10) before the one-byte
    ''' acknowledgement. The byte's value is not checked.
    ''' </summary>
    Public Function writeFlashSetup() As Boolean
        writeFlashSetup = False
        outputData(0) = INPUT_COMMAND_WRITE_FLASH_SETUP
        writeFlashSetup = sendEcuData(outputData, 1)
        frmMain.Delay(10)
        If writeFlashSetup Then writeFlashSetup = getEcuData(inputData, 1)

    End Function
    ''' <summary>
    ''' Discards anything in the driver's receive and transmit queues. sendReceiveEcuData calls this
    ''' after each read so that late bytes from one command are not taken as the reply to the next.
    ''' </summary>
    Public Sub flushUsbBuffer()
        ftDevice.Purge(FTDI.FT_PURGE.FT_PURGE_RX)
        ftDevice.Purge(FTDI.FT_PURGE.FT_PURGE_TX)
    End Sub
    ''' <summary>
    ''' Returns whether a one-byte reply arrived; the reply's contents are not examined.
    ''' </summary>
    Public Function resetOverCurrent() As Boolean
        outputData(0) = INPUT_COMMAND_RESET_OVER_CURRENT
        Return sendReceiveEcuData(outputData, 1, inputData, 1)
    End Function
    ''' <summary>
    ''' Reads one stage setup into engineData.stage(index, tuneIndex). The stage number picks the
    ''' command code, the controller answers with a 128-byte framed reply, and after the sync check
    ''' the fields are unpacked at fixed offsets. The result is ok, wrongSync, timeout (when the
    ''' exchange cleared ecuOnline) or offline. tuneIndex only chooses the destination slot and is
    ''' not sent to the controller.
    ''' </summary>
    Public Function readStage(ByVal index As Byte, ByVal tuneIndex As Byte) As comStatus
        Dim ack As Boolean
        Dim comStat As comStatus = comStatus.ok
        Dim i, j As Integer
        If ecuOnline Then
            Select Case index
                Case 0
                    outputData(0) = INPUT_COMMAND_READ_STAGE_1
                Case 1
                    outputData(0) = INPUT_COMMAND_READ_STAGE_2
                Case 2
                    outputData(0) = INPUT_COMMAND_READ_STAGE_3
                Case 3
                    outputData(0) = INPUT_COMMAND_READ_STAGE_4
                Case 4
                    outputData(0) = INPUT_COMMAND_READ_STAGE_5
                ' An index outside 0 to 4 shows a message and still sends the index 0 command.
                Case Else
                    outputData(0) = INPUT_COMMAND_READ_STAGE_1
                    MsgBox("readStage Error")
            End Select
            ack = sendReceiveEcuData(outputData, 1, inputData, &H80)
            ' Testing ecuOnline rather than ack identifies a timeout, because sendReceiveEcuData
            ' clears ecuOnline only when no full reply arrived.
            If ecuOnline Then
                ack = checkSync(&H80, inputData)
                If Not ack Then
                    comStat = comStatus.wrongSync
                    Debug.Print("wrong Sync")
                Else
                    With engineData.stage(index, tuneIndex)
                        ' Byte 7 is skipped here; writeStage sends it as 0. Two-byte values travel
                        ' high byte first, matching the HighByteSI and LowbyteSI order in
                        ' writeStage.
                        .enable = inputData(2)
                        .armType = inputData(3)
                        .rampType = inputData(4)
                        .firstGearEnable = inputData(5)
                        .solenoidFreqType = inputData(6)
                        .digitalOutputPercent = SignedIntConversion(inputData(8), inputData(9))
                        .firstGearRpm = SignedIntConversion(inputData(10), inputData(11))
                        .firstGearRpmDrop = SignedIntConversion(inputData(12), inputData(13))

                        .percentStart = SignedIntConversion(inputData(14), inputData(15))
                        .percentEnd = SignedIntConversion(inputData(16), inputData(17))
                        .rampStart = SignedIntConversion(inputData(18), inputData(19))
                        .rampEnd = SignedIntConversion(inputData(20), inputData(21))
                        .closedLoopEnable = inputData(22)
                        .closedLoopSetPoint = SignedIntConversion(inputData(23), inputData(24))
                        .closedLoopGain = inputData(25)

                        ' The percent and ramp curves are packed back to back from byte 26. The
                        ' fixed fields at bytes 110 to 113 line up only if the two arrays together
                        ' hold 42 values, which is 84 bytes covering bytes 26 to 109.
                        j = 26
                        For i = 0 To UBound(.percentArray)
                            .percentArray(i) = SignedIntConversion(inputData(j), inputData(j + 1))
                            j += 2
                        Next
                        For i = 0 To UBound(.rampArray)
                            .rampArray(i) = SignedIntConversion(inputData(j), inputData(j + 1))
                            j += 2
                        Next
                        .firstGearResetType = inputData(110)
                        .timeResetType = inputData(111)
                        .rampTimeType = inputData(112)
                        .highSideDriverFlag = inputData(113)

                    End With

                End If
            Else
                comStat = comStatus.timeout
                Debug.Print("TimeOut")
            End If
        Else
            comStat = comStatus.offline
        End If
        Return comStat

    End Function
    ''' <summary>
    ''' Performs a two-step write of engineData.waterMethControl: send the command, require a
    ''' one-byte "Z" reply, then send a 75-byte frame built in inputData. The frame mirrors what
    ''' readWaterMeth unpacks: enable at byte 2, four 16-bit values at bytes 3 to 10, zeros at 11 to
    ''' 15, the curves from byte 16, zeros at 61 to 72, and the two sync bytes at 73 and 74. It
    ''' returns False when offline, when the reply is not "Z", or when the frame write fails.
    ''' </summary>
    Public Function writeWaterMeth() As Boolean
        Dim ack As Boolean
        ack = False

        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_WRITE_WATER_METH
            ack = sendReceiveEcuData(outputData, 1, inputData, 1)
            If ack And inputData(0) = AscW("Z") Then
                With engineData.waterMethControl
                    inputData(0) = AscW("P")
                    inputData(1) = AscW("E")
                    inputData(2) = .enable
                    inputData(3) = HighByteSI(.percentStart)
                    inputData(4) = LowbyteSI(.percentStart)
                    inputData(5) = HighByteSI(.percentEnd)
                    inputData(6) = LowbyteSI(.percentEnd)
                    inputData(7) = HighByteSI(.rampStart)
                    inputData(8) = LowbyteSI(.rampStart)
                    inputData(9) = HighByteSI(.rampEnd)
                    inputData(10) = LowbyteSI(.rampEnd)
                    inputData(11) = 0
                    inputData(12) = 0
                    inputData(13) = 0
                    inputData(14) = 0
                    inputData(15) = 0

                    ' The curves start at byte 16. The zero fill from byte 61 assumes they end by
                    ' byte 60; otherwise the zeros overwrite their tail.
                    Dim i As Integer = 16
                    For index As Integer = 0 To UBound(.percentArray)
                        inputData(i) = HighByteSI(.percentArray(index))
                        inputData(i + 1) = LowbyteSI(.percentArray(index))
                        i += 2
                    Next
                    For index As Integer = 0 To UBound(.rampArray)
                        inputData(i) = HighByteSI(.rampArray(index))
                        inputData(i + 1) = LowbyteSI(.rampArray(index))
                        i += 2
                    Next
                    inputData(61) = 0
                    inputData(62) = 0
                    inputData(63) = 0
                    inputData(64) = 0
                    inputData(65) = 0
                    inputData(66) = 0
                    inputData(67) = 0
                    inputData(68) = 0
                    inputData(69) = 0
                    inputData(70) = 0
                    inputData(71) = 0
                    inputData(72) = 0
                    inputData(73) = INPUT_COMMAND_SYNC_2
                    inputData(74) = INPUT_COMMAND_SYNC_1

                    ack = sendEcuData(inputData, 75)
                End With
            Else
                ack = False
            End If
        End If
        Return ack
    End Function
    ''' <summary>
    ''' Uses the same handshake and 75-byte frame as writeWaterMeth, here for
    ''' engineData.wheelieControl, with the channel and its enable in bytes 11 and 12. Bytes 61 to
    ''' 64 carry the heater settings from engineData instead of zeros, and readWheelie reads them
    ''' back from the same offsets.
    ''' </summary>
    Public Function writeWheelie() As Boolean
        Dim ack As Boolean
        ack = False

        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_WRITE_WHEELIE
            ack = sendReceiveEcuData(outputData, 1, inputData, 1)
            If ack And inputData(0) = AscW("Z") Then
                With engineData.wheelieControl
                    inputData(0) = AscW("P")
                    inputData(1) = AscW("E")
                    inputData(2) = .enable
                    inputData(3) = HighByteSI(.percentStart)
                    inputData(4) = LowbyteSI(.percentStart)
                    inputData(5) = HighByteSI(.percentEnd)
                    inputData(6) = LowbyteSI(.percentEnd)
                    inputData(7) = HighByteSI(.rampStart)
                    inputData(8) = LowbyteSI(.rampStart)
                    inputData(9) = HighByteSI(.rampEnd)
                    inputData(10) = LowbyteSI(.rampEnd)
                    inputData(11) = .channel
                    inputData(12) = .channelEnable
                    inputData(13) = 0
                    inputData(14) = 0
                    inputData(15) = 0

                    Dim i As Integer = 16
                    For index As Integer = 0 To UBound(.percentArray)
                        inputData(i) = HighByteSI(.percentArray(index))
                        inputData(i + 1) = LowbyteSI(.percentArray(index))
                        i += 2
                    Next
                    For index As Integer = 0 To UBound(.rampArray)
                        inputData(i) = HighByteSI(.rampArray(index))
                        inputData(i + 1) = LowbyteSI(.rampArray(index))
                        i += 2
                    Next
                    With engineData
                        ' The heater block is written at the fixed offset 61, regardless of where
                        ' the curve loops stopped. heaterPressureSetpoint goes high byte first
                        ' into bytes 63 and 64.
                        i = 61
                        inputData(i) = .heaterEnable
                        inputData(i + 1) = .heaterEnableChannel
                        inputData(i + 2) = HighByteSI(.heaterPressureSetpoint)
                        inputData(i + 3) = LowbyteSI(.heaterPressureSetpoint)
                    End With
                    inputData(65) = 0
                    inputData(66) = 0
                    inputData(67) = 0
                    inputData(68) = 0
                    inputData(69) = 0
                    inputData(70) = 0
                    inputData(71) = 0
                    inputData(72) = 0
                    inputData(73) = INPUT_COMMAND_SYNC_2
                    inputData(74) = INPUT_COMMAND_SYNC_1

                    ack = sendEcuData(inputData, 75)
                End With
            Else
                ack = False
            End If
        End If
        Return ack
    End Function
    ''' <summary>
    ''' Sends one stage setup from engineData.stage(index, tuneIndex) as a 128-byte frame laid out
    ''' exactly as readStage reads it, with byte 7 and bytes 114 to 124 set to 0. Unlike the read,
    ''' the tune slot number is transmitted here, in byte 125.
    ''' </summary>
    Public Function writeStage(ByVal index As Byte, ByVal tuneIndex As Byte) As Boolean
        Dim ack As Boolean
        ack = False

        If ecuOnline Then

            ' Each stage write code is one above its read code in readStage. An index outside 0–4
            ' shows a message and still sends the stage 0 code.
            Select Case index
                Case 0
                    outputData(0) = INPUT_COMMAND_WRITE_STAGE_1
                Case 1
                    outputData(0) = INPUT_COMMAND_WRITE_STAGE_2
                Case 2
                    outputData(0) = INPUT_COMMAND_WRITE_STAGE_3
                Case 3
                    outputData(0) = INPUT_COMMAND_WRITE_STAGE_4
                Case 4
                    outputData(0) = INPUT_COMMAND_WRITE_STAGE_5
                Case Else
                    outputData(0) = INPUT_COMMAND_WRITE_STAGE_1
                    MsgBox("writeStage Error")
            End Select
            ack = sendReceiveEcuData(outputData, 1, inputData, 1)
            ' The 128-byte frame goes out only after the controller answers the command with "Z".
            ' It ends with the sync bytes "E" and "P", the same footer checkSync expects on
            ' reads.
            If ack And inputData(0) = AscW("Z") Then
                With engineData.stage(index, tuneIndex)
                    inputData(0) = AscW("P")
                    inputData(1) = AscW("E")
                    inputData(2) = .enable
                    inputData(3) = .armType
                    inputData(4) = .rampType
                    inputData(5) = .firstGearEnable
                    inputData(6) = .solenoidFreqType
                    inputData(7) = 0
                    inputData(8) = HighByteSI(.digitalOutputPercent)
                    inputData(9) = LowbyteSI(.digitalOutputPercent)
                    inputData(10) = HighByteSI(.firstGearRpm)
                    inputData(11) = LowbyteSI(.firstGearRpm)
                    inputData(12) = HighByteSI(.firstGearRpmDrop)
                    inputData(13) = LowbyteSI(.firstGearRpmDrop)
                    inputData(14) = HighByteSI(.percentStart)
                    inputData(15) = LowbyteSI(.percentStart)
                    inputData(16) = HighByteSI(.percentEnd)
                    inputData(17) = LowbyteSI(.percentEnd)
                    inputData(18) = HighByteSI(.rampStart)
                    inputData(19) = LowbyteSI(.rampStart)
                    inputData(20) = HighByteSI(.rampEnd)
                    inputData(21) = LowbyteSI(.rampEnd)
                    inputData(22) = .closedLoopEnable
                    inputData(23) = HighByteSI(.closedLoopSetPoint)
                    inputData(24) = LowbyteSI(.closedLoopSetPoint)
                    inputData(25) = .closedLoopGain

                    ' When the two arrays hold 42 values in total, the curves fill bytes 26 to
                    ' 109, which leaves the fixed fields at 110 to 113 intact.
                    Dim i As Integer = 26
                    For index2 As Integer = 0 To UBound(.percentArray)
                        inputData(i) = HighByteSI(.percentArray(index2))
                        inputData(i + 1) = LowbyteSI(.percentArray(index2))
                        i += 2
                    Next
                    For index2 As Integer = 0 To UBound(.rampArray)
                        inputData(i) = HighByteSI(.rampArray(index2))
                        inputData(i + 1) = LowbyteSI(.rampArray(index2))
                        i += 2
                    Next
                    inputData(110) = .firstGearResetType
                    inputData(111) = .timeResetType
                    inputData(112) = .rampTimeType
                    inputData(113) = .highSideDriverFlag
                    inputData(114) = 0
                    inputData(115) = 0
                    inputData(116) = 0
                    inputData(117) = 0
                    inputData(118) = 0
                    inputData(119) = 0
                    inputData(120) = 0
                    inputData(121) = 0
                    inputData(122) = 0
                    inputData(123) = 0
                    inputData(124) = 0
                    ' tuneIndex is the only payload field not taken from the stage record.
                    inputData(125) = tuneIndex
                    inputData(126) = INPUT_COMMAND_SYNC_2
                    inputData(127) = INPUT_COMMAND_SYNC_1

                    ack = sendEcuData(inputData, 128)

                End With
            Else
                ack = False
            End If

        End If
        Return ack
    End Function
    ''' <summary>
    ''' The footer sits at frameLength-2 and frameLength-1. For the 128-byte stage frame that is
    ''' bytes 126 and 127. frameLength must be between 2 and the 512-byte buffer size.
    ''' </summary>
    Private Function checkSync(frameLength As Integer, data() As Byte) As Boolean
        If data(0) = AscW("P") And data(1) = AscW("E") And
                data(frameLength - 2) = AscW("E") And data(frameLength - 1) = AscW("P") Then
            Return True
        Else
            ' On a mismatch, the four sync positions are logged as numbers so that a shifted or
            ' truncated reply can be spotted in the log.
            log.[Error]("Data byte returned wrong sync values. Header - Sync1: " & data(0) & _
                        " Sync2: " & data(1) & _
                        ", Footer - Sync2: " & data(frameLength - 2) & _
                        " Sync1: " & data(frameLength - 1))
            Return False
        End If
    End Function
    ''' <summary>
    ''' Requests the 64-byte real-time status frame, checks its sync bytes, unpacks it into
    ''' realTimeData, and then derives the calibrated values through calRealTimeData. Four solenoid
    ''' blocks of eight bytes start at bytes 2, 10, 18 and 26, each holding percent, an over-current
    ''' counter, status bits, an on-time and a value. Bytes 37, 38, 43, 55 to 57, 59 and 60 are not
    ''' read.
    ''' </summary>
    Public Function readRealTime() As Boolean
        Dim ack As Boolean
        readRealTime = False
        Dim index As Integer
        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_READ_REALTIME
            ack = sendReceiveEcuData(outputData, 1, inputData, &H40)
            If ack Then ack = checkSync(&H40, inputData)
            If ack Then
                With realTimeData
                    index = 2
                    .solenoidPercent(0).raw = SignedIntConversion(inputData(index), inputData(index + 1))
                    .solenoidOverCurrentCounter(0) = inputData(index + 2)
                    .solenoidStatus(0) = inputData(index + 3)
                    ' The on-time arrives in hundredths, so a raw value of 250 becomes 2.5.
                    .solenoidTime(0) = unSignedIntConversion(inputData(index + 4), inputData(index + 5)) / 100
                    .solenoidValue(0) = SignedIntConversion(inputData(index + 6), inputData(index + 7))

                    index = 10
                    .solenoidPercent(1).raw = SignedIntConversion(inputData(index), inputData(index + 1))
                    .solenoidOverCurrentCounter(1) = inputData(index + 2)
                    .solenoidStatus(1) = inputData(index + 3)
                    .solenoidTime(1) = unSignedIntConversion(inputData(index + 4), inputData(index + 5)) / 100
                    .solenoidValue(1) = SignedIntConversion(inputData(index + 6), inputData(index + 7))

                    index = 18
                    .solenoidPercent(2).raw = SignedIntConversion(inputData(index), inputData(index + 1))
                    .solenoidOverCurrentCounter(2) = inputData(index + 2)
                    .solenoidStatus(2) = inputData(index + 3)
                    .solenoidTime(2) = unSignedIntConversion(inputData(index + 4), inputData(index + 5)) / 100
                    .solenoidValue(2) = SignedIntConversion(inputData(index + 6), inputData(index + 7))

                    index = 26
                    .solenoidPercent(3).raw = SignedIntConversion(inputData(index), inputData(index + 1))
                    .solenoidOverCurrentCounter(3) = inputData(index + 2)
                    .solenoidStatus(3) = inputData(index + 3)
                    .solenoidTime(3) = unSignedIntConversion(inputData(index + 4), inputData(index + 5)) / 100
                    .solenoidValue(3) = SignedIntConversion(inputData(index + 6), inputData(index + 7))


                    .heaterOverCurrentCounter = inputData(34)
                    ' The digital view is refreshed only when the heater state actually changes
                    ' and frmData is visible, rather than on every poll.
                    If inputData(35) <> .heaterState Then
                        .heaterState = inputData(35)
                        If frmData.Visible Then frmData.updateDigital()
                    End If
                    .heaterOverCurrentFlag = inputData(36)
                    .systemLockOut = inputData(39)
                    .dataAcqEvent = inputData(40)
                    .waterMethPercent.raw = SignedIntConversion(inputData(41), inputData(42))
                    .dataAcqPage = unSignedIntConversion(inputData(44), inputData(45))
                    .dataAcqWrapFlag = inputData(46)
                    .sfmSubSubSector = inputData(47)
                    .dataAcqFileIndex = inputData(48)
                    ' Built high byte first, so bytes 1 and 2 give 1 × 256 + 2 = 258.
                    .sfmSubSector = inputData(49) * 256 + inputData(50)
                    .wheeliePercent.raw = SignedIntConversion(inputData(51), inputData(52))
                    .wheelieVolt.raw = SignedIntConversion(inputData(53), inputData(54))
                    .ecuInDebugMode = inputData(58)
                    .systemError = inputData(61)

                End With
            End If
        End If
        ' Calibration runs only after a good frame, so a failed poll leaves both the raw and the
        ' calibrated values from the previous poll in place.
        If ack Then calRealTimeData()
        Return ack

    End Function
    ''' <summary>
    ''' Requests the 64-byte sensor frame, unpacks raw readings, valid flags and input voltages into
    ''' realTimeData, and then runs calRealTimeSensors. Voltages pass through ecuUnitsToVolts, and
    ''' currents and input frequency are scaled here, while the remaining conversions happen in
    ''' calRealTimeSensors.
    ''' </summary>
    Public Function readRealTimeSensors() As Boolean
        Dim tempBytes(3) As Byte
        Dim ack As Boolean
        readRealTimeSensors = False
        If ecuOnline Then


            outputData(0) = INPUT_COMMAND_READ_REALTIME_SENSORS
            ack = sendReceiveEcuData(outputData, 1, inputData, &H40)
            If ack Then ack = checkSync(&H40, inputData)
            If ack Then
                With realTimeData
                    .rpm.raw = unSignedIntConversion(inputData(2), inputData(3))
                    .rpm.validFlag = inputData(4)
                    .tps.raw = SignedIntConversion(inputData(5), inputData(6))
                    .tps.validFlag = inputData(7)
                    .tps.volts = ecuUnitsToVolts(SignedIntConversion(inputData(8), inputData(9)))
                    .map.raw = SignedIntConversion(inputData(10), inputData(11))
                    .map.validFlag = inputData(12)
                    .map.volts = ecuUnitsToVolts(SignedIntConversion(inputData(13), inputData(14)))
                    .speed.raw = unSignedIntConversion(inputData(15), inputData(16))
                    .speed.validFlag = inputData(17)
                    .lambda.raw = SignedIntConversion(inputData(20), inputData(21))
                    .lambda.validFlag = inputData(22)
                    .lambda.volts = ecuUnitsToVolts(SignedIntConversion(inputData(23), inputData(24)))
                    .pressure.raw = SignedIntConversion(inputData(25), inputData(26))
                    .pressure.validFlag = inputData(27)
                    .pressure.volts = ecuUnitsToVolts(SignedIntConversion(inputData(28), inputData(29)))
                    ' The three user analog inputs carry only a voltage. raw is cleared, and the
                    ' calibrated value comes from each user's two-point line in
                    ' calRealTimeSensors.
                    .userAnalog(0).raw = Nothing
                    .userAnalog(0).volts = ecuUnitsToVolts(SignedIntConversion(inputData(30), inputData(31)))
                    .userAnalog(1).raw = Nothing
                    .userAnalog(1).volts = ecuUnitsToVolts(SignedIntConversion(inputData(32), inputData(33)))
                    .userAnalog(2).raw = Nothing
                    .userAnalog(2).volts = ecuUnitsToVolts(SignedIntConversion(inputData(34), inputData(35)))
                    ' Frequency arrives in fifths, so raw 500 gives 100.
                    .inputFrequency = unSignedIntConversion(inputData(36), inputData(37)) / 5
                    ' The four speed-counter bytes are copied out in reply order and assembled by
                    ' unSignedLongConversion.
                    tempBytes(0) = inputData(38)
                    tempBytes(1) = inputData(39)
                    tempBytes(2) = inputData(40)
                    tempBytes(3) = inputData(41)
                    .speedCounter = unSignedLongConversion(tempBytes)
                    .batteryVoltage.raw = SignedIntConversion(inputData(44), inputData(45))
                    .boardTemp(0).raw = unSignedIntConversion(inputData(46), inputData(47))
                    .boardTemp(1).raw = unSignedIntConversion(inputData(48), inputData(49))
                    ' Currents are in tenths, so raw 35 gives 3.5.
                    .outputCurrent0 = SignedIntConversion(inputData(50), inputData(51)) / 10
                    .outputCurrent1 = SignedIntConversion(inputData(52), inputData(53)) / 10
                    .outputCurrent2 = SignedIntConversion(inputData(54), inputData(55)) / 10
                    .outputCurrent3 = SignedIntConversion(inputData(56), inputData(57)) / 10
                    .heaterCurrentUnits = SignedIntConversion(inputData(58), inputData(59)) / 10
                End With
            End If
        End If
        If ack Then calRealTimeSensors()
        Return ack

    End Function
    ''' <summary>
    ''' Requests a 64-byte frame of per-channel current readings and copies it into realTimeData
    ''' without calibration. It holds four unsigned bit counts and four signed currents, the same
    ''' pair again for the Isr fields, four maxima and four one-byte counters, covering bytes 2 to
    ''' 45.
    ''' </summary>
    Public Function readRealTime2() As Boolean
        Dim ack As Boolean
        readRealTime2 = False
        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_READ_REALTIME_2
            ack = sendReceiveEcuData(outputData, 1, inputData, &H40)
            If ack Then ack = checkSync(&H40, inputData)
            If ack Then
                With realTimeData
                    .currentBits(0) = unSignedIntConversion(inputData(2), inputData(3))
                    .currentBits(1) = unSignedIntConversion(inputData(4), inputData(5))
                    .currentBits(2) = unSignedIntConversion(inputData(6), inputData(7))
                    .currentBits(3) = unSignedIntConversion(inputData(8), inputData(9))
                    .current(0) = SignedIntConversion(inputData(10), inputData(11))
                    .current(1) = SignedIntConversion(inputData(12), inputData(13))
                    .current(2) = SignedIntConversion(inputData(14), inputData(15))
                    .current(3) = SignedIntConversion(inputData(16), inputData(17))

                    .currentIsrBits(0) = unSignedIntConversion(inputData(18), inputData(19))
                    .currentIsrBits(1) = unSignedIntConversion(inputData(20), inputData(21))
                    .currentIsrBits(2) = unSignedIntConversion(inputData(22), inputData(23))
                    .currentIsrBits(3) = unSignedIntConversion(inputData(24), inputData(25))
                    .currentIsr(0) = SignedIntConversion(inputData(26), inputData(27))
                    .currentIsr(1) = SignedIntConversion(inputData(28), inputData(29))
                    .currentIsr(2) = SignedIntConversion(inputData(30), inputData(31))
                    .currentIsr(3) = SignedIntConversion(inputData(32), inputData(33))

                    .currentMax(0) = SignedIntConversion(inputData(34), inputData(35))
                    .currentMax(1) = SignedIntConversion(inputData(36), inputData(37))
                    .currentMax(2) = SignedIntConversion(inputData(38), inputData(39))
                    .currentMax(3) = SignedIntConversion(inputData(40), inputData(41))

                    .isrCount(0) = inputData(42)
                    .isrCount(1) = inputData(43)
                    .isrCount(2) = inputData(44)
                    .isrCount(3) = inputData(45)
                End With
            End If
        End If
        Return ack
    End Function
    ''' <summary>
    ''' Converts the raw sensor fields filled by readRealTimeSensors into display units using the
    ''' settings in engineData. tps becomes a percent, map and pressure become pressure units, and
    ''' lambda goes through ecuUnitsToLambda; speed is divided by 10 and the battery reading by 100.
    ''' waterMethPercent is filled by readRealTime, so its calibrated value uses whatever that call
    ''' stored last.
    ''' </summary>
    Private Sub calRealTimeSensors()
        With realTimeData

            .tps.cal = ecuUnitsToPercent(CShort(.tps.raw))
            .map.cal = ecuUnitsToPressure(CShort(.map.raw), engineData.mapType, engineData.mapUnitsType, False)
            .pressure.cal = ecuUnitsToPressure(CShort(.pressure.raw), engineData.pressureType, engineData.pressureUnitsType, True)
            .rpm.cal = .rpm.raw
            .speed.cal = .speed.raw / 10
            .lambda.cal = ecuUnitsToLambda(CShort(.lambda.raw), True)
            .waterMethPercent.cal = .waterMethPercent.raw / 10

            Dim systemTemp As Single
            ' Uses the hotter of the two board sensors. Readings are in tenths of a degree Celsius
            ' and are converted to Fahrenheit; for example, raw 250 gives 25.0, then 25 × 9 / 5 +
            ' 32 = 77.
            If .boardTemp(0).raw > .boardTemp(1).raw Then systemTemp = .boardTemp(0).raw Else systemTemp = .boardTemp(1).raw
            .systemTemperature.cal = systemTemp / 10.0
            .systemTemperature.cal = .systemTemperature.cal * 9.0 / 5.0 + 32.0
            ' The battery reading is in hundredths of a volt, so raw 1250 gives 12.5.
            .batteryVoltage.cal = .batteryVoltage.raw / 100
            .wheelieVolt.cal = ecuUnitsToVolts(CShort(.wheelieVolt.raw))

            Dim temp As Single
            Dim m As Single

            ' Each user input maps its voltage onto a straight line through (voltA, valueA) and
            ' (voltB, valueB). For example, valueA 100 at voltA 5 and valueB 0 at voltB 0 give a
            ' slope of 20, so 2.5 volts reads 50. Equal voltA and voltB make the slope non-finite
            ' rather than raising an error.
            For i As Integer = 0 To 2

                With engineData.user(i)
                    m = (.valueA - .valueB) / (.voltA - .voltB)
                    temp = .valueB + m * (realTimeData.userAnalog(i).volts - .voltB)
                End With

                realTimeData.userAnalog(i).cal = temp
                realTimeData.userAnalog(i).name = engineData.user(i).name

            Next

        End With

    End Sub
    ''' <summary>
    ''' Derives display values from the solenoid data read by readRealTime: the percent goes through
    ''' ecuUnitsToPercent, and four flags come from the status bits. Bit value 1 is the digital
    ''' output, 2 is arm, 4 is gear and 8 is the error flag; for example, status 11 (8 + 2 + 1)
    ''' gives output on, armed, gear off and the error flag set. A change in a digital output
    ''' redraws frmData if it is visible.
    ''' </summary>
    Private Sub calRealTimeData()

        Dim i As Integer
        Dim tempByte As Byte
        With realTimeData
            .wheeliePercent.cal = ecuUnitsToPercent(CShort(.wheeliePercent.raw))
            Dim j As Integer = 0
            ' The loop runs to UBound(.solenoidArm), so every array it indexes must be at least
            ' that long.
            For i = 0 To UBound(.solenoidArm)
                .solenoidPercent(i).cal = ecuUnitsToPercent(CShort(.solenoidPercent(i).raw))
                If (.solenoidStatus(i) And 2) <> 0 Then .solenoidArm(i).cal = 1 Else .solenoidArm(i).cal = 0
                If (.solenoidStatus(i) And 4) <> 0 Then .solenoidGear(i).cal = 1 Else .solenoidGear(i).cal = 0
                If (.solenoidStatus(i) And 8) <> 0 Then .solenoidPercent(i).errorFlag = True Else .solenoidPercent(i).errorFlag = False
                If (.solenoidStatus(i) And 1) <> 0 Then tempByte = 1 Else tempByte = 0
                If tempByte <> .solenoidDigitalOut(i) Then
                    .solenoidDigitalOut(i) = tempByte
                    If frmData.Visible Then frmData.updateDigital()
                End If

            Next
            ' The extra closed-loop slot mirrors channel 0, copying its percent, value, arm, gear
            ' and error flag from solenoid 0's data.
            j = stageOutputOptions.closedLoop
            i = 0
            .solenoidPercent(j).cal = ecuUnitsToPercent(CShort(.solenoidPercent(i).raw))
            .solenoidValue(j) = .solenoidValue(i)
            If (.solenoidStatus(i) And 2) <> 0 Then .solenoidArm(j).cal = 1 Else .solenoidArm(j).cal = 0
            If (.solenoidStatus(i) And 4) <> 0 Then .solenoidGear(j).cal = 1 Else .solenoidGear(j).cal = 0
            If (.solenoidStatus(i) And 8) <> 0 Then .solenoidPercent(j).errorFlag = True Else .solenoidPercent(j).errorFlag = False
            If (.solenoidStatus(i) And 1) <> 0 Then tempByte = 1 Else tempByte = 0
            If tempByte <> .solenoidDigitalOut(i) Then
                .solenoidDigitalOut(i) = tempByte
                If frmData.Visible Then frmData.updateDigital()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Sends the whole engineData configuration as a 90-byte frame after the "Z" handshake, in the
    ''' layout that readConfig unpacks. Single-byte options occupy bytes 2 to 12, and 16-bit values
    ''' sit high byte first at bytes 13 to 68. Pressure type and units follow at 69 and 70, the
    ''' four-byte pulses-per-mile count at 71 to 74, and more options at 75 to 81, with zeros at 82
    ''' to 87 and the sync bytes at 88 and 89. Bytes 57 and 58 are neither assigned here nor read by
    ''' readConfig.
    ''' </summary>
    Public Function writeConfig() As Boolean
        Dim ack As Boolean
        writeConfig = False

        If ecuOnline Then


            outputData(0) = INPUT_COMMAND_WRITE_CONFIG
            ack = sendReceiveEcuData(outputData, 1, inputData, 1)
            If ack And inputData(0) = AscW("Z") Then
                With engineData
                    inputData(0) = AscW("P")
                    inputData(1) = AscW("E")
                    inputData(2) = .controllerType
                    inputData(3) = .rpmEnable
                    inputData(4) = .speedEnable
                    inputData(5) = .speedUnits
                    inputData(6) = .tpsEnable
                    inputData(7) = .mapEnable
                    inputData(8) = .mapType
                    inputData(9) = .mapUnitsType
                    inputData(10) = .lambdaEnable
                    inputData(11) = .lambdaUnitsType
                    inputData(12) = .lambdaFuelType
                    inputData(13) = HighByteSI(.rpmMin)
                    inputData(14) = LowbyteSI(.rpmMin)
                    inputData(15) = HighByteSI(.rpmMax)
                    inputData(16) = LowbyteSI(.rpmMax)
                    inputData(17) = HighByteSI(.rpmTimeOut)
                    inputData(18) = LowbyteSI(.rpmTimeOut)
                    inputData(19) = HighByteSI(.rpmMult)
                    inputData(20) = LowbyteSI(.rpmMult)
                    ' rpmDelay is unsigned, so it uses the UI helpers. readConfig rebuilds it as
                    ' byte 21 × 256 + byte 22, so 3 and 232 give 1000.
                    inputData(21) = HighByteUI(.rpmDelay)
                    inputData(22) = LowByteUI(.rpmDelay)
                    inputData(23) = HighByteSI(.speedMin)
                    inputData(24) = LowbyteSI(.speedMin)
                    inputData(25) = HighByteSI(.speedMax)
                    inputData(26) = LowbyteSI(.speedMax)
                    inputData(27) = HighByteSI(.speedTimeOut)
                    inputData(28) = LowbyteSI(.speedTimeOut)
                    inputData(29) = HighByteSI(.tpsOpenVoltage)
                    inputData(30) = LowbyteSI(.tpsOpenVoltage)
                    inputData(31) = HighByteSI(.tpsClosedVoltage)
                    inputData(32) = LowbyteSI(.tpsClosedVoltage)
                    inputData(33) = HighByteSI(.tpsTimeOut)
                    inputData(34) = LowbyteSI(.tpsTimeOut)
                    inputData(35) = HighByteSI(.tpsArmPercent)
                    inputData(36) = LowbyteSI(.tpsArmPercent)
                    inputData(37) = HighByteSI(.mapCalLow)
                    inputData(38) = LowbyteSI(.mapCalLow)
                    inputData(39) = HighByteSI(.mapCalHigh)
                    inputData(40) = LowbyteSI(.mapCalHigh)
                    inputData(41) = HighByteSI(.mapRangeLow)
                    inputData(42) = LowbyteSI(.mapRangeLow)
                    inputData(43) = HighByteSI(.mapRangeHigh)
                    inputData(44) = LowbyteSI(.mapRangeHigh)
                    inputData(45) = HighByteSI(.mapTimeOut)
                    inputData(46) = LowbyteSI(.mapTimeOut)
                    inputData(47) = HighByteSI(.lambdaCal_5V)
                    inputData(48) = LowbyteSI(.lambdaCal_5V)
                    inputData(49) = HighByteSI(.lambdaCal_0V)
                    inputData(50) = LowbyteSI(.lambdaCal_0V)
                    inputData(51) = HighByteSI(.lambdaRangeLow)
                    inputData(52) = LowbyteSI(.lambdaRangeLow)
                    inputData(53) = HighByteSI(.lambdaRangeHigh)
                    inputData(54) = LowbyteSI(.lambdaRangeHigh)
                    inputData(55) = HighByteSI(.lambdaTimeOut)
                    inputData(56) = LowbyteSI(.lambdaTimeOut)
                    inputData(59) = HighByteSI(.pressureCalLow)
                    inputData(60) = LowbyteSI(.pressureCalLow)
                    inputData(61) = HighByteSI(.pressureCalHigh)
                    inputData(62) = LowbyteSI(.pressureCalHigh)
                    inputData(63) = HighByteSI(.pressureRangeLow)
                    inputData(64) = LowbyteSI(.pressureRangeLow)
                    inputData(65) = HighByteSI(.pressureRangeHigh)
                    inputData(66) = LowbyteSI(.pressureRangeHigh)
                    inputData(67) = HighByteSI(.pressureTimeOut)
                    inputData(68) = LowbyteSI(.pressureTimeOut)
                    inputData(69) = .pressureType
                    inputData(70) = .pressureUnitsType
                    Dim tempBytes() As Byte
                    ' BitConverter returns bytes in host order, which is little-endian on the
                    ' usual .NET targets, so index 3 is the most significant byte. Copying indices
                    ' 3, 2, 1, 0 sends the count high byte first; for example, 4660 goes out as 0,
                    ' 0, 18, 52.
                    tempBytes = BitConverter.GetBytes(.speedPulsesPerMileLong)
                    inputData(71) = tempBytes(3)
                    inputData(72) = tempBytes(2)
                    inputData(73) = tempBytes(1)
                    inputData(74) = tempBytes(0)
                    inputData(75) = .pressureEnable
                    inputData(76) = .speedSensorType
                    inputData(77) = .stage4Type
                    inputData(78) = .dataAcqStartType
                    inputData(79) = .dataAcqLogicType
                    inputData(80) = HighByteSI(.dataAcqStartValue)
                    inputData(81) = LowbyteSI(.dataAcqStartValue)
                    inputData(82) = 0
                    inputData(83) = 0
                    inputData(84) = 0
                    inputData(85) = 0
                    inputData(86) = 0
                    inputData(87) = 0
                    inputData(88) = INPUT_COMMAND_SYNC_2
                    inputData(89) = INPUT_COMMAND_SYNC_1

                    ack = sendEcuData(inputData, 90)

                End With
            Else
                ack = False
            End If

        End If
        Return ack

    End Function
    ''' <summary>
    ''' Reads the 90-byte configuration frame and, after the sync check, fills engineData from the
    ''' same offsets writeConfig uses. It returns ok, wrongSync, timeout (when the exchange cleared
    ''' ecuOnline) or offline, and engineData is left unchanged for any result other than ok.
    ''' </summary>
    Public Function readConfig() As comStatus
        Dim ack As Boolean
        Dim comStat As comStatus = comStatus.ok
        Dim tempBytes(3) As Byte
        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_READ_CONFIG
            ack = sendReceiveEcuData(outputData, 1, inputData, 90)
            If ecuOnline Then
                ack = checkSync(90, inputData)
                If Not ack Then
                    comStat = comStatus.wrongSync
                Else
                    With engineData
                        .controllerType = inputData(2)
                        .rpmEnable = inputData(3)
                        .speedEnable = inputData(4)
                        .speedUnits = inputData(5)
                        .tpsEnable = inputData(6)
                        .mapEnable = inputData(7)
                        .mapType = inputData(8)
                        .mapUnitsType = inputData(9)
                        .lambdaEnable = inputData(10)
                        .lambdaUnitsType = inputData(11)
                        .lambdaFuelType = inputData(12)
                        .rpmMin = SignedIntConversion(inputData(13), inputData(14))
                        .rpmMax = SignedIntConversion(inputData(15), inputData(16))
                        .rpmTimeOut = SignedIntConversion(inputData(17), inputData(18))
                        .rpmMult = SignedIntConversion(inputData(19), inputData(20))
                        .rpmDelay = CUShort(inputData(21) * 256 + inputData(22))
                        .speedMin = SignedIntConversion(inputData(23), inputData(24))
                        .speedMax = SignedIntConversion(inputData(25), inputData(26))
                        .speedTimeOut = SignedIntConversion(inputData(27), inputData(28))
                        .tpsOpenVoltage = SignedIntConversion(inputData(29), inputData(30))
                        .tpsClosedVoltage = SignedIntConversion(inputData(31), inputData(32))
                        .tpsTimeOut = SignedIntConversion(inputData(33), inputData(34))
                        .tpsArmPercent = SignedIntConversion(inputData(35), inputData(36))
                        .mapCalLow = SignedIntConversion(inputData(37), inputData(38))
                        .mapCalHigh = SignedIntConversion(inputData(39), inputData(40))
                        .mapRangeLow = SignedIntConversion(inputData(41), inputData(42))
                        .mapRangeHigh = SignedIntConversion(inputData(43), inputData(44))
                        .mapTimeOut = SignedIntConversion(inputData(45), inputData(46))
                        .lambdaCal_5V = SignedIntConversion(inputData(47), inputData(48))
                        .lambdaCal_0V = SignedIntConversion(inputData(49), inputData(50))
                        .lambdaRangeLow = SignedIntConversion(inputData(51), inputData(52))
                        .lambdaRangeHigh = SignedIntConversion(inputData(53), inputData(54))
                        .lambdaTimeOut = SignedIntConversion(inputData(55), inputData(56))
                        .pressureCalLow = SignedIntConversion(inputData(59), inputData(60))
                        .pressureCalHigh = SignedIntConversion(inputData(61), inputData(62))
                        .pressureRangeLow = SignedIntConversion(inputData(63), inputData(64))
                        .pressureRangeHigh = SignedIntConversion(inputData(65), inputData(66))
                        .pressureTimeOut = SignedIntConversion(inputData(67), inputData(68))
                        .pressureType = inputData(69)
                        .pressureUnitsType = inputData(70)
                        ' Reverses writeConfig's byte order back into host order before
                        ' BitConverter.ToUInt32.
                        tempBytes(3) = inputData(71)
                        tempBytes(2) = inputData(72)
                        tempBytes(1) = inputData(73)
                        tempBytes(0) = inputData(74)
                        .speedPulsesPerMileLong = BitConverter.ToUInt32(tempBytes, 0)
                        .pressureEnable = inputData(75)
                        .speedSensorType = inputData(76)
                        .stage4Type = inputData(77)
                        .dataAcqStartType = inputData(78)
                        .dataAcqLogicType = inputData(79)
                        .dataAcqStartValue = SignedIntConversion(inputData(80), inputData(81))
                    End With
                End If
            Else
                comStat = comStatus.timeout
            End If
        Else
            comStat = comStatus.offline
        End If
        Return comStat
    End Function
    ''' <summary>
    ''' Sends the three user analog definitions from engineData.user as a 90-byte frame after the
    ''' "Z" handshake. Each user takes 25 bytes: an enable byte, an eight-byte name, and four groups
    ''' of four bytes taken from the value and volt arrays. Three users fill bytes 2 to 76; bytes 77
    ''' to 87 are zeroed, and the sync bytes go in 88 and 89.
    ''' </summary>
    Public Function writeUser() As Boolean
        Dim ack As Boolean
        writeUser = False
        Dim sendIndex As Integer
        Dim i, j As Integer

        If ecuOnline Then


            outputData(0) = INPUT_COMMAND_WRITE_USER
            ack = sendReceiveEcuData(outputData, 1, inputData, 1)
            If ack And inputData(0) = AscW("Z") Then
                With engineData

                    inputData(0) = AscW("P")
                    inputData(1) = AscW("E")
                    sendIndex = 2

                    For i = 0 To 2
                        With engineData.user(i)
                            inputData(sendIndex) = .enable
                            sendIndex += 1
                            ' nameArray must hold at least eight bytes, and each of the four value
                            ' and volt arrays at least four.
                            For j = 0 To 7
                                inputData(sendIndex) = .nameArray(j)
                                sendIndex += 1
                            Next
                            ' The four arrays are interleaved byte by byte: byte j of valueArrayA,
                            ' valueArrayB, voltArrayA and voltArrayB, then byte j + 1 of each.
                            ' readUser undoes exactly this order.
                            For j = 0 To 3
                                inputData(sendIndex) = .valueArrayA(j)
                                inputData(sendIndex + 1) = .valueArrayB(j)
                                inputData(sendIndex + 2) = .voltArrayA(j)
                                inputData(sendIndex + 3) = .voltArrayB(j)
                                sendIndex += 4
                            Next
                        End With
                    Next

                    For i = sendIndex To 86
                        inputData(i) = 0
                    Next

                    inputData(87) = 0
                    inputData(88) = INPUT_COMMAND_SYNC_2
                    inputData(89) = INPUT_COMMAND_SYNC_1

                    ack = sendEcuData(inputData, 90)

                End With
            Else
                ack = False
            End If
        End If
        Return ack
    End Function
    ''' <summary>
    ''' Reads the 90-byte user frame and splits it back into the same per-user arrays that writeUser
    ''' packs. It then converts the name bytes to a string and each four-byte array to a Single for
    ''' calRealTimeSensors to use.
    ''' </summary>
    Public Function readUser() As comStatus
        Dim ack As Boolean
        Dim comStat As comStatus = comStatus.ok

        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_READ_USER
            ack = sendReceiveEcuData(outputData, 1, inputData, 90)
            If ecuOnline Then
                ack = checkSync(90, inputData)
                If Not ack Then
                    comStat = comStatus.wrongSync
                Else
                    Dim index As Integer = 2
                    With engineData
                        Dim i, j As Integer
                        For i = 0 To 2
                            With engineData.user(i)
                                .enable = inputData(index)
                                index += 1
                                For j = 0 To 7
                                    .nameArray(j) = inputData(index)
                                    index += 1
                                Next
                                For j = 0 To 3
                                    .valueArrayA(j) = inputData(index)
                                    .valueArrayB(j) = inputData(index + 1)
                                    .voltArrayA(j) = inputData(index + 2)
                                    .voltArrayB(j) = inputData(index + 3)
                                    index += 4
                                Next
                                .name = ByteArrayToString(.nameArray)
                                .valueA = ByteArrayToSingle(.valueArrayA)
                                .valueB = ByteArrayToSingle(.valueArrayB)
                                .voltA = ByteArrayToSingle(.voltArrayA)
                                .voltB = ByteArrayToSingle(.voltArrayB)
                            End With
                        Next
                    End With
                End If
            Else
                comStat = comStatus.timeout
            End If
        Else
            comStat = comStatus.offline
        End If
        Return comStat
    End Function
    ''' <summary>
    ''' Asks the controller to store its data, showing a wait cursor and raising the driver read
    ''' timeout to 10 seconds for the exchange. The six-byte reply carries a 16-bit count in bytes 2
    ''' and 3 that is shown to the user; for example, 0 and 12 give "Data Saved: 12". On a timeout
    ''' it shows a message and clears ecuOnline. The driver timeouts end at 1000 ms each, not the
    ''' 2000 ms that OpenUsbPort sets.
    ''' </summary>
    Public Function saveData() As comStatus
        Dim ack As Boolean
        Dim status As comStatus = comStatus.ok
        Dim savedCount As UInt16

        If ecuOnline Then


            frmMain.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ftStatus = ftDevice.SetTimeouts(10000, 1000)

            outputData(0) = INPUT_COMMAND_SAVE_DATA
            ack = sendReceiveEcuData(outputData, 1, inputData, 6)


            ftStatus = ftDevice.SetTimeouts(1000, 1000)

            If ecuOnline Then
                ack = checkSync(6, inputData)
                If Not ack Then
                    status = comStatus.wrongSync
                Else

                    savedCount = unSignedIntConversion(inputData(2), inputData(3))
                    frmMain.myMsgBox("Data Saved: " & CStr(savedCount), myMsgBoxType.Ok)
                End If
            Else
                status = comStatus.timeout
                frmMain.myMsgBox("Data Save Timeout.", myMsgBoxType.Critical)
                ecuOnline = False
            End If
        Else
            status = comStatus.offline
        End If
        ' The cursor is reset on every path, including the offline one.
        frmMain.Cursor = System.Windows.Forms.Cursors.Default
        Return status
    End Function
    ''' <summary>
    ''' Same six-byte frame as manageTune, sent after the "Z" acknowledgement.
    ''' </summary>
    Public Function writeDiagnosticMode(ByVal command As Byte, ByVal state As Byte) As Boolean
        writeDiagnosticMode = False
        outputData(0) = INPUT_COMMAND_DIAGNOSTIC_MODE
        writeDiagnosticMode = sendReceiveEcuData(outputData, 1, inputData, 1)
        If writeDiagnosticMode And inputData(0) = AscW("Z") Then
            ' command and state go out unchanged in bytes 2 and 3, between the "PE" header and the
            ' sync footer.
            outputData(0) = AscW("P")
            outputData(1) = AscW("E")
            outputData(2) = command
            outputData(3) = state
            outputData(4) = INPUT_COMMAND_SYNC_2
            outputData(5) = INPUT_COMMAND_SYNC_1
            writeDiagnosticMode = sendEcuData(outputData, 6)
        Else
            writeDiagnosticMode = False
        End If
    End Function
    ''' <summary>
    ''' Reads a 20-byte frame and, if the sync bytes match, copies its 16 payload bytes (bytes 2 to
    ''' 17) into dataAcqDirectory. The return value is the sync result; False also covers the
    ''' offline case and failed exchanges.
    ''' </summary>
    Public Function readDataAcqDirectory() As Boolean
        Dim ack As Boolean
        Dim n As Integer
        readDataAcqDirectory = False
        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_READ_DATA_ACQ_DIRECTORY
            ack = sendReceiveEcuData(outputData, 1, inputData, 20)
            If ack Then
                readDataAcqDirectory = checkSync(20, inputData)
                If readDataAcqDirectory Then
                    For n = 0 To 15
                        dataAcqDirectory(n) = inputData(n + 2)
                    Next
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads a 260-byte frame, copies its 256 payload bytes into dataAcqFileList, and decodes them
    ''' as 64 four-byte entries, each a start page and an end page stored high byte first. For
    ''' example, entry bytes 0, 5, 0, 9 give start page 5 and end page 9.
    ''' </summary>
    Public Function readDataAcqFileList() As Boolean
        Dim ack As Boolean
        Dim n, j As Integer

        readDataAcqFileList = False

        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_READ_DATA_ACQ_FILE_LIST
            ack = sendReceiveEcuData(outputData, 1, inputData, 260)
            If ack Then
                readDataAcqFileList = checkSync(260, inputData)
                If readDataAcqFileList Then
                    For n = 0 To 255
                        dataAcqFileList(n) = inputData(n + 2)
                    Next
                    j = 0
                    For n = 0 To 63
                        dataAcqStartPage(n) = dataAcqFileList(j) * 256 + dataAcqFileList(j + 1)
                        dataAcqEndPage(n) = dataAcqFileList(j + 2) * 256 + dataAcqFileList(j + 3)
                        j = j + 4
                    Next
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Sends the erase command and succeeds only if the one-byte reply is "Z". ecuOnline is not
    ''' checked first.
    ''' </summary>
    Public Function eraseDataAcq() As Boolean
        Dim ack As Boolean

        outputData(0) = INPUT_COMMAND_DATA_ACQ_ERASE
        ack = sendReceiveEcuData(outputData, 1, inputData, 1)
        If ack And inputData(0) = AscW("Z") Then

        Else
            ack = False
        End If
        Return ack
    End Function
    ''' <summary>
    ''' Uses the same "Z"-acknowledged single command as eraseDataAcq. engineData is not refreshed
    ''' here; a later readConfig or readStage call is what brings the controller's values back.
    ''' </summary>
    Public Function resetDefaultData() As Boolean
        Dim ack As Boolean

        outputData(0) = INPUT_COMMAND_RESET
        ack = sendReceiveEcuData(outputData, 1, inputData, 1)
        If ack And inputData(0) = AscW("Z") Then

        Else
            ack = False
        End If
        Return ack

    End Function
    ''' <summary>
    ''' Reads a data-acquisition page in eight 36-byte pieces. After the "Z" handshake, it sends the
    ''' page number high byte first with the first request, and seven more exchanges each resend
    ''' outputData's first byte. Payload bytes 2 to 34 of each piece are copied into inputData at
    ''' 32-byte steps from offset 35, and the last piece's bytes 34 and 35 are placed at 258 and 259
    ''' so the result can be checked as a 260-byte frame.
    ''' </summary>
    Public Function readDataAcqPageold(ByVal page As UInt16) As Boolean
        Dim ack As Boolean
        Dim tmpr18(36), tmpr19(36), tmpr20(36), tmpr21(36) As Byte
        Dim tmpr22(36), tmpr23(36), tmpr24(36), tmpr25(36) As Byte
        Dim n, j As Integer

        readDataAcqPageold = False


        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_READ_DATA_ACQ_PAGE
            ack = sendReceiveEcuData(outputData, 1, inputData, 1)
            If ack And inputData(0) = AscW("Z") Then
                outputData(0) = HighByteUI(page)
                outputData(1) = LowByteUI(page)
                ' ack is overwritten by each exchange, so only the last exchange's result reaches
                ' the sync test below.
                ack = sendReceiveEcuData(outputData, 2, inputData, 36)
                ack = sendReceiveEcuData(outputData, 1, tmpr19, 36)
                ack = sendReceiveEcuData(outputData, 1, tmpr20, 36)
                ack = sendReceiveEcuData(outputData, 1, tmpr21, 36)
                ack = sendReceiveEcuData(outputData, 1, tmpr22, 36)
                ack = sendReceiveEcuData(outputData, 1, tmpr23, 36)
                ack = sendReceiveEcuData(outputData, 1, tmpr24, 36)
                ack = sendReceiveEcuData(outputData, 1, tmpr25, 36)
                j = 35
                For n = 2 To 34
                    inputData(j) = tmpr19(n)
                    inputData(j + 32) = tmpr19(n)
                    inputData(j + 64) = tmpr20(n)
                    inputData(j + 96) = tmpr21(n)
                    inputData(j + 128) = tmpr22(n)
                    inputData(j + 160) = tmpr23(n)
                    inputData(j + 192) = tmpr24(n)
                    inputData(j + 224) = tmpr25(n)
                    j = j + 1
                Next
                inputData(258) = tmpr25(34)
                inputData(259) = tmpr25(35)


            End If
            If ack Then
                ack = checkSync(260, inputData)
                If ack Then
                    For n = 0 To 255
                        dataAcqPage(n) = inputData(n + 2)
                    Next
                Else
                    Debug.Print("readDataAcqPage: error sync")
                End If
            End If

        End If
        Return ack
    End Function
    ''' <summary>
    ''' Requests one data-acquisition page. After the "Z" handshake, the page number goes out high
    ''' byte first (page 300 sends 1 and 44), and the controller answers with a 260-byte frame whose
    ''' 256 payload bytes are copied into dataAcqPage after the sync check.
    ''' </summary>
    Public Function readDataAcqPage(ByVal page As UInt16) As Boolean
        Dim ack As Boolean
        Dim n As Integer
        readDataAcqPage = False


        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_READ_DATA_ACQ_PAGE
            ack = sendReceiveEcuData(outputData, 1, inputData, 1)
            If ack And inputData(0) = AscW("Z") Then
                outputData(0) = HighByteUI(page)
                outputData(1) = LowByteUI(page)
                ack = sendReceiveEcuData(outputData, 2, inputData, 260)

            End If
            If ack Then
                ack = checkSync(260, inputData)
                If ack Then
                    For n = 0 To 255
                        dataAcqPage(n) = inputData(n + 2)
                    Next
                Else
                    Debug.Print("readDataAcqPage: error sync")
                End If
            End If
        End If
        Return ack
    End Function
    ''' <summary>
    ''' Requests the 260-byte header frame and returns whether it arrived with valid sync bytes; a
    ''' failed exchange also shows a message box. The header bytes stay in inputData until the next
    ''' exchange.
    ''' </summary>
    Public Function readDataAcqHeader() As Boolean
        Dim ack As Boolean
        Dim n As Integer
        readDataAcqHeader = False
        If ecuOnline Then
            outputData(0) = INPUT_COMMAND_READ_DATA_ACQ_HEADER
            ack = sendReceiveEcuData(outputData, 1, inputData, 260)
            If Not ack Then MsgBox("readDataAcqHeader Error")
            If ack Then
                ack = checkSync(260, inputData)
                If ack Then

                    For n = 0 To &HFF

                    Next
                End If
            End If
        End If
        Return ack
    End Function
    ''' <summary>
    ''' Reads the 75-byte frame that writeWaterMeth sends and, after the sync check, fills
    ''' engineData.waterMethControl from the same offsets. Bytes 11 to 15 and 61 to 72 are padding
    ''' and are ignored.
    ''' </summary>
    Public Function readWaterMeth() As comStatus
        Dim ack As Boolean
        Dim comStat As comStatus = comStatus.ok
        Dim i, j As Integer
        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_READ_WATER_METH
            ack = sendReceiveEcuData(outputData, 1, inputData, 75)
            If ecuOnline Then
                ack = checkSync(75, inputData)
                If Not ack Then
                    comStat = comStatus.wrongSync
                    Debug.Print("wrong Sync")
                Else
                    With engineData.waterMethControl
                        .enable = inputData(2)
                        .percentStart = SignedIntConversion(inputData(3), inputData(4))
                        .percentEnd = SignedIntConversion(inputData(5), inputData(6))
                        .rampStart = SignedIntConversion(inputData(7), inputData(8))
                        .rampEnd = SignedIntConversion(inputData(9), inputData(10))

                        j = 16
                        For i = 0 To UBound(.percentArray)
                            .percentArray(i) = SignedIntConversion(inputData(j), inputData(j + 1))
                            j += 2
                        Next
                        For i = 0 To UBound(.rampArray)
                            .rampArray(i) = SignedIntConversion(inputData(j), inputData(j + 1))
                            j += 2
                        Next

                    End With

                End If
            Else
                comStat = comStatus.timeout
                Debug.Print("TimeOut")
            End If
        Else
            comStat = comStatus.offline
        End If
        Return comStat

    End Function
    ''' <summary>
    ''' Counterpart of writeWheelie. The same 75-byte layout fills engineData.wheelieControl,
    ''' including the channel and channel enable at bytes 11 and 12, and the heater settings at
    ''' fixed bytes 61 to 64 go into engineData itself.
    ''' </summary>
    Public Function readWheelie() As comStatus
        Dim ack As Boolean
        Dim comStat As comStatus = comStatus.ok
        Dim i, j As Integer
        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_READ_WHEELIE
            ack = sendReceiveEcuData(outputData, 1, inputData, 75)
            If ecuOnline Then
                ack = checkSync(75, inputData)
                If Not ack Then
                    comStat = comStatus.wrongSync
                    Debug.Print("wrong Sync")
                Else
                    With engineData.wheelieControl
                        .enable = inputData(2)
                        .percentStart = SignedIntConversion(inputData(3), inputData(4))
                        .percentEnd = SignedIntConversion(inputData(5), inputData(6))
                        .rampStart = SignedIntConversion(inputData(7), inputData(8))
                        .rampEnd = SignedIntConversion(inputData(9), inputData(10))
                        .channel = inputData(11)
                        .channelEnable = inputData(12)
                        j = 16
                        For i = 0 To UBound(.percentArray)
                            .percentArray(i) = SignedIntConversion(inputData(j), inputData(j + 1))
                            j += 2
                        Next
                        For i = 0 To UBound(.rampArray)
                            .rampArray(i) = SignedIntConversion(inputData(j), inputData(j + 1))
                            j += 2
                        Next

                    End With

                    With engineData
                        j = 61
                        .heaterEnable = inputData(j)
                        .heaterEnableChannel = inputData(j + 1)
                        .heaterPressureSetpoint = SignedIntConversion(inputData(j + 2), inputData(j + 3))
                    End With

                End If
            Else
                comStat = comStatus.timeout
                Debug.Print("TimeOut")
            End If
        Else
            comStat = comStatus.offline
        End If
        Return comStat
    End Function
    ''' <summary>
    ''' Sends a tune-management request. After the "Z" handshake, a six-byte frame carries command
    ''' and value in bytes 2 and 3, between the "PE" header and the "EP" footer. Both parameters are
    ''' untyped, so their values are converted to Byte when stored, and a value outside 0 to 255
    ''' raises an overflow at that point. When offline, no exchange happens and ack stays False, so
    ''' False is returned.
    ''' </summary>
    Public Function manageTune(ByVal command, ByVal value) As Boolean
        Dim ack As Boolean
        manageTune = False
        Debug.Print("manageTune " & command & " " & value)
        outputData(0) = INPUT_COMMAND_MANAGE_TUNE
        If ecuOnline Then
            ack = sendReceiveEcuData(outputData, 1, inputData, 1)
        End If
        If ack And inputData(0) = AscW("Z") Then

            outputData(0) = AscW("P")
            outputData(1) = AscW("E")
            outputData(2) = command
            outputData(3) = value
            outputData(4) = AscW("E")
            outputData(5) = AscW("P")

            manageTune = sendEcuData(outputData, 6)


        Else
            manageTune = False
        End If
        Return manageTune
    End Function
    ''' <summary>
    ''' Requests length bytes starting at address. After the "Z" handshake, an eight-byte frame
    ''' carries address and length as 16-bit values, high byte first, between the header and footer.
    ''' The reply is left in inputData with no sync test, and length must fit in the 512-byte
    ''' buffer. ecuOnline is not checked first.
    ''' </summary>
    Public Function readFramArray(ByVal address As Integer, ByVal length As Integer) As Boolean
        Dim ack As Boolean
        readFramArray = False

        outputData(0) = INPUT_COMMAND_READ_FRAM_ARRAY
        ack = sendReceiveEcuData(outputData, 1, inputData, 1)
        If ack And inputData(0) = AscW("Z") Then

            outputData(0) = AscW("P")
            outputData(1) = AscW("E")
            outputData(2) = HighByteUI(address)
            outputData(3) = LowByteUI(address)
            outputData(4) = HighByteUI(length)
            outputData(5) = LowByteUI(length)
            outputData(6) = AscW("E")
            outputData(7) = AscW("P")
            ack = sendReceiveEcuData(outputData, 8, inputData, length)
        Else
            ack = False
        End If
        Return ack
    End Function
    ''' <summary>
    ''' Checks a 260-byte transfer. The receive area is zeroed first so that stale data cannot pass,
    ''' and then payload bytes 2 to 257 must read 0, 1, 2 and so on up to 255 in order. It returns
    ''' the number of mismatches, 99 for a bad sync, and 0 when offline or when the exchange fails,
    ''' so a result of 0 alone does not prove the check ran.
    ''' </summary>
    Public Function readTest(ByVal page As UInt16) As Integer
        Dim ack As Boolean
        Dim errCnt As Integer
        Dim expectedByte As Integer
        errCnt = 0
        If ecuOnline Then

            outputData(0) = INPUT_COMMAND_TEST

            For i As Integer = 0 To 259
                inputData(i) = 0
            Next

            ack = sendReceiveEcuData(outputData, 1, inputData, 260)
            If ack Then
                ack = checkSync(260, inputData)
                If ack Then
                    expectedByte = 0
                    For j As Integer = 2 To 257
                        If inputData(j) <> expectedByte Then
                            Debug.Print("err " & CStr(j) & " " & CStr(expectedByte))
                            errCnt += 1
                        End If
                        expectedByte += 1
                    Next
                Else
                    Debug.Print("readDataAcqPage: error sync")
                    errCnt = 99
                End If

            End If
        End If

        Return errCnt

    End Function
    ''' <summary>
    ''' Programs the device EEPROM with a fixed description, a blank serial number, a manufacturer
    ''' string and self-powered set, reusing the existing structure if there is one. The description
    ''' is the same string OpenUsbPort searches for, so a device written here is selected on the
    ''' next open. The write happens only while the shared ftStatus is still FT_OK from the last
    ''' stored call; otherwise False is returned without touching the device.
    ''' </summary>
    Public Function WriteEEprom() As Boolean
        If ftData Is Nothing Then
            ftData = New FTDI.FT_XSERIES_EEPROM_STRUCTURE
        End If
        ftData.Description = "Maximizer 6"
        ftData.SerialNumber = " "
        ftData.Manufacturer = "Sample Devices"
        ftData.SelfPowered = True

        If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then
            ftStatus = ftDevice.WriteXSeriesEEPROM(ftData)
            If ftStatus = FTD2XX_NET.FTDI.FT_STATUS.FT_OK Then Return True Else Return False
        End If


    End Function

End Module
