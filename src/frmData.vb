''' <summary>
''' Shows live engine readings in a read-only grid of three rows by name/value column pairs, with
''' on/off lamps and labels below it for the retard outputs and the heater. setupForm turns the
''' engineData settings into enable and skip flags on the realTimeData items and sizes the grid from
''' how many items are enabled. updateForm then fills the grid in two passes in the same item order:
''' names into the even columns, values into the odd columns. updateForm also marks the first
''' highlighted reading that drops out of its valid state in yellow, until the button clears it. The
''' form's position, size, state and open flag are kept in saveWindow(windowNumber), and OnPaint
''' draws the lamps next to the labels.
''' </summary>
Public Class frmData
    ''' <summary>
    ''' Stays True until the constructor ends, so moveForm does nothing while the first setupForm
    ''' runs during construction.
    ''' </summary>
    Private setupFlag As Boolean = True

    ''' <summary>
    ''' Cell cursor that drawItem advances: the row cycles 0, 1, 2 and the column moves by 2 each
    ''' time the row wraps.
    ''' </summary>
    Private myRow As Integer
    Private myCol As Integer
    ''' <summary>
    ''' Three rows; the columns hold alternating name and value cells, with ColumnCount set by
    ''' setupForm.
    ''' </summary>
    Private WithEvents dataGrid As New DataGridView
    Private windowNumber As Integer
    ''' <summary>
    ''' Four status labels under the grid, with OnPaint drawing a lamp to the left of each; index 3
    ''' is always kept hidden by updateForm.
    ''' </summary>
    Private myLabel(3) As Label
    Private infoLabel As Label
    ''' <summary>
    ''' Shown by drawItem when a name cell is painted yellow; clicking it clears every transition
    ''' mark.
    ''' </summary>
    Private myButton As Button

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        dataGrid = New DataGridView
        ' The grid only displays: no editing, adding, resizing, headers or sorting, and the
        ' constructor sets three rows.
        Me.Controls.Add(dataGrid)
        With dataGrid
            .ShowEditingIcon = False
            .ShowRowErrors = False
            .ShowCellToolTips = False
            .ShowCellErrors = False
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            .RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .EnableHeadersVisualStyles = False

            .AutoSize = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            .MultiSelect = False
            .ColumnHeadersVisible = False
            .RowHeadersVisible = False

            .ShowCellToolTips = True
            .ReadOnly = True
            .RowCount = 3
        End With
        ' Double buffering limits flicker, because updateForm rewrites every cell and the form
        ' repaints its lamps on each refresh.
        Me.DoubleBuffered = True
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        Me.Text = "Data"
        windowNumber = 7
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' Manual start position, so the saved top and left applied in setupWindow are used as
        ' given.
        Me.StartPosition = FormStartPosition.Manual
        Me.DoubleBuffered = True

        ' Labels size themselves to their text, so moveForm can place each one 50 pixels right of
        ' the previous label's right edge.
        For i As Integer = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
                .Text = ""
            End With
        Next

        ' Visible only when setupForm finds no enabled items (zero columns).
        infoLabel = New Label
        Me.Controls.Add(infoLabel)
        With infoLabel
            .AutoSize = True
            .Text = "No data to display."
            .Location = New Point(10, 10)
        End With
        myButton = New Button
        Me.Controls.Add(myButton)
        With myButton
            .AutoSize = True
            .Text = "Clear Yellow Block"
            AddHandler myButton.Click, AddressOf myButtonClick
            .Visible = False
        End With

        ' Builds the layout once here; moveForm returns early because setupFlag is still True.
        setupForm()
        setupFlag = False
    End Sub
    ''' <summary>
    ''' Latches after the first transition is marked, so only one item per clear cycle turns yellow;
    ''' myButtonClick resets it.
    ''' </summary>
    Private firstDisableFlag As Boolean
    ''' <summary>
    ''' Hides the button and clears the latch and every transition mark. It covers exactly the items
    ''' that updateForm passes to checkForTransition, so the next highlighted reading that drops out
    ''' can be marked again.
    ''' </summary>
    Public Sub myButtonClick(sender As Object, e As EventArgs)
        myButton.Visible = False
        firstDisableFlag = False
        With realTimeData

            .tps.firstTransitionFlag = False
            .map.firstTransitionFlag = False
            .pressure.firstTransitionFlag = False
            .lambda.firstTransitionFlag = False
            .rpm.firstTransitionFlag = False
            .speed.firstTransitionFlag = False
            For i As Integer = 0 To UBound(.solenoidGear)
                .solenoidGear(i).firstTransitionFlag = False
            Next
            For i As Integer = 0 To UBound(.solenoidArm)
                .solenoidArm(i).firstTransitionFlag = False
            Next

        End With
    End Sub
    ''' <summary>
    ''' Rebuilds everything that depends on configuration: the enable and skip flags, the grid size
    ''' and the base cell colours. It then fills and places the grid, so call it again whenever
    ''' engineData changes.
    ''' </summary>
    Public Sub setupForm()

        ' Each item is enabled when its engineData setting is above zero; drawItem gives a
        ' disabled item no grid slot at all.
        With realTimeData
            'set enable flag
            If engineData.tpsEnable > 0 Then
                .tps.enable = True
            Else
                .tps.enable = False
            End If

            If engineData.rpmEnable > 0 Then
                .rpm.enable = True
            Else
                .rpm.enable = False
            End If
            If engineData.mapEnable > 0 Then
                .map.enable = True
            Else
                .map.enable = False
            End If
            If engineData.pressureEnable > 0 Then
                .pressure.enable = True
            Else
                .pressure.enable = False
            End If
            If engineData.lambdaEnable > 0 Then
                .lambda.enable = True
            Else
                .lambda.enable = False
            End If
            If engineData.speedEnable > 0 Then
                .speed.enable = True
            Else
                .speed.enable = False
            End If
            If engineData.waterMethControl.enable > 0 Then
                .waterMethPercent.enable = True
            Else
                .waterMethPercent.enable = False
            End If

            ' Wheelie control feeds two grid items, a percent and a voltage, under one setting.
            If engineData.wheelieControl.enable > 0 Then
                .wheeliePercent.enable = True
                .wheelieVolt.enable = True
            Else
                .wheeliePercent.enable = False
                .wheelieVolt.enable = False
            End If
            For i As Integer = 0 To 2
                If engineData.user(i).enable > 0 Then
                    .userAnalog(i).enable = True
                Else
                    .userAnalog(i).enable = False
                End If
            Next

            ' Loops over the first dimension of engineData.stage, reading only the active tune
            ' column; each stage index drives its solenoid percent, arm and gear items together.
            For i As Integer = 0 To UBound(engineData.stage, 1)
                If engineData.stage(i, engineData.tuneIndex).enable > 0 Then
                    .solenoidPercent(i).enable = True
                    .solenoidArm(i).enable = True
                    .solenoidGear(i).enable = True
                    ' A skipped item still takes its grid slot but shows blank, so the name and
                    ' value columns stay lined up.
                    If engineData.stage(i, engineData.tuneIndex).armType = 0 Then
                        .solenoidArm(i).skipFlag = True
                    Else
                        .solenoidArm(i).skipFlag = False
                    End If

                    If engineData.stage(i, engineData.tuneIndex).firstGearEnable > 0 Then
                        .solenoidGear(i).skipFlag = False
                    Else
                        .solenoidGear(i).skipFlag = True
                    End If
                Else
                    .solenoidPercent(i).enable = False
                    .solenoidGear(i).enable = False
                    .solenoidArm(i).enable = False
                End If
            Next

            ' Counts the grid slots needed: 3 for each enabled solenoid stage (percent, arm,
            ' gear), 2 for wheelie and 1 for every other item.
            Dim itemCount As Integer = 0
            If realTimeData.solenoidPercent(0).enable Then itemCount += 3 ' name, pecent, arm, gear
            If realTimeData.solenoidPercent(1).enable Then itemCount += 3 ' name, pecent, arm, gear
            If realTimeData.solenoidPercent(2).enable Then itemCount += 3 ' name, pecent, arm, gear
            If realTimeData.solenoidPercent(3).enable Then itemCount += 3 ' name, pecent, arm, gear
            If realTimeData.solenoidPercent(4).enable Then itemCount += 3 ' name, pecent, arm, gear
            If realTimeData.userAnalog(0).enable Then itemCount += 1
            If realTimeData.userAnalog(1).enable Then itemCount += 1
            If realTimeData.userAnalog(2).enable Then itemCount += 1
            If realTimeData.map.enable Then itemCount += 1
            If realTimeData.pressure.enable Then itemCount += 1
            If realTimeData.lambda.enable Then itemCount += 1
            If realTimeData.speed.enable Then itemCount += 1
            If realTimeData.tps.enable Then itemCount += 1
            If realTimeData.rpm.enable Then itemCount += 1

            If realTimeData.waterMethPercent.enable Then itemCount += 1
            If realTimeData.wheeliePercent.enable Then itemCount += 2

            Debug.Print("itemCount " & itemCount)

            Dim myCols As Integer

            ' Gives two columns (one name/value pair) for every three slots, rounded up; for
            ' example, 7 items need 3 pairs, so 6 columns. Above 27 items, myCols stays 0 after
            ' the message box.
            Select Case itemCount
                Case 0
                    myCols = 0
                Case 1 To 3
                    myCols = 2
                Case 4 To 6
                    myCols = 4
                Case 7 To 9
                    myCols = 6
                Case 10 To 12
                    myCols = 8
                Case 13 To 15
                    myCols = 10
                Case 16 To 18
                    myCols = 12
                Case 19 To 21
                    myCols = 14
                Case 22 To 24
                    myCols = 16
                Case 25 To 27
                    myCols = 18
                Case Else
                    MsgBox("frmData: Fix this")
            End Select


            If myCols = 0 Then
                infoLabel.Visible = True
            Else
                infoLabel.Visible = False
            End If

            With dataGrid
                ' Every cell starts with label colours; drawItem later recolours only the slots it
                ' fills.
                .RowCount = 3
                .ColumnCount = myCols

                For i As Integer = 0 To .ColumnCount - 1
                    .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
                Next
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                For i As Integer = 0 To .ColumnCount - 1
                    For j As Integer = 0 To .RowCount - 1
                        .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Next
                Next

                ' Steps over column pairs; since myCols is even, the i and i + 1 writes cover
                ' every column.
                For i As Integer = 0 To .ColumnCount - 2 Step 2
                    For j As Integer = 0 To .RowCount - 1
                        dataGrid.Item(i, j).Style.ForeColor = foreColorLabel
                        dataGrid.Item(i, j).Style.BackColor = backColorLabel
                        dataGrid.Item(i + 1, j).Style.ForeColor = foreColorLabel
                        dataGrid.Item(i + 1, j).Style.BackColor = backColorLabel
                    Next
                Next

            End With

            ' The grid must be sized before updateForm writes into it, and moveForm then sets the
            ' widths and label positions from the new column count.
            updateForm()
            moveForm()
        End With

    End Sub
    ''' <summary>
    ''' Called just before an item's highlight is cleared. If the item was highlighted on the
    ''' previous update, this is the drop from valid to not valid, so the first such item is marked
    ''' for a yellow name cell. ByRef lets the flag land on the realTimeData member that was passed
    ''' in.
    ''' </summary>
    Public Sub checkForTransition(ByRef data As realTimeDataSubType)
        If data.highlight Then
            If firstDisableFlag = False Then
                data.firstTransitionFlag = True
                firstDisableFlag = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Refreshes all cell text and colours from realTimeData. It relies on setupForm having sized
    ''' the grid for the current enable flags, because drawItem writes one slot per enabled item.
    ''' </summary>
    Public Sub updateForm()

        ' Blanks every cell first, so slots that are no longer filled do not keep old text.
        For j As Integer = 0 To dataGrid.RowCount - 1

            For i As Integer = 0 To dataGrid.ColumnCount - 1
                dataGrid.Item(i, j).Value = ""
            Next
        Next
        ' A start of (-1, -2) makes the first drawItem call land on row 0, column 0, the first
        ' name cell.
        myRow = -1
        myCol = -2

        With realTimeData

            ' The previous highlight must still be set when checkForTransition runs, which is why
            ' that call comes before each highlight is cleared.
            If .map.validFlag > 0 Then
                .map.highlight = True
            Else
                checkForTransition(.map)
                .map.highlight = False
            End If

            If .pressure.validFlag > 0 Then
                .pressure.highlight = True
            Else
                checkForTransition(.pressure)
                .pressure.highlight = False
            End If

            If .tps.validFlag > 0 Then
                .tps.highlight = True
            Else
                checkForTransition(.tps)
                .tps.highlight = False
            End If

            If .lambda.validFlag > 0 Then
                .lambda.highlight = True
            Else
                checkForTransition(.lambda)
                .lambda.highlight = False
            End If

            If .rpm.validFlag > 0 Then
                .rpm.highlight = True
            Else
                checkForTransition(.rpm)
                .rpm.highlight = False
            End If

            If .speed.validFlag > 0 Then
                .speed.highlight = True
            Else
                checkForTransition(.speed)
                .speed.highlight = False
            End If

            ' Solenoid items are highlighted while their reading is above zero. Percent items are
            ' never passed to checkForTransition, so they never turn yellow.
            For i As Integer = 0 To UBound(.solenoidArm)
                ' setup highlight

                If .solenoidArm(i).cal > 0 Then
                    .solenoidArm(i).highlight = True
                Else
                    checkForTransition(.solenoidArm(i))
                    .solenoidArm(i).highlight = False
                End If
                If .solenoidGear(i).cal > 0 Then
                    .solenoidGear(i).highlight = True
                Else
                    checkForTransition(.solenoidGear(i))
                    .solenoidGear(i).highlight = False
                End If
                If .solenoidPercent(i).cal > 0 Then
                    .solenoidPercent(i).highlight = True
                Else
                    .solenoidPercent(i).highlight = False
                End If
            Next
            ' With this controller type, stage 1 is disabled here, after setupForm has counted it,
            ' so it takes no slot in either pass.
            If engineData.controllerType = 1 Then
                .solenoidArm(1).skipFlag = True
                .solenoidArm(1).enable = False
                .solenoidPercent(1).skipFlag = True
                .solenoidPercent(1).enable = False
                .solenoidGear(1).skipFlag = True
                .solenoidGear(1).enable = False
            Else
                .solenoidPercent(1).skipFlag = False
            End If

            ' Name pass. The value pass below must call drawItem on the same items in the same
            ' order, or values will sit beside the wrong names.
            For i As Integer = 0 To UBound(.solenoidPercent)
                drawItem(.solenoidPercent(i), True)
                drawItem(.solenoidArm(i), True)
                drawItem(.solenoidGear(i), True)
            Next

            drawItem(.rpm, True)
            drawItem(.tps, True)
            drawItem(.map, True)
            drawItem(.pressure, True)
            drawItem(.lambda, True)
            drawItem(.speed, True)
            drawItem(.waterMethPercent, True)
            drawItem(.wheeliePercent, True)
            drawItem(.wheelieVolt, True)

            drawItem(.userAnalog(0), True)
            drawItem(.userAnalog(1), True)
            drawItem(.userAnalog(2), True)

            ' A start of (-1, -1) puts the first value at row 0, column 1, beside its name.
            myRow = -1
            myCol = -1

            ' Stage 4's value cell shows the stage 0 and stage 1 percents with one decimal, e.g.
            ' "12.5%  (3.0%)", whenever its own reading is above zero.
            .solenoidPercent(4).onString = .solenoidPercent(0).cal.ToString("F1") & "%  (" & .solenoidPercent(1).cal.ToString("F1") & "%)"
            .solenoidPercent(4).offString = "0.0% (0.0%)"
            For i As Integer = 0 To UBound(.solenoidPercent)
                drawItem(.solenoidPercent(i), False)
                drawItem(.solenoidArm(i), False)
                drawItem(.solenoidGear(i), False)
            Next

            drawItem(.rpm, False)
            drawItem(.tps, False)
            drawItem(.map, False)
            drawItem(.pressure, False)
            drawItem(.lambda, False)
            drawItem(.speed, False)
            drawItem(.waterMethPercent, False)
            drawItem(.wheeliePercent, False)
            drawItem(.wheelieVolt, False)
            drawItem(.userAnalog(0), False)
            drawItem(.userAnalog(1), False)
            drawItem(.userAnalog(2), False)
            ' Label 0 serves output 1 or closed-loop control, and output 1 takes the text when
            ' both are enabled. With ramp type 1 it appends the time to two decimals, e.g. " (Time
            ' 1.50 sec)".
            If engineData.stage(stageOutputOptions.output1, engineData.tuneIndex).enable > 0 Or engineData.stage(stageOutputOptions.closedLoop, engineData.tuneIndex).enable > 0 Then
                myLabel(0).Visible = True
                If engineData.stage(stageOutputOptions.output1, engineData.tuneIndex).enable > 0 Then
                    myLabel(0).Text = "Output #1 Retard "
                    If engineData.stage(stageOutputOptions.output1, engineData.tuneIndex).rampType = 1 Then
                        myLabel(0).Text = myLabel(0).Text & " (Time " & realTimeData.solenoidTime(0).ToString("F2") & " sec)"
                    End If
                Else
                    myLabel(0).Text = "AFR Control Retard "
                    If engineData.stage(stageOutputOptions.closedLoop, engineData.tuneIndex).rampType = 1 Then
                        myLabel(0).Text = myLabel(0).Text & " (Time " & realTimeData.solenoidTime(0).ToString("F2") & " sec)"
                    End If
                End If
            Else
                myLabel(0).Visible = False
                myLabel(0).Text = ""
            End If
            ' With controller type 1 the label stays hidden even though its text is set below,
            ' matching the lamp condition in OnPaint.
            If engineData.stage(stageOutputOptions.output2, engineData.tuneIndex).enable > 0 Then
                If engineData.controllerType = 1 Then
                    myLabel(1).Visible = False
                    myLabel(1).Text = ""
                Else
                    myLabel(1).Visible = True
                End If
                myLabel(1).Text = "Output #2 Retard "
                If engineData.stage(stageOutputOptions.output2, engineData.tuneIndex).rampType = 1 Then
                    myLabel(1).Text = myLabel(1).Text & " (Time " & realTimeData.solenoidTime(1).ToString("F2") & " sec)"
                End If
            Else
                myLabel(1).Visible = False
                myLabel(1).Text = ""
            End If
            If engineData.heaterEnable > 0 Then
                myLabel(2).Visible = True
                myLabel(2).Text = "Heater "
            Else
                myLabel(2).Visible = False
                myLabel(2).Text = ""
            End If
            myLabel(3).Visible = False
            myLabel(3).Text = ""


            ' Repaints the form so OnPaint redraws the lamps beside the labels.
            Me.Refresh()
        End With

    End Sub


    ''' <summary>
    ''' Fills the next slot from the shared cursor. For items A, B, C, D the name pass gives A(0,0),
    ''' B(1,0), C(2,0), D(0,2) as (row, column), and the value pass gives the same rows one column
    ''' to the right. drawNameFlag chooses between writing the name and writing the value.
    ''' </summary>
    Private Sub drawItem(ByVal data As realTimeDataSubType, ByVal drawNameFlag As Boolean)
        If data.enable = False Then Exit Sub
        'draw name
        If myRow = 0 Then
            myRow = 1
        ElseIf myRow = 1 Then
            myRow = 2
        Else
            myRow = 0
            myCol += 2
        End If
        ' Skipped items use up the slot with blank label-coloured text, keeping both passes in
        ' step.
        If data.skipFlag = True Then
            dataGrid.Item(myCol, myRow).Value = ""
            dataGrid.Item(myCol, myRow).Style.ForeColor = foreColorLabel
            dataGrid.Item(myCol, myRow).Style.BackColor = backColorLabel
        Else

            If drawNameFlag = True Then
                dataGrid.Item(myCol, myRow).Value = data.name
                ' A marked transition paints only the name cell black on yellow and brings up the
                ' clear button.
                If data.firstTransitionFlag = True Then
                    dataGrid.Item(myCol, myRow).Style.ForeColor = Color.Black
                    dataGrid.Item(myCol, myRow).Style.BackColor = Color.Yellow
                    myButton.Visible = True
                Else
                    dataGrid.Item(myCol, myRow).Style.ForeColor = foreColorLabel
                    dataGrid.Item(myCol, myRow).Style.BackColor = backColorLabel
                End If
            Else
                ' Items with an onString show a fixed on or off text chosen by whether the reading
                ' is above zero; otherwise the reading is formatted with the item's own format and
                ' unit.
                If data.onString = "" Then
                    dataGrid.Item(myCol, myRow).Value = Format(data.cal, data.formatStr) & " " & data.unitStr
                Else
                    If data.cal > 0 Then
                        dataGrid.Item(myCol, myRow).Value = data.onString
                    Else
                        dataGrid.Item(myCol, myRow).Value = data.offString
                    End If
                End If
                ' An error colour wins over the highlight; a highlight without an error shows
                ' black on lime.
                If data.highlight = True Then
                    If data.errorFlag Then
                        dataGrid.Item(myCol, myRow).Style.ForeColor = foreColorError
                        dataGrid.Item(myCol, myRow).Style.BackColor = backColorError
                    Else
                        dataGrid.Item(myCol, myRow).Style.ForeColor = Color.Black
                        dataGrid.Item(myCol, myRow).Style.BackColor = Color.Lime
                    End If
                Else
                    If data.errorFlag Then
                        dataGrid.Item(myCol, myRow).Style.ForeColor = foreColorError
                        dataGrid.Item(myCol, myRow).Style.BackColor = backColorError
                    Else
                        dataGrid.Item(myCol, myRow).Style.ForeColor = foreColorData
                        dataGrid.Item(myCol, myRow).Style.BackColor = backColorData
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sizes the grid to three rows across the client width, hides it when there are no columns,
    ''' and places the labels and button beneath it.
    ''' </summary>
    Private Sub moveForm()
        ' Skipped during construction; setupWindow and Resize lay the form out later.
        If setupFlag Then Exit Sub
        With dataGrid
            Dim colWidth As Single
            Dim myValue As Single
            ' Each row adds 2 pixels for its border, times three rows.
            If .ColumnCount > 1 Then
                myValue = (.Rows(0).Height + 2) * 3
                dataGrid.Visible = True
            Else
                myValue = 10
                dataGrid.Visible = False
            End If
            .Location = New Point(1, 1)
            .Size = New Point(ClientSize.Width - 2, myValue)

            ' Divides the width evenly and clamps each column between 75 and 200 pixels; for
            ' example, an 800-pixel grid with 6 columns gives about 132. With zero columns the
            ' division gives infinity rather than an error, and the loop does not run.
            colWidth = (.Size.Width - .ColumnCount) / .ColumnCount
            If colWidth < 75 Then colWidth = 75
            If colWidth > 200 Then colWidth = 200
            For i As Integer = 0 To dataGrid.ColumnCount - 1
                .Columns(i).Width = colWidth
            Next
        End With

        ' Labels sit 10 pixels below the grid, starting 30 pixels in so label 0 has room for its
        ' lamp on the left.
        Me.myLabel(0).Location = New Point(30, dataGrid.Height + 10)
        Me.myLabel(1).Location = New Point(Me.myLabel(0).Right + 50, dataGrid.Height + 10)
        Me.myLabel(2).Location = New Point(Me.myLabel(1).Right + 50, dataGrid.Height + 10)
        Me.myLabel(3).Location = New Point(Me.myLabel(2).Right + 50, dataGrid.Height + 10)
        ' Right-aligned 5 pixels inside the grid's right edge, just under it.
        Me.myButton.Location = New Point(dataGrid.Right - myButton.Width - 5, dataGrid.Bottom + 5)
    End Sub

    ''' <summary>
    ''' Publishes this window's number while it has focus and 0 when it loses focus.
    ''' </summary>
    Private Sub frmData_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        windowWithFocus = 7
    End Sub
    Private Sub frmData_Deactivate(sender As Object, e As EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub


    Private Sub frmData_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close records the window as closed; other close reasons leave the open flag,
        ' so the window can be restored later.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When the override is set, the close is cancelled and the form is hidden, so this
        ' instance lives on for reuse.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Reopens the window from its saved record, restoring bounds only in the normal state. If
    ''' applying the saved window state throws, all window positions are reset, and the layout is
    ''' rebuilt in either case.
    ''' </summary>
    Public Sub setupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Try
            Me.WindowState = saveWindow(windowNumber).windowState
            Me.Visible = True
        Catch
            resetWindowPositions()
        End Try
        setupForm()
    End Sub
    ''' <summary>
    ''' Bounds are stored only in the normal state, so maximized or minimized sizes never replace
    ''' the saved normal bounds.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frmData_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveForm()

    End Sub
    ''' <summary>
    ''' Saves the position once dragging or resizing ends, rather than on every Resize.
    ''' </summary>
    Private Sub frmData_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Makes the selection colours match the cell colours, so the selected cell keeps its status
    ''' colouring.
    ''' </summary>
    Private Sub dataGrid_CellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dataGrid.CellFormatting
        e.CellStyle.SelectionBackColor = e.CellStyle.BackColor
        e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor


    End Sub
    ''' <summary>
    ''' A repaint is enough, because the lamp states are read in OnPaint.
    ''' </summary>
    Public Sub updateDigital()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Draws one lamp for each visible status label, lime when its output or state is above zero
    ''' and gray otherwise. Each lamp is as wide as its label is tall and sits 5 pixels to the left
    ''' of the label.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        Const lampGap As Single = 5
        Dim d As Single
        Dim dotTop As Single
        Dim dotLeft As Single

        If engineData.stage(stageOutputOptions.output1, engineData.tuneIndex).enable > 0 Or engineData.stage(stageOutputOptions.closedLoop, engineData.tuneIndex).enable > 0 Then

            With e.Graphics
                d = myLabel(0).Height
                dotLeft = myLabel(0).Left - d - lampGap
                dotTop = myLabel(0).Top
                ' The first lamp lights for either stage 0 or stage 4 output, matching label 0's
                ' output-1 or closed-loop role.
                If realTimeData.solenoidDigitalOut(0) > 0 Or realTimeData.solenoidDigitalOut(4) > 0 Then
                    .FillEllipse(Brushes.Lime, dotLeft, dotTop, d, d)
                    .DrawEllipse(Pens.Black, dotLeft, dotTop, d, d)
                Else
                    .FillEllipse(Brushes.Gray, dotLeft, dotTop, d, d)
                    .DrawEllipse(Pens.Black, dotLeft, dotTop, d, d)
                End If
            End With
        End If
        If engineData.stage(stageOutputOptions.output2, engineData.tuneIndex).enable > 0 And engineData.controllerType <> 1 Then
            d = myLabel(1).Height
            dotLeft = myLabel(1).Left - d - lampGap
            dotTop = myLabel(1).Top
            If realTimeData.solenoidDigitalOut(1) > 0 Then
                e.Graphics.FillEllipse(Brushes.Lime, dotLeft, dotTop, d, d)
                e.Graphics.DrawEllipse(Pens.Black, dotLeft, dotTop, d, d)
            Else
                e.Graphics.FillEllipse(Brushes.Gray, dotLeft, dotTop, d, d)
                e.Graphics.DrawEllipse(Pens.Black, dotLeft, dotTop, d, d)
            End If
        End If
        If engineData.heaterEnable > 0 Then
            d = myLabel(2).Height
            dotLeft = myLabel(2).Left - d - lampGap
            dotTop = myLabel(2).Top
            If realTimeData.heaterState > 0 Then
                e.Graphics.FillEllipse(Brushes.Lime, dotLeft, dotTop, d, d)
                e.Graphics.DrawEllipse(Pens.Black, dotLeft, dotTop, d, d)
            Else
                e.Graphics.FillEllipse(Brushes.Gray, dotLeft, dotTop, d, d)
                e.Graphics.DrawEllipse(Pens.Black, dotLeft, dotTop, d, d)
            End If
        End If
        ' The base paint runs after the lamps have been drawn.
        MyBase.OnPaint(e)

    End Sub
End Class
