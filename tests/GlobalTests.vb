''' <summary>
''' The rules the frame jobs rest on: each unit conversion against a value worked out from its
''' callers and against its inverse, the big-endian byte helpers on signed edges, a user input's
''' name and calibration through their byte forms, and the array sizes the frames assume.
''' </summary>
Public Class GlobalTests

    <Fact>
    Public Sub PercentIsTenths()
        ' frmStage's graph tops out at percentToEcuUnits(100), the TPS arm box shows F1, and
        ' calRealTimeSensors reads water/meth percent as raw / 10: 100 % is 1000, 75.5 % is 755.
        Assert.Equal(1000S, percentToEcuUnits(100))
        Assert.Equal(75.5F, ecuUnitsToPercent(755), 3)
        ' Nearest tenth, not truncated: 33.37 is 334.
        Assert.Equal(334S, percentToEcuUnits(33.37F))
        ' Out-of-range entries store the Short limit instead of throwing.
        Assert.Equal(Short.MaxValue, percentToEcuUnits(5000))
        Assert.Equal(Short.MinValue, percentToEcuUnits(-5000))
        For Each u As Short In {-1000S, 0S, 1S, 7S, 505S, 1000S}
            Assert.Equal(u, percentToEcuUnits(ecuUnitsToPercent(u)))
        Next
    End Sub

    <Fact>
    Public Sub VoltsAreHundredths()
        ' The TPS voltage boxes take 0 to 5 V with two decimals (F2): 4.50 V is 450, 5 V is 500.
        Assert.Equal(450S, voltsToEcuUnits(4.5F))
        Assert.Equal(500S, voltsToEcuUnits(5))
        Assert.Equal(2.5F, ecuUnitsToVolts(250), 3)
        For Each u As Short In {-5S, 0S, 1S, 250S, 499S, 500S}
            Assert.Equal(u, voltsToEcuUnits(ecuUnitsToVolts(u)))
        Next
    End Sub

    <Fact>
    Public Sub TimeIsHundredthsOfASecond()
        ' Time-outs take 0 to 2 s with two decimals (F2); frmStage's default time ramp ends at
        ' timeToEcuUnits(10): 2 s is 200, 10 s is 1000, 1.5 s is 150.
        Assert.Equal(200S, timeToEcuUnits(2))
        Assert.Equal(1000S, timeToEcuUnits(10))
        Assert.Equal(1.5F, ecuUnitsToTime(150), 3)
        For Each u As Short In {0S, 1S, 150S, 200S, 1000S}
            Assert.Equal(u, timeToEcuUnits(ecuUnitsToTime(u)))
        Next
    End Sub

    <Fact>
    Public Sub SpeedIsTenthsOfTheChosenUnit()
        ' calRealTimeSensors reads live speed as raw / 10 (shown F1): 655 is 65.5. The units
        ' combo only changes captions (frmConfig does not rescale), so kph gives the same numbers.
        initGlobalData()
        Dim savedUnits As Byte = engineData.speedUnits
        Try
            For Each units As Byte In {CByte(speedUnitsOptions.mph), CByte(speedUnitsOptions.kph)}
                engineData.speedUnits = units
                Assert.Equal(65.5F, ecuUnitsToSpeed(655), 3)
                Assert.Equal(3000S, speedToEcuUnits(300))
                For Each u As Short In {0S, 1S, 7S, 655S, 3000S}
                    Assert.Equal(u, speedToEcuUnits(ecuUnitsToSpeed(u)))
                Next
            Next
        Finally
            engineData.speedUnits = savedUnits
        End Try
    End Sub

    <Fact>
    Public Sub PressureIsMapInHundredthsPsiOrTenthsKpaAndN2OInWholeUnits()
        Dim psi As Integer = pressureTypes.psi, kPa As Integer = pressureTypes.kPa
        ' MAP boxes: psi F2 (-15 to 300), kPa F1 (-104 to 2068). correctMap multiplies the stored
        ' numbers by 1.4503825 going kPa to psi: 100.0 kPa = 1000 becomes 1450 = 14.50 psi, which
        ' is 100 kPa in psi (14.504).
        Assert.Equal(1000S, pressureToEcuUnits(100, 0, kPa, False))
        Assert.Equal(1450S, pressureToEcuUnits(14.5F, 0, psi, False))
        Assert.Equal(14.5F, ecuUnitsToPressure(1450, 0, psi, False), 3)
        Assert.Equal(100.0F, ecuUnitsToPressure(1000, 0, kPa, False), 3)
        ' N2O boxes are F0 in both units; correctPressure's 0.14503825 maps whole kPa to whole
        ' psi. The "0-1500 psi Sensor" full scale is 1500, or 1500 * 6.894757 = 10342 kPa.
        Assert.Equal(1500S, pressureToEcuUnits(1500, 1, psi, True))
        Assert.Equal(10342S, pressureToEcuUnits(10342.14F, 1, kPa, True))
        Assert.Equal(30000.0F, ecuUnitsToPressure(30000, 0, kPa, True), 3)
        ' The sensor type never changes the scale.
        For sensor As Integer = 0 To 3
            For Each u As Short In {-1470S, 0S, 1S, 7S, 1450S, 30000S}
                Assert.Equal(u, pressureToEcuUnits(ecuUnitsToPressure(u, sensor, psi, False), sensor, psi, False))
                Assert.Equal(u, pressureToEcuUnits(ecuUnitsToPressure(u, sensor, kPa, False), sensor, kPa, False))
            Next
            For Each u As Short In {0S, 1S, 1500S, 4361S, 10342S, 30000S}
                Assert.Equal(u, pressureToEcuUnits(ecuUnitsToPressure(u, sensor, psi, True), sensor, psi, True))
                Assert.Equal(u, pressureToEcuUnits(ecuUnitsToPressure(u, sensor, kPa, True), sensor, kPa, True))
            Next
        Next
    End Sub

    <Fact>
    Public Sub LambdaIsHundredthsAndReadingsShowAsAfrOfTheFuel()
        initGlobalData()
        Dim savedUnits As Byte = engineData.lambdaUnitsType
        Dim savedFuel As Byte = engineData.lambdaFuelType
        Try
            ' Settings are already in the shown units, two decimals (F2, AFR limits up to 327 =
            ' 32700): 14.70 AFR is 1470 and 0.85 lambda is 85 whatever the units setting.
            engineData.lambdaUnitsType = 1
            Assert.Equal(1470S, lambdaToEcuUnits(14.7F, False))
            Assert.Equal(0.85F, ecuUnitsToLambda(85, False), 3)

            ' A sensor reading of 100 is lambda 1.00; shown as AFR it is the fuel's stoichiometric
            ' ratio from fixLambda: gasoline (type 0) 14.7, E85 (LAMBDA_FUEL_TYPE_E85 = 6) 9.8.
            engineData.lambdaUnitsType = lambdaUnitsOptions.lambda
            Assert.Equal(1.0F, ecuUnitsToLambda(100, True), 3)
            engineData.lambdaUnitsType = 1
            engineData.lambdaFuelType = 0
            Assert.Equal(14.7F, ecuUnitsToLambda(100, True), 3)
            Assert.Equal(100S, lambdaToEcuUnits(14.7F, True))
            engineData.lambdaFuelType = 6
            Assert.Equal(9.8F, ecuUnitsToLambda(100, True), 3)
            Assert.Equal(100S, lambdaToEcuUnits(9.8F, True))
            For Each u As Short In {70S, 100S, 123S, 32700S}
                Assert.Equal(u, lambdaToEcuUnits(ecuUnitsToLambda(u, True), True))
                Assert.Equal(u, lambdaToEcuUnits(ecuUnitsToLambda(u, False), False))
            Next
        Finally
            engineData.lambdaUnitsType = savedUnits
            engineData.lambdaFuelType = savedFuel
        End Try
    End Sub

    <Fact>
    Public Sub ByteHelpersKeepSignedEdgesHighByteFirst()
        ' Frames carry 16-bit values high byte first: readConfig's bytes &H01 &HF4 give 500.
        Assert.Equal(New Byte() {&H1, &HF4}, {HighByteSI(500), LowbyteSI(500)})
        Assert.Equal(500S, SignedIntConversion(&H1, &HF4))
        Assert.Equal(New Byte() {&HFF, &HFF}, {HighByteSI(-1), LowbyteSI(-1)})
        Assert.Equal(New Byte() {&H80, &H0}, {HighByteSI(-32768), LowbyteSI(-32768)})
        Assert.Equal(-1S, SignedIntConversion(&HFF, &HFF))
        Assert.Equal(Short.MinValue, SignedIntConversion(&H80, &H0))
        Assert.Equal(Short.MaxValue, SignedIntConversion(&H7F, &HFF))
        For Each v As Short In {Short.MinValue, -1S, 0S, 500S, Short.MaxValue}
            Assert.Equal(v, SignedIntConversion(HighByteSI(v), LowbyteSI(v)))
        Next

        ' The unsigned pair (rpmDelay) reads the same bytes as 0 to 65535.
        Assert.Equal(New Byte() {&H80, &H0}, {HighByteUI(&H8000), LowByteUI(&H8000)})
        Assert.Equal(New Byte() {&HFF, &HFF}, {HighByteUI(&HFFFF), LowByteUI(&HFFFF)})
        Assert.Equal(CUShort(&H8000), unSignedIntConversion(&H80, &H0))
        Assert.Equal(UShort.MaxValue, unSignedIntConversion(&HFF, &HFF))
        For Each v As Integer In {0, 500, &H8000, &HFFFF}
            Assert.Equal(CUShort(v), unSignedIntConversion(HighByteUI(v), LowByteUI(v)))
        Next

        ' Four bytes, highest first: writeConfig's example 00 0F 42 40 is 1000000.
        Assert.Equal(1000000UI, unSignedLongConversion({&H0, &HF, &H42, &H40}))
        Assert.Equal(&H80000000UI, unSignedLongConversion({&H80, &H0, &H0, &H0}))
        Assert.Equal(UInteger.MaxValue, unSignedLongConversion({&HFF, &HFF, &HFF, &HFF}))
    End Sub

    <Fact>
    Public Sub UserInputNameAndCalibrationSurviveTheirBytes()
        ' frmConfig stores trimAndPad(text, 8) and StringToByteArray of it; readUser gets the name
        ' back with ByteArrayToString, so the two must agree or every read looks like an edit.
        For Each typed As String In {"  Boost  ", "Nitrous Pressure", "EGT °F", ""}
            Dim name As String = trimAndPad(typed, 8)
            Dim bytes As Byte() = StringToByteArray(name)
            Assert.Equal(8, bytes.Length)
            Assert.Equal(name, ByteArrayToString(bytes))
        Next
        Assert.Equal("Boost   ", trimAndPad("  Boost  ", 8))
        Assert.Equal("Nitrous ", trimAndPad("Nitrous Pressure", 8))
        ' A blank controller sends zero bytes: they read as the padded empty name.
        Assert.Equal(trimAndPad("", 8), ByteArrayToString(New Byte(7) {}))

        ' Calibration Singles go out high byte first: 4.5 is IEEE &H40900000.
        Assert.Equal(New Byte() {&H40, &H90, &H0, &H0}, SingleToByteArray(4.5F))
        Assert.Equal(4.5F, ByteArrayToSingle({&H40, &H90, &H0, &H0}))
        For Each v As Single In {0F, 0.5F, 4.5F, -14.7F, 100.25F, 1234.567F}
            Assert.Equal(v, ByteArrayToSingle(SingleToByteArray(v)))
        Next
    End Sub

    <Fact>
    Public Sub InitGlobalDataSizesArraysToTheirFrames()
        ' writeStage packs percentArray then rampArray from byte 26, two bytes a value, and puts
        ' firstGearResetType at byte 110: 42 values for each of outputs 0 to 4 and tunes 0 to 2.
        ' The water/meth and wheelie arrays start at byte 16 and end at byte 59.
        initGlobalData()
        Assert.Equal(5, engineData.stage.GetLength(0))
        Assert.Equal(3, engineData.stage.GetLength(1))
        For Each s As stageType In engineData.stage
            Assert.Equal(110, 26 + 2 * (s.percentArray.Length + s.rampArray.Length))
        Next
        With engineData.waterMethControl
            Assert.Equal(60, 16 + 2 * (.percentArray.Length + .rampArray.Length))
        End With
        With engineData.wheelieControl
            Assert.Equal(60, 16 + 2 * (.percentArray.Length + .rampArray.Length))
        End With
    End Sub

End Class
