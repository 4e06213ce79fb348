''' <summary>
''' Edits a water/methanol injection curve, held in frmGlobal.engineData.waterMethControl as a
''' percent value at each of a series of MAP pressure points. loadData copies the shared arrays into
''' local buffers and fills the text boxes. initGraphData and ScalePlot then turn those values into
''' pixel positions, which DrawGraph paints and the mouse handlers hit-test. Edits come from
''' dragging points, the four text boxes, Reset, Smooth and Undo. Each edit writes into the shared
''' structure, reloads the form from it and calls writeWaterMeth. setupFlag stays set until Load has
''' built the runtime-created labels and text boxes, and while it is set the paint, layout and edit
''' handlers do nothing.
''' </summary>
Public Class frmWaterMethControl

    '-------------- setup data for 2D graph -----------------
    Structure Graph2DType
        Dim xGridNum As Integer
        ''' <summary>
        ''' Raw arrays hold ECU-unit values; the matching arrays without Raw hold the pixel
        ''' positions that ScalePlot or DrawGraph compute from them.
        ''' </summary>
        Dim xGridRaw() As Single
        Dim xGrid() As Single
        Dim yGridNum As Integer
        Dim yGridRaw() As Single
        Dim yGrid() As Single
        ''' <summary>
        ''' The two cursor entries are the bottom (index 0, yMin) and top (index 1, yMax) of the
        ''' vertical line drawn at the live MAP value.
        ''' </summary>
        Dim xCursorRaw() As Single
        Dim yCursorRaw() As Single
        Dim xCursor() As Single
        Dim yCursor() As Single
        ''' <summary>
        ''' xRaw/yRaw are the ramp and percent values copied from myXdata/myData; xData/yData are
        ''' their pixel positions, used for drawing and for the 10-pixel mouse hit test.
        ''' </summary>
        Dim xRaw() As Single
        Dim yRaw() As Single
        Dim xData() As Single
        Dim yData() As Single
        ''' <summary>
        ''' x range runs from the first to the last ramp value; y range is 0% to 100% converted to
        ''' ECU units by initGraphData.
        ''' </summary>
        Dim xMin As Single
        Dim xMax As Single
        Dim yMin As Single
        Dim yMax As Single
        ''' <summary>
        ''' Plot rectangle in form client pixels, recomputed by ScalePlot from the panel layout.
        ''' </summary>
        Dim windowLeft As Integer
        Dim windowTop As Integer
        Dim windowHeight As Integer
        Dim windowWidth As Integer
    End Structure
    Dim graphData As Graph2DType
    '--------graph plot stuff ----------------------
    Dim plotLinePen As New Pen(Color.Yellow, 1)
    Dim plotBorderPen As New Pen(Color.White, 0.1) ' plot window boarder color
    Dim plotGridPen As New Pen(Color.White, 0.1) ' plot window grid color
    Dim plotCursorPen As New Pen(Color.Red, 0.1) ' plot window cursor color
    Dim plotFillBrush1 As New SolidBrush(Color.Yellow) ' plot fill color 1
    Dim plotFillBrush2 As New SolidBrush(Color.Aquamarine) ' plot fill color 2
    Dim nMax As Integer
    ''' <summary>
    ''' Local copies of percentArray and rampArray filled by loadData over indexes 0 to nMax; both
    ''' arrays have indexes 0 to 50.
    ''' </summary>
    Dim myData(50) As Single
    Dim myXdata(50) As Single

    ''' <summary>
    ''' Index into frmGlobal.saveWindow; the Activated handler also writes 10 to windowWithFocus.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' Cleared at the end of Load; before that Paint, Resize, moveForm, CheckedChanged and the text
    ''' box handler return at once because rampLabel and rampText are still empty.
    ''' </summary>
    Dim setupFlag As Boolean = True
    ''' <summary>
    ''' movePointFlag/movePointIndex track the point being dragged; hoverFlag/hoverPointIndex the
    ''' point under the pointer, and updateInfoLabel uses whichever applies.
    ''' </summary>
    Dim movePointFlag As Boolean
    Dim movePointIndex As Integer
    Dim hoverFlag As Boolean
    Dim hoverPointIndex As Integer
    '
    Dim rampText(3) As MyTextBox
    Dim rampLabel(7) As Label
    ''' <summary>
    ''' Set by setupLabels from the MAP units type and used for the pressure boxes, axis labels and
    ''' info label.
    ''' </summary>
    Dim rampUnits As String
    Dim rampFormat As String
    Dim rampName As String
    Dim rampMax As Single
    Dim rampMin As Single
    '
    Dim undoCounter As Int16
    Dim undoArray(20, 10) As Int16
    Dim undoFlag(10) As Boolean
    ''' <summary>
    ''' Set during a drag so MouseUp writes to the ECU once per drag instead of on every move.
    ''' </summary>
    Dim newDataFlag As Boolean

    Dim okToUseThisStageFlag As Boolean

    ''' <summary>
    ''' Last live MAP value and y range seen by updateGraph, kept so it repaints only when one of
    ''' them changes.
    ''' </summary>
    Dim xCursorOld(1) As Single
    Dim yCursorOld(1) As Single

    Public Sub New()

        InitializeComponent()
        errorLabel.Text = ""
        '
        ' can use this code with most cases
        '
        windowNumber = 10
        Me.Text = "Water Meth Control"
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.DoubleBuffered = True
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        ' leave these array size adjustments as is
        Dim size As Byte = UBound(frmGlobal.engineData.waterMethControl.percentArray)
        size = 10
        With graphData
            ReDim .xData(size) : ReDim .yData(size)
            ReDim .xRaw(size) : ReDim .yRaw(size)
            ReDim .xGrid(size) : ReDim .xGridRaw(size)
            ReDim .yGrid(size) : ReDim .yGridRaw(size)
            ReDim .xCursor(1) : ReDim .xCursorRaw(1)
            ReDim .yCursor(1) : ReDim .yCursorRaw(1)
        End With
        ' special cases
        rampFrame.Text = "MAP based Control  "
        ' Runs after InitializeComponent because it disables undoButton.
        undoClear()

    End Sub


    Private Sub frmWaterMethControl_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Records this window's number as the focused one; Deactivate clears it to 0.
        frmGlobal.windowWithFocus = 10
    End Sub

    Private Sub frmWaterMethControl_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmWaterMethControl_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a user close marks the window as not open; the window state is stored for every
        ' close reason.
        If (e.CloseReason = CloseReason.UserClosing) Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState

        ' With overrideDisposeFlag set the close is cancelled and the form is only hidden, so the
        ' instance and its runtime controls stay in place.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' Restores the saved position only in Normal state and uses a fixed 590x465 client size.
    ''' Making the form visible for the first time raises Load, which builds rampText before
    ''' loadData fills it; moveForm then lays the controls out.
    ''' </summary>
    Sub setupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(590, 465)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True
        loadData()
        moveForm()
    End Sub

    ''' <summary>
    ''' Creates the eight labels and four text boxes inside rampFrame and hooks LostFocus. Only the
    ''' two percent boxes get their limits here (0 to 100, one decimal); the pressure boxes get
    ''' theirs in loadData because they depend on the units.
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
        ' Labels 2, 3, 6 and 7 are set in setupLabels because they depend on the MAP units.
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
    ''' Rebuilds the whole form from the shared structure and is called after every edit, so the
    ''' display always follows the stored values. Setting stageEnable.Checked raises CheckedChanged,
    ''' which returns without writing because enable already matches the box.
    ''' </summary>
    Sub loadData()
        With frmGlobal.engineData.waterMethControl
            Me.nMax = UBound(.percentArray)
            For i As Integer = 0 To nMax
                myData(i) = .percentArray(i)
                myXdata(i) = .rampArray(i)
            Next

            If .enable > 0 Then
                stageEnable.Checked = True
            Else
                stageEnable.Checked = False
            End If

            ' set ramp units and limits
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
            ' load values into text boxes
            rampText(0).myValue = ecuUnitsToPercent(frmGlobal.engineData.waterMethControl.percentStart)
            rampText(1).myValue = ecuUnitsToPercent(frmGlobal.engineData.waterMethControl.percentEnd)
            rampText(2).myValue = ecuUnitsToRamp(frmGlobal.engineData.waterMethControl.rampStart)
            rampText(3).myValue = ecuUnitsToRamp(frmGlobal.engineData.waterMethControl.rampEnd)

            ' Shows each value in its box's format; with "F1", 12.34 is displayed as "12.3".
            For i As Integer = 0 To UBound(rampText)
                rampText(i).Text = Format(rampText(i).myValue, rampText(i).myFormat)
            Next

            initGraphData()
            setupEnables()
            Me.Refresh()
        End With
    End Sub


    ''' <summary>
    ''' kPa is shown with one decimal and psi with two; any other units type leaves rampUnits and
    ''' rampFormat as they were. The pressure boxes accept -3000 to 3000.
    ''' </summary>
    Private Sub setupLabels()
        Dim name As String
        With frmGlobal.engineData.waterMethControl
            Select Case frmGlobal.engineData.mapUnitsType
                Case pressureTypes.kPa
                    rampUnits = "kPa"
                    rampFormat = "F1"
                Case pressureTypes.psi
                    rampUnits = "psi"
                    rampFormat = "F2"
                Case Else
                    name = "unknown"
            End Select
            rampName = "Pressure "
            rampMax = 3000
            rampMin = -3000
            rampLabel(2).Text = "Start Pressure"
            rampLabel(3).Text = "Final Pressure"

            rampLabel(6).Text = rampUnits
            rampLabel(7).Text = rampUnits
            Me.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Lays out the checkbox, error label, ramp frame and buttons. It returns while setupFlag is
    ''' set because the runtime labels do not exist yet.
    ''' </summary>
    Private Sub moveForm()

        ' MAP
        If setupFlag Then Exit Sub
        stageEnable.Location = New Point(20, 10)
        errorLabel.Location = New Point(stageEnable.Right + 10, 10)
        rampFrame.Location = New Point(stageEnable.Left, stageEnable.Bottom + 10)
        rampFrame.Size = New Point(200, 150)

        ' Half the height difference, so each text box is vertically centred on its caption.
        Dim delta As Single = (rampLabel(0).Height - rampText(0).Height) / 2
        For i As Integer = 0 To 3
            ' Rows are spaced by one text box height plus 10 pixels, starting 20 pixels into the
            ' frame.
            rampLabel(i).Location = New Point(10, 20 + i * (rampText(i).Height + 10))
            rampText(i).Location = New Point(100, rampLabel(i).Top + delta)
        Next
        For i As Integer = 4 To 7
            ' Units labels 4 to 7 sit 10 pixels right of text boxes 0 to 3, on the same line as
            ' their captions.
            rampLabel(i).Location = New Point(rampText(i - 4).Right + 10, rampLabel(i - 4).Top)
        Next

        ResetButton.Location = New Point(stageEnable.Left, rampFrame.Bottom + 15)
        SmoothButton.Location = New Point(ResetButton.Right + 10, ResetButton.Top)
        undoButton.Location = New Point(SmoothButton.Right + 10, ResetButton.Top)

    End Sub

    ''' <summary>
    ''' Bounds are stored only in Normal state, so minimised or maximised sizes are never saved.
    ''' </summary>
    Sub SaveFormPosition()
        If (Me.WindowState = FormWindowState.Normal) Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ' **************************************************************
    ' routines for the graphic plots
    ' **************************************************************

    Private Sub frmWaterMethControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' setupFlag brackets the control creation so Resize or Paint events raised meanwhile are
        ' ignored.
        setupFlag = True
        setupForm()
        setupTabStops()
        setupFlag = False
    End Sub
    Private Sub frmWaterMethControl_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        movePointFlag = False
        ' Dragging is refused while the stage is disabled.
        If frmGlobal.engineData.waterMethControl.enable = 0 Then Exit Sub
        With graphData
            For i As Integer = 0 To UBound(.xData)
                ' A point is hit when the pointer is within 10 pixels of it on both axes. The loop
                ' does not stop at a hit, so the last matching point is dragged, and each matching
                ' point saves an undo snapshot.
                If (Math.Abs(e.X - .xData(i)) < 10 And (Math.Abs(e.Y - .yData(i))) < 10) Then
                    movePointFlag = True
                    movePointIndex = i
                    undoSave()
                End If
            Next
        End With
        Me.Refresh()
    End Sub
    Private Sub frmWaterMethControl_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
        If frmGlobal.engineData.waterMethControl.enable = 0 Then Exit Sub
        If movePointFlag Then
            Dim ecuVal As Single
            With graphData
                ' The dragged point follows the pointer at once; loadData below recomputes it from
                ' the stored value.
                .yData(movePointIndex) = e.Y
                ' Inverse of ScalePlot's y mapping. With windowTop 240 and windowHeight 180, if
                ' yMin were 0 and yMax 1000, a pointer at y 330 gives (420 - 330) * 1000 / 180 =
                ' 500.
                ecuVal = (.windowTop + .windowHeight - e.Y) * (.yMax - .yMin) / .windowHeight + .yMin
                'limit T to float value 0 to 1000
                If ecuVal > 1000 Then ecuVal = 1000
                If ecuVal < 0 Then ecuVal = 0
                frmGlobal.engineData.waterMethControl.percentArray(movePointIndex) = ecuVal
                newDataFlag = True
                'adjust to and froms
                If movePointIndex = UBound(frmGlobal.engineData.waterMethControl.percentArray) Then
                    frmGlobal.engineData.waterMethControl.percentEnd = ecuVal
                End If
                If movePointIndex = 0 Then
                    frmGlobal.engineData.waterMethControl.percentStart = ecuVal
                End If
                loadData()
            End With
        Else
            ' Without a drag, finds the point under the pointer, using the same 10-pixel test as
            ' MouseDown.
            hoverFlag = False
            With graphData
                For i As Integer = 0 To UBound(.xData)
                    If (Math.Abs(e.X - .xData(i)) < 10 And (Math.Abs(e.Y - .yData(i))) < 10) Then
                        hoverFlag = True
                        hoverPointIndex = i
                    End If
                Next
            End With
        End If
        updateInfoLabel(hoverFlag)
    End Sub

    Private Sub frmWaterMethControl_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
        ' Writes once at the end of a drag that changed data; a click without movement writes
        ' nothing.
        If newDataFlag Then
            newDataFlag = False
            writeWaterMeth()
        End If
        movePointFlag = False
        Me.Refresh()
    End Sub

    Private Sub frmWaterMethControl_Paint(sender As Object, e As PaintEventArgs) Handles MyBase.Paint
        If setupFlag Then Exit Sub
        DrawGraph(e.Graphics)
    End Sub

    Private Sub frmWaterMethControl_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        If setupFlag Then Exit Sub
        ' Pixel positions depend on the client size, so they are recomputed before repainting.
        ScalePlot()
        Me.Refresh()
    End Sub

    Private Sub frmWaterMethControl_ResizeEnd(sender As Object, e As EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Public Sub updateGraph()
        Dim x1 As Single
        Dim updateFlag As Boolean
        Dim msg As String = ""
        ' The error label is shown while MAP is not enabled and is hidden otherwise.
        If (frmGlobal.engineData.mapEnable = 0) Then
            msg = "MAP must be defined for Water/Meth to work."
        End If
        If msg <> "" Then
            errorLabel.Visible = True
            errorLabel.Text = msg
        Else
            errorLabel.Visible = False
            errorLabel.Text = ""
        End If
        With graphData
            ' Repaints only when the live MAP value (cal times 100) or the y range has changed
            ' since the last call; the stored copies are updated every time.
            x1 = frmGlobal.realTimeData.map.cal * 100
            updateFlag = False
            If x1 <> xCursorOld(0) Then updateFlag = True
            If .yMin <> yCursorOld(0) Then updateFlag = True
            If .yMax <> yCursorOld(1) Then updateFlag = True
            xCursorOld(0) = x1
            yCursorOld(0) = .yMin
            yCursorOld(1) = .yMax
            If updateFlag Then Me.Refresh()
        End With
    End Sub

    Private Sub DrawGraph(ByVal e As Graphics)
        ' NaN in the first pixel position means no valid scaling has been made yet, so nothing is
        ' drawn.
        If Single.IsNaN(graphData.xData(0)) Then Exit Sub
        Me.SuspendLayout()
        If Not setupFlag Then
            Dim i As Integer
            With graphData
                Dim radius As Integer = 7
                Dim n As Integer = UBound(.xData)

                e.Clear(Color.Black)

                ' The fill area runs along the curve, down from the last point to the 0% grid line
                ' yGrid(0), and back left. FillPath closes the figure back to the first point,
                ' which fills the area under the curve.
                Dim path As New Drawing2D.GraphicsPath
                For i = 0 To n - 1
                    path.AddLine(.xData(i), .yData(i), .xData(i + 1), .yData(i + 1))
                Next i
                path.AddLine(.xData(n), .yData(n), .xData(n), .yGrid(0)) ' end of line
                path.AddLine(.xData(n), .yGrid(0), .xData(0), .yGrid(0)) ' bottom
                e.FillPath(plotFillBrush2, path)
                path.Dispose()

                For i = 0 To n - 1
                    e.DrawLine(plotLinePen, .xData(i), .yData(i), .xData(i + 1), .yData(i + 1))
                    ' A vertical grid line is drawn at each point but the last. The last point
                    ' lies at windowLeft + windowWidth, where the border rectangle already draws
                    ' one.
                    e.DrawLine(plotGridPen, .xData(i), .windowTop, .xData(i), .windowTop + .windowHeight)
                Next
                e.DrawRectangle(plotBorderPen, .windowLeft, .windowTop, .windowWidth, .windowHeight)

                ' Eleven horizontal grid lines at the 0% to 100% levels, spanning from the first
                ' to the last point.
                For i = 0 To .yGridNum
                    e.DrawLine(plotGridPen, .xData(0), .yGrid(i), .xData(UBound(.xData)), .yGrid(i))
                Next
                ' draw points
                For i = 0 To n
                    e.FillEllipse(plotFillBrush1, .xData(i) - radius, .yData(i) - radius, 2 * radius, 2 * radius)
                    e.DrawEllipse(Pens.Black, .xData(i) - radius, .yData(i) - radius, 2 * radius, 2 * radius)
                Next
                If movePointFlag Then
                    ' The dragged point is redrawn in red over its yellow marker.
                    e.FillEllipse(Brushes.Red, .xData(movePointIndex) - radius, .yData(movePointIndex) - radius, 2 * radius, 2 * radius)
                    updateInfoLabel(True)
                Else
                    updateInfoLabel(hoverFlag)
                End If

                ' set up cursors
                If .xMax = .xMin Then .xMax += 1
                If .yMax = .yMin Then .yMax += 1
                .xCursorRaw(0) = frmGlobal.realTimeData.map.raw
                .yCursorRaw(0) = .yMin
                .yCursorRaw(1) = .yMax
                .xCursorRaw(1) = frmGlobal.realTimeData.map.raw
                For i = 0 To 1
                    ' The cursor x uses map.raw with the same mapping as the points; its y runs
                    ' from yMin to yMax, so the line spans the whole plot height.
                    .xCursor(i) = .windowLeft + (.xCursorRaw(i) - .xMin) * .windowWidth / (.xMax - .xMin)
                    .yCursor(i) = .windowTop + .windowHeight - ((.windowHeight * (.yCursorRaw(i) - .yMin)) / (.yMax - .yMin))
                Next
                Dim myBrush As New SolidBrush(Color.Red)
                ' Triangle with its tip at the top of the cursor line and its base 8 pixels above,
                ' pointing down at the plot; it and the line are drawn only when the stage is
                ' enabled.
                Dim myPoint1 As Point = New Point(.xCursor(1), .yCursor(1))
                Dim myPoint2 As Point = New Point(.xCursor(1) - 4, .yCursor(1) - 8)
                Dim myPoint3 As Point = New Point(.xCursor(1) + 4, .yCursor(1) - 8)
                Dim myArray() As Point = {myPoint1, myPoint2, myPoint3}
                If frmGlobal.engineData.waterMethControl.enable > 0 Then
                    e.FillPolygon(myBrush, myArray)
                    e.DrawLine(plotCursorPen, .xCursor(0), .yCursor(0), .xCursor(1), .yCursor(1))
                End If
                myBrush.Dispose()
            End With
        End If
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Shows the pressure and percent of the dragged point, or else the hovered one, read from the
    ''' shared arrays. The label is centred horizontally on the point and placed 15 pixels above it.
    ''' </summary>
    Private Sub updateInfoLabel(ByVal flag As Boolean)
        Dim index As Integer
        If movePointFlag Then
            index = movePointIndex
        Else
            index = hoverPointIndex
        End If
        '
        infoLabel3.Visible = flag
        Dim msg As String = rampName & " " & ecuUnitsToRamp(frmGlobal.engineData.waterMethControl.rampArray(index)).ToString(rampFormat) & vbCrLf
        msg &= " Percent " & ecuUnitsToPercent(frmGlobal.engineData.waterMethControl.percentArray(index)).ToString("F1")
        infoLabel3.Text = msg
        infoLabel3.Location = New Point(graphData.xData(index) - infoLabel3.Width / 2, graphData.yData(index) - 15 - infoLabel3.Height)

    End Sub


    ''' <summary>
    ''' Copies the 11 points used by the graph and sets the axis ranges. The x range assumes
    ''' rampArray ascends, which computeRamp ensures. The y grid levels are even steps of one tenth
    ''' of the range.
    ''' </summary>
    Private Sub initGraphData()
        With graphData
            For i As Integer = 0 To UBound(.xRaw)
                .xRaw(i) = myXdata(i)
                .yRaw(i) = myData(i)
            Next
            .xMin = .xRaw(0)
            .xMax = .xRaw(UBound(.xRaw))
            .yMin = frmGlobal.percentToEcuUnits(0)
            .yMax = frmGlobal.percentToEcuUnits(100)
            .yGridNum = 10
            For i As Integer = 0 To .yGridNum
                .yGridRaw(i) = .yMin + ((.yMax - .yMin) / .yGridNum) * i
            Next
            ScalePlot()
        End With
    End Sub
    ''' <summary>
    ''' Panel layout: a 230-pixel top panel, a 50x200 left panel, a 30-pixel right panel at the
    ''' right edge, and a bottom panel taking the rest but at least 50 pixels.
    ''' </summary>
    Private Sub ScalePlot()
        Dim i As Integer
        topPanel.Location = New Point(0, 0)
        topPanel.Size = New Point(ClientSize.Width, 230)
        '
        Dim nominalW As Single = 50
        Dim nominalH As Single = 200
        '
        leftPanel.Location = New Point(0, topPanel.Bottom)
        leftPanel.Size = New Point(CInt(nominalW), CInt(nominalH))
        rightPanel.Location = New Point(ClientSize.Width - 30, topPanel.Bottom)
        rightPanel.Size = New Point(30, CInt(nominalH))
        '
        Dim temp As Single = Me.ClientSize.Height - leftPanel.Bottom
        If temp < 50 Then temp = 50
        bottomPanel.Location = New Point(0, leftPanel.Bottom)
        bottomPanel.Size = New Point(Me.ClientSize.Width, CInt(temp))
        '
        bottomLabel1.Text = rampName & " (" & rampUnits & ")"
        ' Centres the axis caption between the left and right panels.
        temp = leftPanel.Right + (rightPanel.Left - leftPanel.Right) / 2 - bottomLabel1.Width / 2
        bottomLabel1.Location = New Point(temp, 10)
        temp = ecuUnitsToRamp(frmGlobal.engineData.waterMethControl.rampStart)
        bottomLabel2.Text = temp.ToString(rampFormat)
        temp = ecuUnitsToRamp(frmGlobal.engineData.waterMethControl.rampEnd)
        bottomLabel3.Text = temp.ToString(rampFormat)
        bottomLabel2.Location = New Point(leftPanel.Right, 10)
        bottomLabel3.Location = New Point(rightPanel.Left - bottomLabel3.Width, 10)
        '
        leftLabel1.Text = "100.0"
        leftLabel2.Text = "0.0"
        leftLabel1.Location = New Point(leftPanel.Right - leftLabel1.Width, 5)
        leftLabel2.Location = New Point(leftPanel.Right - leftLabel2.Width, leftPanel.Height - leftLabel2.Height - 5)
        ' MAP - moveform code goes here
        moveForm()
        '
        With graphData
            ' The plot rectangle is inset 10 pixels inside the gap between the panels. With a 590
            ' client width this gives windowLeft 60, windowWidth 560 - 50 - 20 = 490, windowTop
            ' 240 and windowHeight 180.
            .windowTop = topPanel.Bottom + 10
            .windowLeft = leftPanel.Right + 10
            .windowHeight = leftPanel.Height - 20
            .windowWidth = rightPanel.Left - leftPanel.Right - 20
            If .xMax = .xMin Then .xMax += 1
            If .yMax = .yMin Then .yMax += 1
            For i = 0 To UBound(.xRaw)
                ' Linear map of value to pixels; a ramp value halfway between xMin and xMax lands
                ' at 60 + 245 = 305. For y, yMin maps to 420 and yMax to 240, because screen y
                ' grows downwards.
                .xData(i) = .windowLeft + (.xRaw(i) - .xMin) * .windowWidth / (.xMax - .xMin)
                .yData(i) = .windowTop + .windowHeight - ((.windowHeight * (.yRaw(i) - .yMin)) / (.yMax - .yMin))
            Next
            For i = 0 To .yGridNum
                .yGrid(i) = .windowTop + .windowHeight - ((.windowHeight * (.yGridRaw(i) - .yMin)) / (.yMax - .yMin))
            Next
        End With

    End Sub


    Private Sub leftPanel_Paint(sender As Object, e As PaintEventArgs) Handles leftPanel.Paint
        ' y-axis
        ' MAP
        Dim msg As String = "Percent (%)"
        ' Draws the y-axis caption rotated to read bottom to top. y1 adds half the text width so
        ' the text is centred vertically. The transforms are undone in reverse order.
        Dim vertSize As SizeF = e.Graphics.MeasureString(msg, Me.Font)
        Dim x1 As Single = leftPanel.Right - vertSize.Height - 20
        If x1 < 0 Then x1 = 0
        Dim y1 As Single = leftPanel.Height / 2 + vertSize.Width / 2
        e.Graphics.TranslateTransform(x1, y1)
        e.Graphics.RotateTransform(-90)
        e.Graphics.DrawString(msg, Me.Font, Brushes.Black, 0, 0)
        e.Graphics.RotateTransform(90)
        e.Graphics.TranslateTransform(-x1, -y1)
    End Sub
    Private Sub stageEnable_CheckedChanged(sender As Object, e As EventArgs) Handles stageEnable.CheckedChanged
        If setupFlag Then Exit Sub
        Dim flag As Byte
        If stageEnable.Checked Then
            flag = 1
        Else
            flag = 0
        End If
        ' An unchanged state writes nothing; this also covers the Checked assignment made inside
        ' loadData.
        If flag = frmGlobal.engineData.waterMethControl.enable Then Exit Sub
        frmGlobal.engineData.waterMethControl.enable = flag
        writeWaterMeth()
        setupEnables()
    End Sub
    ''' <summary>
    ''' Enables or disables the editing controls from the stored enable value; the undo button is
    ''' not touched. If frmData is showing it is refreshed too.
    ''' </summary>
    Sub setupEnables()
        Dim flag As Boolean
        If frmGlobal.engineData.waterMethControl.enable = 0 Then
            flag = False
        Else
            flag = True
        End If
        rampFrame.Enabled = flag
        SmoothButton.Enabled = flag
        ResetButton.Enabled = flag
        If frmData.Visible Then
            frmData.setupForm()
            frmData.updateDigital()
        End If
    End Sub
    ''' <summary>
    ''' Spaces the ramp points by a whole-number ECU step, and the step is always at least 1.
    ''' rampEnd is reset to the last point, so it may move. Start 100 and end 200 over 10 divisions
    ''' gives steps of 10 and points 100 to 200. End 105 gives 0.5, which CInt rounds to 0, so the
    ''' step becomes 1 and rampEnd 110. End 150 with start 200 gives -5, so the step becomes 1 and
    ''' rampEnd 210.
    ''' </summary>
    Private Sub computeRamp()
        Dim ndiv As Integer
        Dim rampDiv As Int16
        Dim delta As Single
        With frmGlobal.engineData.waterMethControl
            ndiv = UBound(.rampArray)
            delta = (.rampEnd - .rampStart) / ndiv
            rampDiv = CInt(delta)
            If rampDiv < 1 Then rampDiv = 1
            For i As Integer = 0 To ndiv
                delta = rampDiv * i
                .rampArray(i) = .rampStart + delta
            Next
            .rampEnd = .rampArray(UBound(.rampArray))
        End With
    End Sub
    ''' <summary>
    ''' Replaces the curve with a straight line from percentStart to percentEnd; with start 0, end
    ''' 100 and 10 divisions, point 3 gets 30.
    ''' </summary>
    Private Sub ResetButton_Click(sender As Object, e As EventArgs) Handles ResetButton.Click
        Dim ndiv As Integer
        Dim delta As Single
        With frmGlobal.engineData.waterMethControl
            undoSave()
            ndiv = UBound(.percentArray)
            For i As Integer = 0 To ndiv
                delta = (.percentEnd - .percentStart) / ndiv * i
                .percentArray(i) = .percentStart + delta
            Next
            loadData()
            writeWaterMeth()
        End With
    End Sub

    Private Sub rampTextLostFocus(sender As Object, e As EventArgs)
        ' The index and value are read before the setupFlag check; CType would fail for a sender
        ' that is not a MyTextBox.
        Dim index As Integer = CType(sender, MyTextBox).Tag
        Dim data As Single = CType(sender, MyTextBox).myValue
        If setupFlag Then Exit Sub
        Dim flag As Boolean = False
        Dim ecuVal As Int16
        With frmGlobal.engineData.waterMethControl
            Select Case index
                Case 0
                    ecuVal = frmGlobal.percentToEcuUnits(data)
                    ' Each case exits when the converted value equals the stored one, so
                    ' reformatting or tabbing through a box writes nothing. Percent edits also
                    ' move the matching end point of the curve; pressure edits rebuild rampArray.
                    ' None of these edits save an undo snapshot.
                    If .percentStart = ecuVal Then Exit Sub
                    .percentStart = ecuVal
                    .percentArray(0) = ecuVal
                    flag = True
                Case 1
                    ecuVal = frmGlobal.percentToEcuUnits(data)
                    If .percentEnd = ecuVal Then Exit Sub
                    .percentEnd = ecuVal
                    .percentArray(UBound(.percentArray)) = ecuVal
                    flag = True
                Case 2
                    ecuVal = rampToEcuUnits(data)
                    If .rampStart = ecuVal Then Exit Sub
                    .rampStart = ecuVal
                    computeRamp()
                    flag = True
                Case 3
                    ecuVal = rampToEcuUnits(data)
                    If .rampEnd = ecuVal Then Exit Sub
                    .rampEnd = ecuVal
                    computeRamp()
                    flag = True
            End Select
        End With
        If flag Then
            loadData()
            writeWaterMeth()
        End If
    End Sub
    ''' <summary>
    ''' Converts between displayed pressure and ECU units, using the engine's MAP type and units
    ''' settings.
    ''' </summary>
    Private Function rampToEcuUnits(ByVal data As Single) As Int16
        '
        rampToEcuUnits = frmGlobal.pressureToEcuUnits(data, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
    End Function
    Private Function ecuUnitsToRamp(ByVal data As Int16) As Single
        '
        ecuUnitsToRamp = frmGlobal.ecuUnitsToPressure(data, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)

    End Function
    ''' <summary>
    ''' Applies a 1-3-1 weighted average, divided by 5, to every point except the two ends. It reads
    ''' from a copy, so each point uses its neighbours' unsmoothed values. For neighbours 0, 100, 0
    ''' the middle point becomes (0 + 300 + 0) / 5 = 60.
    ''' </summary>
    Private Sub SmoothButton_Click(sender As Object, e As EventArgs) Handles SmoothButton.Click
        Dim size As Int16 = UBound(frmGlobal.engineData.waterMethControl.percentArray)
        Dim myCopy(size) As Int16
        undoSave()
        For i As Integer = 0 To size
            myCopy(i) = frmGlobal.engineData.waterMethControl.percentArray(i)
        Next

        For i As Integer = 1 To size - 1
            frmGlobal.engineData.waterMethControl.percentArray(i) = (myCopy(i - 1) + 3 * myCopy(i) + myCopy(i + 1)) / 5
        Next
        loadData()
        ' After loadData, whose setupEnables enables the button.
        SmoothButton.Enabled = False
        writeWaterMeth()
        ' The button stays disabled until Timer1 fires after 1000 ms and its Tick handler
        ' re-enables it once.
        Timer1.Interval = 1000
        Timer1.Enabled = True
    End Sub
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        SmoothButton.Enabled = True
    End Sub
    ''' <summary>
    ''' Sets the ramp to 10 to 20 in the current pressure units, builds the points and empties the
    ''' undo ring.
    ''' </summary>
    Private Sub setDefaults()
        With frmGlobal.engineData.waterMethControl
            .rampStart = frmGlobal.pressureToEcuUnits(10, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
            .rampEnd = frmGlobal.pressureToEcuUnits(20, frmGlobal.engineData.mapType, frmGlobal.engineData.mapUnitsType, False)
            computeRamp()
            undoClear()
        End With
    End Sub
    Private Sub undoButton_Click(sender As Object, e As EventArgs) Handles undoButton.Click
        undo()
    End Sub
    Private Sub undoClear()
        undoCounter = 0
        For i As Integer = 0 To UBound(undoFlag)
            undoFlag(i) = False
        Next
        undoButton.Enabled = False
    End Sub
    ''' <summary>
    ''' Stores a snapshot in the current slot and advances it, wrapping from 10 back to 0. Once 11
    ''' slots are used, the oldest snapshot is overwritten. percentArray indexes must stay within
    ''' undoArray's 0 to 20 rows.
    ''' </summary>
    Private Sub undoSave()
        undoButton.Enabled = True
        With frmGlobal.engineData.waterMethControl
            undoFlag(undoCounter) = True
            For i As Int16 = 0 To UBound(.percentArray)
                undoArray(i, undoCounter) = .percentArray(i)
            Next
            undoCounter += 1
            If undoCounter > UBound(undoFlag) Then
                undoCounter = 0
            End If
        End With

    End Sub
    ''' <summary>
    ''' Steps back one slot, wrapping from 0 to 10, and restores that snapshot only if the slot
    ''' holds one, then clears it. When the slot is empty the curve is left as it is but is still
    ''' resynced, reloaded and written. The end points are copied back into percentStart and
    ''' percentEnd.
    ''' </summary>
    Private Sub undo()
        With frmGlobal.engineData.waterMethControl
            If undoCounter = 0 Then
                undoCounter = UBound(undoFlag)
            Else
                undoCounter -= 1
            End If
            If undoFlag(undoCounter) Then
                undoFlag(undoCounter) = False
                For i As Integer = 0 To UBound(.percentArray)
                    .percentArray(i) = undoArray(i, undoCounter)
                Next
            End If
            .percentStart = .percentArray(0)
            .percentEnd = .percentArray(UBound(.percentArray))
            loadData()
            writeWaterMeth()
            Me.Refresh()
        End With
    End Sub


End Class
