Public Class frmHeaterControl

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Heater Control"
        ' Index into saveWindow; must match the value set in frmActivated.
        windowNumber = 9
        Me.DoubleBuffered = True

    End Sub

    Private windowNumber As Integer

    'this form needs to know about changes to windowWithFocus
    Private Sub frmActivated(sender As Object, e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 9
    End Sub

    Private Sub frmDeactivate(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    'close and unload form
    Private Sub frmFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            'this CloseReason is sent by a VB program if user is closing the  form
            'not set by other Windows processes or This.Close command
            saveWindow(windowNumber).open = False
        End If

        ' State is saved on every close, but the open flag only clears on a user close, so the
        ' window reopens after other close paths.
        saveWindow(windowNumber).windowState = Me.windowState

        'if form is disposed unexpectedly, cancel and set invisible
        If overrideDisposeFlag Then
            ' Cancelling and hiding keeps this form instance alive so it can be shown again with
            ' SetupWindow.
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    'show form
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        If Me.windowState = FormWindowState.Normal Then
            'we want the form position set manually 
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' Client size is fixed at 250 by 180; saved width and height are not restored.
            Me.ClientSize = New Point(250, 180)
            'if (de)iconized then this.Size is correct but not clientSize
            'if maximized, then neither this.Size nor this.clientSize are correct
        End If
        ' State is applied after the normal-state bounds so restoring from minimized or maximized
        ' returns to the saved position.
        Me.windowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        'do this after making form visible
        setupFlag = True
        setupFrame()
        setupFlag = False

        ' Called after setupFlag is cleared, since moveForm does nothing while it is True.
        moveForm()

    End Sub

    Public Sub SaveFormPosition()

        ' Bounds are only recorded in the normal state; minimized or maximized bounds are not a
        ' position to restore.
        If Me.windowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    'form paint controls
    Private myEnable As CheckBox
    Private myLabel(4) As Label
    Private myText As MyTextBox
    Private myCombo As MyComboBox
    ''' <summary>
    ''' Starts True so events raised before Load finishes are ignored.
    ''' </summary>
    Private setupFlag As Boolean = True

    Private Sub frm_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub


    'set or size and loacation of controls
    Private Sub moveForm()

        'this does not happen often but .Visible causes a Resize event.
        If setupFlag = False Then
            myEnable.Location = New Point(10, 20)
            myLabel(0).Location = New Point(10, myEnable.Bottom + 15)
            myLabel(1).Location = New Point(10, myLabel(0).Bottom + 15)
            myLabel(2).Location = New Point(10, myLabel(1).Bottom + 15)
            myLabel(3).Location = New Point(10, myLabel(2).Bottom + 5)
            myLabel(4).Location = New Point(10, myLabel(3).Bottom + 5)
            ' Offset up 2 pixels to line up with the label text.
            myText.Location = New Point(130, myLabel(0).Top - 2)
            myCombo.Location = New Point(130, myLabel(1).Top - 2)
        End If

    End Sub

    Private Sub setupFrame()

        Me.Text = "Heater Control"

        loadData()

    End Sub

    'load all saved data when opening this form
    Private Sub loadData()

        'setupflag is true
        If engineData.heaterEnable > 0 Then
            myEnable.Checked = True
        Else
            myEnable.Checked = False
        End If

        myText.Text = engineData.heaterPressureSetpoint.ToString("F0")

        With engineData
            ' An out-of-range stored channel falls back to Not Used and raises a critical message
            ' rather than throwing on SelectedIndex.
            If .heaterEnableChannel <= UBound(inputChannelArray) Then
                myCombo.SelectedIndex = engineData.heaterEnableChannel
            Else
                myCombo.SelectedIndex = INPUT_CHANNEL_NOT_USED
                frmMain.myMsgBox("Heater Control: Data Error.", myMsgBoxType.Critical)
            End If
        End With

        setupEnables()

    End Sub

    'setup this form : done once at load time
    Private Sub setupForm()

        Dim i As Integer

        myEnable = New CheckBox
        Controls.Add(myEnable)
        With myEnable
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf myEnableCheckChanged
        End With

        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
            End With
        Next

        myText = New MyTextBox
        Controls.Add(myText)
        With myText
            .myFormat = "F0"
            .myMaxValue = 1500
            .myMinValue = 0
            .Width = 100
            .TextAlign = HorizontalAlignment.Center
            AddHandler .LostFocus, AddressOf myTextLostFocus
        End With

        myLabel(0).Text = "Desired Pressure"
        myLabel(1).Text = "Heater Override Input"

        myCombo = New MyComboBox
        Controls.Add(myCombo)
        With myCombo
            .Width = 100
            .Items.Clear()
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            For i = 0 To UBound(inputChannelArray)
                .Items.Add(inputChannelArray(i))
            Next i
            AddHandler .SelectedIndexChanged, AddressOf myComboSelectedIndexChanged
        End With

        setupEnables()

    End Sub

    'load realtime data when opening frmData
    Public Sub updateForm()

        Dim index As Integer

        If engineData.heaterEnable > 0 Then
            If engineData.pressureEnable > 0 Then

                Select Case engineData.heaterEnableChannel

                    Case INPUT_CHANNEL_NOT_USED 'no Enable channel defined
                        myLabel(2).Text = "Pressure " & realTimeData.pressure.cal.ToString("F0")
                        myLabel(4).Text = "Current " & realTimeData.heaterCurrentUnits.ToString("F1") & " amps"
                        myLabel(3).Visible = False
                        ' 99 marks that the readout block below must be skipped; no analog input
                        ' index applies here.
                        index = 99

                    ' Each channel pair shares one userAnalog slot, 0 to 2, used for the override
                    ' voltage shown below.
                    Case INPUT_CHANNEL_A1, INPUT_CHANNEL_A2 : index = 0
                    Case INPUT_CHANNEL_B1, INPUT_CHANNEL_B2 : index = 1
                    Case INPUT_CHANNEL_C1, INPUT_CHANNEL_C2 : index = 2
                    Case Else
                        myLabel(2).Text = "Unknown"
                        index = 99
                End Select

                If index <> 99 Then
                    myLabel(3).Visible = True
                    myLabel(2).Text = "Pressure " & realTimeData.pressure.cal.ToString("F0") & " psi"
                    myLabel(3).Text = "Enable  " & realTimeData.userAnalog(index).volts.ToString("F2") & " volts"
                    myLabel(4).Text = "Current " & realTimeData.heaterCurrentUnits.ToString("F1") & " amps"
                End If

            Else 'no pressure sensor is enabled
                myLabel(2).Text = "Please Define a Pressure Sensor."
                myLabel(3).Text = ""
                myLabel(4).Text = ""
            End If

        Else 'heater is off
            myLabel(2).Text = ""
            myLabel(3).Text = ""
            myLabel(4).Text = ""
        End If

    End Sub

    Private Sub frm_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        If Not setupFlag Then moveForm()
    End Sub

    Private Sub frm_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.ResizeEnd
        'comes here when user finishes resizing window
        SaveFormPosition()
    End Sub

    'action when resources are defined
    Private Sub setupEnables()

        Dim flag As Boolean
        Dim i As Integer

        If engineData.heaterEnable > 0 Then
            flag = True
        Else
            flag = False
        End If

        ' The Enable box stays enabled so the heater can be switched back on.
        For i = 0 To UBound(myLabel)
            myLabel(i).Enabled = flag
        Next i
        myText.Enabled = flag
        myCombo.Enabled = flag

    End Sub

    Private Sub myEnableCheckChanged(sender As Object, e As System.EventArgs)

        Dim localFlag As Byte

        ' Ignores CheckedChanged raised while loadData or setupForm set the box in code.
        If setupFlag Then Exit Sub

        If myEnable.Checked Then
            'checked
            localFlag = 1
        Else
            'unchecked
            localFlag = 0
        End If

        ' Skips the write when the box is set to the stored value, which is what happens whenever
        ' loadData sets Checked.
        If localFlag = engineData.heaterEnable Then Exit Sub

        engineData.heaterEnable = localFlag
        Call writeWheelie()
        Call setupEnables()

        ' frmData is refreshed only when shown.
        If frmData.Visible Then
            Call frmData.updateForm()
            Call frmData.updateDigital()
        End If

    End Sub

    Private Sub myComboSelectedIndexChanged(sender As Object, e As System.EventArgs)

        If setupFlag Then Exit Sub

        Dim i As Integer = myCombo.SelectedIndex
        If engineData.heaterEnableChannel = i Then Exit Sub
        engineData.heaterEnableChannel = CByte(i)
        writeWheelie()

    End Sub

    Private Sub myTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)

        Dim x As Single = CType(sender, MyTextBox).myValue

        If setupFlag Then Exit Sub

        With engineData
            If x = .heaterPressureSetpoint Then Exit Sub
            ' Setpoint is stored as a whole number; CShort rounds halves to even, so 2.5 becomes 2
            ' and 3.5 becomes 4. The 0 to 1500 text box range fits in a Short.
            .heaterPressureSetpoint = CShort(x)
        End With
        ' Runs with setupFlag False, so it relies on the equal-value early exits in the
        ' CheckedChanged and SelectedIndexChanged handlers to keep the reload from writing again.
        loadData()
        Call writeWheelie()

    End Sub


End Class
