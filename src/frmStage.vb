''' <summary>
''' Provides the setup window for one stage output. Each stage's percent curve plotted against ramp
''' values is edited by dragging points on a graph, and its other settings are edited in frames of
''' controls. The constructor picks the stage row and window number, Load builds the runtime
''' controls, and setupWindow restores the saved position and then calls loadData. loadData copies
''' engineData.stage(myIndex, tuneIndex) into the controls and the myData/myXdata arrays, and
''' initGraphData and ScalePlot turn those into pixel coordinates for DrawGraph. Edits are written
''' into engineData.stage, sent with writeStage and usually reloaded through loadData. setupFlag
''' stays set during loading so control events fired by code return early, and the undo buffer holds
''' snapshots of the percent curve only.
''' </summary>
Public Class frmStage
    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        errorLabel.Text = ""

        ' myIndex chooses the first index of engineData.stage for every read and write on this
        ' form, and it also picks the realTimeData.solenoidValue entry used for the live cursor.
        myIndex = typeFlag                          ' array index in engineType data array 

        ' Indices 0 to 4 map to windowNumber 1 to 5, which is the saveWindow slot for this form.
        ' Any other index leaves windowNumber at its default of 0 and afrFlag at False.
        Select Case myIndex
            Case 0
                windowNumber = 1                    ' window type
                Me.Text = "Output 1: Setup"
                afrFlag = False

            Case 1
                windowNumber = 2                    ' window type
                Me.Text = "Output 2: Setup"
                afrFlag = False

            Case 2
                windowNumber = 3                    ' window type
                Me.Text = "Output 3: Setup"
                afrFlag = False
                ' Outputs 3 and 4 hide the digital output frame. moveForm still positions and
                ' sizes it, and setupEnables still enables or disables it.
                digitalOutputFrame.Visible = False

            Case 3
                windowNumber = 4                    ' window type
                Me.Text = "Output 4: Setup"
                afrFlag = False
                digitalOutputFrame.Visible = False

            Case 4
                windowNumber = 5                    ' window type
                Me.Text = "AFR Control (Closed Loop): Setup"
                ' afrFlag decides three things: whether the closed loop frame is shown
                ' (setupForm), where the arm frame sits (moveForm), and which conflict rule
                ' checkForOtherStages applies.
                afrFlag = True

            Case Else
                Me.Text = "unknown Output"

        End Select

        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' Double buffering matters because every mouse move during a drag calls Refresh, which
        ' repaints the whole graph.
        Me.DoubleBuffered = True
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

        ' One slot per point of the stage's curve, which is also enough for the 11 horizontal grid
        ' lines (yGridNum + 1). The cursor arrays hold the two ends of the cursor line.
        Dim ub As Byte = UBound(engineData.stage(myIndex, 0).percentArray)
        With graphData                              ' allocate 2d arrays for plot data
            ReDim .xData(ub), .yData(ub), .xRaw(ub), .yRaw(ub)
            ReDim .xGrid(ub), .xGridRaw(ub), .yGrid(ub), .yGridRaw(ub)
            ReDim .xCursor(1), .xCursorRaw(1), .yCursor(1), .yCursorRaw(1)
        End With

        ' undoClear resets the undo ring and disables undoButton. It must run after
        ' InitializeComponent because it touches that button.
        undoClear()                                 ' clear undo data structure

    End Sub
    ''' <summary>
    ''' Holds everything the plot needs: raw values in ECU units, their pixel positions, the y grid,
    ''' the two ends of the live cursor line, and the plot rectangle that ScalePlot derives from the
    ''' panels.
    ''' </summary>
    Structure Graph2DType                           ' structure for 2D graph plots
        Dim xGridNum As Integer                             ' number surrounding a data point
        Dim xGridRaw() As Single
        Dim xGrid() As Single
        Dim yGridNum As Integer
        Dim yGridRaw() As Single
        Dim yGrid() As Single
        Dim xCursorRaw() As Single                          ' cursor coordinates in raw units
        Dim yCursorRaw() As Single
        Dim xCursor() As Single                         ' cursor coordinates in screen units
        Dim yCursor() As Single
        Dim xRaw() As Single                            ' start of data values in raw units
        Dim yRaw() As Single
        Dim xData() As Single                           ' data values in graph (screen units)
        Dim yData() As Single                           ' data points in screen units
        Dim xMin As Single                              ' minimum raw value
        Dim xMax As Single                              ' maximum raw value
        Dim yMin As Single                              ' minimum raw value
        Dim yMax As Single                              ' maximum raw value
        ''' <summary>
        ''' ScalePlot recomputes these four fields on every call from the panel positions. They
        ''' define the rectangle that both the raw-to-pixel mapping and the drag's pixel-to-raw
        ''' mapping use.
        ''' </summary>
        Dim windowLeft As Integer                       ' pixels in screen units
        Dim windowTop As Integer
        Dim windowHeight As Integer
        Dim windowWidth As Integer
    End Structure

    ''' <summary>
    ''' Shared by initGraphData, ScalePlot, DrawGraph, the mouse handlers and updateInfoLabel. xData
    ''' and yData are what mouse hit tests compare against.
    ''' </summary>
    Private graphData As Graph2DType
    ''' <summary>
    ''' These pens draw the curve, the plot border, the grid lines and the live cursor line.
    ''' </summary>
    Dim plotLinePen As New Pen(Color.Yellow, 1.0)
    Dim plotBorderPen As New Pen(Color.White, 0.1)
    Dim plotGridPen As New Pen(Color.White, 0.1)
    Dim plotCursorPen As New Pen(Color.Red, 0.1)
    ''' <summary>
    ''' Brush 1 fills the point markers and brush 2 fills the area under the curve.
    ''' </summary>
    Dim plotFillBrush1 As New SolidBrush(Color.Yellow)
    Dim plotFillBrush2 As New SolidBrush(Color.Aquamarine)

    ''' <summary>
    ''' Set by loadData and updateGraphMove to the last index of percentArray. SmoothButton_Click
    ''' declares its own local of the same name.
    ''' </summary>
    Dim nMax As Integer                                 ' size of data array
    ''' <summary>
    ''' Working copies of percentArray (y) and rampArray (x) that initGraphData copies into
    ''' graphData. With 51 slots, they hold curves of up to 51 points.
    ''' </summary>
    Dim myData(50) As Single                            ' array to hold plot data points
    Dim myXdata(50) As Single
    Dim windowNumber As Integer
    Dim myIndex As Integer
    ''' <summary>
    ''' True from construction until Load finishes, and again inside every loadData call. While it
    ''' is set, the control event handlers return without writing, Paint and Resize do nothing, and
    ''' moveForm returns immediately.
    ''' </summary>
    Dim setupFlag As Boolean = True
    ''' <summary>
    ''' Set by MouseDown when a point is hit and cleared by MouseUp. While it is set, MouseMove
    ''' drags point movePointIndex vertically instead of hit testing for hover.
    ''' </summary>
    Dim movePointFlag As Boolean                        ' indicates that we are moving an LTF point
    Dim movePointIndex As Integer                       ' pointer index while moving
    Dim hoverFlag As Boolean                            ' cursor over a point flag
    ''' <summary>
    ''' Keeps its last value when the mouse leaves all points. updateInfoLabel always indexes with
    ''' it, even when the label is hidden.
    ''' </summary>
    Dim hoverPointIndex As Integer                      ' index of a point under the cursor
    Dim rampTimelabel As Label
    Dim rampTimeCombo As MyComboBox
    Dim firstGearText(1) As MyTextBox
    Dim firstGearLabel(1) As Label
    ''' <summary>
    ''' Index 0 is start percent, 1 is final percent, 2 is ramp start and 3 is ramp end. The Tag of
    ''' each box holds its index for rampTextLostFocus.
    ''' </summary>
    Dim rampText(3) As MyTextBox
    ''' <summary>
    ''' Labels 0 to 3 sit left of rampText 0 to 3, and labels 4 to 7 sit to their right showing "%"
    ''' or the ramp units.
    ''' </summary>
    Dim rampLabel(7) As Label
    ''' <summary>
    ''' setupLabels fills these from the stage's rampType. They feed the graph axis text, the info
    ''' label, the limits of rampText 2 and 3, and the rounding step in rampTextLostFocus.
    ''' </summary>
    Dim rampUnits As String
    Dim rampFormat As String
    Dim rampName As String
    Dim rampMax As Single
    Dim rampMin As Single
    Dim rampStep As Single
    ''' <summary>
    ''' Ring buffer of percent curve snapshots. Each column of undoArray is one snapshot of up to 21
    ''' points, there are 11 slots (0 to 10), undoFlag marks the filled ones, and undoCounter is the
    ''' next slot to write.
    ''' </summary>
    Dim undoCounter As Int16
    Dim undoArray(20, 10) As Int16              ' undo structure
    Dim undoFlag(10) As Boolean
    ''' <summary>
    ''' Set when a drag has changed percentArray. MouseUp checks it so the ECU is written once per
    ''' drag rather than on every mouse move.
    ''' </summary>
    Dim newDataFlag As Boolean                  ' new data point
    Dim afrFlag As Boolean
    ''' <summary>
    ''' Result of the last checkForOtherStages call, which setupEnables reads immediately
    ''' afterwards.
    ''' </summary>
    Dim okToUseThisStageFlag As Boolean
    ''' <summary>
    ''' Remember the cursor x and the y range from the last updateGraph call, so that call repaints
    ''' only when one of them has changed.
    ''' </summary>
    Dim xCursorOld(1), yCursorOld(1) As Single

    Private Sub frmStage_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Publishes which stage window is active using the same 1 to 5 numbering as windowNumber.
        ' Any other index leaves windowWithFocus unchanged.
        Select Case myIndex
            Case 0
                windowWithFocus = 1
            Case 1
                windowWithFocus = 2
            Case 2
                windowWithFocus = 3
            Case 3
                windowWithFocus = 4
            Case 4
                windowWithFocus = 5
        End Select
    End Sub

    Private Sub frmStage_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        ' Any loss of activation resets the shared windowWithFocus to 0.
        windowWithFocus = 0
    End Sub
    Private Sub frmStage_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the open flag. Closes for other reasons leave
        ' saveWindow(windowNumber).open as it was, while the window state is stored in every case.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden. The
        ' same instance survives and can be shown again through setupWindow.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub


    Public Sub setupWindow()
        ' Marks the window open and restores its saved top and left only in Normal state. Windows
        ' 1 to 4 get a 590 by 535 client area, and window 5 gets 800 wide to make room for the
        ' closed loop frame beside the ramp frame.
        saveWindow(windowNumber).open = True

        If Me.WindowState = Windows.Forms.FormWindowState.Normal Then   'figure out if we should bother setting size and position
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Select Case windowNumber
                Case 1
                    Me.ClientSize = New Point(590, 535)
                Case 2
                    Me.ClientSize = New Point(590, 535)
                Case 3
                    Me.ClientSize = New Point(590, 535)
                Case 4
                    Me.ClientSize = New Point(590, 535)
                Case 5
                    Me.ClientSize = New Point(800, 535)
            End Select
        End If

        ' The saved state is applied after the size so that a window restored as Normal keeps
        ' those bounds.
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        ' loadData must come before moveForm: moveForm returns while setupFlag is set, and
        ' loadData is what clears it.
        loadData()
        moveForm()
    End Sub

    ''' <summary>
    ''' Fills the combo boxes from the shared type arrays, builds the runtime labels and text boxes
    ''' with their value ranges, and configures or hides the closed loop frame. It runs once from
    ''' Load, and a second call would add duplicate controls and duplicate LostFocus handlers.
    ''' </summary>
    Private Sub setupForm()

        armFrame.Text = "Input #2 will"

        freqCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        freqCombo.Items.Clear()
        For i = 0 To UBound(freqTypeArray)
            freqCombo.Items.Add(freqTypeArray(i))
        Next
        freqCombo.Width = 175

        rampTypeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        rampTypeCombo.Items.Clear()
        For i = 0 To UBound(rampTypeArray)
            rampTypeCombo.Items.Add(rampTypeArray(i))
        Next
        rampTypeCombo.Width = freqCombo.Width

        armCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        armCombo.Items.Clear()
        armCombo.Width = 170
        For i = 0 To UBound(armTypeArray)
            armCombo.Items.Add(armTypeArray(i))
        Next

        ' firstGear Frame

        For i = 0 To UBound(firstGearLabel)     ' create lables
            ' The labels are created here without positions; moveForm places them relative to the
            ' text boxes.
            firstGearLabel(i) = New Label
            firstGearFrame.Controls.Add(firstGearLabel(i))
            With firstGearLabel(i)
                .AutoSize = True
            End With
        Next

        For i = 0 To UBound(firstGearText)      ' create textboxes
            firstGearText(i) = New MyTextBox
            firstGearFrame.Controls.Add(firstGearText(i))
            With firstGearText(i)
                ' The Tag lets the single shared LostFocus handler tell which of the two first
                ' gear fields lost focus.
                .Tag = i
                .Width = 100
                .TextAlign = HorizontalAlignment.Center
            End With
            ' Values are committed when focus leaves the box, not on each keystroke.
            AddHandler firstGearText(i).LostFocus, AddressOf firstGearTextLostFocus
        Next

        firstGearLabel(0).Text = "Shift RPM"
        firstGearLabel(1).Text = "Drop RPM"

        'ramp frame

        For i = 0 To UBound(rampLabel)     ' create lables
            ' Labels 2, 3, 6 and 7 get their text in setupLabels because it depends on the ramp
            ' type.
            rampLabel(i) = New Label
            rampFrame.Controls.Add(rampLabel(i))
            With rampLabel(i)
                .AutoSize = True
            End With
        Next

        For i = 0 To UBound(rampText)      ' create textboxes
            rampText(i) = New MyTextBox
            rampFrame.Controls.Add(rampText(i))
            With rampText(i)
                .Tag = i
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
            End With
            AddHandler rampText(i).LostFocus, AddressOf rampTextLostFocus
        Next

        rampLabel(0).Text = "Start Percent"
        rampLabel(1).Text = "Final Percent"
        rampLabel(4).Text = "%"
        rampLabel(5).Text = "%"

        ' Both percent boxes accept 0 to 100 with one decimal place. The two ramp boxes get their
        ' format and limits later in loadData, once the ramp type is known.
        With rampText(0)
            .myFormat = "F1"
            .myMaxValue = 100
            .myMinValue = 0
        End With

        With rampText(1)
            .myFormat = "F1"
            .myMaxValue = 100
            .myMinValue = 0
        End With

        ' RPM fields take whole numbers from 0 to 20000. They are stored without conversion, and
        ' 20000 fits in the Int16 that firstGearTextLostFocus uses.
        With firstGearText(0)
            .myFormat = "F0"
            .myMaxValue = 20000
            .myMinValue = 0
        End With

        With firstGearText(1)
            .myFormat = "F0"
            .myMaxValue = 20000
            .myMinValue = 0
        End With

        'firstgear reset

        firstGearCombo.Items.Clear()
        firstGearCombo.Width = 140
        firstGearCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        For i = 0 To UBound(firstGearResetTypeArray)
            firstGearCombo.Items.Add(firstGearResetTypeArray(i))
        Next

        'digital output

        digitalOutputLabel.Text = "Output percent for the" & vbCrLf & "ignition retard signal to turn on."
        ' The digital output threshold is a percent from 0 to 100 with one decimal place,
        ' converted to ECU units on LostFocus.
        With digitalOutputText
            .TextAlign = HorizontalAlignment.Center
            .myFormat = "F1"
            .myMaxValue = 100
            .myMinValue = 0
        End With

        'closed loop

        If afrFlag Then
            ' The setpoint label follows the global lambda units setting, while the value itself
            ' is always converted with ecuUnitsToLambda(..., False).
            If engineData.lambdaUnitsType = lambdaUnitsOptions.lambda Then closedLooplabel.Text = "Lambda Setpoint" Else closedLooplabel.Text = "AFR Setpoint"
            ' The gain range is 0 to 9, and the info label shows it as sensitivity 1 to 10 (Value
            ' + 1).
            closedLoopTrackBar.Minimum = 0
            closedLoopTrackBar.Maximum = 9
            closedLoopTrackBar.Value = 1
            closedLoopTrackBar.SmallChange = 1
            closedLoopTrackBar.LargeChange = 1
            With closedLoopText
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
                .myFormat = "F2"
                .myMaxValue = 30
                .myMinValue = 0
            End With
        Else  ' not AFR control (stage 5)
            ' Besides hiding the frame, its width is set to 0 for stages without AFR control.
            ' moveForm never positions it in that case.
            closedLoopFrame.Visible = False
            closedLoopFrame.Width = 0
        End If

        ' The ramp time label and combo live inside rampFrame, and setupEnables shows them only
        ' when rampType is 1.
        rampTimelabel = New Label
        rampFrame.Controls.Add(rampTimelabel)
        With rampTimelabel
            .AutoSize = True
            .Text = "if TPS is smaller than" & vbCrLf & "Arm Percentage" & vbCrLf & " then Time"
        End With

        rampTimeCombo = New MyComboBox
        rampFrame.Controls.Add(rampTimeCombo)
        With rampTimeCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            .Width = 100
            For i = 0 To UBound(rampTimeArray)
                .Items.Add(rampTimeArray(i))
            Next
            ' The initial selection is made before AddHandler, so it does not call
            ' rampTimeComboSelectedIndexChanged.
            .SelectedIndex = 0
            AddHandler .SelectedIndexChanged, AddressOf rampTimeComboSelectedIndexChanged
        End With
    End Sub

    Private Sub setupTabStops()
        ' TabIndex only orders controls that share the same parent. The values inside each frame
        ' order its own fields, and the gaps between groups leave room.
        stageEnable.TabIndex = 1

        freqCombo.TabIndex = 2
        rampTypeCombo.TabIndex = 3

        rampText(0).TabIndex = 4
        rampText(1).TabIndex = 5
        rampText(2).TabIndex = 6
        rampText(3).TabIndex = 7

        armCombo.TabIndex = 180

        firstGearCheck.TabIndex = 20
        firstGearText(0).TabIndex = 21
        firstGearText(1).TabIndex = 22
        firstGearCombo.TabIndex = 23

        digitalOutputText.TabIndex = 40
        ResetButton.TabIndex = 300
        SmoothButton.TabIndex = 310
        undoButton.TabIndex = 320

    End Sub

    Public Sub checkForOtherStages()

        ' The AFR stage and outputs 1 and 2 exclude each other in the current tune. The AFR stage
        ' is blocked if either output is enabled, and any other stage is blocked if the closed
        ' loop stage is enabled; each block also shows a message.
        okToUseThisStageFlag = True
        If afrFlag Then                             ' disable this stage if stages 1 and 2 are enabled
            If engineData.stage(stageOutputOptions.output1, engineData.tuneIndex).enable > 0 Or _
                    engineData.stage(stageOutputOptions.output2, engineData.tuneIndex).enable > 0 Then
                okToUseThisStageFlag = False
                frmMain.myMsgBox("Output 1 and 2 must be disabled to use this output.", myMsgBoxType.Critical)
            End If

        Else
            If engineData.stage(stageOutputOptions.closedLoop, engineData.tuneIndex).enable > 0 Then
                okToUseThisStageFlag = False
                frmMain.myMsgBox("AFR Control must be disabled to use this output.", myMsgBoxType.Critical)
            End If

        End If


    End Sub

    Public Sub loadData()

        ' With setupFlag set, the control events fired by the assignments below (CheckedChanged,
        ' SelectedIndexChanged) return at once and write nothing back.
        setupFlag = True

        With engineData.stage(myIndex, engineData.tuneIndex)
            ' The loop fills myData and myXdata up to the last index of percentArray, so rampArray
            ' must have at least as many entries.
            nMax = UBound(.percentArray)
            For i = 0 To nMax
                myData(i) = .percentArray(i)
                myXdata(i) = .rampArray(i)
            Next i

            If .enable > 0 Then
                stageEnable.Checked = True
            Else
                stageEnable.Checked = False
            End If

            ' Stored type bytes become list indices directly. A value outside the combo's item
            ' range makes SelectedIndex throw ArgumentOutOfRangeException.
            armCombo.SelectedIndex = .armType
            freqCombo.SelectedIndex = .solenoidFreqType
            rampTypeCombo.SelectedIndex = engineData.stage(myIndex, engineData.tuneIndex).rampType
            rampTimeCombo.SelectedIndex = engineData.stage(myIndex, engineData.tuneIndex).rampTimeType

            ' setupLabels must run before the two ramp boxes are configured, because it sets
            ' rampFormat, rampMax and rampMin for the current rampType.
            setupLabels()

            With rampText(2)
                .myFormat = rampFormat
                .myMaxValue = rampMax
                .myMinValue = rampMin
            End With

            With rampText(3)
                .myFormat = rampFormat
                .myMaxValue = rampMax
                .myMinValue = rampMin
            End With

            If engineData.stage(myIndex, engineData.tuneIndex).firstGearEnable > 0 Then
                firstGearCheck.Checked = True
            Else
                firstGearCheck.Checked = False
            End If

            ' First gear RPM values are shown and stored as plain numbers, with no unit
            ' conversion.
            firstGearText(0).myValue = engineData.stage(myIndex, engineData.tuneIndex).firstGearRpm
            firstGearText(1).myValue = engineData.stage(myIndex, engineData.tuneIndex).firstGearRpmDrop
            firstGearCombo.SelectedIndex = engineData.stage(myIndex, engineData.tuneIndex).firstGearResetType

            For i = 0 To UBound(firstGearText)
                firstGearText(i).Text = Format(firstGearText(i).myValue, firstGearText(i).myFormat)
            Next

            'ramp frame

            rampText(0).myValue = ecuUnitsToPercent(engineData.stage(myIndex, engineData.tuneIndex).percentStart)
            ' Each stored value goes through the matching conversion so the box shows user units.
            ' The ramp endpoints use ecuUnitsToRamp, which branches on rampType.
            rampText(1).myValue = ecuUnitsToPercent(engineData.stage(myIndex, engineData.tuneIndex).percentEnd)
            rampText(2).myValue = ecuUnitsToRamp(engineData.stage(myIndex, engineData.tuneIndex).rampStart)
            rampText(3).myValue = ecuUnitsToRamp(engineData.stage(myIndex, engineData.tuneIndex).rampEnd)

            ' The displayed text is rebuilt from myValue using each box's own format, so a stored
            ' value always appears with that box's number of decimals.
            For i = 0 To UBound(rampText)
                rampText(i).Text = Format(rampText(i).myValue, rampText(i).myFormat)
            Next

            'closed loop

            If engineData.stage(myIndex, engineData.tuneIndex).closedLoopEnable > 0 Then
                closedLoopCheck.Checked = True
            Else
                closedLoopCheck.Checked = False
            End If

            closedLoopText.myValue = ecuUnitsToLambda(engineData.stage(myIndex, engineData.tuneIndex).closedLoopSetPoint, False)
            closedLoopText.Text = Format(closedLoopText.myValue, closedLoopText.myFormat)
            ' A stored gain outside 0 to 9 makes the Value assignment throw
            ' ArgumentOutOfRangeException.
            closedLoopTrackBar.Value = engineData.stage(myIndex, engineData.tuneIndex).closedLoopGain
            closedLoopInfo.Text = "Closed Loop Sensitivity " & closedLoopTrackBar.Value + 1

            'digital output

            digitalOutputText.myValue = ecuUnitsToPercent(engineData.stage(myIndex, engineData.tuneIndex).digitalOutputPercent)
            digitalOutputText.Text = Format(digitalOutputText.myValue, digitalOutputText.myFormat)

        End With

        ' setupFlag is cleared before initGraphData because ScalePlot calls moveForm, which would
        ' otherwise skip the layout. setupEnables may then disable a conflicting stage and write
        ' it to the ECU.
        setupFlag = False
        initGraphData()
        setupEnables()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Chooses the units text, number format, rounding step and limits for the ramp axis by
    ''' rampType: 0 RPM, 1 time, 2 TPS, 3 pressure, 4 speed. Any other type falls to generic values.
    ''' </summary>
    Private Sub setupLabels()
        Dim unitsName As String

        With engineData.stage(myIndex, engineData.tuneIndex)
            Select Case .rampType
                Case 3                              ' pressure

                    ' If mapUnitsType is neither kPa nor psi, rampUnits, rampFormat, rampStep and
                    ' rampMax keep whatever the previous call left.
                    Select Case engineData.mapUnitsType
                        Case pressureTypes.kPa
                            rampUnits = "kPa"
                            rampFormat = "F1"
                            rampStep = 10
                            rampMax = 3000.0
                        Case pressureTypes.psi
                            rampUnits = "psi"
                            rampFormat = "F2"
                            rampStep = 1
                            rampMax = 300.0
                        Case Else
                            unitsName = "unknown"
                    End Select

                    rampName = "Pressure "
                    rampMin = 0
                    rampLabel(2).Text = "Start Pressure"
                    rampLabel(3).Text = "Final Pressure"

                Case 0                              ' RPM
                    rampUnits = ""
                    rampFormat = "F0"
                    rampName = "RPM"
                    rampMax = 20000.0
                    rampMin = 0.0
                    rampStep = 100
                    rampLabel(2).Text = "Start RPM"
                    rampLabel(3).Text = "Final RPM"

                Case 4                              ' speed (New in 5.0.9.4)
                    ' If speedUnits is neither option, rampUnits keeps its previous value, while
                    ' the other speed settings are still set.
                    Select Case engineData.speedUnits
                        Case speedUnitsOptions.mph
                            rampUnits = "MPH"
                        Case speedUnitsOptions.kph
                            rampUnits = "KPH"
                        Case Else
                            unitsName = "unknown"
                    End Select

                    rampFormat = "F1"
                    rampName = "Speed "
                    rampMax = 300
                    rampMin = 0
                    rampStep = 1
                    rampLabel(2).Text = "Start Speed"
                    rampLabel(3).Text = "Final Speed"


                Case 1                          ' time
                    rampFormat = "F2"
                    rampUnits = "(sec)"
                    rampName = "Time "
                    rampMax = 100.0
                    rampMin = 0.0
                    rampStep = 0.1
                    rampLabel(2).Text = "Start Time"
                    rampLabel(3).Text = "Final Time"

                Case 2                          ' TPS
                    rampFormat = "F1"
                    rampUnits = "(%)"
                    rampName = "TPS "
                    rampMax = 100.0
                    ' A TPS ramp cannot start below 50 percent in the text boxes, and setDefaults
                    ' starts it at 50.
                    rampMin = 50.0
                    rampStep = 1.0
                    rampLabel(2).Text = "Start TPS"
                    rampLabel(3).Text = "Final TPS"

                Case Else
                    Debug.Print("setupLabels: Unknown")
                    rampFormat = "F0"
                    rampUnits = ""
                    rampName = "Unknown"
                    rampMax = 100.0
                    rampMin = 0.0
                    rampStep = 0.1
                    rampLabel(2).Text = "unknown"
                    rampLabel(3).Text = "unknown"
            End Select
        End With
        Debug.Print("setupLabels " & rampMax & " " & rampStep & " " & rampMin)
        ' Labels 6 and 7 sit beside the ramp start and end boxes and show the same units.
        rampLabel(6).Text = rampUnits
        rampLabel(7).Text = rampUnits
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Places controls in fixed pixel offsets, each relative to the Right or Bottom of a control
    ''' placed earlier. The order of the statements therefore matters. r is the top row inside the
    ''' ramp frame and c the step to the next row.
    ''' </summary>
    Private Sub moveForm()

        ' top most panel

        Dim r As Single = 20        ' y
        Dim c As Single = 30        ' x
        Dim delta As Single

        If setupFlag Then Return

        ' ramp frame

        stageEnable.Location = New Point(20, 10)
        ' The error label sits right of the enable checkbox on the same line, and rampFrame starts
        ' 10 px below the checkbox.
        errorLabel.Location = New Point(stageEnable.Right + 10, 10)
        rampFrame.Location = New Point(stageEnable.Left, stageEnable.Bottom + 10)
        rampFrame.Size = New Point(freqCombo.Right + 10, 200)

        ' delta centres a taller control on a label's row. For example, a 13 px label and a 21 px
        ' combo give (13 - 21) / 2 = -4, so the combo is drawn 4 px higher than the label.
        delta = (freqLabel.Height - freqCombo.Height) / 2
        freqLabel.Location = New Point(10, r)
        freqCombo.Location = New Point(freqLabel.Right + 10, r + delta)
        rampTypeLabel.Location = New Point(freqLabel.Left, r + c)
        rampTypeCombo.Location = New Point(freqCombo.Left, r + c + delta)

        For i = 0 To 3
            ' Rows start 10 px below rampTypeCombo and step by the text box height plus 10. With
            ' 20 px boxes the rows sit at +10, +40, +70 and +100.
            rampLabel(i).Location = New Point(10, rampTypeCombo.Bottom + 10 + i * (rampText(i).Height + 10))
            rampText(i).Location = New Point(100, rampLabel(i).Top + delta)
        Next i

        For i = 4 To 7
            ' Unit labels 4 to 7 go 10 px right of text boxes 0 to 3, at the top of the matching
            ' left label.
            rampLabel(i).Location = New Point(rampText(i - 4).Right + 10, rampLabel(i - 4).Top)
        Next

        ' The ramp time label is right-aligned in rampFrame with a 4 px margin at y 100, and its
        ' combo sits 10 px below it.
        rampTimelabel.Location = New Point(rampFrame.Width - rampTimelabel.Width - 4, 100)
        rampTimeCombo.Location = New Point(rampTimelabel.Left, rampTimelabel.Bottom + 10)


        ' botton buttongs

        ResetButton.Location = New Point(stageEnable.Left, rampFrame.Bottom + 15)
        ' The three buttons sit in one row 15 px under rampFrame, each 10 px right of the one
        ' before.
        SmoothButton.Location = New Point(ResetButton.Right + 10, ResetButton.Top)
        undoButton.Location = New Point(SmoothButton.Right + 10, ResetButton.Top)

        ' With AFR control, the 200 px closed loop frame goes between the ramp frame and the arm
        ' frame. Otherwise the arm frame follows the ramp frame directly.
        If afrFlag Then
            closedLoopFrame.Location = New Point(rampFrame.Right + 10, 10)
            closedLoopFrame.Size = New Point(200, 200)
            armFrame.Location = New Point(closedLoopFrame.Right + 10, 10)

            closedLoopCheck.Location = New Point(10, 20)
            delta = (closedLooplabel.Height - closedLoopText.Height) / 2
            closedLooplabel.Location = New Point(10, closedLoopCheck.Bottom + 10)
            closedLoopText.Location = New Point(closedLooplabel.Right + 10, closedLooplabel.Top + delta)
            closedLoopTrackBar.Location = New Point(10, closedLoopText.Bottom + 10)
            ' The track bar fills the frame width less 10 px on each side.
            closedLoopTrackBar.Width = closedLoopFrame.Width - 20
            closedLoopInfo.Location = New Point(10, closedLoopTrackBar.Bottom + 10)
        Else
            armFrame.Location = New Point(rampFrame.Right + 10, 10)
        End If

        'arm frame

        armFrame.Size = New Point(200, 50)
        armCombo.Location = New Point(10, 20)

        ' firstgear combobox

        delta = (firstGearCheck.Height - firstGearText(0).Height) / 2
        ' The first gear frame sits under the arm frame and uses its left edge. Its text boxes and
        ' combo are right-aligned against the frame's current width.
        firstGearFrame.Location = New Point(armFrame.Left, armFrame.Bottom + 10)
        firstGearCheck.Location = New Point(10, 20)

        For i = 0 To UBound(firstGearLabel)
            firstGearLabel(i).Location = New Point(10, firstGearCheck.Bottom + 10 + i * (firstGearText(i).Height + 10))
            firstGearText(i).Location = New Point(firstGearFrame.Width - firstGearText(i).Width - 10, firstGearLabel(i).Top + delta)
        Next

        firstGearResetLabel.Location = New Point(10, firstGearText(1).Bottom + 10)
        firstGearCombo.Location = New Point(firstGearFrame.Width - firstGearCombo.Width - 10, firstGearResetLabel.Top + delta)

        ' Width is taken from armFrame, and height grows to the bottom of the reset combo plus 10
        ' px.
        firstGearFrame.Size = New Point(armFrame.Width, firstGearCombo.Bottom + 10)

        'digital output frame

        digitalOutputFrame.Location = New Point(firstGearFrame.Left, firstGearFrame.Bottom + 10)

        digitalOutputLabel.Location = New Point(10, 15)
        digitalOutputText.Width = 50
        digitalOutputFrame.Width = armFrame.Width
        digitalOutputText.Location = New Point(10, digitalOutputLabel.Bottom + 10)
        ' The digital output frame height is derived from its text box, so it shrinks or grows
        ' with the font.
        digitalOutputFrame.Height = digitalOutputText.Bottom + 10
        HighSideCheckBox.Visible = False            ' not implemented yet

    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are stored only in Normal state, so a minimized or maximized window does not
        ' overwrite the restore position.
        If Me.WindowState = Windows.Forms.FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmStage_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' setupFlag covers building and filling the controls, so adding combo items and setting
        ' selections writes nothing to the stage.
        setupFlag = True
        setupForm()
        setupTabStops()
        setupFlag = False
    End Sub

    Private Sub frmStage_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown

        ' Clearing movePointFlag first means a click away from every point ends any drag state.
        movePointFlag = False
        ' A disabled stage cannot be edited by dragging.
        If engineData.stage(myIndex, engineData.tuneIndex).enable = 0 Then Return      ' don't move a point if the output is disabled

        With graphData
            For i = 0 To UBound(.xData)
                ' A hit is any point within 10 px on both axes (strictly less). When several
                ' points qualify, the last index wins, and undoSave runs once for each qualifying
                ' point.
                If Math.Abs(e.X - .xData(i)) < 10 And Math.Abs(e.Y - .yData(i)) < 10 Then
                    movePointFlag = True
                    movePointIndex = i
                    undoSave()
                End If
            Next i

        End With
        Me.Refresh()

    End Sub

    Private Sub frmStage_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove

        If engineData.stage(myIndex, engineData.tuneIndex).enable = 0 Then Return      ' cant' move LTF point if the output is disabled

        If movePointFlag Then

            Dim ecuVal As Single
            With graphData

                ' Only the vertical position changes: the marker follows the mouse Y at once, and
                ' x stays at the point's ramp value.
                .yData(movePointIndex) = e.Y

                ' This inverts ScalePlot's y mapping. For example, with windowTop 310,
                ' windowHeight 180, yMin 0, yMax 500 and the mouse at Y 400: (310 + 180 - 400) *
                ' 500 / 180 = 250. A mouse above the plot gives values past yMax until the clamp
                ' below applies.
                ecuVal = (.windowTop + .windowHeight - e.Y) * (.yMax - .yMin) / .windowHeight + .yMin
                If ecuVal > 1000 Then ecuVal = 1000
                If ecuVal < 0 Then ecuVal = 0

                ' CInt rounds to the nearest whole number, with halves going to the even one. The
                ' change lives only in engineData until MouseUp writes it.
                engineData.stage(myIndex, engineData.tuneIndex).percentArray(movePointIndex) = CInt(ecuVal)
                newDataFlag = True

                ' Dragging an end point also updates percentEnd or percentStart. These must equal
                ' the first and last array entries because rampText 0 and 1, ResetButton and undo
                ' read them.
                If movePointIndex = UBound(engineData.stage(myIndex, engineData.tuneIndex).percentArray) Then
                    engineData.stage(myIndex, engineData.tuneIndex).percentEnd = CInt(ecuVal)
                End If

                If movePointIndex = 0 Then engineData.stage(myIndex, engineData.tuneIndex).percentStart = CInt(ecuVal)

                ' updateGraphMove reloads the arrays and repaints without touching the controls or
                ' the ECU.
                updateGraphMove()
            End With


        Else                ' we are not moving a point, check for mouseover
            ' When no point is within 10 px, hoverFlag stays False but hoverPointIndex keeps the
            ' previous index.
            hoverFlag = False
            With graphData
                For i = 0 To UBound(.xData)
                    If Math.Abs(e.X - .xData(i)) < 10 And Math.Abs(e.Y - .yData(i)) < 10 Then
                        hoverFlag = True
                        hoverPointIndex = i
                    End If
                Next i

            End With
        End If

        ' The info label is updated on every move, so it follows the dragged point as well as a
        ' hovered one.
        updateInfoLabel(hoverFlag)

    End Sub

    Private Sub updateGraphMove()

        ' Unlike loadData, this leaves the controls and setupFlag alone. It only copies the stage
        ' arrays, rescales them, and repaints during a drag.
        Me.SuspendLayout()                                                          ' suspend layout while loading new graph data
        With engineData.stage(myIndex, engineData.tuneIndex)
            nMax = UBound(.percentArray)
            For i = 0 To nMax
                myData(i) = .percentArray(i)
                myXdata(i) = .rampArray(i)
            Next i
        End With
        initGraphData()
        Me.Refresh()
        Me.ResumeLayout()

    End Sub
    Private Sub frmStage_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
        ' The ECU is written once per completed drag. loadData then refreshes the percent start
        ' and final boxes, which may have changed through an end point.
        If newDataFlag Then
            newDataFlag = False
            writeStage(CByte(myIndex), engineData.tuneIndex)                                    ' write the changes to the ECU
            loadData()
        End If
        movePointFlag = False
        Me.Refresh()
    End Sub

    Private Sub frmStage_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        ' Painting waits until setup is done, because DrawGraph needs graphData filled by
        ' initGraphData.
        If Not setupFlag Then DrawGraph(e.Graphics)
    End Sub


    Private Sub frmStage_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        If Not setupFlag Then
            ' ScalePlot recomputes the panels and pixel positions for the new client size before
            ' the repaint.
            ScalePlot()
            Me.Refresh()
        End If

    End Sub

    Private Sub frmStage_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
        ' ResizeEnd also fires when the user finishes moving the form, so both size and position
        ' are saved.
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Public Sub updateGraph()
        ' Collects one line for each missing sensor the chosen options depend on. Ramp types 1
        ' (time) and 2 (TPS) both check tpsEnable. First gear needs RPM and closed loop needs
        ' lambda.
        Dim msg As String = ""

        With engineData.stage(myIndex, engineData.tuneIndex)
            Select Case .rampType
                Case 3
                    If engineData.mapEnable = 0 Then
                        msg = "Pressure must be defined for this output to work."
                    End If

                Case 0
                    If engineData.rpmEnable = 0 Then
                        msg = "RPM must be defined for this output to work."
                    End If

                Case 4
                    If engineData.speedEnable = 0 Then
                        msg = "Speed must be defined for this output to work."
                    End If

                Case 1
                    If engineData.tpsEnable = 0 Then
                        msg = "TPS must be defined for this output to work."
                    End If

                Case 2
                    If engineData.tpsEnable = 0 Then
                        msg = "TPS must be defined for this output to work."
                    End If

            End Select

            If .firstGearEnable > 0 Then
                If engineData.rpmEnable = 0 Then
                    If msg <> "" Then msg = msg & vbCrLf
                    msg = msg & "RPM must be defined for First Gear Lockout to work."
                End If
            End If

            If .closedLoopEnable > 0 Then
                If engineData.lambdaEnable = 0 Then
                    If msg <> "" Then msg = msg & vbCrLf
                    msg = msg & "Lambda must be defined for Closed Loop to work."
                End If
            End If


            ' The error label is shown only when at least one requirement is unmet, and is hidden
            ' with empty text otherwise.
            If msg <> "" Then
                errorLabel.Visible = True
                errorLabel.Text = msg
            Else
                errorLabel.Visible = False
                errorLabel.Text = ""
            End If
        End With

        With graphData

            Dim refreshFlag As Boolean = False

            ' A repaint is requested only when the live solenoid value or the y range differs from
            ' the last call. DrawGraph redraws the cursor from realTimeData on every repaint.
            If realTimeData.solenoidValue(myIndex) <> xCursorOld(0) Or _
                    .yMin <> yCursorOld(0) Or _
                    .yMax <> yCursorOld(1) Then refreshFlag = True

            xCursorOld(0) = realTimeData.solenoidValue(myIndex)
            yCursorOld(0) = .yMin
            yCursorOld(1) = .yMax

            If refreshFlag Then Me.Refresh()
        End With


    End Sub


    Private Sub DrawGraph(ByVal e As Graphics)
        Const MARKER_SIZE As Integer = 7
        Dim dataSize As Integer

        ' Nothing is drawn while the first screen x is NaN.
        If Single.IsNaN(graphData.xData(0)) Then Return     ' nothing to plot

        Me.SuspendLayout()                                      ' don't draw until we are done
        If Not setupFlag Then

            ' ScalePlot runs on every paint, so positions always match the current client size and
            ' the latest raw data.
            ScalePlot()
            Dim i As Integer
            With graphData
                dataSize = UBound(.xData)
                e.Clear(Color.Black)        ' clear the window 

                ' The fill outline runs along the curve from the first point to the last, down to
                ' the bottom grid line (yMin), and back along it to the first x. FillPath closes
                ' the figure back to the first point.
                Dim myPath As New Drawing2D.GraphicsPath            ' define the points for the fill area
                For i = 0 To dataSize - 1                           ' add the main curve
                    myPath.AddLine(.xData(i), .yData(i), .xData(i + 1), .yData(i + 1))
                Next
                myPath.AddLine(.xData(dataSize), .yData(dataSize), .xData(dataSize), .yGrid(0))  ' left edge of curve
                myPath.AddLine(.xData(dataSize), .yGrid(0), .xData(0), .yGrid(0))               ' add bottom line
                e.FillPath(plotFillBrush2, myPath)
                myPath.Dispose()

                ' A vertical grid line is drawn at each point except the last. The last point lies
                ' on the border's right edge, because xRaw of the last point equals xMax.
                For i = 0 To dataSize - 1               ' draw the outline
                    e.DrawLine(plotLinePen, .xData(i), .yData(i), .xData(i + 1), .yData(i + 1))         ' draw the curve

                    e.DrawLine(plotGridPen, .xData(i), .windowTop, .xData(i), .windowTop + .windowHeight)  ' draw vertical line
                Next i

                e.DrawRectangle(plotBorderPen, .windowLeft, .windowTop, .windowWidth, .windowHeight)    ' draw border

                ' yGridNum + 1 horizontal lines, spanning the first point's x to the last point's
                ' x.
                For i = 0 To .yGridNum          ' draw the horizontal grid lines
                    e.DrawLine(plotGridPen, .xData(0), .yGrid(i), .xData(UBound(.xData)), .yGrid(i))
                Next

                ' Each marker is a circle of radius 7 centred on its point, outlined in black.
                For i = 0 To dataSize
                    e.FillEllipse(plotFillBrush1, .xData(i) - MARKER_SIZE, .yData(i) - MARKER_SIZE, 2 * MARKER_SIZE, 2 * MARKER_SIZE)
                    e.DrawEllipse(Pens.Black, .xData(i) - MARKER_SIZE, .yData(i) - MARKER_SIZE, 2 * MARKER_SIZE, 2 * MARKER_SIZE)
                Next

                ' erase the point that is being moved and mark it again so it is on top
                If movePointFlag Then

                    ' The dragged point is filled red again after all the markers, so it is drawn
                    ' on top of its neighbours.
                    e.FillEllipse(Brushes.Red, .xData(movePointIndex) - MARKER_SIZE, .yData(movePointIndex) - MARKER_SIZE, 2 * MARKER_SIZE, 2 * MARKER_SIZE)
                    updateInfoLabel(True)
                Else
                    updateInfoLabel(hoverFlag)
                End If
                ' plot cursor
                .xCursorRaw(0) = realTimeData.solenoidValue(myIndex)
                ' The cursor is a vertical line at the live solenoid value from yMin to yMax. x is
                ' clamped only from below, so a value above xMax is drawn right of the plot.
                .yCursorRaw(0) = .yMin
                .yCursorRaw(1) = .yMax

                .xCursorRaw(1) = realTimeData.solenoidValue(myIndex)

                ' convert the selected data to screen coordinates

                For i = 0 To 1
                    If .xCursorRaw(i) < .xMin Then .xCursorRaw(i) = .xMin
                    ' Same raw-to-pixel mapping as ScalePlot, so the cursor lines up with the
                    ' curve.
                    .xCursor(i) = .windowLeft + (.xCursorRaw(i) - .xMin) * .windowWidth / (.xMax - .xMin)
                    .yCursor(i) = .windowTop + .windowHeight - .windowHeight * (.yCursorRaw(i) - .yMin) / (.yMax - .yMin)
                Next

                ' Any exception while building or drawing the cursor is caught and ignored, so the
                ' graph itself still appears.
                Try

                    Dim cursorBrush As New SolidBrush(Color.Red)   ' draw a triangle to mark the percent point
                    ' Triangle tip at the top end of the cursor line, with its other corners 8 px
                    ' above and 4 px to either side, so it points down at the plot.
                    Dim a As New Point(.xCursor(1), .yCursor(1))
                    Dim b As New Point(.xCursor(1) - 4, .yCursor(1) - 8)
                    Dim c As New Point(.xCursor(1) + 4, .yCursor(1) - 8)
                    Dim d As Point() = {a, b, c}
                    ' The cursor and its marker are drawn only for an enabled stage.
                    If engineData.stage(myIndex, engineData.tuneIndex).enable > 0 Then
                        e.FillPolygon(cursorBrush, d)
                        e.DrawLine(plotCursorPen, .xCursor(0), .yCursor(0), .xCursor(1), .yCursor(1))   ' draw a vertical line at the cursor position
                    End If
                    cursorBrush.Dispose()

                Catch ex As Exception
                End Try

            End With

        End If

        Me.ResumeLayout()

    End Sub

    Private Sub updateInfoLabel(ByVal flag As Boolean)
        Dim i As Integer
        ' The dragged point takes precedence over the hovered one. The flag argument only controls
        ' visibility.
        If movePointFlag Then
            i = movePointIndex
        Else
            i = hoverPointIndex
        End If

        infoLabel3.Visible = flag
        ' The first line shows the ramp value in user units with the ramp format, and the second
        ' the percent with one decimal place.
        Dim msg As String = rampName & " " & ecuUnitsToRamp(engineData.stage(myIndex, engineData.tuneIndex).rampArray(i)).ToString(rampFormat) & vbCrLf
        msg = msg & " Percent " & ecuUnitsToPercent(engineData.stage(myIndex, engineData.tuneIndex).percentArray(i)).ToString("F1")
        infoLabel3.Text = msg
        ' The label is centred above the point with a 15 px gap. For example, a point at (200,
        ' 300) and a 60 by 26 label give left 170 and top 259.
        infoLabel3.Location = New Point(graphData.xData(i) - infoLabel3.Width / 2, graphData.yData(i) - 15 - infoLabel3.Height)

    End Sub

    Private Sub initGraphData()
        ' put data into Raw arrays and convert pressure data to psi or kPa for plotting

        With graphData
            Dim i As Integer
            ' Every point of the curve is plotted. xMin and xMax come from the first and last ramp
            ' values.
            For i = 0 To UBound(.xRaw)
                ' The Raw arrays hold values in ECU units. ScalePlot maps them to pixels.
                .xRaw(i) = myXdata(i)
                .yRaw(i) = myData(i)
            Next i

            .xMin = .xRaw(0)
            .xMax = .xRaw(UBound(.xRaw))
            ' The y range is always 0 to 100 percent in ECU units, whatever the data. It matches
            ' the fixed 100.0 and 0.0 axis labels and keeps dragged points inside the drawn range.
            .yMin = percentToEcuUnits(0)
            .yMax = percentToEcuUnits(100)

            ' 10 equal intervals give 11 lines. For example, if yMin were 0 and yMax 500, the raw
            ' grid would be 0, 50, ... 500.
            .yGridNum = 10
            For i = 0 To .yGridNum
                .yGridRaw(i) = .yMin + (.yMax - .yMin) / (.yGridNum) * i
            Next i

            ' ScalePlot turns the raw values just set into pixels, so hit testing works before the
            ' next paint.
            ScalePlot()
        End With
    End Sub

    Private Sub ScalePlot()
        'determine position of the panel sections

        topPanel.Location = New Point(0, 0)
        ' Layout in pixels: a 300 px top panel at full width, a 50 px left panel and a 30 px right
        ' panel 200 px tall below it, and a bottom panel filling the rest but never less than 50
        ' px.
        topPanel.Size = New Point(Me.ClientSize.Width, 300)

        Dim left As Single      ' stores col values
        Dim i As Integer
        Dim height As Single

        height = 200
        leftPanel.Location = New Point(0, topPanel.Bottom)
        leftPanel.Size = New Point(50, height)

        rightPanel.Location = New Point(Me.ClientSize.Width - 30, topPanel.Bottom)
        rightPanel.Size = New Point(30, height)

        height = Me.ClientSize.Height - leftPanel.Bottom
        If height < 50 Then height = 50

        bottomPanel.Location = New Point(0, leftPanel.Bottom)
        bottomPanel.Size = New Point(Me.ClientSize.Width, height)

        ' put text in panel
        bottomLabel1.Text = rampName & " " & rampUnits
        ' The axis title is centred between the left and right panels.
        left = leftPanel.Right + (rightPanel.Left - leftPanel.Right) / 2 - bottomLabel1.Width / 2
        bottomLabel1.Location = New Point(left, 10)

        ' left is reused to hold the ramp start and end in user units. They label the two ends of
        ' the x axis.
        left = ecuUnitsToRamp(engineData.stage(myIndex, engineData.tuneIndex).rampStart)
        bottomLabel2.Text = left.ToString(rampFormat)
        left = ecuUnitsToRamp(engineData.stage(myIndex, engineData.tuneIndex).rampEnd)
        bottomLabel3.Text = left.ToString(rampFormat)
        bottomLabel2.Location = New Point(leftPanel.Right, 10)
        bottomLabel3.Location = New Point(rightPanel.Left - bottomLabel3.Width, 10)

        leftLabel1.Text = "100.0"
        leftLabel2.Text = "0.0"

        leftLabel1.Location = New Point(leftPanel.Right - leftLabel1.Width, 5)
        leftLabel2.Location = New Point(leftPanel.Right - leftLabel2.Width, leftPanel.Height - leftLabel2.Height - 5)
        ' moveForm runs on every scaling, so the controls are laid out again on each paint and
        ' resize.
        moveForm()

        With graphData
            ' Plot rectangle with 10 px margins inside the panel strip. For a 590 px client width:
            ' top 310, left 60, height 180, width 560 - 50 - 20 = 490.
            .windowTop = topPanel.Bottom + 10
            .windowLeft = leftPanel.Right + 10
            .windowHeight = leftPanel.Height - 20
            .windowWidth = rightPanel.Left - leftPanel.Right - 20

            ' An equal minimum and maximum are widened by 1 so the divisions below never divide by
            ' zero.
            If .xMax = .xMin Then .xMax = .xMax + 1
            If .yMax = .yMin Then .yMax = .yMax + 1

            For i = 0 To UBound(.xRaw)
                ' xMin maps to windowLeft and xMax to windowLeft + windowWidth. y is inverted, so
                ' yMin lands on the bottom edge and yMax on windowTop.
                .xData(i) = .windowLeft + (.xRaw(i) - .xMin) * .windowWidth / (.xMax - .xMin)
                .yData(i) = .windowTop + .windowHeight - .windowHeight * (.yRaw(i) - .yMin) / (.yMax - .yMin)
            Next

            For i = 0 To .yGridNum
                .yGrid(i) = .windowTop + .windowHeight - .windowHeight * (.yGridRaw(i) - .yMin) / (.yMax - .yMin)
            Next i

        End With

    End Sub

    Private Sub leftPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles leftPanel.Paint
        ' arguments for translate/rotate
        Dim msg As String = "Output Percent (%)"
        ' Draws the y axis title turned 90 degrees counter-clockwise. The origin moves to (lft,
        ' toff), where toff is the panel centre plus half the text width, so the upward text is
        ' centred. For example, a 200 px panel and 100 px text give toff 150, and the text runs
        ' from y 150 up to 50.
        Dim siz As SizeF = e.Graphics.MeasureString(msg, Me.Font)
        Dim lft As Single = leftPanel.Right - siz.Height - 20
        If lft < 0 Then lft = 0
        Dim toff As Single = leftPanel.Height / 2 + siz.Width / 2

        e.Graphics.TranslateTransform(lft, toff)
        e.Graphics.RotateTransform(-90)
        e.Graphics.DrawString(msg, Me.Font, Brushes.Black, 0, 0)
        ' The rotation and translation are undone in reverse order, leaving the Graphics transform
        ' as it was.
        e.Graphics.RotateTransform(90)
        e.Graphics.TranslateTransform(-lft, -toff)
    End Sub

    Private Sub stageEnable_CheckedChanged(sender As Object, e As EventArgs) Handles stageEnable.CheckedChanged
        If setupFlag Then Return
        Dim val As Byte

        If stageEnable.Checked Then
            val = 1
        Else
            val = 0
        End If

        ' Writes only on a real change. setupEnables may then find a conflict and turn the stage
        ' off again.
        If val <> engineData.stage(myIndex, engineData.tuneIndex).enable Then           ' don't do anything unless data changed
            engineData.stage(myIndex, engineData.tuneIndex).enable = val     ' save to array
            writeStage(CByte(myIndex), engineData.tuneIndex)                                ' send command to ECU
            setupEnables()
        End If

    End Sub

    Public Sub setupEnables()     ' set the enables true/false depending on the mode stage 
        Dim flag As Boolean

        ' Enables or disables the stage's frames and buttons from the stored enable value. For
        ' outputs 1, 2 and the closed loop stage, an enabled stage that conflicts is turned off
        ' and written back first.
        If engineData.stage(myIndex, engineData.tuneIndex).enable = 0 Then
            flag = False
        Else
            flag = True
        End If

        If flag = True Then
            If myIndex = stageOutputOptions.output1 Or myIndex = stageOutputOptions.output2 Or myIndex = stageOutputOptions.closedLoop Then

                checkForOtherStages()                           ' check for a conflict
                If okToUseThisStageFlag = False Then                      ' We can't use a different stage if a conflict exists
                    ' enable is set to 0 before unchecking, so the CheckedChanged handler sees no
                    ' change and does not write a second time.
                    engineData.stage(myIndex, engineData.tuneIndex).enable = 0           ' disable the enable flag
                    stageEnable.Checked = False
                    writeStage(CByte(myIndex), engineData.tuneIndex)               ' send command to ECU
                    flag = False
                End If
            End If
        End If


        rampFrame.Enabled = flag
        armFrame.Enabled = flag
        firstGearFrame.Enabled = flag
        digitalOutputFrame.Enabled = flag
        SmoothButton.Enabled = flag
        ResetButton.Enabled = flag
        closedLoopFrame.Enabled = flag

        ' frmData is rebuilt only when it is visible, so it reflects enable changes immediately.
        If frmData.Visible Then
            frmData.setupForm()
            frmData.updateDigital()
        End If

        ' The ramp time choice is shown only for ramp type 1 (time).
        If engineData.stage(myIndex, engineData.tuneIndex).rampType = 1 Then
            rampTimeCombo.Visible = True
            rampTimelabel.Visible = True
        Else
            rampTimeCombo.Visible = False
            rampTimelabel.Visible = False
        End If

    End Sub
    Private Sub computeRamp()        ' fill in the ramp array data
        Dim numDat As Integer
        Dim wholeStep As Int16
        Dim delta As Single

        ' Fills rampArray with evenly spaced whole-number steps from rampStart, with the step
        ' rounded and at least 1. rampEnd is then moved to the last entry. For example, with 21
        ' points, 1000 to 5000 gives a step of 200 and ends exactly at 5000. With 0 to 1010, 50.5
        ' rounds to 50 and rampEnd becomes 1000.
        With engineData.stage(myIndex, engineData.tuneIndex)

            numDat = UBound(.rampArray)
            delta = (.rampEnd - .rampStart) / numDat
            wholeStep = CInt(delta)
            If wholeStep < 1 Then wholeStep = 1          ' don't be smaller than 1
            For i = 0 To numDat
                delta = wholeStep * i
                .rampArray(i) = CInt(.rampStart + delta)
            Next
            .rampEnd = .rampArray(UBound(.rampArray))
        End With
    End Sub


    Private Sub ResetButton_Click(sender As Object, e As EventArgs) Handles ResetButton.Click

        Dim numDat As Integer
        Dim delta As Single

        ' Saves an undo snapshot, then redraws the curve as a straight line from percentStart to
        ' percentEnd. For example, 0 to 500 over 11 points gives 0, 50, ... 500. The stage is
        ' reloaded before it is written to the ECU.
        With engineData.stage(myIndex, engineData.tuneIndex)

            undoSave()
            numDat = UBound(.percentArray)
            For i = 0 To numDat
                delta = (.percentEnd - .percentStart) / numDat * i
                .percentArray(i) = CInt(.percentStart + delta)
            Next

            loadData()
            writeStage(CByte(myIndex), engineData.tuneIndex)

        End With

    End Sub

    Private Sub rampTextLostFocus(sender As Object, e As EventArgs)

        Dim box As MyTextBox = sender
        Dim i As Integer = box.Tag
        ' myValue is read before the setupFlag check, but nothing is written while setup is
        ' running.
        Dim typedValue As Single = box.myValue

        If setupFlag = True Then Return
        Dim changeFlag As Boolean = False

        Dim valEcu As Int16
        Dim newValue As Single

        With engineData.stage(myIndex, engineData.tuneIndex)
            Select Case i
                ' The percent endpoints update both the stored start or final value and the
                ' matching end of percentArray, keeping them equal.
                Case 0

                    newValue = typedValue
                    valEcu = percentToEcuUnits(newValue)
                    If .percentStart <> valEcu Then
                        .percentStart = valEcu
                        .percentArray(0) = valEcu
                        changeFlag = True

                    End If


                Case 1
                    newValue = typedValue
                    valEcu = percentToEcuUnits(newValue)
                    If .percentEnd <> valEcu Then
                        .percentEnd = valEcu
                        .percentArray(UBound(.percentArray)) = valEcu
                        changeFlag = True
                    End If
                Case 2

                    ' The typed ramp value is rounded to a multiple of rampStep. For example, step
                    ' 100 and 1249 give CInt(12.49) * 100 = 1200. The start must stay below the
                    ' end in ECU units.
                    newValue = CInt(typedValue / rampStep) * rampStep
                    Debug.Print(rampStep & " " & typedValue & " " & newValue)
                    valEcu = rampToEcuUnits(newValue)
                    If valEcu < .rampEnd Then
                        If .rampStart <> valEcu Then
                            .rampStart = valEcu
                            computeRamp()
                            changeFlag = True
                        Else
                            ' When the stored value is unchanged but rounding altered the typed
                            ' number, changeFlag reloads the box so it shows the rounded value.
                            If newValue <> typedValue Then changeFlag = True
                        End If
                    Else
                        frmMain.myMsgBox("Start must be less than end.", myMsgBoxType.Ok)
                        ' A rejected value sets changeFlag, so loadData puts the stored value back
                        ' in the box. writeStage is called on this path as well.
                        changeFlag = True
                    End If


                Case 3
                    Debug.Print(rampStep & " " & typedValue & " " & newValue)
                    newValue = CInt(typedValue / rampStep) * rampStep
                    valEcu = rampToEcuUnits(newValue)
                    ' The end must exceed the start in ECU units, and computeRamp may then move
                    ' rampEnd to a whole multiple of the step.
                    If valEcu > .rampStart Then
                        If .rampEnd <> valEcu Then
                            .rampEnd = valEcu
                            computeRamp()
                            changeFlag = True
                        Else
                            If newValue <> typedValue Then changeFlag = True
                        End If
                    Else
                        frmMain.myMsgBox("End must be greater than start.", myMsgBoxType.Ok)
                        changeFlag = True
                    End If
            End Select

            If changeFlag Then
                loadData()
                writeStage(CByte(myIndex), engineData.tuneIndex)
            End If
        End With
    End Sub

    Private Function rampToEcuUnits(ByVal data As Single) As Int16

        ' Converts a ramp value in user units to ECU units, branching on the current rampType. RPM
        ' is stored as is after rounding, and an unknown type gives 0. ecuUnitsToRamp is the
        ' reverse.
        With engineData.stage(myIndex, engineData.tuneIndex)
            Select Case .rampType
                Case 3                              ' pressure
                    rampToEcuUnits = pressureToEcuUnits(data, engineData.mapType, engineData.mapUnitsType, False)
                Case 0                              ' RPM
                    rampToEcuUnits = CInt(data)
                Case 4                              ' speed
                    rampToEcuUnits = speedToEcuUnits(data)
                Case 1                          ' time
                    rampToEcuUnits = timeToEcuUnits(data)
                Case 2                          ' TPS
                    rampToEcuUnits = percentToEcuUnits(data)
                Case Else
                    rampToEcuUnits = 0
            End Select
        End With

    End Function


    Private Function ecuUnitsToRamp(ByVal data As Int16) As Single

        With engineData.stage(myIndex, engineData.tuneIndex)
            Select Case .rampType
                Case 3                              ' pressure

                    ecuUnitsToRamp = ecuUnitsToPressure(data, engineData.mapType, engineData.mapUnitsType, False)
                Case 0                              ' RPM
                    ecuUnitsToRamp = data
                Case 4                              ' speed
                    ecuUnitsToRamp = ecuUnitsToSpeed(data)
                Case 1                          ' time
                    ecuUnitsToRamp = ecuUnitsToTime(data)
                Case 2                          ' TPS
                    ecuUnitsToRamp = ecuUnitsToPercent(data)
                Case Else
                    ecuUnitsToRamp = 0.0
            End Select
        End With

    End Function

    Private Sub SmoothButton_Click(sender As Object, e As EventArgs) Handles SmoothButton.Click        ' smooth the data points over 3 adjacent pointsee

        ' Smooths interior points with weights 1, 3, 1 divided by 5, reading from a copy so every
        ' point uses the original neighbours. For example, 10, 20, 30 keep 20 in the middle, and
        ' 0, 100, 0 become 0, 60, 0. The end points never change.
        Dim nMax As Integer = UBound(engineData.stage(myIndex, engineData.tuneIndex).percentArray)
        Dim myCopy(nMax) As Int16
        undoSave()
        For i = 0 To nMax
            myCopy(i) = engineData.stage(myIndex, engineData.tuneIndex).percentArray(i)
        Next

        For i = 1 To nMax - 1
            engineData.stage(myIndex, engineData.tuneIndex).percentArray(i) = (myCopy(i - 1) + 3 * myCopy(i) + myCopy(i + 1)) / 5
        Next

        loadData()
        ' Re-enabled by Timer1_Tick after the 1000 ms interval set below; set after loadData,
        ' whose setupEnables enables it.
        SmoothButton.Enabled = False                ' don't let the user process again until the timer expieres
        ' The smoothed curve is written to the ECU, and the timer re-enables the button after one
        ' second.
        writeStage(CByte(myIndex), engineData.tuneIndex)
        Timer1.Interval = 1000
        Timer1.Enabled = True
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is one-shot: it turns itself off on its first tick.
        Timer1.Enabled = False
        SmoothButton.Enabled = True

    End Sub

    Private Sub freqCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles freqCombo.SelectedIndexChanged
        If setupFlag Then Return
        Dim val As Integer = freqCombo.SelectedIndex
        With engineData.stage(myIndex, engineData.tuneIndex)
            ' The ECU is written only when the selection differs from the stored value.
            If .solenoidFreqType <> val Then
                .solenoidFreqType = val
                writeStage(CByte(myIndex), engineData.tuneIndex)
            End If
        End With
    End Sub

    Private Sub rampTypeCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles rampTypeCombo.SelectedIndexChanged
        If setupFlag Then Return

        With engineData.stage(myIndex, engineData.tuneIndex)
            ' Changing the ramp type replaces the ramp start, ramp end and rampArray with that
            ' type's defaults. setDefaults must run before loadData so the labels, limits and
            ' graph use the new ranges.
            If .rampType <> rampTypeCombo.SelectedIndex Then
                .rampType = CByte(rampTypeCombo.SelectedIndex)
                setDefaults()                               ' set good default values for this type
                loadData()
                writeStage(CByte(myIndex), engineData.tuneIndex)
            End If
        End With

    End Sub
    Private Sub firstGearCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles firstGearCombo.SelectedIndexChanged
        If setupFlag Then Return
        With engineData.stage(myIndex, engineData.tuneIndex)
            If .firstGearResetType <> firstGearCombo.SelectedIndex Then
                .firstGearResetType = CByte(firstGearCombo.SelectedIndex)
                writeStage(CByte(myIndex), engineData.tuneIndex)
            End If
        End With
    End Sub

    Private Sub rampTimeComboSelectedIndexChanged(sender As Object, e As EventArgs)
        If setupFlag Then Return
        With engineData.stage(myIndex, engineData.tuneIndex)
            ' Stores the ramp time option and writes only on change. The combo is visible only for
            ' time ramps.
            If .rampTimeType <> rampTimeCombo.SelectedIndex Then
                engineData.stage(myIndex, engineData.tuneIndex).rampTimeType = CByte(rampTimeCombo.SelectedIndex)
                writeStage(CByte(myIndex), engineData.tuneIndex)
            End If
        End With
    End Sub

    Private Sub setDefaults()
        ' establish default values for rampType combobox

        Debug.Print("setDefaults")
        ' Sets default ramp endpoints for the new type in user units, converted to ECU units, then
        ' rebuilds rampArray and empties the undo history. Unknown types get 0 to 10 raw.
        With engineData.stage(myIndex, engineData.tuneIndex)
            Select Case .rampType
                Case 3                              ' pressure
                    .rampStart = pressureToEcuUnits(10, engineData.mapType, engineData.mapUnitsType, False)
                    .rampEnd = pressureToEcuUnits(20, engineData.mapType, engineData.mapUnitsType, False)

                Case 0                              ' RPM
                    .rampStart = 1000
                    .rampEnd = 5000

                Case 4                              ' speed (new in 5.0.9.4)
                    .rampStart = speedToEcuUnits(10)
                    .rampEnd = speedToEcuUnits(100)


                ' Time ramps also reset rampTimeType, which loadData then shows in rampTimeCombo.
                Case 1                          ' time
                    .rampStart = timeToEcuUnits(0)
                    .rampEnd = timeToEcuUnits(10)
                    .rampTimeType = RAMP_TIME_RESET 'set default to rest ramp when TPS < Arm percentage

                Case 2                          ' TPS
                    .rampStart = percentToEcuUnits(50)
                    .rampEnd = percentToEcuUnits(100)
                Case Else
                    .rampStart = 0
                    .rampEnd = 10
            End Select
        End With
        computeRamp()
        undoClear()                         ' remove undo commands

    End Sub

    Private Sub firstGearCheck_CheckedChanged(sender As Object, e As EventArgs) Handles firstGearCheck.CheckedChanged
        If setupFlag Then Return


        Dim val As Byte

        If firstGearCheck.Checked Then
            val = 1
        Else
            val = 0
        End If

        ' Writes only on change, and rebuilds frmData when it is visible.
        If val <> engineData.stage(myIndex, engineData.tuneIndex).firstGearEnable Then           ' don't do anything unless data changed
            engineData.stage(myIndex, engineData.tuneIndex).firstGearEnable = val     ' save to array
            writeStage(CByte(myIndex), engineData.tuneIndex)                                ' send command to ECU
            If frmData.Visible Then
                frmData.setupForm()
            End If
        End If
    End Sub

    Private Sub firstGearTextLostFocus(sender As Object, e As EventArgs)


        Dim box As MyTextBox = sender
        Dim i As Integer = box.Tag
        If setupFlag = True Then Return
        ' The RPM is stored unconverted. Rounding to Int16 is safe because the box limits the
        ' value to 20000.
        Dim ecuVal As Int16 = CInt(firstGearText(i).myValue)
        Dim changeFlag As Boolean = False
        With engineData.stage(myIndex, engineData.tuneIndex)
            Select Case i
                Case 0
                    If .firstGearRpm <> ecuVal Then
                        .firstGearRpm = ecuVal
                        changeFlag = True
                    End If

                Case 1
                    If .firstGearRpmDrop <> ecuVal Then
                        .firstGearRpmDrop = ecuVal
                        changeFlag = True
                    End If
            End Select

            ' loadData reformats the text, then the stage is written.
            If changeFlag Then
                loadData()
                writeStage(CByte(myIndex), engineData.tuneIndex)
            End If

        End With
    End Sub

    Private Sub armCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles armCombo.SelectedIndexChanged
        If setupFlag Then Return
        With engineData.stage(myIndex, engineData.tuneIndex)
            ' SelectedIndex must not be negative here, because CByte(-1) throws OverflowException.
            Dim val As Byte = CByte(armCombo.SelectedIndex)
            If .armType <> val Then
                .armType = val
                writeStage(CByte(myIndex), engineData.tuneIndex)
                If frmData.Visible Then
                    frmData.setupForm()
                End If
            End If
        End With
    End Sub

    Private Sub undoButton_Click(sender As Object, e As EventArgs) Handles undoButton.Click
        undo()
    End Sub
    Private Sub undoClear()                 ' clear undo array and reset pointers
        ' Empties all 11 slots and disables undo. It runs on construction and after a ramp type
        ' change.
        undoCounter = 0
        For i = 0 To UBound(undoFlag)
            undoFlag(i) = False
        Next
        undoButton.Enabled = False

    End Sub
    Private Sub undoSave()
        ' Stores the current percentArray in slot undoCounter and advances the counter. After slot
        ' 10 it wraps to 0, so an 11th save overwrites the oldest snapshot.
        undoButton.Enabled = True
        With engineData.stage(myIndex, engineData.tuneIndex)
            undoFlag(undoCounter) = True
            For i = 0 To UBound(.percentArray)
                undoArray(i, undoCounter) = .percentArray(i)
            Next

            undoCounter = undoCounter + 1
            If undoCounter > UBound(undoFlag) Then undoCounter = 0

        End With
    End Sub

    Private Sub undo()
        With engineData.stage(myIndex, engineData.tuneIndex)
            ' Steps back one slot, wrapping from 0 to 10. After three saves from empty, undo reads
            ' slots 2, 1 and 0, then wraps to slot 10, which is filled only if the ring has
            ' wrapped.
            If undoCounter = 0 Then undoCounter = UBound(undoFlag) Else undoCounter = undoCounter - 1
            ' An empty slot leaves percentArray unchanged, but the lines below still run. The
            ' stage is still reloaded and written, and the undo button stays enabled.
            If undoFlag(undoCounter) Then             ' data available - fetch it
                undoFlag(undoCounter) = False
                For i = 0 To UBound(.percentArray)
                    .percentArray(i) = undoArray(i, undoCounter)
                Next
            End If
            ' percentStart and percentEnd are resynced with the restored end points, as the drag
            ' code keeps them.
            .percentStart = .percentArray(0)
            .percentEnd = .percentArray(UBound(.percentArray))

            loadData()
            writeStage(CByte(myIndex), engineData.tuneIndex)
            Me.Refresh()
        End With
    End Sub

    Private Sub closedLoopCheck_CheckedChanged(sender As Object, e As EventArgs) Handles closedLoopCheck.CheckedChanged
        If setupFlag Then Return

        Dim val As Byte

        If closedLoopCheck.Checked Then
            val = 1
        Else
            val = 0
        End If

        ' Writes only on change. setupEnables then reruns the enable and conflict checks and
        ' refreshes frmData.
        If val <> engineData.stage(myIndex, engineData.tuneIndex).closedLoopEnable Then           ' don't do anything unless data changed
            engineData.stage(myIndex, engineData.tuneIndex).closedLoopEnable = val     ' save to array
            writeStage(CByte(myIndex), engineData.tuneIndex)                                ' send command to ECU
            setupEnables()
        End If

    End Sub

    Private Sub closedLoopText_LostFocus(sender As Object, e As EventArgs) Handles closedLoopText.LostFocus
        If setupFlag Then Return

        ' The setpoint is converted with the same False option that loadData uses for display, and
        ' written only on change.
        Dim val As Int16 = lambdaToEcuUnits(closedLoopText.myValue, False)

        With engineData.stage(myIndex, engineData.tuneIndex)
            If .closedLoopSetPoint <> val Then
                .closedLoopSetPoint = val
                writeStage(CByte(myIndex), engineData.tuneIndex)
            End If
        End With

    End Sub


    Private Sub digitalOutputText_LostFocus(sender As Object, e As EventArgs) Handles digitalOutputText.LostFocus
        If setupFlag Then Return

        ' The threshold is converted from percent to ECU units and written only when it differs.
        Dim val As Int16 = percentToEcuUnits(digitalOutputText.myValue)

        With engineData.stage(myIndex, engineData.tuneIndex)
            If .digitalOutputPercent <> val Then
                .digitalOutputPercent = val
                writeStage(CByte(myIndex), engineData.tuneIndex)
            End If
        End With
    End Sub

    Private Sub closedLoopTrackBar_Scroll(sender As Object, e As EventArgs) Handles closedLoopTrackBar.Scroll
        ' The sensitivity text is updated before the setupFlag check, so it tracks the bar even
        ' while loading. The stored gain stays 0 to 9.
        closedLoopInfo.Text = "Closed Loop Sensitivity " & closedLoopTrackBar.Value + 1
        If setupFlag Then Return
        With engineData.stage(myIndex, engineData.tuneIndex)
            If .closedLoopGain <> closedLoopTrackBar.Value Then
                .closedLoopGain = CByte(closedLoopTrackBar.Value)
                writeStage(CByte(myIndex), engineData.tuneIndex)
            End If
        End With

    End Sub

End Class
