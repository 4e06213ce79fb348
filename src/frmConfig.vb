' Shows and edits the input-sensor settings kept in frmGlobal.engineData on a tabbed window. The
' settings cover RPM, throttle position, MAP, N2O pressure, lambda, speed, the controller outputs
' and three user analog inputs. The constructor builds every control in code through setupForm,
' which fills the combos, creates the labels and text boxes, builds the tabs, and finishes with
' loadData to copy engineData into the controls; moveForm then lays them out whenever the form is
' resized. Edits flow back through LostFocus, CheckedChanged and SelectedIndexChanged handlers:
' each converts display units to ECU units, stores a value only if it changed, reloads the form
' and calls com.writeConfig or com.writeUser. The shared setupFlag must be True whenever the code
' itself sets control values, because every handler returns at once while it is set and moveForm
' does nothing until it is cleared. The public updateRealTime and updateUnits refresh the live
' readings and the unit captions from frmGlobal.
Partial Public Class frmConfig

#Region "constructor"
    ''' <summary>
    ''' Runs InitializeComponent while setupFlag still holds its initial True, so Resize and other
    ''' events raised during construction leave moveForm and the handlers idle. setupform builds
    ''' every control and ends in loadData, which clears setupFlag itself; the assignment after it
    ''' leaves the flag False either way.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = "Input Config"
        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 6
        MaximizeBox = False
        MinimizeBox = False
        ' A manual start position lets setupWindow place the form at the saved top and left
        ' instead of a position chosen by Windows.
        Me.StartPosition = FormStartPosition.Manual
        setupform()
        setupFlag = False

    End Sub
#End Region

#Region "objects"

    Private ctrlTab As TabPage
    Private rpmTab As TabPage
    Private tpsTab As TabPage

    Private mapTab As TabPage
    Private lambdaTab As TabPage
    Private speedTab As TabPage
    Private pressureTab As TabPage
    Private configTab As TabPage
    ''' <summary>
    ''' Three pages, one per user analog input A, B and C, indexed the same way as userFrame,
    ''' userEnable and the first index of userLabel and userText.
    ''' </summary>
    Private userTab(2) As TabPage

	Private windowNumber As Integer
	''' <summary>
	''' Starts True so nothing reacts before the controls exist. loadData sets it while writing
	''' values into controls and clears it when done, and every event handler and moveForm check it
	''' first.
	''' </summary>
	Private setupFlag As Boolean = True

    ''' <summary>
    ''' VB arrays are declared by upper bound, so mapText(4) holds five boxes. Rows 0 and 1 are
    ''' calibration points, rows 2 and 3 the low and high N2O cut-off limits, and row 4 the
    ''' out-of-range ignore time. Each box's Tag equals its row, which the LostFocus handler uses to
    ''' pick the engineData field.
    ''' </summary>
    Private mapText(4) As MyTextBox
    ''' <summary>
    ''' Eleven labels: 0 to 4 caption the rows, 5 to 9 sit to the right of boxes 0 to 4 as unit
    ''' captions, and 10 is a hidden "Channel" label. The pressure and lambda label arrays use the
    ''' same split.
    ''' </summary>
    Private mapLabel(10) As Label
    Private pressureText(4) As MyTextBox
    Private pressureLabel(10) As Label
    ''' <summary>
    ''' Four boxes: closed-throttle volts, wide-open volts, arm percentage and ignore time. tpsLabel
    ''' adds captions 0 to 3, units 4 to 7 and a hidden label 8.
    ''' </summary>
    Private tpsText(3) As MyTextBox
    Private tpsLabel(8) As Label
    ''' <summary>
    ''' The RPM boxes are minimum, maximum, ignore time and activation delay; rpmLabel 0 to 3
    ''' caption them and 4 to 7 carry their units.
    ''' </summary>
    Private rpmText(3) As MyTextBox
    Private rpmLabel(7) As Label
    Private lambdaText(4) As MyTextBox
    Private lambdaLabel(10) As Label
    ''' <summary>
    ''' The speed boxes are pulses per distance, minimum, maximum and ignore time; speedLabel 4 is
    ''' set blank, so the pulse box has no unit caption.
    ''' </summary>
    Private speedText(3) As MyTextBox
    Private speedLabel(7) As Label

    ''' <summary>
    ''' These are pixel sizes. Field initializers run in declaration order, so textLeft and
    ''' comboLeft see the widths already set. textLeft is 280 - 60 - 10 = 210, so boxes placed at
    ''' textLeft - textLeftOffset start at x = 160, and comboLeft is 280 - 150 - 10 = 120.
    ''' </summary>
    Private textBoxWidth = 60
    Private frameWidth = 280
    Private comboWidth = 150
    Private textLeft = frameWidth - textBoxWidth - 10
    Private textLeftOffset = 50
    Private comboLeft = frameWidth - comboWidth - 10

    ''' <summary>
    ''' Six copy-tune buttons; each Tag from 0 to 5 is turned into a command code in
    ''' configButtonClick.
    ''' </summary>
    Private configButton(5) As Button
    Private configLabel As Label

    ''' <summary>
    ''' Per user input there is a frame on its own tab, an enable box, and a 3-by-4 grid of labels
    ''' and boxes. The second index of the grid is the row: 0 and 1 are the two calibration
    ''' voltages, and 2 and 3 are the values they map to.
    ''' </summary>
    Private userFrame(2) As MyFrameBox
    Private userEnable(2) As CheckBox
    Private userLabel(2, 3) As Label
    Private userText(2, 3) As MyTextBox

    ''' <summary>
    ''' Name row and live-reading label for each user input, indexed like userFrame.
    ''' </summary>
    Private userNameLabel(2) As Label
    Private userNameText(2) As MyStringBox
    Private userValueLabel(2) As Label

#End Region

#Region "variables"

	''' <summary>
	''' Fuel codes compared with engineData.lambdaFuelType in fixLambda. lambdaFuelType is also the
	''' index that pickLambdaFuelTypeIndex looks up in lambdaFuelTypeArrayMaster, so these numbers
	''' share that index space.
	''' </summary>
	Private Const LAMBDA_FUEL_TYPE_GASOLINE As Integer = 0
	Private Const LAMBDA_FUEL_TYPE_LPG As Integer = 1
	Private Const LAMBDA_FUEL_TYPE_METHANOL As Integer = 2
	Private Const LAMBDA_FUEL_TYPE_CNG As Integer = 3
	Private Const LAMBDA_FUEL_TYPE_E100 As Integer = 4
	Private Const LAMBDA_FUEL_TYPE_E90 As Integer = 5
	Private Const LAMBDA_FUEL_TYPE_E85 As Integer = 6
	Private Const LAMBDA_FUEL_TYPE_E70 As Integer = 7

#End Region

#Region "loadData"
    ''' <summary>
    ''' Copies engineData into every control. Combos are set first, then each text box gets its
    ''' display-unit value in myValue and its formatted Text, then the checkboxes and the user-input
    ''' rows. setupFlag stays True throughout, so the handlers fired by these assignments return
    ''' without writing back. It is cleared before updateUnits and setupEnables, which only read
    ''' engineData.
    ''' </summary>
    Public Sub loadData()

        setupFlag = True

        ' The RPM multiplier and fuel type are selected by item text rather than by index, because
        ' their combos list rpmMultArray and lambdaFuelTypeArray while engineData stores indexes
        ' into the matching Master arrays.
        pickRpmMultIndex()
		pickLambdaFuelTypeIndex()
		lambdaUnitsCombo.SelectedIndex = frmGlobal.engineData.lambdaUnitsType
		mapUnitsCombo.SelectedIndex = frmGlobal.engineData.mapUnitsType
		mapCombo.SelectedIndex = frmGlobal.engineData.mapType
		pressureUnitsCombo.SelectedIndex = frmGlobal.engineData.pressureUnitsType
		pressureCombo.SelectedIndex = frmGlobal.engineData.pressureType
		speedUnitsCombo.SelectedIndex = frmGlobal.engineData.speedUnits
		speedSensorCombo.SelectedIndex = frmGlobal.engineData.speedSensorType
		controllerCombo.SelectedIndex = frmGlobal.engineData.controllerType
		' stage3Combo has a single item, so it is always reset to index 0 and nothing in
		' engineData is read for it.
		stage3Combo.SelectedIndex = 0
		stage4Combo.SelectedIndex = frmGlobal.engineData.stage4Type

		With frmGlobal.engineData
			' Stored values are in ECU units and are converted back to display units through
			' frmGlobal. The map and pressure conversions also take the sensor type and the chosen
			' units, with a final False for MAP and True for pressure, matching the handlers that
			' convert the other way.
			tpsText(0).myValue = frmGlobal.ecuUnitsToVolts(.tpsClosedVoltage)
			tpsText(1).myValue = frmGlobal.ecuUnitsToVolts(.tpsOpenVoltage)
			tpsText(2).myValue = frmGlobal.ecuUnitsToPercent(.tpsArmPercent)
			tpsText(3).myValue = frmGlobal.ecuUnitsToTime(.tpsTimeOut)
			' RPM limits and, below, the pulse count are shown exactly as stored, with no unit
			' conversion.
			rpmText(0).myValue = .rpmMin
			rpmText(1).myValue = .rpmMax
			rpmText(2).myValue = frmGlobal.ecuUnitsToTime(.rpmTimeOut)
			rpmText(3).myValue = frmGlobal.ecuUnitsToTime(.rpmDelay)
			mapText(0).myValue = frmGlobal.ecuUnitsToPressure(.mapCalLow, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
			mapText(1).myValue = frmGlobal.ecuUnitsToPressure(.mapCalHigh, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
			mapText(2).myValue = frmGlobal.ecuUnitsToPressure(.mapRangeLow, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
			mapText(3).myValue = frmGlobal.ecuUnitsToPressure(.mapRangeHigh, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
			mapText(4).myValue = frmGlobal.ecuUnitsToTime(.mapTimeOut)
			pressureText(0).myValue = frmGlobal.ecuUnitsToPressure(.pressureCalLow, frmGlobal.engineData.pressureType, frmGlobal.engineData.pressureUnitsType, True)
			pressureText(1).myValue = frmGlobal.ecuUnitsToPressure(.pressureCalHigh, frmGlobal.engineData.pressureType, frmGlobal.engineData.pressureUnitsType, True)
			pressureText(2).myValue = frmGlobal.ecuUnitsToPressure(.pressureRangeLow, frmGlobal.engineData.pressureType, frmGlobal.engineData.pressureUnitsType, True)
			pressureText(3).myValue = frmGlobal.ecuUnitsToPressure(.pressureRangeHigh, frmGlobal.engineData.pressureType, frmGlobal.engineData.pressureUnitsType, True)
			pressureText(4).myValue = frmGlobal.ecuUnitsToTime(.pressureTimeOut)
			speedText(0).myValue = .speedPulsesPerMileLong
			speedText(1).myValue = frmGlobal.ecuUnitsToSpeed(.speedMin)
			speedText(2).myValue = frmGlobal.ecuUnitsToSpeed(.speedMax)
			speedText(3).myValue = frmGlobal.ecuUnitsToTime(.speedTimeOut)
			lambdaText(0).myValue = frmGlobal.ecuUnitsToLambda(.lambdaCal_5V, False)
			lambdaText(1).myValue = frmGlobal.ecuUnitsToLambda(.lambdaCal_0V, False)
			lambdaText(2).myValue = frmGlobal.ecuUnitsToLambda(.lambdaRangeLow, False)
			lambdaText(3).myValue = frmGlobal.ecuUnitsToLambda(.lambdaRangeHigh, False)
			lambdaText(4).myValue = frmGlobal.ecuUnitsToTime(.lambdaTimeOut)
		End With

		Dim i As Integer

		' Text is rebuilt from myValue with each box's own format, so 1.5 in an F2 box shows as
		' 1.50.
		For i = 0 To UBound(tpsText)
			tpsText(i).Text = Format(tpsText(i).myValue, tpsText(i).myFormat)
		Next i


		For i = 0 To UBound(rpmText)
			rpmText(i).Text = Format(rpmText(i).myValue, rpmText(i).myFormat)
		Next i

		' setupMapRanges must run before this loop, because it picks F1 or F2 for rows 0 to 3 from
		' the current units; formatting first would use the previous units' format.
		setupMapRanges()
		For i = 0 To UBound(mapText)
			mapText(i).Text = Format(mapText(i).myValue, mapText(i).myFormat)
		Next i
		setupPressureRanges()
		For i = 0 To UBound(mapText)
			pressureText(i).Text = Format(pressureText(i).myValue, pressureText(i).myFormat)
		Next i

		For i = 0 To UBound(speedText)
			speedText(i).Text = Format(speedText(i).myValue, speedText(i).myFormat)
		Next i

		' setupLambdaRanges changes only rows 2 and 3; rows 0, 1 and 4 keep the formats set in
		' setupForm.
		setupLambdaRanges()
		For i = 0 To UBound(lambdaText)
			lambdaText(i).Text = Format(lambdaText(i).myValue, lambdaText(i).myFormat)
		Next i
		With frmGlobal.engineData
			' Enable flags are bytes, and any value above zero counts as enabled.
			If .rpmEnable > 0 Then
				rpmCheck.Checked = True
			Else
				rpmCheck.Checked = False
			End If
			If .tpsEnable > 0 Then
				tpsCheck.Checked = True
			Else
				tpsCheck.Checked = False
			End If
			If .mapEnable > 0 Then
				mapCheck.Checked = True
			Else
				mapCheck.Checked = False
			End If
			If .pressureEnable > 0 Then
				pressureCheck.Checked = True
			Else
				pressureCheck.Checked = False
			End If
			If .speedEnable > 0 Then
				speedCheck.Checked = True
			Else
				speedCheck.Checked = False
			End If
			If .lambdaEnable > 0 Then
				lambdaCheck.Checked = True
			Else
				lambdaCheck.Checked = False
			End If

			' User calibration values are floating point in engineData and are written straight to
			' Text with two decimals; myValue is not set for these boxes.
			For i = 0 To 2 ' there are only 3 inputs
				If .user(i).enable > 0 Then
					userEnable(i).Checked = True
				Else
					userEnable(i).Checked = False
				End If
				userNameText(i).Text = .user(i).name
				userText(i, 0).Text = .user(i).voltA.ToString("F2")
				userText(i, 1).Text = .user(i).voltB.ToString("F2")
				userText(i, 2).Text = .user(i).valueA.ToString("F2")
				userText(i, 3).Text = .user(i).valueB.ToString("F2")
			Next

		End With

		' Cleared before updateUnits and setupEnables, which only set captions and Enabled states
		' and fire no handlers that write.
		setupFlag = False

		updateUnits()

		setupEnables()

	End Sub
#End Region

#Region "update real time data and windows"
    ''' <summary>
    ''' Refreshes the unit strings through frmGlobal.updateUnitStrings and copies them into the
    ''' captions beside the map, pressure, speed and lambda boxes. It also greys the two calibration
    ''' rows of MAP and pressure from their enable flags alone. Every call in this form is followed
    ''' by setupEnables, which applies the fuller rules, including the sensor-type overrides.
    ''' </summary>
    Public Sub updateUnits()

        frmGlobal.updateUnitStrings()

		' Labels 5 to 8 sit beside rows 0 to 3, so all four pressure rows show the same unit;
		' label 9, beside the time row, stays "sec".
		mapLabel(5).Text = frmGlobal.realTimeData.map.unitStr
		mapLabel(6).Text = frmGlobal.realTimeData.map.unitStr
		mapLabel(7).Text = frmGlobal.realTimeData.map.unitStr
		mapLabel(8).Text = frmGlobal.realTimeData.map.unitStr

		Dim enable As Boolean
		If frmGlobal.engineData.mapEnable > 0 Then
			enable = True
		Else
			enable = False
		End If
		mapText(0).Enabled = enable
		mapLabel(0).Enabled = enable
		mapText(1).Enabled = enable
		mapLabel(1).Enabled = enable
		mapLabel(5).Enabled = enable
		mapLabel(6).Enabled = enable

		pressureLabel(5).Text = frmGlobal.realTimeData.pressure.unitStr
		pressureLabel(6).Text = frmGlobal.realTimeData.pressure.unitStr
		pressureLabel(7).Text = frmGlobal.realTimeData.pressure.unitStr
		pressureLabel(8).Text = frmGlobal.realTimeData.pressure.unitStr

		If frmGlobal.engineData.pressureEnable > 0 Then
			enable = True
		Else
			enable = False
		End If
		pressureText(0).Enabled = enable
		pressureLabel(0).Enabled = enable
		pressureText(1).Enabled = enable
		pressureLabel(1).Enabled = enable
		pressureLabel(5).Enabled = enable
		pressureLabel(6).Enabled = enable

		speedLabel(5).Text = frmGlobal.realTimeData.speed.unitStr
		speedLabel(6).Text = frmGlobal.realTimeData.speed.unitStr
		' The pulse caption follows the distance unit: mph shows per mile, and any other speed
		' unit shows per kilometer.
		If frmGlobal.engineData.speedUnits = speedUnitsOptions.mph Then
			speedLabel(0).Text = "Pulses per mile"
		Else
			speedLabel(0).Text = "Pulses per kilometer"
		End If
		' Only the two range rows of lambda take the display unit; labels 5 and 6, beside the
		' calibration rows, keep the fixed text "lambda" from setupForm.
		lambdaLabel(7).Text = frmGlobal.realTimeData.lambda.unitStr
		lambdaLabel(8).Text = frmGlobal.realTimeData.lambda.unitStr


    End Sub
    ''' <summary>
    ''' Rewrites the live-reading label under each enabled sensor from frmGlobal.realTimeData, using
    ''' that channel's format and unit strings, and adds the raw volts in brackets (the input
    ''' frequency for speed). Disabled sensors have their label hidden.
    ''' </summary>
    Public Sub updateRealTime()

		With frmGlobal.engineData
			If .rpmEnable > 0 Then
				' RPM has no unit or volts: with cal 3500 and formatStr F0 this reads "Current RPM
				' 3500".
				rpmValueLabel.Text = "Current RPM " & Format(frmGlobal.realTimeData.rpm.cal, frmGlobal.realTimeData.rpm.formatStr)
				rpmValueLabel.Visible = True
			Else
				rpmValueLabel.Visible = False
			End If
			If .speedEnable > 0 Then
				speedValueLabel.Visible = True
				speedValueLabel.Text = "Current speed " & Format(frmGlobal.realTimeData.speed.cal, frmGlobal.realTimeData.speed.formatStr) & " " & frmGlobal.realTimeData.speed.unitStr & _
				 "  (Freq " & frmGlobal.realTimeData.inputFrequency.ToString("F0") & " )"
			Else
				speedValueLabel.Visible = False
			End If
			If .mapEnable > 0 Then
				mapValueLabel.Visible = True
				mapValueLabel.Text = "Current MAP " & Format(frmGlobal.realTimeData.map.cal, frmGlobal.realTimeData.map.formatStr) & " " & frmGlobal.realTimeData.map.unitStr & _
				 "  ( " & Format(frmGlobal.realTimeData.map.volts, "F2") & " volts )"
			Else
				mapValueLabel.Visible = False
			End If
			If .pressureEnable > 0 Then
				pressureValueLabel.Visible = True
				pressureValueLabel.Text = "Current Pressure " & Format(frmGlobal.realTimeData.pressure.cal, frmGlobal.realTimeData.pressure.formatStr) & " " & _
				 frmGlobal.realTimeData.pressure.unitStr & "  ( " & Format(frmGlobal.realTimeData.pressure.volts, "F2") & " volts )"
			Else
				pressureValueLabel.Visible = False
			End If
			If .tpsEnable > 0 Then
				tpsValueLabel.Visible = True
				tpsValueLabel.Text = "Current TPS " & Format(frmGlobal.realTimeData.tps.cal, frmGlobal.realTimeData.tps.formatStr) & " " & frmGlobal.realTimeData.tps.unitStr & _
				 "  ( " & Format(frmGlobal.realTimeData.tps.volts, "F2") & " volts )"
			Else
				tpsValueLabel.Visible = False
			End If
			If .lambdaEnable > 0 Then
				lambdaValueLabel.Visible = True
				lambdaValueLabel.Text = "Current lambda " & Format(frmGlobal.realTimeData.lambda.cal, frmGlobal.realTimeData.lambda.formatStr) & " " & frmGlobal.realTimeData.lambda.unitStr & _
				  "  ( " & Format(frmGlobal.realTimeData.lambda.volts, "F2") & " volts )"
			Else
				lambdaValueLabel.Visible = False
			End If

			Dim i As Integer
			' A user-input label is rewritten only while that input is enabled; a disabled input
			' keeps the text it last showed, greyed out by setupEnables.
			For i = 0 To 2 'max inputs
				If .user(i).enable > 0 Then
					userValueLabel(i).Text = " Current Value:  " & frmGlobal.realTimeData.userAnalog(i).cal.ToString("F2") & _
					"  ( " & frmGlobal.realTimeData.userAnalog(i).volts.ToString("F2") & " volts )"
				End If
			Next
		End With

	End Sub
#End Region

#Region "setup form"
    ''' <summary>
    ''' Creates the pressure tab's labels and text boxes, then fills and wires its two combos. The
    ''' boxes must exist before setupPressureRanges, which writes their format, limits and Text.
    ''' setupForm calls this before it builds the MAP controls.
    ''' </summary>
    Private Sub setupPressure()

        Dim i As Integer
        For i = 0 To UBound(pressureLabel)
            pressureLabel(i) = New Label
            PressureFrame.Controls.Add(pressureLabel(i))
            With pressureLabel(i)
                .AutoSize = True
            End With
        Next
        For i = 0 To UBound(pressureText)
            pressureText(i) = New MyTextBox

            PressureFrame.Controls.Add(pressureText(i))
            With pressureText(i)
                ' Tag holds the row index; pressureTextLostFocus reads it back to choose the
                ' engineData field this box edits.
                .Tag = i
                .Width = textBoxWidth
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf pressureTextLostFocus
            End With
        Next i
        setupPressureRanges()

		' Row 4 is the ignore time, entered in seconds from 0 to 2. setupPressureRanges handles
		' only rows 0 to 3, so this setting stays.
		With pressureText(4)
			.myFormat = "F2"
			.myMaxValue = 2
			.myMinValue = 0
		End With

		' Both unit combos list frmGlobal.pressureUnitsTypeArray, so a combo index equals the
		' units value stored in engineData.
		With pressureUnitsCombo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.pressureUnitsTypeArray)
				.Items.Add(frmGlobal.pressureUnitsTypeArray(i))
			Next
			.Width = comboWidth
			AddHandler .SelectedIndexChanged, AddressOf pressureUnitsComboSelectedIndexChanged
		End With

		' The sensor combo is the frame width less 20 pixels (260 at the current width), wider
		' than the 150-pixel unit combos, and moveForm gives it a row of its own.
		With pressureCombo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.pressureSensorArray)
				.Items.Add(frmGlobal.pressureSensorArray(i))
			Next
			.Width = frameWidth - 20
			AddHandler .SelectedIndexChanged, AddressOf pressureComboSelectedIndexChanged
		End With


	End Sub
	''' <summary>
	''' Creates the six copy-tune buttons and their caption inside configFrame. The button texts
	''' name the source and target tune, and the Tag is what configButtonClick turns into a command
	''' code. setupTab later hides configFrame.
	''' </summary>
	Private Sub setupConfig()

		Dim i As Integer
		For i = 0 To UBound(configButton)
			configButton(i) = New Button
			configFrame.Controls.Add(configButton(i))
			configFrame.Text = "Tune Management "
			With configButton(i)
				.Width = 100
				.Tag = i
				AddHandler .Click, AddressOf configButtonClick
			End With
		Next i

		configButton(0).Text = "#1 to #2"
		configButton(1).Text = "#1 to #3"
		configButton(2).Text = "#2 to #1"
		configButton(3).Text = "#2 to #3"
		configButton(4).Text = "#3 to #1"
		configButton(5).Text = "#3 to #2"

		configLabel = New Label
		configFrame.Controls.Add(configLabel)
		With configLabel
			.AutoSize = True
			.Text = "Copy Tunes"
		End With


	End Sub

	''' <summary>
	''' Builds the per-sensor controls in a fixed order: TPS, pressure (through setupPressure), MAP,
	''' RPM, speed, the controller combos and lambda, then the static captions. Each group's boxes
	''' get a Tag equal to their row, a width and a LostFocus handler, then per-row format and
	''' limits. It ends with setupConfig, setupTab and loadData; loadData must come last because it
	''' writes into the user-input controls that setupTab creates.
	''' </summary>
	Private Sub setupForm()

		Dim i As Integer

		For i = 0 To UBound(tpsLabel)
			tpsLabel(i) = New Label
			tpsFrame.Controls.Add(tpsLabel(i))
			With tpsLabel(i)
				.AutoSize = True
			End With
		Next
		For i = 0 To UBound(tpsText)
			tpsText(i) = New MyTextBox

			tpsFrame.Controls.Add(tpsText(i))
			With tpsText(i)
				.Tag = i
				.Width = textBoxWidth
				.TextAlign = HorizontalAlignment.Center
				AddHandler .LostFocus, AddressOf tpsTextLostFocus
			End With
		Next i

		' myFormat, myMaxValue and myMinValue give each MyTextBox its display format and accepted
		' range; sensor voltages span 0 to 5.
		With tpsText(0)
			.myFormat = "F2"
			.myMaxValue = 5
			.myMinValue = 0
		End With

		With tpsText(1)
			.myFormat = "F2"
			.myMaxValue = 5
			.myMinValue = 0
		End With

		' The arm percentage is limited to 50 through 100, shown with one decimal.
		With tpsText(2)
			.myFormat = "F1"
			.myMaxValue = 100
			.myMinValue = 50
		End With

		With tpsText(3)
			.myFormat = "F2"
			.myMaxValue = 2
			.myMinValue = 0
		End With

		' *******MAP*********
		' ***********************

		setupPressure()

		For i = 0 To UBound(mapLabel)
			mapLabel(i) = New Label
			mapFrame.Controls.Add(mapLabel(i))
			With mapLabel(i)
				.AutoSize = True
			End With
		Next
		For i = 0 To UBound(mapText)
			mapText(i) = New MyTextBox

			mapFrame.Controls.Add(mapText(i))
			With mapText(i)
				.Tag = i
				.Width = textBoxWidth
				.TextAlign = HorizontalAlignment.Center
				AddHandler .LostFocus, AddressOf mapTextLostFocus
			End With
		Next i
		' Called once the boxes exist, so it can set format and limits for rows 0 to 3 from the
		' current MAP units; row 4 is then set here as a 0 to 2 second time.
		setupMapRanges()

		With mapText(4)
			.myFormat = "F2"
			.myMaxValue = 2
			.myMinValue = 0
		End With

		With mapUnitsCombo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.pressureUnitsTypeArray)
				.Items.Add(frmGlobal.pressureUnitsTypeArray(i))
			Next
			.Width = comboWidth
			AddHandler .SelectedIndexChanged, AddressOf mapUnitsComboSelectedIndexChanged
		End With

		With mapCombo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.mapSensorArray)
				.Items.Add(frmGlobal.mapSensorArray(i))
			Next
			.Width = frameWidth - 20
			AddHandler .SelectedIndexChanged, AddressOf mapComboSelectedIndexChanged
		End With

		' *******RPM*********
		' ***********************

		For i = 0 To UBound(rpmLabel)
			rpmLabel(i) = New Label
			rpmFrame.Controls.Add(rpmLabel(i))
			With rpmLabel(i)
				.AutoSize = True
			End With
		Next
        For i = 0 To UBound(rpmText)
            rpmText(i) = New MyTextBox

            rpmFrame.Controls.Add(rpmText(i))
            With rpmText(i)
                .tag = i
                .Width = textBoxWidth
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf rpmTextLostFocus
            End With
		Next i

		' RPM limits are whole numbers up to 25000, inside the Int16 range that rpmTextLostFocus
		' stores them in.
		With rpmText(0)
			.myFormat = "F0"
			.myMaxValue = 25000
			.myMinValue = 0
		End With

		With rpmText(1)
			.myFormat = "F0"
			.myMaxValue = 25000
			.myMinValue = 0
		End With

		With rpmText(2)
			.myFormat = "F2"
			.myMaxValue = 2
			.myMinValue = 0
		End With

		' The activation delay allows up to 3 seconds, one more than the ignore-time boxes.
		With rpmText(3)
			.myFormat = "F2"
			.myMaxValue = 3
			.myMinValue = 0
		End With

		With rpmMultCombo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.rpmMultArray)
				.Items.Add(frmGlobal.rpmMultArray(i))
			Next
			.Width = comboWidth
			AddHandler .SelectedIndexChanged, AddressOf rpmMultComboSelectedIndexChanged
		End With

		' *******SPEED*******
		' ***********************

		For i = 0 To UBound(speedLabel)
			speedLabel(i) = New Label
			speedFrame.Controls.Add(speedLabel(i))
			With speedLabel(i)
				.AutoSize = True
			End With
		Next
        For i = 0 To UBound(speedText)
            speedText(i) = New MyTextBox

            speedFrame.Controls.Add(speedText(i))
            With speedText(i)
                .tag = i
                .Width = textBoxWidth
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf speedTextLostFocus
            End With
		Next i

		' The pulse count runs from 1 to 200000, more than Int16 holds, so speedTextLostFocus
		' stores it through a UInt32.
		With speedText(0)
			.myFormat = "F0"
			.myMinValue = 1
			.myMaxValue = 200000
		End With
		With speedText(1)
			.myFormat = "F0"
			.myMaxValue = 300
			.myMinValue = 0
		End With
		With speedText(2)
			.myFormat = "F0"
			.myMaxValue = 300
			.myMinValue = 0
		End With
		With speedText(3)
			.myFormat = "F2"
			.myMaxValue = 2
			.myMinValue = 0
		End With

		With speedUnitsCombo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.speedUnitsTypeArray)
				.Items.Add(frmGlobal.speedUnitsTypeArray(i))
			Next
			.Width = comboWidth
			AddHandler .SelectedIndexChanged, AddressOf speedUnitsComboSelectedIndexChanged
		End With

		With speedSensorCombo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.speedSensorTypeArray)
				.Items.Add(frmGlobal.speedSensorTypeArray(i))
			Next
			.Width = comboWidth
			AddHandler .SelectedIndexChanged, AddressOf speedSensorComboSelectedIndexChanged
		End With

		'   **************  combos ********

		With controllerCombo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.controllerTypeArray)
				.Items.Add(frmGlobal.controllerTypeArray(i))
			Next
			.Width = comboWidth
			AddHandler .SelectedIndexChanged, AddressOf controllerComboSelectedIndexChanged
		End With

		' stage3Combo gets only the first stage type and no change handler, so it shows a value
		' but cannot change any setting.
		With stage3Combo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			.Items.Add(frmGlobal.stageTypeArray(0))
			.Width = comboWidth
			.SelectedIndex = 0
		End With

		' Lists every stage type; its index is stored as engineData.stage4Type.
		With stage4Combo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.stageTypeArray)
				.Items.Add(frmGlobal.stageTypeArray(i))
			Next
			.Width = comboWidth
			AddHandler .SelectedIndexChanged, AddressOf stage4ComboSelectedIndexChanged
		End With

		' *******LAMBDA*****
		' ***********************

		For i = 0 To UBound(lambdaLabel)
			lambdaLabel(i) = New Label
			lambdaFrame.Controls.Add(lambdaLabel(i))
			With lambdaLabel(i)
				.AutoSize = True
			End With
		Next
		For i = 0 To UBound(lambdaText)
			lambdaText(i) = New MyTextBox

			lambdaFrame.Controls.Add(lambdaText(i))
			With lambdaText(i)
				.Tag = i
				.Width = textBoxWidth
				.TextAlign = HorizontalAlignment.Center
				AddHandler .LostFocus, AddressOf lambdaTextLostFocus
			End With
		Next i

		' The lambda readings at 5 and 0 volts are limited to 0 to 3. Rows 2 and 3 start at 0 to
		' 327 here, and setupLambdaRanges then keeps or narrows that by display unit.
		With lambdaText(0)
			.myFormat = "F2"
			.myMaxValue = 3
			.myMinValue = 0
		End With

		With lambdaText(1)
			.myFormat = "F2"
			.myMaxValue = 3
			.myMinValue = 0
		End With

		With lambdaText(2)
			.myFormat = "F2"
			.myMaxValue = 327
			.myMinValue = 0
		End With

		With lambdaText(3)
			.myFormat = "F2"
			.myMaxValue = 327
			.myMinValue = 0
		End With

		With lambdaText(4)
			.myFormat = "F2"
			.myMaxValue = 2
			.myMinValue = 0
		End With


		With lambdaUnitsCombo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.lambdaDisplayArray)
				.Items.Add(frmGlobal.lambdaDisplayArray(i))
			Next
			.Width = comboWidth
			AddHandler .SelectedIndexChanged, AddressOf lambdaUnitsComboSelectedIndexChanged
		End With

		With lambdaFuelTypeCombo
			.Items.Clear()
			.MyFormatFlag = TextFormatFlags.HorizontalCenter
			For i = 0 To UBound(frmGlobal.lambdaFuelTypeArray)
				.Items.Add(frmGlobal.lambdaFuelTypeArray(i))
			Next
			.Width = comboWidth
			AddHandler .SelectedIndexChanged, AddressOf lambdaFuelTypeComboSelectedIndexChanged
		End With

		' setup static texts ************

		lambdaLabel(0).Text = "Lambda at 5 volts"
		lambdaLabel(1).Text = "Lambda at 0 volts"
		lambdaLabel(2).Text = "N2O is disabled below"
		lambdaLabel(3).Text = "N2O is disabled above"
		lambdaLabel(4).Text = "Out of range ignore time"
		lambdaLabel(5).Text = "lambda"
		lambdaLabel(6).Text = "lambda"

		lambdaLabel(9).Text = "sec"
		lambdaLabel(10).Text = "Channel"
		lambdaLabel(10).Visible = False

		lambdaUnitsLabel.Text = "Display Units"

		' useEgtFlag changes only the frame title; the controls are the same either way.
		If frmGlobal.useEgtFlag = True Then
			lambdaFrame.Text = "Lambda/AFR or EGT Sensor   "
		Else
			lambdaFrame.Text = "Lambda/AFR   "
		End If

		speedLabel(0).Text = "Pulses per mile"
		speedLabel(1).Text = "N2O is disabled below"
		speedLabel(2).Text = "N2O is disabled above"
		speedLabel(3).Text = "Out of range ignore time"
		speedLabel(4).Text = ""
		speedLabel(7).Text = "sec"
		speedUnitsLabel.Text = "Display Units"
		speedSensorLabel.Text = "Sensor Type"

		rpmLabel(0).Text = "N2O is disabled below"
		rpmLabel(1).Text = "N2O is disabled above"
		rpmLabel(2).Text = "Out of range ignore time"
		rpmLabel(3).Text = "Activation Delay"
		rpmLabel(4).Text = "RPM"
		rpmLabel(5).Text = "RPM"
		rpmLabel(6).Text = "sec"
		rpmLabel(7).Text = "sec"

		' MAP and pressure calibration is entered as the reading at 0.5 volts and at 4.5 volts.
		mapLabel(0).Text = "Pressure at 0.5 volts"
		mapLabel(1).Text = "Pressure at 4.5 volts"
		mapLabel(2).Text = "N20 is disabled below"
		mapLabel(3).Text = "N20 is disabled above"
		mapLabel(4).Text = "Out of range ignore time"

		mapLabel(9).Text = "sec"
		mapLabel(10).Text = "Channel"
		mapLabel(10).Visible = False
		mapUnitsLabel.Text = "Display Units"

		pressureLabel(0).Text = "Pressure at 0.5 volts"
		pressureLabel(1).Text = "Pressure at 4.5 volts"
		pressureLabel(2).Text = "N20 is disabled below"
		pressureLabel(3).Text = "N20 is disabled above"
		pressureLabel(4).Text = "Out of range ignore time"

		pressureLabel(9).Text = "sec"
		pressureLabel(10).Text = "Channel"
		pressureLabel(10).Visible = False
		pressureUnitsLabel.Text = "Display Units"

		tpsLabel(0).Text = "Closed throttle voltage"
		tpsLabel(1).Text = "Wide-open throttle voltage"
		tpsLabel(2).Text = "Arm percentage"
		tpsLabel(3).Text = "Out of range ignore time"
		tpsLabel(4).Text = "volts"
		tpsLabel(5).Text = "volts"
		tpsLabel(6).Text = "%"
		tpsLabel(7).Text = "sec"
		tpsLabel(8).Text = "Channel"
		tpsLabel(8).Visible = False
		tpsValueLabel.Text = ""
		rpmValueLabel.Text = ""
		mapValueLabel.Text = ""
		speedValueLabel.Text = ""
		lambdaValueLabel.Text = ""
		pressureValueLabel.Text = ""
		controllerLabel.Text = "Output #1 and #2"
		controllerLabel1.Text = "Output #3"
		controllerLabel2.Text = "Output #4"

		' setupTab creates the tab pages and the user-input controls and moves the frames into the
		' tabs; loadData then fills every control, including those user-input ones.
		setupConfig()
		setupTab()
		loadData()

	End Sub
#End Region

#Region "setup ranges"

	''' <summary>
	''' Sets format and limits for MAP rows 0 to 3 from engineData.mapUnitsType, then reformats
	''' their Text from the current myValue.
	''' </summary>
	Private Sub setupMapRanges()
		Dim max As Single
		Dim min As Single
		Dim formatString As String

		' kPa uses one decimal and a range of -104 to 2068. Any other type uses two decimals and
		' -15 to 300. Only boxes 0 to 3 are set here, since box 4 is a time.
		If frmGlobal.engineData.mapUnitsType = pressureTypes.kPa Then
			formatString = "F1"
			max = 2068
			min = -104
		Else
			formatString = "F2"
			max = 300
			min = -15
		End If

		Dim i As Integer
		For i = 0 To 3
			With mapText(i)
				.myFormat = formatString
				.myMaxValue = max
				.myMinValue = min
				' Text comes from the old myValue with the new decimals; callers that changed
				' units run loadData next, which converts myValue itself again.
				.Text = .myValue.ToString(.myFormat)
			End With
		Next i
	End Sub
	''' <summary>
	''' Same scheme as setupMapRanges for the pressure rows, but whole numbers in every unit: a
	''' myValue of 1234.6 shows as 1235 under F0.
	''' </summary>
	Private Sub setupPressureRanges()

		Dim max As Single
		Dim min As Single
		Dim formatString As String

		formatString = "F0"
		' kPa allows up to 30000 and any other type up to 4361. All use whole numbers, and box 4
		' is a time, so it is left alone.
		If frmGlobal.engineData.pressureUnitsType = pressureTypes.kPa Then

			max = 30000
			min = 0
		Else

			max = 4361
			min = 0
		End If

		Dim i As Integer
		For i = 0 To 3
			With pressureText(i)
				.myFormat = formatString
				.myMaxValue = max
				.myMinValue = min
				.Text = .myValue.ToString(.myFormat)
			End With
		Next i
	End Sub
	''' <summary>
	''' Only the N2O range rows 2 and 3 depend on the display unit. lambdaUnitsType 1 allows 0 to
	''' 327, and any other value allows 0 to 19, both with two decimals; the calibration rows stay
	''' at 0 to 3.
	''' </summary>
	Private Sub setupLambdaRanges()
		Dim max As Single
		Dim min As Single
		Dim formatString As String

		formatString = "F2"
		If frmGlobal.engineData.lambdaUnitsType = 1 Then
			max = 327
			min = 0
		Else
			max = 19
			min = 0
		End If

		Dim i As Integer
		For i = 2 To 3
			With lambdaText(i)
				.myFormat = formatString
				.myMaxValue = max
				.myMinValue = min
				.Text = .myValue.ToString(.myFormat)
			End With
		Next i
	End Sub
#End Region

#Region "move form"
    'many of these adjustments are screen dependent because of font scaling
    Private Sub moveForm()

        ' Returns while setupFlag is set, because during construction the control arrays are still
        ' empty and the frames are not yet in their tabs.
        If setupFlag Then Exit Sub

        Dim fontHeightCorrection As Single

        ' Half the height difference between a label and the control beside it, used to centre the
        ' control on the label's row. A 13-pixel label beside a 20-pixel combo gives -3.5. With
        ' the label at top 40, the combo goes to 36.5, which becomes 36 when converted to an
        ' Integer with ties to even.
        fontHeightCorrection = (rpmMultLabel.Height - rpmMultCombo.Height) / 2

        'controller ******************************************
        controllerFrame.Location = New Point(10, 10)

        controllerLabel.Location = New Point(10, 20)
        controllerCombo.Location = New Point(comboLeft, controllerLabel.Top + fontHeightCorrection)
        controllerLabel1.Location = New Point(10, controllerLabel.Bottom + 20)
        controllerLabel2.Location = New Point(10, controllerLabel1.Bottom + 20)
        stage3Combo.Location = New Point(comboLeft, controllerLabel1.Top + fontHeightCorrection)
        stage4Combo.Location = New Point(comboLeft, controllerLabel2.Top + fontHeightCorrection)

        ' The controller frame has a fixed height of 130 pixels; the other frames take their
        ' height from their last control.
        controllerFrame.Size = New Point(frameWidth, 130)
        ' RPM *************************************
        fontHeightCorrection = (rpmMultLabel.Height - rpmMultCombo.Height) / 2
        rpmFrame.Location = New Point(10, 10)
        rpmCheck.Location = New Point(10, 20)
        rpmMultLabel.Location = New Point(10, rpmCheck.Bottom + 10)
        rpmMultCombo.Location = New Point(comboLeft, rpmMultLabel.Top + fontHeightCorrection)

        fontHeightCorrection = (rpmLabel(0).Height - rpmText(0).Height) / 2
        Dim i As Integer
        For i = 0 To 3
            ' Rows step down by the box height plus 10 pixels: with 20-pixel boxes and the
            ' multiplier combo ending at 70, the captions sit at 80, 110, 140 and 170.
            rpmLabel(i).Location = New Point(10, rpmMultCombo.Bottom + 10 + i * (rpmText(i).Height + 10))
            rpmText(i).Location = New Point(textLeft - textLeftOffset, rpmLabel(i).Top + fontHeightCorrection)
        Next
        ' Unit labels 4 to 7 sit 5 pixels to the right of boxes 0 to 3, on the same row.
        rpmLabel(4).Location = New Point(rpmText(0).Right + 5, rpmLabel(0).Top)
        rpmLabel(5).Location = New Point(rpmText(1).Right + 5, rpmLabel(1).Top)
        rpmLabel(6).Location = New Point(rpmText(2).Right + 5, rpmLabel(2).Top)
        rpmLabel(7).Location = New Point(rpmText(3).Right + 5, rpmLabel(3).Top)

        rpmValueLabel.Location = New Point(10, rpmText(UBound(rpmText)).Bottom + 10)

        ' The frame height follows the bottom of the live-reading label plus 10, so it grows with
        ' the font.
        rpmFrame.Size = New Point(frameWidth, rpmValueLabel.Bottom + 10)

        ' TPS *************************************
        fontHeightCorrection = (tpsLabel(0).Height - tpsText(0).Height) / 2
        tpsFrame.Location = New Point(10, 10)
        tpsCheck.Location = New Point(10, 20)
        For i = 0 To 3
            tpsLabel(i).Location = New Point(10, tpsCheck.Bottom + 15 + i * (tpsText(i).Height + 10))
            tpsText(i).Location = New Point(textLeft - textLeftOffset, tpsLabel(i).Top + fontHeightCorrection)
        Next

        ' tpsLabel 4 to 7 go beside boxes 0 to 3; label 8, the hidden channel label, is never
        ' positioned.
        For i = 4 To 7
            tpsLabel(i).Location = New Point(tpsText(i - 4).Right + 5, tpsLabel(i - 4).Top)
        Next
        tpsValueLabel.Location = New Point(10, tpsText(UBound(tpsText)).Bottom + 10)
        tpsFrame.Size = New Point(frameWidth, tpsValueLabel.Bottom + 10)

        ' Lambda   *************
        fontHeightCorrection = (lambdaUnitsLabel.Height - lambdaUnitsCombo.Height) / 2
        lambdaFrame.Location = New Point(10, 10)
        lambdaCheck.Location = New Point(10, 20)
        lambdaUnitsLabel.Location = New Point(10, lambdaCheck.Bottom + 10)
        lambdaUnitsCombo.Location = New Point(comboLeft, lambdaUnitsLabel.Top + fontHeightCorrection)
        lambdaFuelTypeLabel.Location = New Point(10, lambdaUnitsCombo.Bottom + 10)
        lambdaFuelTypeCombo.Location = New Point(lambdaUnitsCombo.Left, lambdaFuelTypeLabel.Top + fontHeightCorrection)

        fontHeightCorrection = (lambdaLabel(0).Height - lambdaText(0).Height) / 2
        For i = 0 To 4
            lambdaLabel(i).Location = New Point(10, lambdaFuelTypeCombo.Bottom + 10 + i * (lambdaText(i).Height + 10))
            lambdaText(i).Location = New Point(textLeft - textLeftOffset, lambdaLabel(i).Top + fontHeightCorrection)
        Next
        ' lambdaLabel 5 to 9 go beside boxes 0 to 4; label 10 stays hidden and unplaced.
        For i = 5 To 9
            lambdaLabel(i).Location = New Point(lambdaText(i - 5).Right + 5, lambdaLabel(i - 5).Top)
        Next

        lambdaValueLabel.Location = New Point(10, lambdaText(UBound(lambdaText)).Bottom + 10)
        lambdaFrame.Size = New Point(frameWidth, lambdaValueLabel.Bottom + 10)
        '   SPEED *************************
        speedFrame.Location = New Point(10, 10)
        speedCheck.Location = New Point(10, 20)

        fontHeightCorrection = (speedUnitsLabel.Height - speedUnitsCombo.Height) / 2
        speedUnitsLabel.Location = New Point(10, speedCheck.Bottom + 10)
        speedUnitsCombo.Location = New Point(comboLeft, speedUnitsLabel.Top + fontHeightCorrection)

        fontHeightCorrection = (speedSensorLabel.Height - speedSensorCombo.Height) / 2
        speedSensorLabel.Location = New Point(10, speedUnitsLabel.Bottom + 15)
        speedSensorCombo.Location = New Point(comboLeft, speedSensorLabel.Top + fontHeightCorrection)

        For i = 0 To 3
            speedLabel(i).Location = New Point(10, speedSensorCombo.Bottom + 10 + i * (speedText(i).Height + 10))
            speedText(i).Location = New Point(textLeft - textLeftOffset, speedLabel(i).Top + fontHeightCorrection)
        Next
        For i = 4 To 7
            speedLabel(i).Location = New Point(speedText(i - 4).Right + 5, speedLabel(i - 4).Top)
        Next
        speedValueLabel.Location = New Point(10, speedText(UBound(speedText)).Bottom + 10)
        ' The speed frame also holds SpeedButton below the reading, so its height follows the
        ' button.
        SpeedButton.Location = New Point(10, speedValueLabel.Bottom + 10)
        speedFrame.Size = New Point(frameWidth, SpeedButton.Bottom + 10)
        '' MAP   *******************

        mapFrame.Location = New Point(10, 10)
        mapCheck.Location = New Point(10, 20)
        mapCombo.Location = New Point(10, mapCheck.Bottom + 10)
        mapUnitsLabel.Location = New Point(10, mapCombo.Bottom + 10)
        mapUnitsCombo.Location = New Point(comboLeft, mapUnitsLabel.Top + fontHeightCorrection)


        fontHeightCorrection = (mapLabel(0).Height - mapText(0).Height) / 2
        For i = 0 To 4
            mapLabel(i).Location = New Point(10, mapUnitsCombo.Bottom + 10 + i * (mapText(i).Height + 10))
            mapText(i).Location = New Point(textLeft - textLeftOffset, mapLabel(i).Top + fontHeightCorrection)
        Next
        For i = 5 To 9
            mapLabel(i).Location = New Point(mapText(i - 5).Right + 5, mapLabel(i - 5).Top)
        Next
        mapValueLabel.Location = New Point(10, mapText(UBound(mapText)).Bottom + 10)
        mapFrame.Size = New Point(frameWidth, mapValueLabel.Bottom + 10)

        ' Pressure  *******************

        PressureFrame.Location = New Point(10, 10)
        pressureCheck.Location = New Point(10, 20)
        pressureCombo.Location = New Point(10, pressureCheck.Bottom + 10)
        pressureUnitsLabel.Location = New Point(10, pressureCombo.Bottom + 10)


        pressureUnitsCombo.Location = New Point(comboLeft, pressureUnitsLabel.Top + fontHeightCorrection)


        fontHeightCorrection = (pressureLabel(0).Height - pressureText(0).Height) / 2
        For i = 0 To 4
            pressureLabel(i).Location = New Point(10, pressureUnitsCombo.Bottom + 10 + i * (pressureText(i).Height + 10))
            pressureText(i).Location = New Point(textLeft - textLeftOffset, pressureLabel(i).Top + fontHeightCorrection)
        Next
        For i = 5 To 9
            pressureLabel(i).Location = New Point(pressureText(i - 5).Right + 5, pressureLabel(i - 5).Top)
        Next
        pressureValueLabel.Location = New Point(10, pressureText(UBound(pressureText)).Bottom + 10)
        PressureFrame.Size = New Point(frameWidth, pressureValueLabel.Bottom + 10)


        ' user inputs ************************************

        For i = 0 To 2
            ' locate 1 frame
            userFrame(i).Size = New Point(frameWidth, userTab(i).Height - 20)
            ' Each user frame takes its tab page's height less 20 pixels and the fixed frame
            ' width.
            userFrame(i).Location = New Point(10, 10)

            'locate 2 enable
            userEnable(i).Location = New Point(10, 20)

            'locate 3 name
            userNameLabel(i).Location = New Point(10, userEnable(i).Bottom + 10)
            userNameText(i).Location = New Point(textLeft - textLeftOffset, userNameLabel(i).Top)

            'locate 4 volts
            userLabel(i, 0).Location = New Point(10, userNameLabel(i).Bottom + 10)
            userText(i, 0).Location = New Point(textLeft - textLeftOffset, userLabel(i, 0).Top)

            Dim n As Integer
            ' Labels chain 10 pixels below the previous label and boxes 10 pixels below the
            ' previous box, so each column is stepped by its own control height.
            For n = 1 To 3 'rows of value items...
                userLabel(i, n).Location = New Point(10, userLabel(i, n - 1).Bottom + 10)
                userText(i, n).Location = New Point(userText(i, n - 1).Left, userText(i, n - 1).Bottom + 10)
            Next n

            userValueLabel(i).Location = New Point(userLabel(i, 3).Left, userLabel(i, 3).Bottom + 20)
        Next i

        ' config frame
        PictureBox1.Location = New Point(controllerFrame.Right + 30, 50)
        configFrame.Location = New Point(10, 10)
        configFrame.Size = New Point(frameWidth, PictureBox1.Height)
        configLabel.Location = New Point(10, 15)
        configButton(0).Location = New Point(10, configLabel.Bottom + 10)
        For i = 1 To UBound(configButton)
            configButton(i).Location = New Point(configButton(i - 1).Left, configButton(i - 1).Bottom + 10)
        Next


		' The tab control fills the client area with a 10-pixel margin all round: 810 by 340 for
		' the 830 by 360 client size set in setupWindow.
		configTabControl.Location = New Point(10, 10)
		configTabControl.Height = Me.ClientSize.Height - 20
		configTabControl.Width = Me.ClientSize.Width - 20
	End Sub
#End Region

#Region "frmConfig form events"
	''' <summary>
	''' windowWithFocus tells frmGlobal which window is active; Deactivate sets it back to 0.
	''' </summary>
	Private Sub frmConfig_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
		frmGlobal.windowWithFocus = windowNumber
	End Sub
	Private Sub frmConfig_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
		frmGlobal.windowWithFocus = 0
	End Sub
	''' <summary>
	''' Only a close by the user marks the saved window as not open, and the window state is saved
	''' for every close reason. When overrideDisposeFlag is set, the close is cancelled and the form
	''' is only hidden, so the same instance and its controls remain.
	''' </summary>
	Private Sub frmConfig_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		If e.CloseReason = CloseReason.UserClosing Then
			frmGlobal.saveWindow(windowNumber).open = False
		End If
		frmGlobal.saveWindow(windowNumber).windowState = WindowState
		If frmGlobal.overrideDisposeFlag = True Then
			e.Cancel = True
			Me.Visible = False
		End If

	End Sub
	''' <summary>
	''' Shows the form from its saved slot and marks it open. Position is restored only in the
	''' normal state, and the client area is then set to 830 by 360 whatever width and height were
	''' saved. moveForm and loadData then lay out and refresh the controls; this relies on
	''' construction having cleared setupFlag.
	''' </summary>
	Public Sub setupWindow()
		frmGlobal.saveWindow(windowNumber).open = True
		If WindowState = FormWindowState.Normal Then
			Top = frmGlobal.saveWindow(windowNumber).top
			Left = frmGlobal.saveWindow(windowNumber).left
			Me.ClientSize = New Point(830, 360)
		End If
		WindowState = frmGlobal.saveWindow(windowNumber).windowState
		Me.Visible = True
		moveForm()
		loadData()
	End Sub
	''' <summary>
	''' Records position and outer size only in the normal state, so minimised or maximised bounds
	''' never overwrite the saved ones.
	''' </summary>
	Public Sub SaveFormPosition()
		If WindowState = FormWindowState.Normal Then
			frmGlobal.saveWindow(windowNumber).top = Top
			frmGlobal.saveWindow(windowNumber).left = Left
			frmGlobal.saveWindow(windowNumber).width = Width
			frmGlobal.saveWindow(windowNumber).height = Height
		End If
	End Sub
	''' <summary>
	''' Lays out again on every size change; moveForm ignores the calls made while setupFlag is set.
	''' </summary>
	Private Sub frmConfig_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
		moveForm()
	End Sub

	''' <summary>
	''' Saves position once the user finishes a move or resize, rather than on each intermediate
	''' Resize.
	''' </summary>
	Private Sub frmConfig_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
		SaveFormPosition()
		Refresh()
	End Sub
#End Region

#Region "checkboxes"
	''' <summary>
	''' Turns the box state into 1 or 0 and compares it with the stored enable byte, writing the
	''' configuration only on a real change. setupEnables runs either way, so the TPS controls match
	''' the flag. The RPM, speed, lambda, MAP and pressure checkboxes below follow the same pattern
	''' for their own flag.
	''' </summary>
	Private Sub tpsCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpsCheck.CheckedChanged
		' Returns while loadData is setting Checked, so loading the form never writes back.
		If setupFlag Then Exit Sub
		Dim tempByte As Byte
		If tpsCheck.Checked Then
			tempByte = 1
		Else
			tempByte = 0
		End If
		If tempByte <> frmGlobal.engineData.tpsEnable Then
			frmGlobal.engineData.tpsEnable = tempByte
			com.writeConfig()
		End If
		setupEnables()
	End Sub
	Private Sub rpmCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rpmCheck.CheckedChanged
		If setupFlag Then Exit Sub
		Dim tempByte As Byte
		If rpmCheck.Checked Then
			tempByte = 1
		Else
			tempByte = 0
		End If
		If tempByte <> frmGlobal.engineData.rpmEnable Then
			frmGlobal.engineData.rpmEnable = tempByte
			com.writeConfig()
		End If
		setupEnables()
	End Sub
	Private Sub speedCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles speedCheck.CheckedChanged
		If setupFlag Then Exit Sub
		Dim tempByte As Byte
		If speedCheck.Checked Then
			tempByte = 1
		Else
			tempByte = 0
		End If
		If tempByte <> frmGlobal.engineData.speedEnable Then
			frmGlobal.engineData.speedEnable = tempByte
			com.writeConfig()
		End If
		setupEnables()
	End Sub
	Private Sub lambdaCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lambdaCheck.CheckedChanged
		If setupFlag Then Exit Sub
		Dim tempByte As Byte
		If lambdaCheck.Checked Then
			tempByte = 1
		Else
			tempByte = 0
		End If
		If tempByte <> frmGlobal.engineData.lambdaEnable Then
			frmGlobal.engineData.lambdaEnable = tempByte
			com.writeConfig()
		End If
		setupEnables()
	End Sub
	Private Sub mapCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mapCheck.CheckedChanged
		If setupFlag Then Exit Sub
		Dim tempByte As Byte
		If mapCheck.Checked Then
			tempByte = 1
		Else
			tempByte = 0
		End If
		If tempByte <> frmGlobal.engineData.mapEnable Then
			frmGlobal.engineData.mapEnable = tempByte
			com.writeConfig()
		End If
		setupEnables()
	End Sub
	Private Sub pressureCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pressureCheck.CheckedChanged
		If setupFlag Then Exit Sub
		Dim tempByte As Byte
		If pressureCheck.Checked Then
			tempByte = 1
		Else
			tempByte = 0
		End If
		If tempByte <> frmGlobal.engineData.pressureEnable Then
			frmGlobal.engineData.pressureEnable = tempByte
			com.writeConfig()
		End If
		setupEnables()
	End Sub
#End Region

#Region "setupEnables"
	''' <summary>
	''' Greys each sensor's controls by its enable byte in engineData, then applies sensor-type
	''' overrides; each user input is handled the same way from its own enable byte. At the end it
	''' rebuilds frmData when that form is showing.
	''' </summary>
	Private Sub setupEnables()
		Dim enable As Boolean

		'tps *****************************************************
		If frmGlobal.engineData.tpsEnable > 0 Then
			enable = True
		Else
			enable = False
		End If

		' tps
		Dim i As Integer
		For i = 0 To UBound(tpsText)
			tpsText(i).Enabled = enable
		Next i
		For i = 0 To UBound(tpsLabel)
			tpsLabel(i).Enabled = enable
		Next i
		tpsValueLabel.Enabled = enable

		If frmGlobal.engineData.rpmEnable > 0 Then
			enable = True
		Else
			enable = False
		End If

		'rpm
		For i = 0 To UBound(rpmLabel)
			rpmLabel(i).Enabled = enable
		Next i
		For i = 0 To UBound(rpmText)
			rpmText(i).Enabled = enable
		Next i
		rpmMultCombo.Enabled = enable
		rpmMultLabel.Enabled = enable
		rpmValueLabel.Enabled = enable


		'map *****************************************************
		If frmGlobal.engineData.mapEnable > 0 Then
			enable = True
		Else
			enable = False
		End If

		' map
		For i = 0 To UBound(mapLabel)
			mapLabel(i).Enabled = enable
		Next i
		For i = 0 To UBound(mapText)
			mapText(i).Enabled = enable
		Next i
		mapValueLabel.Enabled = enable
		mapUnitsCombo.Enabled = enable
		mapUnitsLabel.Enabled = enable
		mapCombo.Enabled = enable

		'if internal then disable user control
		If frmGlobal.engineData.mapType = 1 Or
			frmGlobal.engineData.mapType = 2 Or
			frmGlobal.engineData.mapType = 3 Then
			' map 0 and 1 are disabled
			mapLabel(0).Enabled = False
			mapLabel(1).Enabled = False
			mapText(0).Enabled = False
			mapText(1).Enabled = False
			mapLabel(5).Enabled = False
			mapLabel(6).Enabled = False

		End If


		'pressure *****************************************************
		If frmGlobal.engineData.pressureEnable > 0 Then
			enable = True
		Else
			enable = False
		End If

		' pressure
		For i = 0 To UBound(pressureLabel)
			pressureLabel(i).Enabled = enable
		Next i
		For i = 0 To UBound(pressureText)
			pressureText(i).Enabled = enable
		Next i
		pressureValueLabel.Enabled = enable
		pressureUnitsCombo.Enabled = enable
		pressureUnitsLabel.Enabled = enable
		pressureCombo.Enabled = enable

		' The pressure calibration rows and their unit labels are then set from the pressure type:
		' type 0 enables them and any other type disables them.
		If frmGlobal.engineData.pressureType = 0 Then
			enable = True
		Else
			enable = False
		End If
		pressureLabel(0).Enabled = enable
		pressureLabel(1).Enabled = enable
		pressureText(0).Enabled = enable
		pressureText(1).Enabled = enable
		pressureLabel(5).Enabled = enable
		pressureLabel(6).Enabled = enable


		' lambda *****************************************************
		If frmGlobal.engineData.lambdaEnable > 0 Then
			enable = True
		Else
			enable = False
		End If
		lambdaValueLabel.Enabled = enable

		For i = 0 To UBound(lambdaLabel)
			lambdaLabel(i).Enabled = enable
		Next i
		For i = 0 To UBound(lambdaText)
			lambdaText(i).Enabled = enable
		Next i

		lambdaUnitsCombo.Enabled = enable
		lambdaUnitsLabel.Enabled = enable
		lambdaFuelTypeCombo.Enabled = enable
		lambdaFuelTypeLabel.Enabled = enable


		' speed *****************************************************
		If frmGlobal.engineData.speedEnable > 0 Then
			enable = True
		Else
			enable = False
		End If

		For i = 0 To UBound(speedLabel)
			speedLabel(i).Enabled = enable
		Next i
		For i = 0 To UBound(speedText)
			speedText(i).Enabled = enable
		Next i

		SpeedButton.Enabled = enable
		speedUnitsCombo.Enabled = enable
		speedUnitsLabel.Enabled = enable
		speedValueLabel.Enabled = enable
		speedSensorCombo.Enabled = enable

		'user inputs
		Dim n As Integer
		For n = 0 To 2 'max inputs
			If frmGlobal.engineData.user(n).enable > 0 Then
				enable = True
			Else
				enable = False
			End If
			For i = 0 To UBound(userLabel, 2)
				userLabel(n, i).Enabled = enable
			Next i
			For i = 0 To UBound(userText, 2)
				userText(n, i).Enabled = enable
			Next i
			userNameLabel(n).Enabled = enable
			userNameText(n).Enabled = enable
			userValueLabel(n).Enabled = enable
		Next

		' Only a visible frmData is rebuilt through its setupForm.
		If My.Forms.frmData.Visible Then
			My.Forms.frmData.setupForm()
		End If

	End Sub
#End Region

	''' <summary>
	''' frmSpeed is modal, so loadData runs only after it closes and shows whatever engineData then
	''' holds.
	''' </summary>
	Private Sub SpeedButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpeedButton.Click
		My.Forms.frmSpeed.ShowDialog(Me)
		loadData()
	End Sub

#Region "textBoxes"
	''' <summary>
	''' Stores an edited speed box into engineData. myValue and Tag are read before the setupFlag
	''' test, and Tag selects the field. Minimum and maximum go through speedToEcuUnits and the time
	''' through timeToEcuUnits into Int16. Only a changed value triggers loadData, which redisplays
	''' every value after its round trip through ECU units, and then com.writeConfig.
	''' </summary>
	Private Sub speedTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

		Dim f As Single = DirectCast(sender, MyTextBox).myValue
		Dim Index As Integer = DirectCast(sender, MyTextBox).Tag

		If setupFlag Then Exit Sub
		Dim tempI4 As UInt32
		Dim tempI2 As Int16
		Dim flag As Boolean = False
		With frmGlobal.engineData
			Select Case Index
				Case 0
					' Assigning the Single to UInt32 rounds to nearest with ties to even, so
					' 4000.5 becomes 4000 and 4001.5 becomes 4002.
					tempI4 = f
					If .speedPulsesPerMileLong <> tempI4 Then
						.speedPulsesPerMileLong = tempI4
						flag = True
					End If
				Case 1
					tempI2 = frmGlobal.speedToEcuUnits(f)
					If .speedMin <> tempI2 Then
						.speedMin = tempI2
						flag = True
					End If
				Case 2
					tempI2 = frmGlobal.speedToEcuUnits(f)
					If .speedMax <> tempI2 Then
						.speedMax = tempI2
						flag = True
					End If
				Case 3
					tempI2 = frmGlobal.timeToEcuUnits(f)
					If .speedTimeOut <> tempI2 Then
						.speedTimeOut = tempI2
						flag = True
					End If
			End Select
		End With
		If flag Then
			loadData()
			com.writeConfig()
		End If

	End Sub
	''' <summary>
	''' Same flow as the speed handler, for the RPM boxes. Minimum and maximum are stored as
	''' entered, rounded into Int16 (6500.4 becomes 6500), and the two times go through
	''' timeToEcuUnits. A Tag outside 0 to 3 shows an error box and writes nothing.
	''' </summary>
	Private Sub rpmTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim f As Single = DirectCast(sender, MyTextBox).myValue
        Dim Index As Integer = DirectCast(sender, MyTextBox).Tag

        If setupFlag Then Exit Sub
        Dim tempI2 As Int16
        Dim flag As Boolean = False
        With frmGlobal.engineData
            Select Case Index
				Case 0
					tempI2 = f
					If .rpmMin <> tempI2 Then
						.rpmMin = tempI2
						flag = True
					End If
				Case 1
					tempI2 = f
					If .rpmMax <> tempI2 Then
						.rpmMax = tempI2
						flag = True
					End If
				Case 2
					tempI2 = frmGlobal.timeToEcuUnits(f)
					If .rpmTimeOut <> tempI2 Then
						.rpmTimeOut = tempI2
						flag = True
					End If
				Case 3
					tempI2 = frmGlobal.timeToEcuUnits(f)
					If .rpmDelay <> tempI2 Then
						.rpmDelay = tempI2
						flag = True
					End If
				Case Else
					MsgBox("rpmText: Error")
			End Select
		End With
		If flag Then
			loadData()
			com.writeConfig()
		End If

	End Sub
	''' <summary>
	''' TPS voltages go through voltsToEcuUnits and the arm percentage through percentToEcuUnits;
	''' the compare, reload and write steps match the other sensor handlers.
	''' </summary>
	Private Sub tpsTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim f As Single = DirectCast(sender, MyTextBox).myValue
		Dim Index As Integer = DirectCast(sender, MyTextBox).Tag

		If setupFlag Then Exit Sub
		Dim tempI2 As Int16
		Dim flag As Boolean = False
		With frmGlobal.engineData
			Select Case Index
				Case 0
					tempI2 = frmGlobal.voltsToEcuUnits(f)
					If .tpsClosedVoltage <> tempI2 Then
						.tpsClosedVoltage = tempI2
						flag = True
					End If
				Case 1
					tempI2 = frmGlobal.voltsToEcuUnits(f)
					If .tpsOpenVoltage <> tempI2 Then
						.tpsOpenVoltage = tempI2
						flag = True
					End If
				Case 2
					tempI2 = frmGlobal.percentToEcuUnits(f)
					If .tpsArmPercent <> tempI2 Then
						.tpsArmPercent = tempI2
						flag = True
					End If
				Case 3
					tempI2 = frmGlobal.timeToEcuUnits(f)
					If .tpsTimeOut <> tempI2 Then
						.tpsTimeOut = tempI2
						flag = True
					End If

			End Select
		End With
		If flag Then
			loadData()
			com.writeConfig()
		End If
	End Sub
	''' <summary>
	''' MAP rows 0 to 3 convert with the current MAP type and units and a final False, the same
	''' arguments loadData uses to convert them back; row 4 is the ignore time.
	''' </summary>
	Private Sub mapTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim f As Single = DirectCast(sender, MyTextBox).myValue
		Dim Index As Integer = DirectCast(sender, MyTextBox).Tag

		If setupFlag Then Exit Sub
		Dim tempI2 As Int16
		Dim flag As Boolean = False
		With frmGlobal.engineData
			Select Case Index
				Case 0
					tempI2 = frmGlobal.pressureToEcuUnits(f, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
					If .mapCalLow <> tempI2 Then
						.mapCalLow = tempI2
						flag = True
					End If
				Case 1
					tempI2 = frmGlobal.pressureToEcuUnits(f, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
					If .mapCalHigh <> tempI2 Then
						.mapCalHigh = tempI2
						flag = True
					End If
				Case 2
					tempI2 = frmGlobal.pressureToEcuUnits(f, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
					If .mapRangeLow <> tempI2 Then
						.mapRangeLow = tempI2
						flag = True
					End If
				Case 3
					tempI2 = frmGlobal.pressureToEcuUnits(f, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
					If .mapRangeHigh <> tempI2 Then
						.mapRangeHigh = tempI2
						flag = True
					End If
				Case 4
					tempI2 = frmGlobal.timeToEcuUnits(f)
					If .mapTimeOut <> tempI2 Then
						.mapTimeOut = tempI2
						flag = True
					End If
			End Select
		End With
		If flag Then
			loadData()
			com.writeConfig()
		End If

	End Sub
	''' <summary>
	''' Every lambda row passes False to lambdaToEcuUnits, as loadData does with ecuUnitsToLambda;
	''' row 4 is a time.
	''' </summary>
	Private Sub lambdaTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim f As Single = DirectCast(sender, MyTextBox).myValue
		Dim Index As Integer = DirectCast(sender, MyTextBox).Tag

		If setupFlag Then Exit Sub
		Dim tempI2 As Int16
		Dim flag As Boolean = False
		With frmGlobal.engineData
			Select Case Index
				Case 0
					tempI2 = frmGlobal.lambdaToEcuUnits(f, False)
					If .lambdaCal_5V <> tempI2 Then
						.lambdaCal_5V = tempI2
						flag = True
					End If
				Case 1
					tempI2 = frmGlobal.lambdaToEcuUnits(f, False)
					If .lambdaCal_0V <> tempI2 Then
						.lambdaCal_0V = tempI2
						flag = True
					End If
				Case 2
					tempI2 = frmGlobal.lambdaToEcuUnits(f, False)
					If .lambdaRangeLow <> tempI2 Then
						.lambdaRangeLow = tempI2
						flag = True
					End If
				Case 3
					tempI2 = frmGlobal.lambdaToEcuUnits(f, False)
					If .lambdaRangeHigh <> tempI2 Then
						.lambdaRangeHigh = tempI2
						flag = True
					End If
				Case 4
					tempI2 = frmGlobal.timeToEcuUnits(f)
					If .lambdaTimeOut <> tempI2 Then
						.lambdaTimeOut = tempI2
						flag = True
					End If
			End Select
		End With
		If flag Then
			loadData()
			com.writeConfig()
		End If
	End Sub

#End Region

	''' <summary>
	''' The combo index is stored directly as the speed sensor type; no other control on this form
	''' reads that value, so nothing is reloaded.
	''' </summary>
	Private Sub speedSensorComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
		If setupFlag Then Exit Sub
		Dim value As Byte = speedSensorCombo.SelectedIndex
		If (frmGlobal.engineData.speedSensorType <> value) Then
			frmGlobal.engineData.speedSensorType = value
			com.writeConfig()
		End If
	End Sub


	''' <summary>
	''' Stores the unit choice, then updateUnits and setupEnables refresh the unit captions,
	''' including the pulses-per-mile or per-kilometer caption.
	''' </summary>
	Private Sub speedUnitsComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
		If setupFlag Then Exit Sub
		Dim value As Byte = speedUnitsCombo.SelectedIndex
		If (frmGlobal.engineData.speedUnits <> value) Then
			frmGlobal.engineData.speedUnits = value
			com.writeConfig()
			updateUnits()
			setupEnables()
		End If
	End Sub

#Region "combos"
	''' <summary>
	''' Writes the configuration only when pickRpmMultFactor reports that the stored multiplier
	''' index changed.
	''' </summary>
	Private Sub rpmMultComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rpmMultCombo.SelectedIndexChanged
		If Not setupFlag Then
			If pickRpmMultFactor() Then
				com.writeConfig()
			End If
		End If
	End Sub
	''' <summary>
	''' Writes whenever pickLambdaFuelTypeFactor finds the selected text in the master list.
	''' </summary>
	Private Sub lambdaFuelTypeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
		If Not setupFlag Then
			If pickLambdaFuelTypeFactor() Then
				com.writeConfig()
			End If
		End If
	End Sub
	''' <summary>
	''' Rescales the two stored lambda range limits when the display unit changes, using the factor
	''' for the current fuel; any unknown fuel code uses the gasoline factor. Switching to lambda
	''' divides and switching away multiplies, so with gasoline a stored 147 becomes 10 and goes
	''' back to 147. The calibration values at 0 and 5 volts are not touched.
	''' </summary>
	Private Sub fixLambda()
		Dim multFactor As Single
		Select Case frmGlobal.engineData.lambdaFuelType
			Case LAMBDA_FUEL_TYPE_GASOLINE
				multFactor = 14.7
			Case LAMBDA_FUEL_TYPE_LPG
				multFactor = 15.5
			Case LAMBDA_FUEL_TYPE_METHANOL
				multFactor = 6.47
			Case LAMBDA_FUEL_TYPE_CNG
				multFactor = 17
			Case LAMBDA_FUEL_TYPE_E100
				multFactor = 9
			Case LAMBDA_FUEL_TYPE_E90
				multFactor = 9.5
			Case LAMBDA_FUEL_TYPE_E85
				multFactor = 9.8
			Case LAMBDA_FUEL_TYPE_E70
				multFactor = 10.7
			Case Else
				multFactor = 14.7
		End Select

		Dim tempSingle As Single
		' The caller has already stored the new unit, so this branch tests the unit being switched
		' to.
		If frmGlobal.engineData.lambdaUnitsType = lambdaUnitsOptions.lambda Then
			tempSingle = frmGlobal.engineData.lambdaRangeHigh / multFactor
			frmGlobal.engineData.lambdaRangeHigh = tempSingle
			tempSingle = frmGlobal.engineData.lambdaRangeLow / multFactor
			frmGlobal.engineData.lambdaRangeLow = tempSingle
		Else
			tempSingle = frmGlobal.engineData.lambdaRangeHigh * multFactor
			frmGlobal.engineData.lambdaRangeHigh = tempSingle
			tempSingle = frmGlobal.engineData.lambdaRangeLow * multFactor
			frmGlobal.engineData.lambdaRangeLow = tempSingle
		End If

	End Sub
	''' <summary>
	''' The order matters. The new unit is stored first, so fixLambda knows which way to scale. The
	''' rescaled ranges are then written, and setupLambdaRanges sets the new limits and format. Only
	''' after that does loadData convert and show the values within those limits.
	''' </summary>
	Private Sub lambdaUnitsComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
		If setupFlag Then Exit Sub
		Dim value As Byte = lambdaUnitsCombo.SelectedIndex
		If (frmGlobal.engineData.lambdaUnitsType <> value) Then
			frmGlobal.engineData.lambdaUnitsType = value
			fixLambda()
			com.writeConfig()
			setupLambdaRanges()
			loadData()
			updateUnits()
			setupEnables()
		End If
	End Sub
	''' <summary>
	''' Debug.Print runs before the setupFlag test, so it also logs the index that loadData sets. On
	''' a real change the type is written and frmMain.setupControllerType is called.
	''' </summary>
	Private Sub controllerComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

		Debug.Print(" controllerCombo.SelectedIndex " & controllerCombo.SelectedIndex)


		If setupFlag Then Exit Sub
		Dim value As Byte = controllerCombo.SelectedIndex
		If (frmGlobal.engineData.controllerType <> value) Then
			frmGlobal.engineData.controllerType = value
			com.writeConfig()
            My.Forms.frmMain.setupControllerType()
        End If

    End Sub

	''' <summary>
	''' Same pattern as the controller combo for output 4, calling frmMain.setupStage4Type after the
	''' write.
	''' </summary>
	Private Sub stage4ComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

		Debug.Print(" stage4Combo.SelectedIndex " & stage4Combo.SelectedIndex)


		If setupFlag Then Exit Sub
		Dim value As Byte = stage4Combo.SelectedIndex
		If (frmGlobal.engineData.stage4Type <> value) Then
			frmGlobal.engineData.stage4Type = value
			com.writeConfig()
			My.Forms.frmMain.setupStage4Type()
		End If

	End Sub


	''' <summary>
	''' The factor follows the units just selected: psi uses 1.4503825 and any other unit
	''' 0.68947333. The two multiply to about 1, so switching away and back returns roughly the
	''' original numbers. Range limits are always scaled, and calibration points only for MAP type
	''' 0; each product is stored back into its engineData field.
	''' </summary>
	Private Sub correctMap()
		' one or both of the map cal or range numbers has changed because we have changed units
		' must correctfor this
		Dim multFactor As Single
		If frmGlobal.engineData.mapUnitsType = pressureTypes.psi Then 'present units
			multFactor = 1.4503825
		Else
			multFactor = 0.68947333
		End If

		With frmGlobal.engineData
            .mapRangeHigh *= multFactor
            .mapRangeLow *= multFactor
            If .mapType = 0 Then
                .mapCalHigh *= multFactor
                .mapCalLow *= multFactor
            End If
        End With
        ' force all forms to refresh ecu data
        If My.Forms.frmWaterMethControl.Visible Then
            My.Forms.frmWaterMethControl.loadData()
        End If
		If My.Forms.frmMain.frmStageOne.Visible Then
			My.Forms.frmMain.frmStageOne.loadData()
		End If
		If My.Forms.frmMain.frmStageTwo.Visible Then
			My.Forms.frmMain.frmStageTwo.loadData()
		End If
		If My.Forms.frmMain.frmStageThree.Visible Then
			My.Forms.frmMain.frmStageThree.loadData()
		End If
		If My.Forms.frmMain.frmStageFour.Visible Then
			My.Forms.frmMain.frmStageFour.loadData()
		End If
		If My.Forms.frmMain.frmStageAfr.Visible Then
			My.Forms.frmMain.frmStageAfr.loadData()
		End If

    End Sub

	''' <summary>
	''' Same scheme for the pressure channel, with 0.14503825 for psi and 6.8947334 otherwise, again
	''' reciprocal to within rounding; unlike correctMap it reloads no other forms.
	''' </summary>
	Private Sub correctPressure()
		' one or both of the pressure cal or range numbers has changed because we have changed units
		' must correctfor this
		Dim multFactor As Single
		If frmGlobal.engineData.pressureUnitsType = pressureTypes.psi Then 'present units
			multFactor = 0.14503825
		Else
			multFactor = 6.8947334
		End If

		With frmGlobal.engineData
			.pressureRangeHigh *= multFactor
			.pressureRangeLow *= multFactor
			If .pressureType = 0 Then
				.pressureCalHigh *= multFactor
				.pressureCalLow *= multFactor
			End If
		End With
	End Sub

	''' <summary>
	''' Stores the new units, then lets pickMapCalValues set calibration for the sensor type and
	''' units. correctMap then rescales the stored values before the write. Finally the handler sets
	''' the new box limits and reloads the values, captions and enables.
	''' </summary>
	Private Sub mapUnitsComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
		If setupFlag Then Exit Sub
		Dim value As Byte = mapUnitsCombo.SelectedIndex
		If (frmGlobal.engineData.mapUnitsType <> value) Then
			frmGlobal.engineData.mapUnitsType = value
			frmGlobal.pickMapCalValues(frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType)
			correctMap()
			com.writeConfig()
			setupMapRanges()
			loadData()
			updateUnits()
			setupEnables()
		End If
	End Sub
	''' <summary>
	''' Same sequence as the MAP units handler, using pickPressureCalValues and correctPressure for
	''' the pressure channel.
	''' </summary>
	Private Sub pressureUnitsComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
		If setupFlag Then Exit Sub
		Dim value As Byte = pressureUnitsCombo.SelectedIndex
		If (frmGlobal.engineData.pressureUnitsType <> value) Then
			frmGlobal.engineData.pressureUnitsType = value
			frmGlobal.pickPressureCalValues(frmGlobal.engineData.pressureType, frmGlobal.engineData.pressureUnitsType)
			correctPressure()
			com.writeConfig()
			setupPressureRanges()
			loadData()
			updateUnits()
			setupEnables()
		End If
	End Sub
	''' <summary>
	''' A new MAP sensor type reloads calibration through pickMapCalValues without rescaling, then
	''' writes, sets the limits and reloads; setupEnables then disables the calibration rows for
	''' types 1 to 3.
	''' </summary>
	Private Sub mapComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
		If setupFlag Then Exit Sub
		Dim value As Byte = mapCombo.SelectedIndex
		If (frmGlobal.engineData.mapType <> value) Then
			frmGlobal.engineData.mapType = value
			frmGlobal.pickMapCalValues(frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType)
			com.writeConfig()
			setupMapRanges()
			loadData()
			updateUnits()
			setupEnables()
		End If
	End Sub
	''' <summary>
	''' Looks up the selected item's text in rpmMultArrayMaster, because the combo shows
	''' rpmMultArray while engineData stores an index into the master list. The loop runs to the
	''' end, so with duplicate texts the last match wins. A text that is not found shows an error
	''' box and returns False; otherwise the function returns True only when the stored index
	''' changes.
	''' </summary>
	Private Function pickRpmMultFactor() As Boolean

		Dim flag As Boolean = False

		Dim arrayValue As String
		arrayValue = rpmMultCombo.SelectedItem
		Dim arrayIndex As Integer
		arrayIndex = -1
		Dim i As Integer
		For i = 0 To UBound(frmGlobal.rpmMultArrayMaster)
			If frmGlobal.rpmMultArrayMaster(i) = arrayValue Then
				arrayIndex = i
			End If
		Next

		If arrayIndex > -1 Then
			If frmGlobal.engineData.rpmMult <> arrayIndex Then
				frmGlobal.engineData.rpmMult = arrayIndex
				flag = True
			End If
		Else
			MsgBox("error")
		End If

		Return flag

	End Function
	''' <summary>
	''' The reverse lookup used by loadData: selects the combo item whose text equals the master
	''' entry at the stored index.
	''' </summary>
	Private Sub pickRpmMultIndex()
		rpmMultCombo.SelectedItem = frmGlobal.rpmMultArrayMaster(frmGlobal.engineData.rpmMult)

	End Sub
	''' <summary>
	''' The same text lookup against lambdaFuelTypeArrayMaster, but it stores the index and returns
	''' True whenever the text is found, whether or not the fuel changed.
	''' </summary>
	Private Function pickLambdaFuelTypeFactor() As Boolean
		Dim flag As Boolean = False

		Dim arrayValue As String
		arrayValue = lambdaFuelTypeCombo.SelectedItem
		Dim arrayIndex As Integer
		arrayIndex = -1
		Dim i As Integer
		For i = 0 To UBound(frmGlobal.lambdaFuelTypeArrayMaster)
			If frmGlobal.lambdaFuelTypeArrayMaster(i) = arrayValue Then
				arrayIndex = i
			End If
		Next

		If arrayIndex > -1 Then

			frmGlobal.engineData.lambdaFuelType = arrayIndex
			flag = True
		Else
			MsgBox("error")
		End If

		Return flag
	End Function
	''' <summary>
	''' The reverse lookup used by loadData for the fuel type.
	''' </summary>
	Private Sub pickLambdaFuelTypeIndex()

		lambdaFuelTypeCombo.SelectedItem = frmGlobal.lambdaFuelTypeArrayMaster(frmGlobal.engineData.lambdaFuelType)

	End Sub

#End Region

#Region "tab control"

	''' <summary>
	''' Declared WithEvents, so the Handles clause on configTab_DrawItem follows whatever instance
	''' the field holds; setupTab assigns a new TabControl, and the handler moves to that one.
	''' </summary>
	Private WithEvents configTabControl As New TabControl

    ''' <summary>
    ''' Creates the tab control, adds it to the form and moves each designer frame into its own
    ''' page, then builds the three user-input frames and their controls in code. Each user text
    ''' box's Tag is its row from 0 to 3, not its input, which is why userText_LostFocus finds the
    ''' input from the parent frame.
    ''' </summary>
    Private Sub setupTab()
        ' The tabs are added in a fixed order: seven fixed tabs, then the three input tabs.
        configTabControl = New TabControl
        Me.Controls.Add(configTabControl)

        With configTabControl
            .Appearance = TabAppearance.Normal
            ' With OwnerDrawFixed, every tab title is painted by configTab_DrawItem.
            .DrawMode = TabDrawMode.OwnerDrawFixed
            .Multiline = False
            .Padding = New Point(20, 5)
        End With

        ctrlTab = New TabPage
        configTabControl.Controls.Add(ctrlTab)
        ctrlTab.Text = "Setup"
        ctrlTab.Controls.Add(controllerFrame)

        rpmTab = New TabPage
        configTabControl.Controls.Add(rpmTab)
        rpmTab.Text = "RPM"
        rpmTab.Controls.Add(rpmFrame)

        tpsTab = New TabPage
        configTabControl.Controls.Add(tpsTab)
        tpsTab.Text = "TPS"
        tpsTab.Controls.Add(tpsFrame)

        mapTab = New TabPage
        configTabControl.Controls.Add(mapTab)
        mapTab.Text = "MAP"
        mapTab.Controls.Add(mapFrame)

        lambdaTab = New TabPage
        configTabControl.Controls.Add(lambdaTab)
        lambdaTab.Text = "Lambda"
        lambdaTab.Controls.Add(lambdaFrame)

        speedTab = New TabPage
        configTabControl.Controls.Add(speedTab)
        speedTab.Text = "Speed"
        speedTab.Controls.Add(speedFrame)

        pressureTab = New TabPage
        configTabControl.Controls.Add(pressureTab)
        pressureTab.Text = "N2O Pressure"
        pressureTab.Controls.Add(PressureFrame)


        'user inputs
        Dim i As Integer
        For i = 0 To 2 'max inputs
            userTab(i) = New TabPage
            configTabControl.Controls.Add(userTab(i))
            userFrame(i) = New MyFrameBox
            userTab(i).Controls.Add(userFrame(i))
        Next
        userTab(0).Text = "Input A"
        userTab(1).Text = "Input B"
        userTab(2).Text = "Input C"
        userFrame(0).Text = "Input A"
        userFrame(1).Text = "Input B"
        userFrame(2).Text = "Input C"

        '  create objects
        'user inputs *********************************

        For i = 0 To 2 'max inputs # of items in list
            userEnable(i) = New CheckBox
            userFrame(i).Controls.Add(userEnable(i))
            With userEnable(i)
                .Text = "Enable"
                .Tag = i
                AddHandler .CheckedChanged, AddressOf userEnable_CheckedChanged
            End With

            userNameText(i) = New MyStringBox

            userFrame(i).Controls.Add(userNameText(i))
            With userNameText(i)
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                AddHandler .LostFocus, AddressOf userNameText_LostFocus
            End With

            userNameLabel(i) = New Label
            userFrame(i).Controls.Add(userNameLabel(i))
            With userNameLabel(i)
                .Text = "Name"
            End With

            userValueLabel(i) = New Label
            userFrame(i).Controls.Add(userValueLabel(i))
            With userValueLabel(i)
                .AutoSize = True

            End With


        Next

        For i = 0 To 2 'max inputs
            Dim j As Integer
            For j = 0 To 3 ' # of items in list
                userText(i, j) = New MyTextBox
                With userText(i, j)
                    .TextAlign = HorizontalAlignment.Center
                    .Tag = j
                    ' Rows 0 and 1 are voltages limited to 0 to 5; rows 2 and 3 are the values
                    ' those voltages map to, limited to plus or minus one million.
                    If j = 0 Or j = 1 Then
                        .myMinValue = 0
                        .myMaxValue = 5
                    Else
                        .myMinValue = -1000000
                        .myMaxValue = 1000000
                    End If
                    .myFormat = "F2"
                    AddHandler .LostFocus, AddressOf userText_LostFocus
                End With

                userFrame(i).Controls.Add(userText(i, j))
                userLabel(i, j) = New Label
                userFrame(i).Controls.Add(userLabel(i, j))

            Next j
        Next i

        For i = 0 To 2
            userLabel(i, 0).Text = "Volt 1"
            userLabel(i, 1).Text = "Volt 2"
            userLabel(i, 2).Text = "Value 1"
            userLabel(i, 3).Text = "Value 2"
        Next

        ' configFrame, filled by setupConfig, is not placed in any tab and is hidden here.
        configFrame.Visible = False

	End Sub

	''' <summary>
	''' Draws each tab title centred in its bounds, bold for the selected tab and regular otherwise.
	''' The font and StringFormat are created on each call and disposed at the end, and nothing is
	''' drawn while setupFlag is set.
	''' </summary>
	Private Sub configTab_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles configTabControl.DrawItem
		If setupFlag Then Exit Sub

		Dim strFormat = New StringFormat()
		strFormat.Alignment = StringAlignment.Center
		strFormat.LineAlignment = StringAlignment.Center
		Dim tabC As TabControl = CType(sender, TabControl)
		Dim strTitle As String = tabC.TabPages(e.Index).Text
		Dim font As System.Drawing.Font

		Dim rec As New Rectangle(e.Bounds.Left, _
								 e.Bounds.Top, _
								 e.Bounds.Width, _
								 e.Bounds.Height)
		If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then

			font = New System.Drawing.Font(tabC.Font, FontStyle.Bold)
			e.Graphics.DrawString(strTitle, font, Brushes.Black, rec, strFormat)
		Else

			font = New System.Drawing.Font(tabC.Font, FontStyle.Regular)
			e.Graphics.DrawString(strTitle, font, Brushes.Black, rec, strFormat)
		End If
		font.Dispose()
		strFormat.Dispose()
	End Sub

#End Region

#Region "additional textBoxes"
	''' <summary>
	''' Pressure rows 0 to 3 convert with the pressure type and units and a final True, matching
	''' loadData's reverse conversion; row 4 is the ignore time. A change reloads the form and
	''' writes the configuration.
	''' </summary>
	Private Sub pressureTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

		Dim f As Single = DirectCast(sender, MyTextBox).myValue
		Dim Index As Integer = DirectCast(sender, MyTextBox).Tag

		If setupFlag Then Exit Sub
		Dim tempI2 As Int16
		Dim flag As Boolean = False
		With frmGlobal.engineData
			Select Case Index
				Case 0
					tempI2 = frmGlobal.pressureToEcuUnits(f, frmGlobal.engineData.pressureType, frmGlobal.engineData.pressureUnitsType, True)
					If .pressureCalLow <> tempI2 Then
						.pressureCalLow = tempI2
						flag = True
					End If
				Case 1
					tempI2 = frmGlobal.pressureToEcuUnits(f, frmGlobal.engineData.pressureType, frmGlobal.engineData.pressureUnitsType, True)
					If .pressureCalHigh <> tempI2 Then
						.pressureCalHigh = tempI2
						flag = True
					End If
				Case 2
					tempI2 = frmGlobal.pressureToEcuUnits(f, frmGlobal.engineData.pressureType, frmGlobal.engineData.pressureUnitsType, True)
					If .pressureRangeLow <> tempI2 Then
						.pressureRangeLow = tempI2
						flag = True
					End If
				Case 3
					tempI2 = frmGlobal.pressureToEcuUnits(f, frmGlobal.engineData.pressureType, frmGlobal.engineData.pressureUnitsType, True)
					If .pressureRangeHigh <> tempI2 Then
						.pressureRangeHigh = tempI2
						flag = True
					End If
				Case 4
					tempI2 = frmGlobal.timeToEcuUnits(f)
					If .pressureTimeOut <> tempI2 Then
						.pressureTimeOut = tempI2
						flag = True
					End If
			End Select
		End With
		If flag Then
			loadData()
			com.writeConfig()
		End If

	End Sub
	''' <summary>
	''' Works like the MAP sensor handler for the pressure sensor; setupEnables then enables the
	''' calibration rows only for type 0.
	''' </summary>
	Private Sub pressureComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pressureCombo.SelectedIndexChanged
		If setupFlag Then Exit Sub
		Dim value As Byte = pressureCombo.SelectedIndex
		If (frmGlobal.engineData.pressureType <> value) Then
			frmGlobal.engineData.pressureType = value
			frmGlobal.pickPressureCalValues(frmGlobal.engineData.pressureType, frmGlobal.engineData.pressureUnitsType)
			com.writeConfig()
			setupPressureRanges()
			loadData()
			updateUnits()
			setupEnables()
		End If
	End Sub


#End Region

#Region "configButtonClick"

	''' <summary>
	''' The button Tag from 0 to 5 becomes command code 2 to 7 (Tag plus 2), so button 3, "#2 to
	''' #3", sends 5 to frmCom.manageTune, and frmMain then reloads. Any other Tag shows an error
	''' box, leaves the code at 0 and sends nothing.
	''' </summary>
	Private Sub configButtonClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim arrayIndex As Integer
		arrayIndex = DirectCast(sender, Button).Tag
		Dim tempByte As Byte = 0

		Select Case arrayIndex
			Case 0
				tempByte = 2
			Case 1
				tempByte = 3
			Case 2
				tempByte = 4
			Case 3
				tempByte = 5
			Case 4
				tempByte = 6
			Case 5
				tempByte = 7
			Case Else
				MsgBox("configButtonClick: Error")
		End Select

		If tempByte > 0 Then
			frmCom.manageTune(tempByte, 0)
            My.Forms.frmMain.reLoadData()

        End If

	End Sub

#End Region

#Region "user inputs"

	''' <summary>
	''' Reads the input index from the Tag and passes the name through frmGlobal.trimAndPad with
	''' length 8. Only when the result differs does it store both the string and its byte form,
	''' reload the form and call com.writeUser.
	''' </summary>
	Private Sub userNameText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim newName As String
		Dim userIndex As Integer = DirectCast(sender, MyStringBox).Tag

		If setupFlag Then Exit Sub

		newName = frmGlobal.trimAndPad(userNameText(userIndex).Text, 8)

		With frmGlobal.engineData.user(userIndex)
			If (.name <> newName) Then
				.name = newName
				.nameArray = frmGlobal.StringToByteArray(.name)
				loadData()
				com.writeUser()
			End If
		End With

	End Sub
	''' <summary>
	''' Tag gives the row: 0 and 1 set voltA and voltB, and 2 and 3 set valueA and valueB. Each of
	''' these keeps its byte array from SingleToByteArray in step; a change reloads the form and
	''' calls com.writeUser.
	''' </summary>
	Private Sub userText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

		Dim valueIndex As Integer = DirectCast(sender, MyTextBox).Tag
		' Reads Text rather than myValue, and the implicit String to Single conversion follows the
		' current culture's number format.
		Dim value As Single = DirectCast(sender, MyTextBox).Text
		Dim userIndex As Integer
		Dim changeFlag As Boolean = False
		' The box's own frame tells its user input, whichever tab is selected when it loses focus.
		userIndex = Array.IndexOf(userFrame, DirectCast(sender, MyTextBox).Parent)

		If setupFlag Then Exit Sub

		With frmGlobal.engineData.user(userIndex)
			Select Case valueIndex
				Case 0
					If (.voltA <> value) Then
						.voltA = value
						.voltArrayA = frmGlobal.SingleToByteArray(.voltA)
						changeFlag = True
					End If
				Case 1
					If (.voltB <> value) Then
						.voltB = value
						.voltArrayB = frmGlobal.SingleToByteArray(.voltB)
						changeFlag = True
					End If
				Case 2
					If (.valueA <> value) Then
						.valueA = value
						.valueArrayA = frmGlobal.SingleToByteArray(.valueA)
						changeFlag = True
					End If
				Case 3
					If (.valueB <> value) Then
						.valueB = value
						.valueArrayB = frmGlobal.SingleToByteArray(.valueB)
						changeFlag = True
					End If
			End Select
		End With
		If changeFlag Then
			loadData()
			com.writeUser()
		End If

	End Sub
	''' <summary>
	''' Tag is the input index from 0 to 2. The handler uses the same compare-then-write pattern as
	''' the sensor checkboxes, but calls com.writeUser, and setupEnables runs every time.
	''' </summary>
	Private Sub userEnable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim userIndex As Integer = DirectCast(sender, CheckBox).Tag
		If setupFlag Then Exit Sub
		Dim tempByte As Byte
		If userEnable(userIndex).Checked Then
			tempByte = 1
		Else
			tempByte = 0
		End If
		If tempByte <> frmGlobal.engineData.user(userIndex).enable Then
			frmGlobal.engineData.user(userIndex).enable = tempByte
			com.writeUser()
		End If
		setupEnables()

	End Sub

#End Region


End Class
