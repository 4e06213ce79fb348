''' <summary>
''' Edits the wheelie control curve held in engineData.wheelieControl: one percent value per ramp
''' point, drawn as a draggable line graph above panels of start/final text boxes, a sensor channel
''' combo and output check boxes. loadData copies the engine arrays into myData and myXdata,
''' initGraphData turns them into raw graph values, and ScalePlot maps those into pixel positions in
''' graphData, which the Paint handler draws through DrawGraph. Dragging, the text boxes, Reset,
''' Smooth and Undo all change engineData.wheelieControl directly, then reload the view and call
''' com.writeWheelie. setupFlag stays True while controls are built or filled, so their change
''' handlers, layout and painting do nothing during that time.
''' </summary>
Public Class frmWheelieControl
    ''' <summary>
    ''' The Raw arrays hold values in engine units, and the matching arrays without Raw hold the
    ''' same points as client pixel positions computed by ScalePlot. The window fields give the plot
    ''' rectangle in pixels. The two cursor entries are the bottom and top ends of the vertical
    ''' live-value marker.
    ''' </summary>
    Public Structure Graph2DType
        Dim xGridNum As Integer
        Dim xGridRaw As Single()
        Dim xGrid As Single()
        Dim yGridNum As Integer
        Dim yGridRaw As Single()
        Dim yGrid As Single()
        Dim xCursorRaw As Single()
        Dim yCursorRaw As Single()
        Dim xCursor As Single()
        Dim yCursor As Single()
        Dim xRaw As Single()
        Dim yRaw As Single()
        Dim xData As Single()
        Dim yData As Single()
        Dim xMin As Single
        Dim xMax As Single
        Dim yMin As Single
        Dim yMax As Single
        Dim windowLeft As Integer
        Dim windowTop As Integer
        Dim windowHeight As Integer
        Dim windowWidth As Integer
    End Structure
    ''' <summary>
    ''' Shared by ScalePlot, DrawGraph and the mouse handlers. Hit tests compare the mouse against
    ''' the pixel arrays xData and yData, so those must be rescaled after every change to the data
    ''' or the layout.
    ''' </summary>
    Private graphData As Graph2DType
    Private plotLinePen As New Pen(Color.Yellow, 1.0F)
    Private plotBorderPen As New Pen(Color.White, 0.1F)
    Private plotGridPen As New Pen(Color.White, 0.1F)
    Private plotCursorPen As New Pen(Color.Red, 0.1F)
    Private plotFillBrush1 As New SolidBrush(Color.Yellow)
    Private plotFillBrush2 As New SolidBrush(Color.Aquamarine)
    Private nMax As Integer
    ''' <summary>
    ''' Both arrays have 51 slots, indices 0 to 50. loadData and updateGraphMove copy up to
    ''' UBound(percentArray), so the engine arrays must not hold more than 51 points.
    ''' </summary>
    Private myData(50) As Single
    Private myXdata(50) As Single
    Private windowNumber As Integer
    ''' <summary>
    ''' Starts True so that Paint and Resize skip drawing and layout until Load has created the
    ''' runtime controls.
    ''' </summary>
    Private setupFlag As Boolean = True
    Private movePointFlag As Boolean
    Private movePointIndex As Integer
    Private hoverFlag As Boolean
    Private hoverPointIndex As Integer
    Private rampText(3) As MyTextBox
    Private rampLabel(7) As Label
    Private rampUnits As String
    Private rampFormat As String
    Private rampName As String
    Private rampMax As Single
    Private rampMin As Single
    Private undoCounter As Short
    ''' <summary>
    ''' The first index is the point, from 0 to 20, and the second is the undo slot, from 0 to 10,
    ''' matching undoFlag. undoSave therefore needs percentArray to have at most 21 points.
    ''' </summary>
    Private undoArray(20, 10) As Short
    Private undoFlag(10) As Boolean
    Private newDataFlag As Boolean
    Private okToUseThisStageFlag As Boolean
    ''' <summary>
    ''' Hold the cursor value and y range from the previous updateGraph call, so the form repaints
    ''' only when one of them changes.
    ''' </summary>
    Private xCursorOld(1) As Single
    Private yCursorOld(1) As Single
    Private myFrame As MyFrameBox
    Private channelCombo As MyComboBox
    Private myLabel(1) As Label
    Private channelCheck(4) As CheckBox

    Public Sub New()
        InitializeComponent()
        errorLabel.Text = ""
        ' Index of this form's entry in saveWindow. The same number is written to windowWithFocus
        ' on activation.
        windowNumber = 13
        Me.Text = "Wheelie Control"
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.DoubleBuffered = True
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
        ' Every per-point graph array is sized from percentArray's upper bound, converted with
        ' CByte. yGrid and yGridRaw share that size, and initGraphData fills indices 0 to 10 of
        ' them, so the bound must be at least 10.
        Dim ub As Byte = CByte(UBound(engineData.wheelieControl.percentArray))
        With graphData
            ReDim .xData(ub)
            ReDim .yData(ub)
            ReDim .xRaw(ub)
            ReDim .yRaw(ub)
            ReDim .xGrid(ub)
            ReDim .xGridRaw(ub)
            ReDim .yGrid(ub)
            ReDim .yGridRaw(ub)
            ReDim .xCursor(1)
            ReDim .xCursorRaw(1)
            ReDim .yCursor(1)
            ReDim .yCursorRaw(1)
        End With
        rampFrame.Text = "Angle based Control  "
        ' Starts with an empty undo ring and a disabled undo button.
        undoClear()
    End Sub
    Private Sub frmWheelieControl_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        windowWithFocus = 13
    End Sub
    Private Sub frmWheelieControl_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' Only a close by the user marks the window as closed in saveWindow, but the window state is
    ''' stored on every close. When overrideDisposeFlag is set, the close is cancelled and the form
    ''' is hidden instead, so the same instance can be shown again through setupWindow.
    ''' </summary>
    Private Sub frmWheelieControl_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The saved position is restored only in the Normal state, and the client area is fixed at 590
    ''' by 465. loadData must run before moveForm, because moveForm returns at once while setupFlag
    ''' is True, and loadData clears that flag when it ends.
    ''' </summary>
    Public Sub setupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(590, 465)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        loadData()
        moveForm()
    End Sub
    ''' <summary>
    ''' Builds the runtime controls inside rampFrame and topPanel. Each text box and check box gets
    ''' its array index as its Tag, and the shared handlers read that Tag to know which control
    ''' fired. Text boxes 0 and 1 take percents from 0 to 100. Text boxes 2 and 3 get their format
    ''' and limits later in loadData, after setupLabels has set them.
    ''' </summary>
    Private Sub setupForm()
        Dim i As Integer
        For i = 0 To UBound(rampLabel)
            rampLabel(i) = New Label
            rampFrame.Controls.Add(rampLabel(i))
            With rampLabel(i)
                .AutoSize = True
            End With
        Next
        For i = 0 To UBound(rampText)
            rampText(i) = New MyTextBox
            rampFrame.Controls.Add(rampText(i))
            With rampText(i)
                .Tag = i
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
            End With
            AddHandler rampText(i).LostFocus, AddressOf rampTextLostFocus
        Next
        ' Labels 0 to 3 caption text boxes 0 to 3, and labels 4 to 7 are the unit labels to their
        ' right. moveForm pairs label i + 4 with text box i.
        rampLabel(0).Text = "Start Percent"
        rampLabel(1).Text = "Final Percent"
        rampLabel(4).Text = "%"
        rampLabel(5).Text = "%"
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

        myFrame = New MyFrameBox
        topPanel.Controls.Add(myFrame)
        channelCombo = New MyComboBox
        myFrame.Controls.Add(channelCombo)
        With channelCombo
            .Items.Clear()
            For i = 0 To UBound(wheelieChannelArray)
                .Items.Add(wheelieChannelArray(i))
            Next
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            AddHandler .SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
        End With

        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            myFrame.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
            End With
        Next

        myFrame.Text = "Sensor"
        myLabel(0).Text = "Channel"
        myLabel(1).Text = "The wheelie control percent is a factor that" & vbNewLine &
                          "is applied to the following selected outputs."
        For i = 0 To UBound(channelCheck)
            channelCheck(i) = New CheckBox
            myFrame.Controls.Add(channelCheck(i))
            With channelCheck(i)
                .Tag = i
                AddHandler .CheckedChanged, AddressOf channelCheck_CheckedChanged
            End With
        Next
        ' Each check box index is the bit position of that output in channelEnable. For example,
        ' AFR Control at index 2 is bit value 4.
        channelCheck(0).Text = "Output #1"
        channelCheck(1).Text = "Output #2"
        channelCheck(2).Text = "AFR Control"
        channelCheck(3).Text = "Output #3"
        channelCheck(4).Text = "Output #4"
    End Sub
    Private Sub setupTabStops()
        stageEnable.TabIndex = 1
        rampText(0).TabIndex = 4
        rampText(1).TabIndex = 5
        rampText(2).TabIndex = 6
        rampText(3).TabIndex = 7
        ResetButton.TabIndex = 300
        SmoothButton.TabIndex = 310
        undoButton.TabIndex = 320
    End Sub
    ''' <summary>
    ''' Copies the engine curve into the local arrays and refreshes every control from
    ''' engineData.wheelieControl, then rebuilds the graph and updates the enable states.
    ''' </summary>
    Public Sub loadData()

        ' Held True while the controls are filled, so the Checked, SelectedIndex and text changes
        ' made here do not run the handlers that write back.
        setupFlag = True
        Dim ii As Integer
        With engineData.wheelieControl
            nMax = UBound(.percentArray)
            For ii = 0 To nMax
                myData(ii) = .percentArray(ii)
                myXdata(ii) = .rampArray(ii)
            Next

            If .enable > 0 Then
                stageEnable.Checked = True
            Else
                stageEnable.Checked = False
            End If
            ' Must run before text boxes 2 and 3 are given rampFormat, rampMax and rampMin below.
            setupLabels()
            setupChannelCheck()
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

            ' Engine units are converted to display units: percent for the first two boxes and
            ' volts for the last two.
            rampText(0).myValue = ecuUnitsToPercent(engineData.wheelieControl.percentStart)
            rampText(1).myValue = ecuUnitsToPercent(engineData.wheelieControl.percentEnd)

            rampText(2).myValue = ecuUnitsTowheelie(engineData.wheelieControl.rampStart)
            rampText(3).myValue = ecuUnitsTowheelie(engineData.wheelieControl.rampEnd)

            For ii = 0 To UBound(rampText)
                rampText(ii).Text = Format(rampText(ii).myValue, rampText(ii).myFormat)
            Next
            ' The channel number is used directly as the combo index, so it has to lie within the
            ' list built from wheelieChannelArray.
            channelCombo.SelectedIndex = .channel

            Dim bitMask As Byte
            For ii = 0 To UBound(channelCheck)
                ' 2 ^ ii gives the bit for box ii. For example, channelEnable 12 is 8 + 4 and
                ' checks boxes 3 and 2.
                bitMask = 2 ^ ii
                If (bitMask And .channelEnable) Then
                    channelCheck(ii).Checked = True
                Else
                    channelCheck(ii).Checked = False
                End If
            Next
        End With
        ' Cleared before initGraphData, because ScalePlot calls moveForm, which lays out the
        ' controls only when setupFlag is False.
        setupFlag = False
        initGraphData()
        setupEnables()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Sets the captions, number format and limits of -3000 to 3000 used by the two voltage text
    ''' boxes, and the unit text later shown under the graph by ScalePlot.
    ''' </summary>
    Private Sub setupLabels()
        With engineData.wheelieControl
            Select Case .channel
                Case WHEELIE_CHANNEL_A
                    rampUnits = "Channel A"
                Case WHEELIE_CHANNEL_B
                    rampUnits = "Channel B"
                Case WHEELIE_CHANNEL_C
                    rampUnits = "Channel C"
                Case Else
                    rampUnits = "Not defined"
            End Select

            rampUnits = "volts"
            rampFormat = "F2"
            rampName = ""
            rampMax = 3000
            rampMin = -3000

            rampLabel(2).Text = "Start volts"
            rampLabel(3).Text = "Final volts"
            Debug.Print("setupLabels " & rampLabel(2).Text)
            rampLabel(6).Text = rampUnits
            rampLabel(7).Text = rampUnits
            Me.Refresh()
        End With

    End Sub
    ''' <summary>
    ''' Positions the runtime controls relative to one another, each one placed from the edges of
    ''' controls positioned before it.
    ''' </summary>
    Private Sub moveForm()
        Dim i As Integer

        Dim h As Single = 20

        If setupFlag Then
            Exit Sub
        End If

        stageEnable.Location = New Point(h, 10)

        errorLabel.Location = New Point(stageEnable.Right + 10, 10)

        rampFrame.Location = New Point(stageEnable.Left, stageEnable.Bottom + 10)
        rampFrame.Size = New Point(230, 150)

        ' Half the height difference centres each text box against its label. For example, a 13 px
        ' label and a 20 px box give -3.5, which places the box 3.5 px above the label's top.
        Dim delta As Single =
            (rampLabel(0).Height - rampText(0).Height) / 2

        For i = 0 To 3
            ' Row i sits at y = 20 + i * (box height + 10), so 20 px boxes give rows at 20, 50, 80
            ' and 110.
            rampLabel(i).Location = New Point(10, 20 + i * (rampText(i).Height + 10))
            rampText(i).Location = New Point(100, rampLabel(i).Top + delta)
        Next
        For i = 4 To 7
            rampLabel(i).Location = New Point(rampText(i - 4).Right + 10, rampLabel(i - 4).Top)
        Next

        ResetButton.Location = New Point(stageEnable.Left, rampFrame.Bottom + 15)

        SmoothButton.Location = New Point(ResetButton.Right + 10, ResetButton.Top)

        undoButton.Location = New Point(SmoothButton.Right + 10, ResetButton.Top)

        myFrame.Location = New Point(rampFrame.Right + 10, rampFrame.Top)
        myFrame.Size = New Point(300, 150)

        myLabel(0).Location = New Point(10, 17)

        channelCombo.Location = New Point(myLabel(0).Right + 10, 15)

        myLabel(1).Location = New Point(10, myLabel(0).Bottom + 20)

        channelCheck(0).Location = New Point(10, myLabel(1).Bottom + 10)
        channelCheck(1).Location = New Point(10, channelCheck(0).Bottom + 10)

        channelCheck(3).Location = New Point(channelCheck(0).Right + 10, channelCheck(0).Top)
        channelCheck(4).Location = New Point(channelCheck(3).Left, channelCheck(3).Bottom + 10)

        ' AFR Control goes midway between Output #1 and Output #2, because setupChannelCheck shows
        ' it only when those two are hidden.
        channelCheck(2).Location = New Point(10, (channelCheck(0).Top + channelCheck(1).Top) / 2)

        setupChannelCheck()

    End Sub
    Private Sub setupChannelCheck()
        ' When controllerType is 2, AFR Control replaces Outputs 1 and 2. Outputs 3 and 4 are
        ' never hidden here.
        If engineData.controllerType = 2 Then
            channelCheck(0).Visible = False
            channelCheck(1).Visible = False
            channelCheck(2).Visible = True
        Else
            channelCheck(0).Visible = True
            channelCheck(1).Visible = True
            channelCheck(2).Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Stores the bounds only in the Normal state, so a maximized size never overwrites the restore
    ''' position.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    ''' <summary>
    ''' Raises setupFlag around control creation, so events raised while the controls are built are
    ''' ignored.
    ''' </summary>
    Private Sub frmWheelieControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        setupFlag = True
        setupForm()
        setupTabStops()
        setupFlag = False
    End Sub
    ''' <summary>
    ''' Each point whose pixel position is within 10 px of the mouse on both axes saves an undo
    ''' snapshot, and the highest matching index becomes the dragged point.
    ''' </summary>
    Private Sub frmWheelieControl_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        movePointFlag = False
        ' A disabled curve cannot be picked up or edited.
        If engineData.wheelieControl.enable = 0 Then
            Exit Sub
        End If
        With graphData
            For ii As Integer = 0 To UBound(.xData)
                If Math.Abs(e.X - .xData(ii)) < 10 And Math.Abs(e.Y - .yData(ii)) < 10 Then
                    movePointFlag = True
                    movePointIndex = ii
                    undoSave()
                End If
            Next
        End With
        Me.Refresh()
    End Sub
    Private Sub frmWheelieControl_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove

        If engineData.wheelieControl.enable = 0 Then
            Exit Sub
        End If
        If movePointFlag Then
            With graphData
                Dim ecuVal As Single
                .yData(movePointIndex) = e.Y
                ' Inverts ScalePlot's y mapping: the bottom edge gives yMin and the top edge gives
                ' yMax. For example, with windowTop 240, windowHeight 180, yMin 0, yMax 1000 and
                ' e.Y 330, the result is 90 * 1000 / 180 = 500. It is then clamped to 0 to 1000.
                ecuVal = (.windowTop + .windowHeight - e.Y) * (.yMax - .yMin) / .windowHeight + .yMin
                If ecuVal > 1000 Then
                    ecuVal = 1000
                End If
                If ecuVal < 0 Then
                    ecuVal = 0
                End If
                ' The engine array changes on every move, but com.writeWheelie waits for MouseUp
                ' through newDataFlag, so a drag produces one write.
                engineData.wheelieControl.percentArray(movePointIndex) = ecuVal
                newDataFlag = True

                ' The end points are mirrored into percentStart and percentEnd so the Start and
                ' Final text boxes stay consistent with the curve.
                If movePointIndex = UBound(engineData.wheelieControl.percentArray) Then
                    engineData.wheelieControl.percentEnd = ecuVal
                End If

                If movePointIndex = 0 Then
                    engineData.wheelieControl.percentStart = ecuVal
                End If

                ' Rescales from the engine arrays without calling loadData, so the text boxes are
                ' not rewritten during the drag.
                updateGraphMove()
            End With
        Else
            ' Without a drag, this only tracks which point, if any, the mouse hovers over, for the
            ' info label.
            hoverFlag = False
            With graphData
                For ii As Integer = 0 To UBound(.xData)
                    If Math.Abs(e.X - .xData(ii)) < 10 And Math.Abs(e.Y - .yData(ii)) < 10 Then
                        hoverFlag = True
                        hoverPointIndex = ii
                    End If
                Next
            End With
        End If

        updateInfoLabel(hoverFlag)
    End Sub
    ''' <summary>
    ''' Writes once, and only if a drag changed the data since the last write.
    ''' </summary>
    Private Sub frmWheelieControl_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        If newDataFlag Then
            newDataFlag = False
            com.writeWheelie()
        End If

        movePointFlag = False
        Me.Refresh()
    End Sub
    Private Sub frmWheelieControl_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        If Not setupFlag Then
            DrawGraph(e.Graphics)
        End If
    End Sub
    ''' <summary>
    ''' While setupFlag is True, resizing is ignored, because the runtime controls may not exist
    ''' yet.
    ''' </summary>
    Private Sub frmWheelieControl_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Not setupFlag Then
            ScalePlot()
            Me.Refresh()
        End If
    End Sub
    Private Sub frmWheelieControl_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Reloads the local arrays from the engine data and rescales the pixel positions. Layout is
    ''' suspended around the refresh.
    ''' </summary>
    Private Sub updateGraphMove()
        Me.SuspendLayout()
        With engineData.wheelieControl
            nMax = UBound(.percentArray)
            For i As Integer = 0 To nMax
                myData(i) = .percentArray(i)
                myXdata(i) = .rampArray(i)
            Next
        End With
        initGraphData()
        Me.Refresh()
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Repaints only when the live wheelie value or the y range has changed since the previous
    ''' call, which avoids redrawing on every update.
    ''' </summary>
    Public Sub updateGraph()
        Dim newError As String
        Dim refreshFlag As Boolean

        newError = ""
        If Not newError = "" Then
            errorLabel.Visible = True
            errorLabel.Text = newError
        Else
            errorLabel.Visible = False
            errorLabel.Text = ""
        End If

        refreshFlag = False
        With graphData
            If realTimeData.wheelieVolt.cal <> xCursorOld(0) Or .yMin <> yCursorOld(0) Or .yMax <> yCursorOld(1) Then
                refreshFlag = True
            End If

            xCursorOld(0) = realTimeData.wheelieVolt.cal
            yCursorOld(0) = .yMin
            yCursorOld(1) = .yMax

        End With
        If refreshFlag Then
            Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Draws the filled curve, the grid, the point markers, the info label and the live cursor. It
    ''' returns without drawing when the first point's pixel x is NaN.
    ''' </summary>
    Private Sub DrawGraph(e As Graphics)
        If Single.IsNaN(graphData.xData(0)) Then
            Exit Sub
        End If
        Me.SuspendLayout()

        If Not setupFlag Then
            With graphData
                Dim iGrid As Integer
                Dim radius As Integer
                radius = 7
                Dim s As Integer = UBound(.xData)

                e.Clear(Color.Black)

                ' The path follows the curve, then drops to yGrid(0), the pixel row of yMin at the
                ' plot bottom, and runs back to the first x. Filling it closes the figure and
                ' shades the area under the curve.
                Dim g As Drawing2D.GraphicsPath
                g = New Drawing2D.GraphicsPath

                For iGrid = 0 To s - 1
                    g.AddLine(.xData(iGrid), .yData(iGrid), .xData(iGrid + 1), .yData(iGrid + 1))
                Next
                g.AddLine(.xData(s), .yData(s), .xData(s), .yGrid(0))
                g.AddLine(.xData(s), .yGrid(0), .xData(0), .yGrid(0))
                e.FillPath(plotFillBrush2, g)
                g.Dispose()

                ' A vertical grid line is drawn at every point except the last one. The last point
                ' maps to the right edge, which the border rectangle covers.
                For iGrid = 0 To s - 1
                    e.DrawLine(Me.plotLinePen,
                               .xData(iGrid), .yData(iGrid),
                               .xData(iGrid + 1), .yData(iGrid + 1))
                    e.DrawLine(plotGridPen,
                               .xData(iGrid), .windowTop,
                               .xData(iGrid), .windowTop + .windowHeight)
                Next

                e.DrawRectangle(plotBorderPen, .windowLeft, .windowTop, .windowWidth, .windowHeight)

                For iGrid = 0 To .yGridNum
                    e.DrawLine(plotGridPen,
                             .xData(0), .yGrid(iGrid),
                             .xData(UBound(.xData)), .yGrid(iGrid))
                Next

                ' Markers are drawn after the lines so they sit on top. The radius of 7 gives 14
                ' px circles, inside the 10 px hit tolerance used by the mouse handlers.
                For iGrid = 0 To s
                    e.FillEllipse(plotFillBrush1, .xData(iGrid) - radius, .yData(iGrid) - radius, 2 * radius, 2 * radius)
                    e.DrawEllipse(Pens.Black, .xData(iGrid) - radius, .yData(iGrid) - radius, 2 * radius, 2 * radius)
                Next

                If Me.movePointFlag Then
                    e.FillEllipse(Brushes.Red, .xData(movePointIndex) - radius, .yData(movePointIndex) - radius, 2 * radius, 2 * radius)
                    updateInfoLabel(True)
                Else
                    updateInfoLabel(hoverFlag)
                End If

                ' Both cursor ends use the live value on x and the ends of the y range on y. They
                ' are mapped with the same formulas as ScalePlot, which gives a vertical line over
                ' the full plot height.
                .xCursorRaw(0) = realTimeData.wheelieVolt.raw
                .yCursorRaw(0) = .yMin
                .yCursorRaw(1) = .yMax
                .xCursorRaw(1) = realTimeData.wheelieVolt.raw

                For iGrid = 0 To 1
                    .xCursor(iGrid) = .windowLeft + (.xCursorRaw(iGrid) - .xMin) * .windowWidth / (.xMax - .xMin)
                    .yCursor(iGrid) = .windowTop + .windowHeight - (.windowHeight * (.yCursorRaw(iGrid) - .yMin) / (.yMax - .yMin))
                Next

                Dim redBrush As SolidBrush = New SolidBrush(Color.Red)

                ' The triangle's tip sits on the cursor's top end, and its base lies 8 px higher
                ' and 8 px wide, so it points down onto the plot's top edge.
                Dim pt0 As Point = New Point(.xCursor(1), .yCursor(1))
                Dim pt1 As Point = New Point(.xCursor(1) - 4, .yCursor(1) - 8)
                Dim pt2 As Point = New Point(.xCursor(1) + 4, .yCursor(1) - 8)
                Dim triangle As Point() = New Point() {pt0, pt1, pt2}

                If engineData.wheelieControl.enable > 0 Then
                    e.FillPolygon(redBrush, triangle)
                    e.DrawLine(Me.plotCursorPen, .xCursor(0), .yCursor(0), .xCursor(1), .yCursor(1))
                End If
                redBrush.Dispose()
            End With
        End If
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Shows the hovered or dragged point's ramp voltage and percent above that point. The label is
    ''' centred horizontally, with its bottom 15 px above the point. For example, a point at (300,
    ''' 350) with an 80 by 26 label puts the label at (260, 309).
    ''' </summary>
    Private Sub updateInfoLabel(flag As Boolean)
        Dim mp As Integer
        If movePointFlag Then
            mp = movePointIndex
        Else
            mp = hoverPointIndex
        End If

        infoLabel3.Visible = flag
        Dim stringOut As String
        stringOut = rampName & " " & ecuUnitsToVolts(engineData.wheelieControl.rampArray(mp)).ToString(rampFormat) & vbNewLine
        stringOut = stringOut & " Percent " & ecuUnitsToPercent(engineData.wheelieControl.percentArray(mp)).ToString("F1")

        infoLabel3.Text = stringOut

        infoLabel3.Location = New Point(graphData.xData(mp) - infoLabel3.Width / 2, graphData.yData(mp) - 15 - infoLabel3.Height)
    End Sub
    ''' <summary>
    ''' The x range comes from the first and last ramp values, so rampArray must be ascending for
    ''' the points to run left to right. The y range is fixed at 0 to 100 percent in engine units
    ''' and split into ten equal grid steps. For example, yMin 0 and yMax 1000 would give grid
    ''' values 0, 100 and so on up to 1000.
    ''' </summary>
    Private Sub initGraphData()
        With graphData
            For ii As Integer = 0 To UBound(.xRaw)
                .xRaw(ii) = myXdata(ii)
                .yRaw(ii) = myData(ii)
            Next

            .xMin = .xRaw(0)
            .xMax = .xRaw(UBound(.xRaw))
            .yMin = percentToEcuUnits(0)
            .yMax = percentToEcuUnits(100)


            .yGridNum = 10

            For ii As Integer = 0 To .yGridNum
                .yGridRaw(ii) = .yMin + (.yMax - .yMin) / .yGridNum * ii
            Next
            Me.ScalePlot()
        End With
    End Sub
    ''' <summary>
    ''' Lays out the panels: a 230 px top band for the controls, then 50 px left and 30 px right
    ''' side panels of 200 px that bound the plot, and a bottom band of at least 50 px. The plot
    ''' sits 10 px inside the gap. At 590 by 465 this gives windowLeft 60, windowTop 240,
    ''' windowWidth 490 and windowHeight 180.
    ''' </summary>
    Private Sub ScalePlot()
        topPanel.Location = New Point(0, 0)
        topPanel.Size = New System.Drawing.Point(ClientSize.Width, 230)

        Dim linePos As Single

        Dim leftSize As Single = 200
        leftPanel.Location = New Point(0, topPanel.Bottom)
        leftPanel.Size = New System.Drawing.Point(50, leftSize)
        rightPanel.Location = New Point(ClientSize.Width - 30, topPanel.Bottom)
        rightPanel.Size = New System.Drawing.Point(30, leftSize)


        Dim bottomSize As Single
        bottomSize = ClientSize.Height - leftPanel.Bottom
        If bottomSize < 50 Then
            bottomSize = 50
        End If

        bottomPanel.Location = New Point(0, leftPanel.Bottom)
        bottomPanel.Size = New System.Drawing.Point(ClientSize.Width, bottomSize)

        bottomLabel1.Text = rampName & " " & rampUnits
        linePos = leftPanel.Right + ((rightPanel.Left - leftPanel.Right) / 2 - bottomLabel1.Width / 2)
        bottomLabel1.Location = New Point(linePos, 10)

        linePos = ecuUnitsToVolts(engineData.wheelieControl.rampStart)
        bottomLabel2.Text = linePos.ToString(rampFormat)
        linePos = ecuUnitsToVolts(engineData.wheelieControl.rampEnd)
        bottomLabel3.Text = linePos.ToString(rampFormat)

        bottomLabel2.Location = New Point(leftPanel.Right, 10)
        bottomLabel3.Location = New Point(rightPanel.Left - bottomLabel3.Width, 10)

        leftLabel1.Text = "100.0"
        leftLabel2.Text = "0.0"

        leftLabel1.Location = New Point(leftPanel.Right - leftLabel1.Width, 5)

        leftLabel2.Location = New Point(leftPanel.Right - leftLabel2.Width, leftPanel.Height - leftLabel2.Height - 5)

        moveForm()

        With graphData
            .windowTop = topPanel.Bottom + 10
            .windowLeft = leftPanel.Right + 10
            .windowHeight = leftPanel.Height - 20
            .windowWidth = rightPanel.Left - leftPanel.Right - 20

            ' Widening an empty range by one unit keeps the scaling divisions below from dividing
            ' by zero.
            If .xMax = .xMin Then
                .xMax = .xMax + 1
            End If
            If .yMax = .yMin Then
                .yMax = .yMax + 1
            End If
            Dim s As Integer = UBound(.xRaw)

            For ii As Integer = 0 To s
                ' Linear mapping from engine units to pixels, with y flipped so that larger values
                ' are higher. For example, with xMin 100, xMax 600, windowLeft 60 and windowWidth
                ' 490, an xRaw of 350 maps to 60 + 250 * 490 / 500 = 305.
                .xData(ii) = .windowLeft + (.xRaw(ii) - .xMin) * .windowWidth / (.xMax - .xMin)
                .yData(ii) = .windowTop + .windowHeight - (.windowHeight * (.yRaw(ii) - .yMin) / (.yMax - .yMin))
            Next
            For ii As Integer = 0 To .yGridNum
                .yGrid(ii) = .windowTop + .windowHeight - (.windowHeight * (.yGridRaw(ii) - .yMin) / (.yMax - .yMin))
            Next

        End With
    End Sub
    ''' <summary>
    ''' Draws the y-axis caption rotated to read upward, centred vertically. Because the text runs
    ''' upward from its origin, strY starts half the text width below the middle. leftPanel.Right
    ''' equals the panel width here, because ScalePlot places the panel at x 0.
    ''' </summary>
    Private Sub leftPanel_Paint(sender As Object, e As PaintEventArgs) Handles leftPanel.Paint
        Dim mySize As SizeF
        Dim strX As Single
        Dim strY As Single

        Dim s As String = "Percent (%)"

        mySize = e.Graphics.MeasureString(s, Me.Font)
        strX = Me.leftPanel.Right - mySize.Height - 20
        If strX < 0 Then
            strX = 0
        End If
        strY = Me.leftPanel.Height / 2 + mySize.Width / 2

        e.Graphics.TranslateTransform(strX, strY)
        e.Graphics.RotateTransform(-90)
        e.Graphics.DrawString(s, Me.Font, Brushes.Black, 0, 0)

        ' The transforms are undone in reverse order, so any later drawing on this Graphics uses
        ' unrotated coordinates.
        e.Graphics.RotateTransform(90)
        e.Graphics.TranslateTransform(-strX, -strY)

    End Sub
    ''' <summary>
    ''' Writes and updates the enable states only when the checked state differs from the stored
    ''' enable value.
    ''' </summary>
    Private Sub stageEnable_CheckedChanged(sender As Object, e As EventArgs) Handles stageEnable.CheckedChanged
        If setupFlag Then
            Exit Sub
        End If
        Dim val As Byte
        If stageEnable.Checked Then
            val = 1
        Else
            val = 0
        End If
        If val <> engineData.wheelieControl.enable Then
            engineData.wheelieControl.enable = val
            com.writeWheelie()
            setupEnables()
        End If

    End Sub
    ''' <summary>
    ''' The curve editing controls follow the enable value. frmData is rebuilt as well when it is
    ''' visible.
    ''' </summary>
    Public Sub setupEnables()
        Dim enableFlag As Boolean

        If engineData.wheelieControl.enable = 0 Then
            enableFlag = False
        Else
            enableFlag = True
        End If

        rampFrame.Enabled = enableFlag
        SmoothButton.Enabled = enableFlag
        ResetButton.Enabled = enableFlag

        myFrame.Enabled = enableFlag

        If frmData.Visible Then
            frmData.setupForm()
            frmData.updateDigital()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds rampArray with a whole-number step of at least 1, then moves rampEnd onto the last
    ''' point. For example, start 100, end 600 and 10 intervals give a step of 50 and points 100 to
    ''' 600. With an end of 605, 50.5 rounds to 50, so rampEnd becomes 600. An end below the start
    ''' gives a step of 1, so rampEnd becomes start + 10.
    ''' </summary>
    Private Sub computeRamp()

        Dim maxCount As Integer
        maxCount = UBound(engineData.wheelieControl.rampArray)

        Dim wholeStep As Short
        Dim rampDelta As Single
        rampDelta = (engineData.wheelieControl.rampEnd - engineData.wheelieControl.rampStart) / maxCount
        wholeStep = CShort(rampDelta)
        If wholeStep < 1 Then
            wholeStep = 1
        End If
        For i As Integer = 0 To maxCount
            rampDelta = wholeStep * i
            engineData.wheelieControl.rampArray(i) = engineData.wheelieControl.rampStart + CShort(rampDelta)
        Next
        engineData.wheelieControl.rampEnd = engineData.wheelieControl.rampArray(UBound(engineData.wheelieControl.rampArray))
    End Sub

    ''' <summary>
    ''' Replaces the curve with a straight line from percentStart to percentEnd, after saving an
    ''' undo snapshot. For example, 0 to 1000 over 10 intervals sets each point 100 higher than the
    ''' one before.
    ''' </summary>
    Private Sub ResetButton_Click(sender As Object, e As EventArgs) Handles ResetButton.Click

        Dim maxCount As Integer
        Dim ds As Single

        undoSave()
        With engineData.wheelieControl
            maxCount = UBound(.percentArray)
            For i As Integer = 0 To maxCount
                ds = (.percentEnd - .percentStart) / maxCount * i
                .percentArray(i) = .percentStart + (ds)
            Next
        End With
        loadData()
        com.writeWheelie()
    End Sub
    Private Sub rampTextLostFocus(sender As Object, e As EventArgs)
        Dim ii As Integer
        Dim flag As Boolean
        Dim value As Short

        ' The Tag set in setupForm picks the field: 0 and 1 are the percent end points, 2 and 3
        ' the ramp voltages.
        ii = CInt(CType(sender, MyTextBox).Tag)
        Dim fValue As Single = CType(sender, MyTextBox).myValue
        If setupFlag Then
            Exit Sub
        End If
        flag = False

        With engineData.wheelieControl
            Select Case ii
                Case 0
                    value = percentToEcuUnits(fValue)
                    If .percentStart <> value Then
                        .percentStart = value
                        ' Keeps the curve's end point equal to the new start value.
                        .percentArray(0) = value
                        flag = True
                    End If
                Case 1
                    value = percentToEcuUnits(fValue)
                    If .percentEnd <> value Then
                        .percentEnd = value
                        .percentArray(UBound(.percentArray)) = value
                        flag = True
                    End If
                Case 2
                    value = wheelieToEcuUnits(fValue)
                    If .rampStart <> value Then
                        .rampStart = value
                        ' A new voltage end point redistributes every ramp point, and computeRamp
                        ' may adjust rampEnd.
                        computeRamp()
                        flag = True
                    End If
                Case 3
                    value = wheelieToEcuUnits(fValue)
                    If .rampEnd <> value Then
                        .rampEnd = value
                        computeRamp()
                        flag = True
                    End If
            End Select
            ' Writes only on a real change. loadData then reformats every box, which shows any
            ' rampEnd adjusted by computeRamp.
            If flag Then
                loadData()
                com.writeWheelie()
            End If
        End With

    End Sub

    ''' <summary>
    ''' Smooths each inner point with weights 1, 3 and 1 over 5, reading from a copy so that every
    ''' point uses its neighbours' original values. For example, 100, 200 and 600 give a new middle
    ''' value of (100 + 600 + 600) / 5 = 260. The end points are unchanged, so percentStart and
    ''' percentEnd still match the curve.
    ''' </summary>
    Private Sub SmoothButton_Click(sender As Object, e As EventArgs) Handles SmoothButton.Click

        Dim ii As Integer
        ii = UBound(engineData.wheelieControl.percentArray)
        Dim pTemp(ii) As Short
        undoSave()

        For ii = 0 To UBound(engineData.wheelieControl.percentArray)
            pTemp(ii) = engineData.wheelieControl.percentArray(ii)
        Next
        For ii = 1 To UBound(engineData.wheelieControl.percentArray) - 1
            engineData.wheelieControl.percentArray(ii) = CShort((pTemp(ii - 1) + 3 * pTemp(ii) + pTemp(ii + 1)) / 5)
        Next
        loadData()
        ' The button stays disabled until Timer1 fires one second later, so a quick series of
        ' clicks cannot smooth and write the curve several times. Set after loadData, whose
        ' setupEnables enables it.
        SmoothButton.Enabled = False
        com.writeWheelie()
        Timer1.Interval = 1000
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' One-shot tick: it stops itself and re-enables Smooth.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        SmoothButton.Enabled = True
    End Sub
    ''' <summary>
    ''' Sets the ramp ends from pressures 10 and 20 via pressureToEcuUnits, rebuilds the ramp points
    ''' and clears the undo history.
    ''' </summary>
    Private Sub setDefaultsDELME()
        With engineData.wheelieControl
            .rampStart = pressureToEcuUnits(10, engineData.mapType, engineData.mapUnitsType, False)
            .rampEnd = pressureToEcuUnits(20, engineData.mapType, engineData.mapUnitsType, False)
            computeRamp()
        End With
        undoClear()
    End Sub
    Private Sub undoButton_Click(sender As Object, e As EventArgs) Handles undoButton.Click
        undo()
    End Sub
    ''' <summary>
    ''' Marks every slot empty. undoCounter 0 means the next save goes to slot 0.
    ''' </summary>
    Private Sub undoClear()
        undoCounter = 0
        For ii As Integer = 0 To UBound(undoFlag)
            undoFlag(ii) = False
        Next
        undoButton.Enabled = False
    End Sub
    ''' <summary>
    ''' Eleven slots form a ring. undoCounter points at the next slot to fill, and after slot 10 it
    ''' wraps to 0, so a twelfth save overwrites the oldest snapshot.
    ''' </summary>
    Private Sub undoSave()
        undoButton.Enabled = True
        With engineData.wheelieControl
            undoFlag(undoCounter) = True ' indicates an entry at this index
            For ii As Integer = 0 To UBound(.percentArray)
                undoArray(ii, undoCounter) = .percentArray(ii)
            Next
            undoCounter += 1		' increment the counter (circular buffer)
            If undoCounter > UBound(undoFlag) Then
                undoCounter = 0
            End If
        End With
    End Sub
    ''' <summary>
    ''' Steps back one slot, wrapping from 0 to 10, and restores that snapshot if it is marked.
    ''' Clearing its flag means each snapshot is restored only once. For example, after three saves
    ''' the counter is 3, so undo restores slot 2 and leaves the counter at 2.
    ''' </summary>
    Private Sub undo()
        With engineData.wheelieControl
            If undoCounter = 0 Then		' decrement the counter
                undoCounter = CShort(UBound(undoFlag))
            Else
                undoCounter -= 1
            End If
            If undoFlag(undoCounter) Then
                undoFlag(undoCounter) = False   ' clear this flag (for last compare)
                For ii As Integer = 0 To UBound(.percentArray)
                    .percentArray(ii) = undoArray(ii, undoCounter)
                Next
            End If
            ' The end points are resynced from the restored curve, so the Start and Final boxes
            ' match it after loadData.
            .percentStart = .percentArray(0)
            .percentEnd = .percentArray(UBound(.percentArray))

            loadData()
            com.writeWheelie()
            Me.Refresh()

        End With
    End Sub
    ''' <summary>
    ''' Writes only when the selection differs from the stored channel. The setupFlag check ignores
    ''' the SelectedIndex change made by loadData.
    ''' </summary>
    Private Sub channelComboSelectedIndexChanged(sender As Object, e As EventArgs)
        If setupFlag Then
            Exit Sub
        End If
        Dim i As Integer
        i = channelCombo.SelectedIndex
        With engineData.wheelieControl
            If .channel <> i Then
                .channel = i
                com.writeWheelie()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Rebuilds the whole mask from the visible checked boxes, so outputs hidden by
    ''' setupChannelCheck are always cleared. For example, boxes 2 and 4 checked gives 4 + 16 = 20.
    ''' </summary>
    Private Sub channelCheck_CheckedChanged(sender As Object, e As EventArgs)
        Dim i As Integer
        i = CInt(CType(sender, CheckBox).Tag)
        Dim channelMask As Byte = 0
        Dim b As Byte = 0

        If setupFlag Then
            Exit Sub
        End If

        For ii As Integer = 0 To UBound(channelCheck)
            If channelCheck(ii).Checked And channelCheck(ii).Visible Then
                b = (2 ^ ii)
                channelMask += b
            End If
        Next

        If channelMask <> engineData.wheelieControl.channelEnable Then
            engineData.wheelieControl.channelEnable = channelMask
            com.writeWheelie()
        End If
    End Sub
    ''' <summary>
    ''' The wheelie sensor value is handled in volts, so these wrappers pass through to the voltage
    ''' conversions.
    ''' </summary>
    Private Function wheelieToEcuUnits(x As Single) As Short
        Return voltsToEcuUnits(x)
    End Function
    Private Function ecuUnitsTowheelie(x As Short) As Single
        Return ecuUnitsToVolts(x)
    End Function
End Class
