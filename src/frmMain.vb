''' <summary>
''' The main window: it starts the program, finds the controller, opens every window from its
''' menu, reads all settings with reLoadData and polls the real-time data with Timer3.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' The five stage windows are made once in frmMain_Load and never replaced in this class, so
    ''' the menu handlers, reLoadData and Timer3_Tick always reach the same instances.
    ''' </summary>
    Public frmStageOne As frmStage
    Public frmStageTwo As frmStage
    Public frmStageThree As frmStage
    Public frmStageFour As frmStage
    Public frmStageAfr As frmStage

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        initGlobalData()
        resetWindowPositions()
        usbDriverLoadedFlag = True
        ' Child windows hide instead of closing, so each keeps its instance for the next open.
        overrideDisposeFlag = True
        msgBoxTitle = Me.Text
        ' Each number is the same index that reLoadData passes to readStage (0 to 4), so index 4
        ' is the AFR stage window.
        frmStageOne = New frmStage(0)
        frmStageTwo = New frmStage(1)
        frmStageThree = New frmStage(2)
        frmStageFour = New frmStage(3)
        frmStageAfr = New frmStage(4)
        ' The stage windows must exist before this line, because reLoadData and
        ' setupControllerType use them. VB's And evaluates both sides left to right, so
        ' ecuFoundFlag is read after findTheEcu has run.
        If findTheEcu(False) And ecuFoundFlag Then reLoadData()
        updateStatusBar()
        ' The poll starts only after the windows exist and the first read is done, because each
        ' tick updates the stage windows.
        Timer3.Enabled = True
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The poll stops first, so no tick reaches the windows while they close. Clearing the flag
        ' ends the hide-instead-of-close behaviour set in Load.
        Timer3.Enabled = False
        overrideDisposeFlag = False
    End Sub

    ''' <summary>
    ''' Reads every setting from the controller, then refreshes the open windows that show them.
    ''' </summary>
    Public Sub reLoadData()
        Dim i As Byte
        ' All settings are read before the menu setup below, because setupControllerType and
        ' setupStage4Type test engineData.controllerType and engineData.stage4Type.
        readConfig()
        readUser()
        For i = 0 To 4
            readStage(i, engineData.tuneIndex)
        Next
        readWaterMeth()
        readWheelie()
        ' The menu setup runs before the windows reload. A window it hides then fails the Visible
        ' checks below and is not reloaded.
        setupControllerType()
        setupStage4Type()
        If frmConfig.Visible Then frmConfig.loadData()
        For Each stage As frmStage In stageWindows()
            If stage.Visible Then stage.loadData()
        Next
        If frmWaterMethControl.Visible Then frmWaterMethControl.loadData()
        If frmWheelieControl.Visible Then frmWheelieControl.loadData()
    End Sub

    ''' <summary>
    ''' A new array is built on each call, in the fixed order one, two, three, four, AFR. loadData
    ''' and updateGraph run in that order.
    ''' </summary>
    Private Function stageWindows() As frmStage()
        Return {frmStageOne, frmStageTwo, frmStageThree, frmStageFour, frmStageAfr}
    End Function

    ''' <summary>
    ''' Controller type 0 drives outputs 1 and 2, type 1 output 1 alone, and type 2 drives AFR
    ''' Control in place of both.
    ''' </summary>
    Public Sub setupControllerType()
        ' For example, controllerType 1 enables Output 1 only, so frmStageTwo and frmStageAfr are
        ' hidden. A value outside 0 to 2, such as 3, gives the same result as 1.
        menuOutput1.Enabled = engineData.controllerType <> 2
        menuOutput2.Enabled = engineData.controllerType = 0
        menuAfrControl.Enabled = engineData.controllerType = 2
        ' These lines only hide windows. A window whose menu becomes enabled stays closed until
        ' its menu is used.
        If Not menuOutput1.Enabled Then frmStageOne.Visible = False
        If Not menuOutput2.Enabled Then frmStageTwo.Visible = False
        If Not menuAfrControl.Enabled Then frmStageAfr.Visible = False
    End Sub

    ''' <summary>
    ''' Output 4 is an output of its own with stage type 0, and drives Water/Meth otherwise.
    ''' </summary>
    Public Sub setupStage4Type()
        ' Exactly one of the two menus is enabled: stage4Type 0 enables Output 4, and any other
        ' value enables Water/Meth.
        menuOutput4.Enabled = engineData.stage4Type = 0
        menuWaterMeth.Enabled = engineData.stage4Type <> 0
        If Not menuOutput4.Enabled Then frmStageFour.Visible = False
        If Not menuWaterMeth.Enabled And frmWaterMethControl.Visible Then frmWaterMethControl.Visible = False
    End Sub

    Public Sub updateStatusBar()
        ' The tests run in order, so offline wins over every other flag. For example, a controller
        ' that is found but in boot mode shows the boot-mode text, and getECUVersion is not
        ' called.
        If Not ecuOnline Then
            statusLabel.Text = "Controller offline"
        ElseIf Not ecuFoundFlag Then
            statusLabel.Text = "USB open, no answer from the controller"
        ElseIf ecuInBootModeFlag Then
            statusLabel.Text = "Controller in boot mode"
        Else
            statusLabel.Text = "Controller online, version " & getECUVersion()
        End If
    End Sub

    ''' <summary>
    ''' Shows frmMsg modally and returns the button pressed; Ok and Critical boxes answer Yes.
    ''' </summary>
    Public Function myMsgBox(ByVal text As String, ByVal type As myMsgBoxType) As myMsgBoxAnswer
        Using box As New frmMsg
            box.myMessageString = text
            box.myMessageType = type
            ' The main window is the owner only while it is visible. A box raised while it is
            ' hidden still shows without an owner.
            If Me.Visible Then box.ShowDialog(Me) Else box.ShowDialog()
            ' The answer is read before End Using disposes the box.
            Return box.myMessageAnswer
        End Using
    End Function

    ''' <summary>
    ''' Waits the given seconds while windows keep repainting.
    ''' </summary>
    Public Sub Delay(ByVal seconds As Single)
        ' Seconds become milliseconds here, so 0.25 becomes 250.
        DelayMs(seconds * 1000)
    End Sub

    Public Sub DelayMs(ByVal milliseconds As Integer)
        ' DoEvents lets windows repaint and timers, Timer3 included, fire during the wait.
        ' Sleep(1) keeps the loop from spinning. The body runs before the test, so 0 or a negative
        ' wait still pumps messages once.
        Dim endTime As DateTime = Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        Loop While Now < endTime
    End Sub

    ''' <summary>
    ''' Polls the real-time data while the controller is online and refreshes the open windows
    ''' that show it.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        ' While offline, the tick returns without stopping the timer, so polling resumes by itself
        ' once ecuOnline is True.
        If Not ecuOnline Then Exit Sub
        ' The timer is off while the reads and updates run, so another tick cannot start in the
        ' middle. It is turned back on afterwards whether or not the reads succeed.
        Timer3.Enabled = False
        ' Both reads always run because And does not short-circuit. Windows update only when both
        ' return True.
        If readRealTime() And readRealTimeSensors() Then
            If frmData.Visible Then frmData.updateForm()
            If frmConfig.Visible Then frmConfig.updateRealTime()
            If frmHeaterControl.Visible Then frmHeaterControl.updateForm()
            For Each stage As frmStage In stageWindows()
                If stage.Visible Then stage.updateGraph()
            Next
            If frmWaterMethControl.Visible Then frmWaterMethControl.updateGraph()
            If frmWheelieControl.Visible Then frmWheelieControl.updateGraph()
        End If
        Timer3.Enabled = True
    End Sub

    Private Sub menuConnect_Click(sender As Object, e As EventArgs) Handles menuConnect.Click
        ' This uses the same test as frmMain_Load, but findTheEcu is called without the False
        ' argument used there.
        If findTheEcu() And ecuFoundFlag Then reLoadData()
    End Sub

    Private Sub menuSaveData_Click(sender As Object, e As EventArgs) Handles menuSaveData.Click
        saveData()
    End Sub

    Private Sub menuResetDefaults_Click(sender As Object, e As EventArgs) Handles menuResetDefaults.Click
        ' Nothing changes unless the answer is Yes. The settings are reread only when
        ' resetDefaultData returns True.
        If myMsgBox("Reset all settings to their defaults?", myMsgBoxType.YesNo) = myMsgBoxAnswer.Yes Then
            If resetDefaultData() Then reLoadData()
        End If
    End Sub

    Private Sub menuExit_Click(sender As Object, e As EventArgs) Handles menuExit.Click
        Me.Close()
    End Sub

    Private Sub menuInputConfig_Click(sender As Object, e As EventArgs) Handles menuInputConfig.Click
        frmConfig.setupWindow()
    End Sub

    Private Sub menuOutput1_Click(sender As Object, e As EventArgs) Handles menuOutput1.Click
        frmStageOne.setupWindow()
    End Sub

    Private Sub menuOutput2_Click(sender As Object, e As EventArgs) Handles menuOutput2.Click
        frmStageTwo.setupWindow()
    End Sub

    Private Sub menuOutput3_Click(sender As Object, e As EventArgs) Handles menuOutput3.Click
        frmStageThree.setupWindow()
    End Sub

    Private Sub menuOutput4_Click(sender As Object, e As EventArgs) Handles menuOutput4.Click
        frmStageFour.setupWindow()
    End Sub

    Private Sub menuAfrControl_Click(sender As Object, e As EventArgs) Handles menuAfrControl.Click
        frmStageAfr.setupWindow()
    End Sub

    Private Sub menuWaterMeth_Click(sender As Object, e As EventArgs) Handles menuWaterMeth.Click
        frmWaterMethControl.setupWindow()
    End Sub

    Private Sub menuWheelie_Click(sender As Object, e As EventArgs) Handles menuWheelie.Click
        frmWheelieControl.setupWindow()
    End Sub

    Private Sub menuHeater_Click(sender As Object, e As EventArgs) Handles menuHeater.Click
        frmHeaterControl.SetupWindow()
    End Sub

    Private Sub menuData_Click(sender As Object, e As EventArgs) Handles menuData.Click
        frmData.setupWindow()
    End Sub

    Private Sub menuUpdateDisplay_Click(sender As Object, e As EventArgs) Handles menuUpdateDisplay.Click
        ' Unlike the kept windows opened through setupWindow, this window and About are created
        ' new and disposed on each use.
        Using window As New frmDownloadBrowseOnly
            window.ShowDialog(Me)
        End Using
    End Sub

    Private Sub menuFTDIConfig_Click(sender As Object, e As EventArgs) Handles menuFTDIConfig.Click
        frmUsbConfig.Show()
    End Sub

    Private Sub menuAbout_Click(sender As Object, e As EventArgs) Handles menuAbout.Click
        Using about As New frmAbout
            about.ShowDialog(Me)
        End Using
    End Sub

End Class
