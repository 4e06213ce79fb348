Imports System.IO
Imports FTD2XX_NET

''' <summary>
''' The controller link through frmCom, called as the program calls it, against the stand-in
''' controller behind the stand-in FTDI wrapper.
''' </summary>
Public Class ControllerLinkTests

    Private Const OK As FTDI.FT_STATUS = FTDI.FT_STATUS.FT_OK

    ''' <summary>
    ''' Runs steps on the UI thread with the controller found and every stored frame forgotten
    ''' (resetDefaultData), then puts engineData back as it was.
    ''' </summary>
    Private Shared Sub Online(steps As Action)
        Ui.Run(
            Sub()
                initGlobalData() : usbDriverLoadedFlag = True
                Assert.True(findTheEcu(False, False))
                Assert.True(resetDefaultData())
                Dim saved As engineDataType = CopyOf(engineData)
                Try
                    steps()
                Finally
                    engineData = saved
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' Online, with the stand-in's real-time frames read from a sensors file holding lines.
    ''' </summary>
    Private Shared Sub OnlineWithSensors(lines As String, steps As Action)
        Dim sensors As String = Path.GetTempFileName()
        Try
            File.WriteAllText(sensors, lines)
            Environment.SetEnvironmentVariable("CONTROLLER_SENSORS", sensors)
            Online(steps)
        Finally
            Environment.SetEnvironmentVariable("CONTROLLER_SENSORS", Nothing)
            File.Delete(sensors)
        End Try
    End Sub

    ''' <summary>engineData with its own copies of the arrays the frames fill.</summary>
    Private Shared Function CopyOf(data As engineDataType) As engineDataType
        Dim copy As engineDataType = data
        copy.stage = data.stage.Clone()
        For i As Integer = 0 To UBound(copy.stage, 1)
            For j As Integer = 0 To UBound(copy.stage, 2)
                With copy.stage(i, j)
                    .percentArray = .percentArray.Clone() : .rampArray = .rampArray.Clone()
                End With
            Next
        Next
        With copy.waterMethControl
            .percentArray = .percentArray.Clone() : .rampArray = .rampArray.Clone()
        End With
        With copy.wheelieControl
            .percentArray = .percentArray.Clone() : .rampArray = .rampArray.Clone()
        End With
        copy.user = data.user.Clone()
        For i As Integer = 0 To UBound(copy.user)
            With copy.user(i)
                .nameArray = .nameArray.Clone() : .valueArrayA = .valueArrayA.Clone() : .valueArrayB = .valueArrayB.Clone()
                .voltArrayA = .voltArrayA.Clone() : .voltArrayB = .voltArrayB.Clone()
            End With
        Next
        Return copy
    End Function

    <Fact>
    Public Sub FindTheEcuFindsTheControllerAndDecodesItsHello()
        Ui.Run(
            Sub()
                initGlobalData() : usbDriverLoadedFlag = True
                Array.Clear(buildDate, 0, 3) : Array.Clear(bootLoader, 0, 3)
                hardwareRevLevel = 0 : commInterfaceRevLevel = 0
                Assert.True(findTheEcu(False, False))
                Assert.True(ecuOnline) : Assert.True(ecuFoundFlag) : Assert.False(ecuInBootModeFlag)
                ' The stand-in's 17-byte hello: build date 12 3 24, boot loader 1.2.0,
                ' hardware rev 2, comm interface rev 1 (present because more than 16 bytes came).
                Assert.Equal(New Byte() {12, 3, 24}, buildDate)
                Assert.Equal(New Byte() {1, 2, 0}, bootLoader)
                Assert.Equal({CByte(2), CByte(1)}, {hardwareRevLevel, commInterfaceRevLevel})
            End Sub)
    End Sub

    <Fact>
    Public Sub ConfigComesBackAsWritten()
        Online(
            Sub()
                With engineData
                    .rpmMin = 1500 : .rpmDelay = 40000US : .tpsOpenVoltage = 410
                    .speedPulsesPerMileLong = 1000000UI : .pressureUnitsType = 1 : .dataAcqStartValue = -25
                End With
                Assert.True(writeConfig())
                With engineData
                    .rpmMin = 0 : .rpmDelay = 0 : .tpsOpenVoltage = 0
                    .speedPulsesPerMileLong = 0 : .pressureUnitsType = 0 : .dataAcqStartValue = 0
                End With
                Assert.Equal(comStatus.ok, readConfig())
                With engineData
                    Assert.Equal({1500S, 410S, -25S}, {.rpmMin, .tpsOpenVoltage, .dataAcqStartValue})
                    Assert.Equal(40000US, .rpmDelay)
                    Assert.Equal(1000000UI, .speedPulsesPerMileLong)
                    Assert.Equal(CByte(1), .pressureUnitsType)
                End With
            End Sub)
    End Sub

    <Fact>
    Public Sub StageComesBackAsWritten()
        Online(
            Sub()
                With engineData.stage(3, 1)
                    .enable = 1 : .rampType = 2 : .closedLoopSetPoint = -120 : .highSideDriverFlag = 1
                    .percentArray(0) = 250 : .percentArray(20) = 1000
                    .rampArray(0) = -3 : .rampArray(20) = 6500
                End With
                Assert.True(writeStage(3, 1))
                With engineData.stage(3, 1)
                    .enable = 0 : .rampType = 0 : .closedLoopSetPoint = 0 : .highSideDriverFlag = 0
                    .percentArray = New Short(20) {} : .rampArray = New Short(20) {}
                End With
                Assert.Equal(comStatus.ok, readStage(3, 1))
                With engineData.stage(3, 1)
                    Assert.Equal({CByte(1), CByte(2), CByte(1)}, {.enable, .rampType, .highSideDriverFlag})
                    Assert.Equal(-120S, .closedLoopSetPoint)
                    Assert.Equal({250S, 1000S}, {.percentArray(0), .percentArray(20)})
                    Assert.Equal({-3S, 6500S}, {.rampArray(0), .rampArray(20)})
                End With
            End Sub)
    End Sub

    <Fact>
    Public Sub UserInputComesBackAsWritten()
        Online(
            Sub()
                With engineData.user(2)
                    .enable = 1
                    .nameArray = StringToByteArray("Boost")
                    .valueArrayA = SingleToByteArray(30.5F)
                    .voltArrayB = SingleToByteArray(4.5F)
                End With
                Assert.True(writeUser())
                With engineData.user(2)
                    .enable = 0 : .name = "" : .valueA = 0 : .voltB = 0
                    .nameArray = New Byte(7) {} : .valueArrayA = New Byte(3) {} : .voltArrayB = New Byte(3) {}
                End With
                Assert.Equal(comStatus.ok, readUser())
                With engineData.user(2)
                    Assert.Equal(CByte(1), .enable)
                    Assert.Equal("Boost   ", .name)
                    Assert.Equal({30.5F, 4.5F}, {.valueA, .voltB})
                End With
            End Sub)
    End Sub

    <Fact>
    Public Sub WaterMethComesBackAsWritten()
        Online(
            Sub()
                With engineData.waterMethControl
                    .enable = 1 : .percentStart = 100 : .rampEnd = 8000
                    .percentArray(10) = 950 : .rampArray(10) = 7000
                End With
                Assert.True(writeWaterMeth())
                With engineData.waterMethControl
                    .enable = 0 : .percentStart = 0 : .rampEnd = 0
                    .percentArray = New Short(10) {} : .rampArray = New Short(10) {}
                End With
                Assert.Equal(comStatus.ok, readWaterMeth())
                With engineData.waterMethControl
                    Assert.Equal(CByte(1), .enable)
                    Assert.Equal({100S, 8000S, 950S, 7000S}, {.percentStart, .rampEnd, .percentArray(10), .rampArray(10)})
                End With
            End Sub)
    End Sub

    <Fact>
    Public Sub WheelieAndHeaterComeBackAsWritten()
        Online(
            Sub()
                With engineData.wheelieControl
                    .channel = 2 : .channelEnable = 1 : .percentEnd = -50
                    .percentArray(3) = 400 : .rampArray(10) = 1234
                End With
                engineData.heaterEnableChannel = 5 : engineData.heaterPressureSetpoint = 950
                Assert.True(writeWheelie())
                With engineData.wheelieControl
                    .channel = 0 : .channelEnable = 0 : .percentEnd = 0
                    .percentArray = New Short(10) {} : .rampArray = New Short(10) {}
                End With
                engineData.heaterEnableChannel = 0 : engineData.heaterPressureSetpoint = 0
                Assert.Equal(comStatus.ok, readWheelie())
                With engineData.wheelieControl
                    Assert.Equal({CByte(2), CByte(1)}, {.channel, .channelEnable})
                    Assert.Equal({-50S, 400S, 1234S}, {.percentEnd, .percentArray(3), .rampArray(10)})
                End With
                Assert.Equal(CByte(5), engineData.heaterEnableChannel)
                Assert.Equal(950S, engineData.heaterPressureSetpoint)
            End Sub)
    End Sub

    <Fact>
    Public Sub ReadRealTimeSensorsCalibratesAFrameFromTheSensorsFile()
        Dim frame(61) As Byte                                  ' bytes 2-61 of the &H0C answer
        frame(2) = &H19 : frame(3) = &H64 : frame(4) = 1       ' rpm 6500, valid
        frame(5) = &H2 : frame(6) = &H71 : frame(7) = 1        ' TPS 625 tenths of a percent, valid
        frame(8) = &H1 : frame(9) = &H13                       ' TPS sensor 275 hundredths of a volt
        frame(44) = &H5 : frame(45) = &H68                     ' battery 1384 hundredths of a volt
        frame(46) = &H1 : frame(47) = &HC4                     ' board sensor 0: 452 tenths of a °C
        frame(48) = &H1 : frame(49) = &H36                     ' board sensor 1: 310, the cooler
        OnlineWithSensors("0C " & String.Join(" ", frame.Skip(2).Select(Function(b) b.ToString("X2"))) & vbLf,
            Sub()
                ' Closed 0.50 V, open 4.10 V: the sensor's 2.75 V is (2.75 - 0.50) / (4.10 - 0.50)
                ' = 62.5 %, the percent the controller sends (625 tenths).
                engineData.tpsClosedVoltage = 50 : engineData.tpsOpenVoltage = 410
                Assert.True(readRealTimeSensors())
                With realTimeData
                    ' rpm.cal = raw = &H1964 = 6500.
                    Assert.Equal(6500.0F, .rpm.cal)
                    ' tps.cal = ecuUnitsToPercent(&H0271 = 625) = 625 / 10 = 62.5 %.
                    Assert.Equal(62.5, .tps.cal, 3)
                    ' batteryVoltage.cal = &H0568 / 100 = 1384 / 100 = 13.84 V.
                    Assert.Equal(13.84, .batteryVoltage.cal, 3)
                    ' The hotter board sensor, 0: &H01C4 = 452 -> 45.2 °C -> 45.2 * 9 / 5 + 32
                    ' = 81.36 + 32 = 113.36 °F, kept in systemTemperature.
                    Assert.Equal(113.36, .systemTemperature.cal, 2)
                End With
            End Sub)
    End Sub

    <Fact>
    Public Sub ReadRealTimeRepeatsSolenoidZeroInSlotFourForAfrControl()
        ' Solenoid 0's block: percent 500 (bytes 2-3), over-current 0, status 2 (armed),
        ' time 0, value 3000 (bytes 8-9, &H0BB8), where AFR Control's cursor stands.
        OnlineWithSensors("0A 01 F4 00 02 00 00 0B B8" & vbLf,
            Sub()
                Assert.True(readRealTime())
                With realTimeData
                    Assert.Equal(3000.0F, .solenoidValue(4))
                    Assert.Equal(50.0F, .solenoidPercent(4).cal)
                    Assert.Equal(1.0F, .solenoidArm(4).cal)
                End With
            End Sub)
    End Sub

    <Fact>
    Public Sub RealTimeRepliesWithABadSyncLeaveTheDataAsTheyWere()
        ' Solenoid 0's value 3000 (bytes 8-9) in the &H0A frame, rpm 3000 (bytes 2-3) in &H0C.
        OnlineWithSensors("0A 00 00 00 00 00 00 0B B8" & vbLf & "0C 0B B8 01" & vbLf,
            Sub()
                Assert.True(readRealTime())
                Assert.True(readRealTimeSensors())
                ' A reset's "Z" is left unread, so the next reply comes in one byte late:
                ' "Z" "P" "E" ..., with neither its header nor its footer in place.
                Assert.True(sendEcuData(New Byte() {&H3D}, 1))
                Assert.False(readRealTime())
                Assert.True(sendEcuData(New Byte() {&H3D}, 1))
                Assert.False(readRealTimeSensors())
                Assert.Equal(3000.0F, realTimeData.solenoidValue(0))
                Assert.Equal(3000.0F, realTimeData.rpm.raw)
            End Sub)
    End Sub

    <Fact>
    Public Sub ECUVersionIsNotAvailableWhenTheHelloGetsNoAnswer()
        Ui.Run(
            Sub()
                initGlobalData() : usbDriverLoadedFlag = True
                Assert.True(findTheEcu(False, False))          ' the hello answer holds 4.1.0
                ' After the "Z" to a config write the controller takes the next 90 bytes as the
                ' frame, so a hello sent now gets no answer.
                Dim reply(511) As Byte
                Assert.True(sendReceiveEcuData(New Byte() {&HE}, 1, reply, 1))
                Try
                    Assert.Equal("N/A", getECUVersion())
                    Assert.Equal({"Communication Lost."}, Ui.Messages)
                Finally
                    sendEcuData(New Byte(89) {}, 90)            ' ends the frame; the rest is ignored
                    resetDefaultData()
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub AnUnknownCommandTakesTheControllerOffline()
        Ui.Run(
            Sub()
                initGlobalData() : usbDriverLoadedFlag = True
                Assert.True(findTheEcu(False, False))
                Dim reply(511) As Byte
                ' &H7F gets no answer: after about 3 s the link is given up.
                Assert.False(sendReceiveEcuData(New Byte() {&H7F}, 1, reply, 1))
                Assert.False(ecuOnline)
                Assert.Contains("Communication Lost.", Ui.Messages)
            End Sub)
    End Sub

    <Fact>
    Public Sub WriteEEpromStoresTheDescriptionTheDeviceListReports()
        Ui.Run(
            Sub()
                initGlobalData() : usbDriverLoadedFlag = True
                Assert.True(findTheEcu(False, False))
                Dim programmed As New FTDI.FT_XSERIES_EEPROM_STRUCTURE
                Assert.Equal(OK, ftDevice.ReadXSeriesEEPROM(programmed))
                Dim savedData As FTDI.FT_XSERIES_EEPROM_STRUCTURE = ftData
                Try
                    ' A chip as it leaves FTDI, read into ftData as the USB window reads it.
                    Assert.Equal(OK, ftDevice.WriteXSeriesEEPROM(New FTDI.FT_XSERIES_EEPROM_STRUCTURE With {
                        .Description = "FT230X Basic UART", .SerialNumber = "DK0ABCDE", .Manufacturer = "FTDI"}))
                    ftData = New FTDI.FT_XSERIES_EEPROM_STRUCTURE
                    Assert.Equal(OK, ftDevice.ReadXSeriesEEPROM(ftData))

                    Assert.True(WriteEEprom())
                    Dim list(0) As FTDI.FT_DEVICE_INFO_NODE
                    Assert.Equal(OK, ftDevice.GetDeviceList(list))
                    Assert.Equal("Maximizer 6", list(0).Description)
                    Assert.Equal(" ", list(0).SerialNumber)
                Finally
                    ftData = savedData
                    ftDevice.WriteXSeriesEEPROM(programmed)     ' a programmed unit again
                End Try
            End Sub)
    End Sub

End Class
