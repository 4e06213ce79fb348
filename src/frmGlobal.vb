Imports System.IO

''' <summary>
''' State shared by every window and by frmCom: the controller's settings and live data, the link
''' flags, byte helpers for the big-endian frames, unit conversions, combo lists, constants and
''' colours. initGlobalData must run once at start, before any window is built or any frame is read,
''' because the arrays inside engineData and realTimeData are Nothing until it sizes them.
''' </summary>
Module frmGlobal

#Region "constants and enums"

    ''' <summary>
    ''' First index of engineData.stage: outputs 1 to 4 are 0 to 3 and AFR Control is 4.
    ''' </summary>
    Public Enum stageOutputOptions
        output1 = 0
        output2 = 1
        closedLoop = 4
    End Enum

    ''' <summary>
    ''' engineData.lambdaUnitsType: 0 shows lambda, 1 shows AFR (lambdaDisplayArray order).
    ''' </summary>
    Public Enum lambdaUnitsOptions
        lambda = 0
    End Enum

    ''' <summary>
    ''' engineData.speedUnits, in speedUnitsTypeArray order.
    ''' </summary>
    Public Enum speedUnitsOptions
        mph = 0
        kph = 1
    End Enum

    ''' <summary>
    ''' mapUnitsType and pressureUnitsType, in pressureUnitsTypeArray order.
    ''' </summary>
    Public Enum pressureTypes
        psi = 0
        kPa = 1
    End Enum

    ''' <summary>
    ''' engineData.wheelieControl.channel, in wheelieChannelArray order.
    ''' </summary>
    Public Const WHEELIE_CHANNEL_A As Integer = 0
    Public Const WHEELIE_CHANNEL_B As Integer = 1
    Public Const WHEELIE_CHANNEL_C As Integer = 2

    ''' <summary>
    ''' stage rampTimeType that restarts the time ramp when TPS drops below the arm percentage
    ''' (rampTimeArray index).
    ''' </summary>
    Public Const RAMP_TIME_RESET As Integer = 0

    ''' <summary>
    ''' engineData.heaterEnableChannel, in inputChannelArray order. Each pair reads one user input:
    ''' A is userAnalog(0), B is 1, C is 2.
    ''' </summary>
    Public Const INPUT_CHANNEL_NOT_USED As Integer = 0
    Public Const INPUT_CHANNEL_A1 As Integer = 1
    Public Const INPUT_CHANNEL_A2 As Integer = 2
    Public Const INPUT_CHANNEL_B1 As Integer = 3
    Public Const INPUT_CHANNEL_B2 As Integer = 4
    Public Const INPUT_CHANNEL_C1 As Integer = 5
    Public Const INPUT_CHANNEL_C2 As Integer = 6

#End Region

#Region "combo lists"

    ' Each list position is the value stored in engineData and sent to the controller, so entries
    ' may only be appended.

    Public controllerTypeArray() As String = {"Outputs 1 and 2", "Output 1 only", "AFR Control"}
    Public stageTypeArray() As String = {"Progressive", "Water/Meth"}

    ''' <summary>
    ''' rpmMult holds an index into the master list; the combo shows rpmMultArray and frmConfig
    ''' matches the two by text.
    ''' </summary>
    Public rpmMultArrayMaster() As String = {"1 cylinder", "2 cylinders", "3 cylinders", "4 cylinders", "5 cylinders", "6 cylinders", "8 cylinders", "10 cylinders", "12 cylinders"}
    Public rpmMultArray() As String = {"1 cylinder", "2 cylinders", "3 cylinders", "4 cylinders", "5 cylinders", "6 cylinders", "8 cylinders", "10 cylinders", "12 cylinders"}

    ''' <summary>
    ''' The master order is fixed by frmConfig's LAMBDA_FUEL_TYPE constants (gasoline 0 to E70 7).
    ''' </summary>
    Public lambdaFuelTypeArrayMaster() As String = {"Gasoline", "LPG", "Methanol", "CNG", "E100", "E90", "E85", "E70"}
    Public lambdaFuelTypeArray() As String = {"Gasoline", "LPG", "Methanol", "CNG", "E100", "E90", "E85", "E70"}
    Public lambdaDisplayArray() As String = {"Lambda", "AFR"}

    ''' <summary>
    ''' Type 0 is calibrated by the user; the others get their calibration from pickMapCalValues
    ''' and pickPressureCalValues.
    ''' </summary>
    Public mapSensorArray() As String = {"User Defined", "1 Bar MAP Sensor", "2 Bar MAP Sensor", "3 Bar MAP Sensor"}
    Public pressureSensorArray() As String = {"User Defined", "0-1500 psi Sensor", "0-2000 psi Sensor", "0-3000 psi Sensor"}
    Public pressureUnitsTypeArray() As String = {"psi", "kPa"}
    Public speedUnitsTypeArray() As String = {"MPH", "KPH"}
    Public speedSensorTypeArray() As String = {"Hall Effect", "Magnetic (VR)"}

    Public inputChannelArray() As String = {"Not Used", "Input A1", "Input A2", "Input B1", "Input B2", "Input C1", "Input C2"}
    Public wheelieChannelArray() As String = {"Channel A", "Channel B", "Channel C"}

    ''' <summary>
    ''' Stage rampType codes: 0 RPM, 1 time, 2 TPS, 3 pressure (MAP), 4 speed.
    ''' </summary>
    Public rampTypeArray() As String = {"RPM", "Time", "TPS", "MAP Pressure", "Speed"}
    Public rampTimeArray() As String = {"Resets", "Pauses"}
    Public freqTypeArray() As String = {"10", "15", "20", "25", "30"}
    Public firstGearResetTypeArray() As String = {"When Disarmed", "At Power Off"}
    ''' <summary>
    ''' armType 0 means the arm input is not used (frmData then skips the arm item).
    ''' </summary>
    Public armTypeArray() As String = {"Not Be Used", "Arm This Output"}

#End Region

#Region "colours"

    Public foreColorLabel As Color = Color.Black
    Public backColorLabel As Color = Color.Gainsboro
    Public foreColorData As Color = Color.Black
    Public backColorData As Color = Color.White
    Public foreColorError As Color = Color.White
    Public backColorError As Color = Color.Red

#End Region

#Region "data"

    Public engineData As engineDataType
    Public realTimeData As realTimeDataType

    ''' <summary>
    ''' Indexed by each window's windowNumber: 1 to 5 stages, 6 config, 7 data, 9 heater,
    ''' 10 water/meth, 13 wheelie. Index 0 is unused.
    ''' </summary>
    Public saveWindow() As windowType
    Public windowWithFocus As Integer
    Public overrideDisposeFlag As Boolean
    Public useEgtFlag As Boolean
    Public superUserFlag As Boolean
    Public msgBoxTitle As String = "brateLor"

#End Region

#Region "controller link"

    Public ecuOnline As Boolean
    Public ecuFoundFlag As Boolean
    Public ecuInBootModeFlag As Boolean
    Public usbDriverLoadedFlag As Boolean
    Public waitForBytesFlag As Boolean
    Public ft_raw_reset As Boolean

    ''' <summary>
    ''' From the hello reply: build date bytes 6 to 8, boot loader version bytes 10 to 12.
    ''' </summary>
    Public buildDate() As Byte
    Public bootLoader() As Byte
    Public hardwareRevLevel As Byte
    Public commInterfaceRevLevel As Byte

    ''' <summary>
    ''' Data acquisition: 16 directory bytes, a 256-byte file list holding 64 start and end pages,
    ''' and one 256-byte page.
    ''' </summary>
    Public dataAcqDirectory() As Byte
    Public dataAcqFileList() As Byte
    Public dataAcqStartPage() As Integer
    Public dataAcqEndPage() As Integer
    Public dataAcqPage() As Byte

#End Region

#Region "display update"

    ''' <summary>
    ''' One 65-byte HID report each: usb.vb sends outputBuffer(0 to outputBufferLength) after the
    ''' report ID, and copies a whole input report, report ID at index 0, into inputBuffer.
    ''' </summary>
    Public outputBuffer() As Byte
    Public outputBufferLength As Byte
    Public inputBuffer() As Byte
    Public inputBufferLength As Integer
    Public waitForDataFlag As Boolean

    Public UpdateErrorException As String = ""
    Public ProgressBarLabel As String = ""
    Public ProgressBarMaximum As Integer
    Public Nx6FileList As List(Of FileDownload)
    ''' <summary>
    ''' Folder for downloaded and extracted update files, ending in a separator. initGlobalData
    ''' creates it.
    ''' </summary>
    Public TmpFileLocation As String = Path.Combine(Path.GetTempPath(), "brateLor") & Path.DirectorySeparatorChar
    Public Token As String

#End Region

#Region "initialisation"

    ''' <summary>
    ''' Sizes every array the frames and windows index. Runs once at program start; later calls
    ''' return at once so the data already read is kept.
    ''' </summary>
    Public Sub initGlobalData()
        Dim i, j As Integer

        If engineData.stage IsNot Nothing Then Return

        With engineData
            ' Five outputs (1 to 4 and AFR Control) by three tunes. Each stage frame packs both
            ' arrays from byte 26 to 109: 21 + 21 values = 84 bytes.
            ReDim .stage(4, 2)
            For i = 0 To UBound(.stage, 1)
                For j = 0 To UBound(.stage, 2)
                    ReDim .stage(i, j).percentArray(20)
                    ReDim .stage(i, j).rampArray(20)
                Next
            Next

            ' The 75-byte water/meth and wheelie frames carry the arrays from byte 16: 11 + 11
            ' values end at byte 59, before the heater bytes at 61.
            ReDim .waterMethControl.percentArray(10)
            ReDim .waterMethControl.rampArray(10)
            ReDim .wheelieControl.percentArray(10)
            ReDim .wheelieControl.rampArray(10)

            ' Three user inputs: an 8-byte name and four 4-byte Singles each. The default line is
            ' 0 V = 0 and 5 V = 5, so an unread input shows its voltage instead of NaN.
            ReDim .user(2)
            For i = 0 To 2
                With .user(i)
                    .name = trimAndPad("Input " & ChrW(AscW("A") + i), 8)
                    .nameArray = StringToByteArray(.name)
                    .voltA = 0
                    .valueA = 0
                    .voltB = 5
                    .valueB = 5
                    .voltArrayA = SingleToByteArray(.voltA)
                    .valueArrayA = SingleToByteArray(.valueA)
                    .voltArrayB = SingleToByteArray(.voltB)
                    .valueArrayB = SingleToByteArray(.valueB)
                End With
            Next

            ' No frame carries this list.
            .dataAcqSaveList = New Byte() {}
        End With

        With realTimeData
            ' Solenoids 0 to 3 come from the real-time frame; slot 4 is AFR Control, which
            ' calRealTimeData fills from solenoid 0.
            ReDim .solenoidPercent(4)
            ReDim .solenoidStatus(4)
            ReDim .solenoidArm(4)
            ReDim .solenoidGear(4)
            ReDim .solenoidDigitalOut(4)
            ReDim .solenoidOverCurrentCounter(4)
            ReDim .solenoidTime(4)
            ReDim .solenoidValue(4)
            ReDim .userAnalog(2)
            ReDim .boardTemp(1)
            ReDim .current(3)
            ReDim .currentIsr(3)
            ReDim .currentMax(3)
            ReDim .currentBits(3)
            ReDim .currentIsrBits(3)
            ReDim .isrCount(3)

            For i = 0 To 4
                Dim outputName As String
                If i = stageOutputOptions.closedLoop Then outputName = "AFR Control" Else outputName = "Output #" & (i + 1)
                .solenoidPercent(i).name = outputName
                .solenoidArm(i).name = outputName & " Arm"
                .solenoidArm(i).onString = "Armed"
                .solenoidArm(i).offString = "Not Armed"
                .solenoidGear(i).name = outputName & " Gear"
                .solenoidGear(i).onString = "Locked Out"
                .solenoidGear(i).offString = "Off"
            Next
            For i = 0 To 2
                .userAnalog(i).name = engineData.user(i).name
            Next
        End With

        ReDim saveWindow(13)
        resetWindowPositions()

        ReDim buildDate(2)
        ReDim bootLoader(2)
        ReDim dataAcqDirectory(15)
        ReDim dataAcqFileList(255)
        ReDim dataAcqStartPage(63)
        ReDim dataAcqEndPage(63)
        ReDim dataAcqPage(255)

        ReDim outputBuffer(64)
        ReDim inputBuffer(64)

        Try
            Directory.CreateDirectory(TmpFileLocation)
        Catch ex As Exception
            UpdateErrorException = "Cannot create " & TmpFileLocation & ": " & ex.Message
        End Try

        updateUnitStrings()
    End Sub

    ''' <summary>
    ''' Starting position of every window, cascaded from the top left; all closed and normal.
    ''' Width and height are the outer size each window opens with.
    ''' </summary>
    Public Sub resetWindowPositions()
        If saveWindow Is Nothing Then ReDim saveWindow(13)
        For i As Integer = 1 To UBound(saveWindow)
            With saveWindow(i)
                .top = 80 + 25 * (i - 1)
                .left = 40 + 25 * (i - 1)
                Select Case i
                    Case 1 To 4
                        .width = 606 : .height = 574
                    Case 5
                        .width = 816 : .height = 574
                    Case 6
                        .width = 846 : .height = 399
                    Case 7
                        .width = 700 : .height = 160
                    Case 9
                        .width = 266 : .height = 219
                    Case 10, 13
                        .width = 606 : .height = 504
                    Case Else
                        .width = 400 : .height = 300
                End Select
                .open = False
                .windowState = FormWindowState.Normal
            End With
        Next
    End Sub

    ''' <summary>
    ''' Sets the names, units and formats of the live values from the unit settings in engineData.
    ''' Call again after any unit change.
    ''' </summary>
    Public Sub updateUnitStrings()
        If realTimeData.solenoidPercent Is Nothing Then Return

        With realTimeData
            .rpm.name = "RPM"
            .rpm.unitStr = ""
            .rpm.formatStr = "F0"

            .tps.name = "TPS"
            .tps.unitStr = "%"
            .tps.formatStr = "F1"

            .map.name = "MAP"
            If engineData.mapUnitsType = pressureTypes.kPa Then
                .map.unitStr = "kPa"
                .map.formatStr = "F1"
            Else
                .map.unitStr = "psi"
                .map.formatStr = "F2"
            End If

            .pressure.name = "N2O Pressure"
            If engineData.pressureUnitsType = pressureTypes.kPa Then .pressure.unitStr = "kPa" Else .pressure.unitStr = "psi"
            .pressure.formatStr = "F0"

            If engineData.lambdaUnitsType = lambdaUnitsOptions.lambda Then
                .lambda.name = "Lambda"
                .lambda.unitStr = "lambda"
            Else
                .lambda.name = "AFR"
                .lambda.unitStr = "AFR"
            End If
            .lambda.formatStr = "F2"

            .speed.name = "Speed"
            If engineData.speedUnits = speedUnitsOptions.kph Then .speed.unitStr = "KPH" Else .speed.unitStr = "MPH"
            .speed.formatStr = "F1"

            .waterMethPercent.name = "Water/Meth"
            .waterMethPercent.unitStr = "%"
            .waterMethPercent.formatStr = "F1"

            .wheeliePercent.name = "Wheelie"
            .wheeliePercent.unitStr = "%"
            .wheeliePercent.formatStr = "F1"
            .wheelieVolt.name = "Wheelie Sensor"
            .wheelieVolt.unitStr = "volts"
            .wheelieVolt.formatStr = "F2"

            .batteryVoltage.name = "Battery"
            .batteryVoltage.unitStr = "volts"
            .batteryVoltage.formatStr = "F2"
            .systemTemperature.name = "Temperature"
            .systemTemperature.unitStr = "°F"
            .systemTemperature.formatStr = "F1"

            For i As Integer = 0 To UBound(.solenoidPercent)
                .solenoidPercent(i).unitStr = "%"
                .solenoidPercent(i).formatStr = "F1"
            Next
            For i As Integer = 0 To UBound(.userAnalog)
                .userAnalog(i).unitStr = ""
                .userAnalog(i).formatStr = "F2"
            Next
        End With
    End Sub

#End Region

#Region "byte helpers"

    ''' <summary>
    ''' Two frame bytes, high byte first, as a signed 16-bit value: &H80 &H00 is -32768.
    ''' </summary>
    Public Function SignedIntConversion(ByVal highByte As Byte, ByVal lowByte As Byte) As Short
        Dim value As Integer = CInt(highByte) * 256 + lowByte
        If value > 32767 Then value -= 65536
        Return CShort(value)
    End Function

    ''' <summary>
    ''' Two frame bytes, high byte first, as 0 to 65535.
    ''' </summary>
    Public Function unSignedIntConversion(ByVal highByte As Byte, ByVal lowByte As Byte) As UShort
        Return CUShort(CInt(highByte) * 256 + lowByte)
    End Function

    ''' <summary>
    ''' Four bytes, data(0) the highest, as 0 to 4294967295.
    ''' </summary>
    Public Function unSignedLongConversion(ByVal data() As Byte) As UInteger
        Dim value As UInteger = 0
        For i As Integer = 0 To 3
            value = (value << 8) Or data(i)
        Next
        Return value
    End Function

    ''' <summary>
    ''' High and low byte of a signed 16-bit value (two's complement): -1 gives &HFF &HFF.
    ''' </summary>
    Public Function HighByteSI(ByVal value As Integer) As Byte
        Return CByte((value >> 8) And &HFF)
    End Function

    Public Function LowbyteSI(ByVal value As Integer) As Byte
        Return CByte(value And &HFF)
    End Function

    ''' <summary>
    ''' High and low byte of an unsigned 16-bit value: &H1234 gives &H12 and &H34.
    ''' </summary>
    Public Function HighByteUI(ByVal value As Integer) As Byte
        Return CByte((value >> 8) And &HFF)
    End Function

    Public Function LowByteUI(ByVal value As Integer) As Byte
        Return CByte(value And &HFF)
    End Function

    ''' <summary>
    ''' A user input's 4-byte value, high byte first (the order SingleToByteArray writes).
    ''' </summary>
    Public Function ByteArrayToSingle(ByVal data() As Byte) As Single
        Dim temp(3) As Byte
        For i As Integer = 0 To 3
            temp(i) = data(i)
        Next
        If BitConverter.IsLittleEndian Then Array.Reverse(temp)
        Return BitConverter.ToSingle(temp, 0)
    End Function

    Public Function SingleToByteArray(ByVal value As Single) As Byte()
        Dim temp() As Byte = BitConverter.GetBytes(value)
        If BitConverter.IsLittleEndian Then Array.Reverse(temp)
        Return temp
    End Function

    ''' <summary>
    ''' A user input's name bytes as text, one character per byte. Zero and control bytes become
    ''' spaces, so an 8-byte name stays 8 characters and matches trimAndPad's result.
    ''' </summary>
    Public Function ByteArrayToString(ByVal data() As Byte) As String
        Dim text As New System.Text.StringBuilder
        For Each b As Byte In data
            If b < 32 Or b = 127 Then text.Append(" "c) Else text.Append(ChrW(b))
        Next
        Return text.ToString
    End Function

    ''' <summary>
    ''' Text as one byte per character, cut or padded with spaces to length bytes (8 for a name).
    ''' Characters above 255 become "?".
    ''' </summary>
    Public Function StringToByteArray(ByVal text As String, Optional ByVal length As Integer = 8) As Byte()
        If text Is Nothing Then text = ""
        If text.Length > length Then text = text.Substring(0, length)
        text = text.PadRight(length)
        Dim data(length - 1) As Byte
        For i As Integer = 0 To length - 1
            Dim code As Integer = AscW(text(i))
            If code > 255 Then code = AscW("?"c)
            data(i) = CByte(code)
        Next
        Return data
    End Function

    ''' <summary>
    ''' Trims spaces from both ends, then cuts or pads with spaces to exactly length characters.
    ''' </summary>
    Public Function trimAndPad(ByVal text As String, Optional ByVal length As Integer = 8) As String
        If text Is Nothing Then text = ""
        text = text.Trim()
        If text.Length > length Then text = text.Substring(0, length)
        Return text.PadRight(length)
    End Function

#End Region

#Region "unit conversions"

    ' Controller units, from the wire scales and the forms' formats and limits:
    '   percent   tenths          (100 % = 1000)
    '   volts     hundredths      (5 V = 500)
    '   time      hundredths of a second
    '   speed     tenths of the chosen unit (mph or km/h)
    '   lambda    hundredths of lambda, or of AFR for values kept in AFR
    '   MAP       hundredths of a psi, or tenths of a kPa
    '   pressure  whole psi or whole kPa
    ' Each ...ToEcuUnits rounds to the nearest unit and keeps the result inside the Short range.

    Public Function ecuUnitsToPercent(ByVal units As Short) As Single
        Return CSng(units / 10.0)
    End Function

    Public Function percentToEcuUnits(ByVal value As Single) As Short
        Return toEcuShort(value * 10.0)
    End Function

    Public Function ecuUnitsToVolts(ByVal units As Short) As Single
        Return CSng(units / 100.0)
    End Function

    Public Function voltsToEcuUnits(ByVal value As Single) As Short
        Return toEcuShort(value * 100.0)
    End Function

    Public Function ecuUnitsToTime(ByVal units As Short) As Single
        Return CSng(units / 100.0)
    End Function

    Public Function timeToEcuUnits(ByVal value As Single) As Short
        Return toEcuShort(value * 100.0)
    End Function

    ''' <summary>
    ''' The controller counts speed in the unit engineData.speedUnits names (pulses per mile or per
    ''' kilometre), so only the label changes with the units.
    ''' </summary>
    Public Function ecuUnitsToSpeed(ByVal units As Short) As Single
        Return CSng(units / 10.0)
    End Function

    Public Function speedToEcuUnits(ByVal value As Single) As Short
        Return toEcuShort(value * 10.0)
    End Function

    ''' <summary>
    ''' pressureFlag False is the MAP input (psi in hundredths, kPa in tenths); True is the N2O
    ''' pressure input (whole psi or kPa). unitsType is a pressureTypes value. sensorType does not
    ''' change the scale: a sensor's calibration comes from pickMapCalValues or
    ''' pickPressureCalValues.
    ''' </summary>
    Public Function ecuUnitsToPressure(ByVal units As Short, ByVal sensorType As Integer, ByVal unitsType As Integer, ByVal pressureFlag As Boolean) As Single
        If pressureFlag Then Return units
        If unitsType = pressureTypes.kPa Then Return CSng(units / 10.0)
        Return CSng(units / 100.0)
    End Function

    Public Function pressureToEcuUnits(ByVal value As Single, ByVal sensorType As Integer, ByVal unitsType As Integer, ByVal pressureFlag As Boolean) As Short
        If pressureFlag Then Return toEcuShort(value)
        If unitsType = pressureTypes.kPa Then Return toEcuShort(value * 10.0)
        Return toEcuShort(value * 100.0)
    End Function

    ''' <summary>
    ''' Hundredths. With convertFlag False the value is already in the units it is shown in (the
    ''' settings). With True it is a lambda reading from the sensor, shown as AFR (lambda times the
    ''' fuel's stoichiometric ratio) when lambdaUnitsType is not lambda.
    ''' </summary>
    Public Function ecuUnitsToLambda(ByVal units As Short, ByVal convertFlag As Boolean) As Single
        Dim value As Double = units / 100.0
        If convertFlag AndAlso engineData.lambdaUnitsType <> lambdaUnitsOptions.lambda Then value *= lambdaFuelFactor()
        Return CSng(value)
    End Function

    Public Function lambdaToEcuUnits(ByVal value As Single, ByVal convertFlag As Boolean) As Short
        Dim lambda As Double = value
        If convertFlag AndAlso engineData.lambdaUnitsType <> lambdaUnitsOptions.lambda Then lambda /= lambdaFuelFactor()
        Return toEcuShort(lambda * 100.0)
    End Function

    ''' <summary>
    ''' Stoichiometric AFR of engineData.lambdaFuelType, as in frmConfig.fixLambda; unknown types
    ''' use gasoline.
    ''' </summary>
    Private Function lambdaFuelFactor() As Double
        Select Case engineData.lambdaFuelType
            Case 1 : Return 15.5    ' LPG
            Case 2 : Return 6.47    ' methanol
            Case 3 : Return 17      ' CNG
            Case 4 : Return 9       ' E100
            Case 5 : Return 9.5     ' E90
            Case 6 : Return 9.8     ' E85
            Case 7 : Return 10.7    ' E70
            Case Else : Return 14.7 ' gasoline
        End Select
    End Function

    ''' <summary>
    ''' Rounds half away from zero and clamps to -32768..32767, so an out-of-range entry stores
    ''' the limit instead of throwing OverflowException.
    ''' </summary>
    Private Function toEcuShort(ByVal value As Double) As Short
        If Double.IsNaN(value) Then Return 0
        value = Math.Round(value, MidpointRounding.AwayFromZero)
        If value > Short.MaxValue Then Return Short.MaxValue
        If value < Short.MinValue Then Return Short.MinValue
        Return CShort(value)
    End Function

    ''' <summary>
    ''' Sets mapCalLow and mapCalHigh (pressure at 0.5 V and 4.5 V) for the fixed MAP sensors 1 to
    ''' 3, in the given units. Each reads 0 kPa absolute at 0.5 V and its rating in bar at 4.5 V,
    ''' shown as gauge pressure (absolute less 101.325 kPa). Type 0 keeps the user's values.
    ''' </summary>
    Public Sub pickMapCalValues(ByVal sensorType As Integer, ByVal unitsType As Integer)
        Const ATMOSPHERE_KPA As Double = 101.325
        Const KPA_PER_PSI As Double = 6.894757
        Dim bar As Double
        Select Case sensorType
            Case 1 : bar = 1
            Case 2 : bar = 2
            Case 3 : bar = 3
            Case Else : Return
        End Select
        Dim lowKpa As Double = -ATMOSPHERE_KPA
        Dim highKpa As Double = bar * 100.0 - ATMOSPHERE_KPA
        If unitsType = pressureTypes.kPa Then
            engineData.mapCalLow = pressureToEcuUnits(CSng(lowKpa), sensorType, unitsType, False)
            engineData.mapCalHigh = pressureToEcuUnits(CSng(highKpa), sensorType, unitsType, False)
        Else
            engineData.mapCalLow = pressureToEcuUnits(CSng(lowKpa / KPA_PER_PSI), sensorType, unitsType, False)
            engineData.mapCalHigh = pressureToEcuUnits(CSng(highKpa / KPA_PER_PSI), sensorType, unitsType, False)
        End If
    End Sub

    ''' <summary>
    ''' Sets pressureCalLow and pressureCalHigh for the fixed N2O pressure sensors 1 to 3: 0 at
    ''' 0.5 V and the sensor's rating at 4.5 V, in the given units. Type 0 keeps the user's values.
    ''' </summary>
    Public Sub pickPressureCalValues(ByVal sensorType As Integer, ByVal unitsType As Integer)
        Const KPA_PER_PSI As Double = 6.894757
        Dim maxPsi As Double
        Select Case sensorType
            Case 1 : maxPsi = 1500
            Case 2 : maxPsi = 2000
            Case 3 : maxPsi = 3000
            Case Else : Return
        End Select
        Dim high As Double = maxPsi
        If unitsType = pressureTypes.kPa Then high = maxPsi * KPA_PER_PSI
        engineData.pressureCalLow = pressureToEcuUnits(0, sensorType, unitsType, True)
        engineData.pressureCalHigh = pressureToEcuUnits(CSng(high), sensorType, unitsType, True)
    End Sub

#End Region

End Module
