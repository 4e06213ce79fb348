''' <summary>
''' Defines the shared data shapes the program passes around: display types for plot cursors, grids,
''' lines, whole plots and windows; logged acquisition data as a time array plus one dataAcqSubType
''' channel per y element; engine configuration in engineDataType, which nests stageType,
''' waterMethType, wheelieType and userType; and live readings in realTimeDataType, built from
''' realTimeDataSubType. None holds methods, so all behaviour lives in the code that fills them.
''' Array fields are declared without bounds and stay Nothing until ReDim'd, so each must be sized
''' before it is indexed. As structures these are value types: assignment copies the fields, but an
''' array field copies only its reference, so both copies share one array.
''' </summary>
Public Structure cursorType
    Dim timeScreen As Single
    Dim index As Integer
    Dim thickness As Single
    Dim color As Color

End Structure

Public Structure dataAcqDataType
    Dim nMax As Integer
    Dim time() As Single
    Dim header() As Byte
    Dim y() As dataAcqSubType
End Structure

Public Structure dataAcqSubType
    '  data is collected in units = cal * volts + offset  (cal and offset are provided by ECU)
    Dim enable As Boolean
    ''' <summary>
    ''' For example, with cal 2 and offset 0.5, a 1.5 volt reading is stored as 2 * 1.5 + 0.5 = 3.5.
    ''' </summary>
    Dim data() As Single
    Dim text As String
    Dim format As String
    Dim unit As String
    ''' <summary>
    ''' numLimits is a count held apart from limits, and nothing in the structure keeps it equal to
    ''' the array's length.
    ''' </summary>
    Dim numLimits As Integer
    Dim limits() As Single
End Structure


Public Structure engineDataType
    ''' <summary>
    ''' Fields use Byte (0 to 255), Short (-32768 to 32767), UShort (0 to 65535) and UInteger
    ''' widths, so each setting's range is fixed by its type; enable flags are Byte rather than
    ''' Boolean.
    ''' </summary>
    Dim controllerType As Byte

    Dim stage4Type As Byte
    Dim tuneIndex As Byte
    ''' <summary>
    ''' With VB's inclusive upper bounds, the noted (7,2) gives 8 by 3, or 24 stageType elements,
    ''' once ReDim'd.
    ''' </summary>
    Dim stage(,) As stageType '(7,2)
    Dim waterMethControl As waterMethType
    Dim wheelieControl As wheelieType
    Dim user() As userType

    'Following from Dim eng As engineData
    Dim rpmEnable As Byte
    Dim rpmMin As Short
    Dim rpmMax As Short
    Dim rpmTimeOut As Short
    Dim rpmMult As Short
    Dim rpmDelay As UShort

    Dim speedEnable As Byte
    Dim speedUnits As Byte
    Dim speedSensorType As Byte
    Dim speedPulsesPerMileLong As UInteger
    Dim speedMin As Short
    Dim speedMax As Short
    Dim speedTimeOut As Short

    Dim tpsEnable As Byte
    Dim tpsOpenVoltage As Short
    Dim tpsClosedVoltage As Short
    Dim tpsTimeOut As Short
    Dim tpsArmPercent As Short  '  configured in v6.2.1

    Dim mapEnable As Byte
    Dim mapType As Byte
    Dim mapUnitsType As Byte
    Dim mapCalLow As Short
    Dim mapCalHigh As Short
    Dim mapRangeLow As Short
    Dim mapRangeHigh As Short
    Dim mapTimeOut As Short

    Dim pressureEnable As Byte
    Dim pressureType As Byte
    Dim pressureUnitsType As Byte
    Dim pressureCalLow As Short
    Dim pressureCalHigh As Short
    Dim pressureRangeLow As Short
    Dim pressureRangeHigh As Short
    Dim pressureTimeOut As Short

    Dim lambdaEnable As Byte
    Dim lambdaUnitsType As Byte
    Dim lambdaFuelType As Byte
    Dim lambdaCal_5V As Short
    Dim lambdaCal_0V As Short
    Dim lambdaRangeLow As Short
    Dim lambdaRangeHigh As Short
    Dim lambdaTimeOut As Short

    Dim heaterEnableChannel As Byte
    Dim heaterEnable As Byte
    Dim heaterPressureSetpoint As Short

    Dim dataAcqSaveList() As Byte
    Dim dataAcqLogicType As Byte
    Dim dataAcqStartValue As Short
    Dim dataAcqStartType As Byte

End Structure


Public Structure gridType
    Dim enable As Boolean
    Dim foreColor As Color
    Dim xNum As Integer
    Dim yNum As Integer
    Dim thickness As Single
End Structure

Public Structure lineType
    Dim yData() As Single
    Dim yMin As Single
    Dim yMax As Single
    ''' <summary>
    ''' yScreenData and limitsScreen are separate arrays beside yData and limits, and the structure
    ''' does not keep each pair the same length.
    ''' </summary>
    Dim yScreenData() As Single
    Dim foreColor As Color
    Dim thickness As Single
    Dim enable As Boolean
    Dim format As String
    Dim defined As Boolean
    Dim rescaleFlag As Boolean
    Dim numLimits As Integer
    Dim limits() As Single
    Dim limitsScreen() As Single
End Structure

''' <summary>
''' Values start at 1, so an unset variable of this type holds 0, which matches neither Yes nor No.
''' </summary>
Public Enum myMsgBoxAnswer As Integer
    Yes = 1
    No = 2
End Enum

''' <summary>
''' Likewise, the default 0 matches none of the three members.
''' </summary>
Public Enum myMsgBoxType As Integer
    YesNo = 1
    Ok = 2
    Critical = 3
End Enum

Public Structure realTimeDataSubType
    Dim enable As Boolean
    Dim name As String
    Dim cal As Single
    Dim raw As Single
    Dim volts As Single
    Dim formatStr As String
    Dim unitStr As String
    Dim onString As String
    Dim offString As String
    Dim highlight As Boolean
    ''' <summary>
    ''' validFlag is a Byte while the other flags in this structure are Boolean, so it can hold more
    ''' than two states.
    ''' </summary>
    Dim validFlag As Byte
    Dim skipFlag As Boolean
    Dim errorFlag As Boolean
    Dim firstTransitionFlag As Boolean
End Structure

Public Structure realTimeDataType
    Dim solenoidPercent() As realTimeDataSubType
    Dim solenoidStatus() As Byte
    Dim solenoidArm() As realTimeDataSubType
    Dim solenoidGear() As realTimeDataSubType
    Dim solenoidDigitalOut() As Byte
    Dim solenoidOverCurrentCounter() As Byte
    Dim solenoidTime() As Single
    Dim solenoidValue() As Single

    Dim tps As realTimeDataSubType
    Dim map As realTimeDataSubType
    Dim pressure As realTimeDataSubType
    Dim lambda As realTimeDataSubType
    Dim rpm As realTimeDataSubType
    Dim speed As realTimeDataSubType
    Dim inputFrequency As Single
    Dim userAnalog() As realTimeDataSubType
    Dim boardTemp() As realTimeDataSubType
    Dim batteryVoltage As realTimeDataSubType
    Dim systemTemperature As realTimeDataSubType
    Dim systemLockOut As Byte
    Dim speedCounter As UInteger
    Dim dataAcqEvent As Byte

    Dim waterMethPercent As realTimeDataSubType
    Dim wheeliePercent As realTimeDataSubType
    Dim wheelieVolt As realTimeDataSubType

    Dim dataAcqWrapFlag As Byte
    Dim dataAcqPage As Short
    Dim sfmSubSubSector As Single
    Dim sfmSubSector As Single
    Dim dataAcqFileIndex As Byte
    Dim heaterState As Byte
    Dim heaterOverCurrentFlag As Byte
    Dim heaterOverCurrentCounter As Byte


    Dim heaterCurrentUnits As Single
    Dim outputCurrent0 As Single
    Dim outputCurrent1 As Single
    Dim outputCurrent2 As Single
    Dim outputCurrent3 As Single

    Dim systemError As Byte

    Dim current() As Single
    Dim currentIsr() As Single
    Dim currentMax() As Single
    Dim currentBits() As UShort
    Dim currentIsrBits() As UShort
    Dim isrCount() As Byte

    Dim ecuInDebugMode As Byte  ''  if nonzero, ECU is in debug mode!
End Structure

''' <summary>
''' percentArray and rampArray each come with Short start and end fields that are stored
''' independently of the arrays' bounds.
''' </summary>
Public Structure stageType
    Dim enable As Byte
    Dim armType As Byte
    Dim solenoidFreqType As Byte
    Dim digitalOutputPercent As Short

    Dim firstGearEnable As Byte
    Dim firstGearRpm As Short
    Dim firstGearRpmDrop As Short
    Dim firstGearResetType As Byte

    Dim timeResetType As Byte

    Dim percentArray() As Short
    Dim percentStart As Short
    Dim percentEnd As Short
    Dim rampType As Byte
    Dim rampArray() As Short
    Dim rampStart As Short
    Dim rampEnd As Short
    Dim rampTimeType As Byte
    Dim closedLoopEnable As Byte
    Dim closedLoopGain As Byte
    Dim closedLoopSetPoint As Short
    Dim highSideDriverFlag As Byte

End Structure

Public Structure userType
    Dim enable As Byte
    Dim name As String
    ''' <summary>
    ''' nameArray and the four Byte arrays below sit beside the String and Single fields, and the
    ''' structure does not keep the two forms in step.
    ''' </summary>
    Dim nameArray() As Byte
    Dim voltA As Single
    Dim valueA As Single
    Dim voltB As Single
    Dim valueB As Single
    Dim voltArrayA() As Byte
    Dim voltArrayB() As Byte
    Dim valueArrayA() As Byte
    Dim valueArrayB() As Byte
End Structure

Public Structure waterMethType
    Dim enable As Byte
    Dim percentArray() As Short
    Dim percentStart As Short
    Dim percentEnd As Short
    Dim rampArray() As Short
    Dim rampStart As Short
    Dim rampEnd As Short
    Dim rampTimeType As Byte
End Structure

Public Structure wheelieType
    Dim enable As Byte
    Dim channelEnable As Byte
    Dim channel As Byte
    Dim percentArray() As Short
    Dim percentStart As Short
    Dim percentEnd As Short
    Dim rampArray() As Short
    Dim rampStart As Short
    Dim rampEnd As Short
End Structure

Public Structure windowType
    Dim top As Integer
    Dim left As Integer
    Dim width As Integer
    Dim height As Integer
    Dim open As Boolean
    Dim windowState As Integer

End Structure

Public Structure fullPlotType
    Dim top As Single
    Dim left As Single
    Dim height As Single
    Dim width As Single

    Dim timeScreen() As Single
    ''' <summary>
    ''' Both arrays stay Nothing until ReDim'd, and yScreen needs both of its bounds given in one
    ''' ReDim.
    ''' </summary>
    Dim yScreen(,) As Single

End Structure
