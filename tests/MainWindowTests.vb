''' <summary>
''' The main window's jobs, through its own menu and timer, on the stand-in controller.
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' Shows the main window on the test's UI thread, with the controller's frames cleared.
    ''' </summary>
    Private Sub startProgram()
        ' Every test starts here, in the same order the first test uses: globals are set up, then
        ' usbDriverLoadedFlag is set before findTheEcu looks for the controller.
        initGlobalData()
        usbDriverLoadedFlag = True
        findTheEcu(False, False)
        ' resetDefaultData runs before MainWindow.Show, so frames written by an earlier test are
        ' not read back when the window loads its settings.
        resetDefaultData()
        MainWindow.Show()
        ' Timer3 is switched off right after Show so the real-time poll cannot change engineData
        ' during a test; TimerFillsRealTimeDataFromTheController turns it back on to test that
        ' poll.
        MainWindow.Timer3.Enabled = False
    End Sub

    <Fact>
    Public Sub StartReadsEverySettingFromTheController()
        Ui.Run(
            Sub()
                initGlobalData()
                usbDriverLoadedFlag = True
                Assert.True(findTheEcu(False, False))
                ' One value from the config frame and one from the stage frame for output index 2,
                ' tune 0; each is sent by its own write call.
                engineData.rpmMin = 1234
                engineData.stage(2, 0).percentArray(5) = 321
                Assert.True(writeConfig())
                Assert.True(writeStage(2, 0))
                ' Both values are zeroed in memory after the writes, so 1234 and 321 can only come
                ' back through the reads MainWindow.Show makes.
                engineData.rpmMin = 0
                engineData.stage(2, 0).percentArray(5) = 0

                MainWindow.Show()
                ' Show alone brings the controller online; no Connect click is needed for the
                ' settings to load.
                Assert.True(ecuOnline)
                Assert.Equal(1234S, engineData.rpmMin)
                Assert.Equal(321S, engineData.stage(2, 0).percentArray(5))
                Assert.StartsWith("Controller online", MainWindow.statusLabel.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub AChangeInAWindowIsWrittenAndComesBackOnConnect()
        Ui.Run(
            Sub()
                startProgram()
                MainWindow.menuInputConfig.PerformClick()
                ' Picking index 2 in the controller combo stores it in engineData.controllerType,
                ' as the combo test further down shows for index 1.
                brateLor.My.MyProject.Forms.frmConfig.controllerCombo.SelectedIndex = 2
                ' controllerType is cleared in memory, so the 2 seen after Connect must come from
                ' the controller, which proves the combo change was written.
                engineData.controllerType = 0

                ' Connect reports through Ui.Messages and reads the settings again, which also
                ' sets which output menus are enabled.
                MainWindow.menuConnect.PerformClick()
                Assert.Contains("Controller Found.", Ui.Messages)
                Assert.Equal(CByte(2), engineData.controllerType)
                ' Controller type 2 drives AFR Control in place of outputs 1 and 2.
                Assert.True(MainWindow.menuAfrControl.Enabled)
                Assert.False(MainWindow.menuOutput1.Enabled)
                resetDefaultData()
            End Sub)
    End Sub

    <Fact>
    Public Sub AWheelOnAComboAtItsFirstItemLetsTheNextPickStand()
        Ui.Run(
            Sub()
                startProgram()
                MainWindow.menuInputConfig.PerformClick()
                Dim combo As MyComboBox = brateLor.My.MyProject.Forms.frmConfig.controllerCombo
                Assert.Equal(0, combo.SelectedIndex)
                ' The wheel turns up over the closed combo, which is already on its first item.
                GetType(MyComboBox).GetMethod("OnMouseWheel", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(combo, {New MouseEventArgs(MouseButtons.None, 0, 5, 5, 120)})
                ' DoEvents runs any messages the wheel queued before the next pick is made.
                Application.DoEvents()

                ' The later pick must both stay selected and reach engineData.controllerType; the
                ' test fails if the earlier wheel event undoes it.
                combo.SelectedIndex = 1
                Assert.Equal(1, combo.SelectedIndex)
                Assert.Equal(CByte(1), engineData.controllerType)
                resetDefaultData()
            End Sub)
    End Sub

    <Fact>
    Public Sub AnInputBoxLeftForAnotherTabIsWrittenToItsOwnInput()
        Ui.Run(
            Sub()
                startProgram()
                MainWindow.menuInputConfig.PerformClick()
                Dim tabs As TabControl = brateLor.My.MyProject.Forms.frmConfig.Controls.OfType(Of TabControl)().Single()
                ' Tab 7 is Input A: its frame holds the Enable box and the Volt 1 box first.
                tabs.SelectedIndex = 7
                ' The first control on tab page 7 is the Input A frame, whose boxes are searched
                ' below.
                Dim inputA As Control = tabs.TabPages(7).Controls(0)
                inputA.Controls.OfType(Of CheckBox)().First().Checked = True
                Dim volt1 As MyTextBox = inputA.Controls.OfType(Of MyTextBox)().First()
                ' A click on another tab's header selects that tab, then the edited box loses focus.
                Dim leaveFor = Sub(tabIndex As Integer)
                                   ' The tab changes before the box loses focus, as with a real
                                   ' click, so the save must go to the box's own input and not to
                                   ' the one on the tab now shown.
                                   tabs.SelectedIndex = tabIndex
                                   GetType(MyTextBox).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(volt1, {EventArgs.Empty})
                               End Sub

                volt1.Text = "2.5"
                leaveFor(8)
                Assert.Equal(2.5!, engineData.user(0).voltA)
                ' user(0) is Input A; user(1) still reading 0 shows the 2.5 did not go to the
                ' input on tab 8.
                Assert.Equal(0!, engineData.user(1).voltA)

                ' Tab 7 is selected again before the second edit, and this time focus leaves for
                ' tab 0.
                tabs.SelectedIndex = 7
                volt1.Text = "1.5"
                leaveFor(0)
                Assert.Equal(1.5!, engineData.user(0).voltA)
                resetDefaultData()
            End Sub)
    End Sub

    <Fact>
    Public Sub TimerFillsRealTimeDataFromTheController()
        Dim sensors As String = IO.Path.GetTempFileName()
        ' Bytes 2-3 of the sensors frame are the rpm, high byte first: &H0BB8 = 3000.
        IO.File.WriteAllText(sensors, "0C 0B B8 01" & vbLf)
        Environment.SetEnvironmentVariable("CONTROLLER_SENSORS", sensors)
        Try
            Ui.Run(
                Sub()
                    startProgram()
                    realTimeData.rpm.raw = 0
                    MainWindow.Timer3.Enabled = True
                    ' The loop waits at most 5 seconds, pumping messages so Timer3's Tick can run
                    ' on this thread, and stops as soon as rpm.raw is no longer 0.
                    Dim endTime As DateTime = Now.AddSeconds(5)
                    While realTimeData.rpm.raw = 0 And Now < endTime
                        Application.DoEvents()
                    End While
                    Assert.Equal(3000.0!, realTimeData.rpm.raw)
                End Sub)
        Finally
            ' The variable is cleared and the file deleted in Finally, so a failed assert does not
            ' leave the sensors frame in place for later tests.
            Environment.SetEnvironmentVariable("CONTROLLER_SENSORS", Nothing)
            IO.File.Delete(sensors)
        End Try
    End Sub

    <Fact>
    Public Sub UndoAfterResetToStraightLineBringsBackTheCurve()
        Ui.Run(
            Sub()
                startProgram()
                MainWindow.menuOutput1.PerformClick()
                ' frmStageOne is the window that menuOutput1 opens; stage index 0 below is output
                ' 1.
                Dim output1 As frmStage = MainWindow.frmStageOne
                ' Reset works on an enabled output.
                engineData.stage(0, engineData.tuneIndex).enable = 1
                engineData.stage(0, engineData.tuneIndex).percentArray(10) = 777
                ' loadData makes the form take up the enable flag and the 777 point before Reset
                ' is clicked.
                output1.loadData()

                output1.ResetButton.PerformClick()
                ' With the end points left at their defaults, Reset's straight line puts 0 at
                ' point 10, as the assert shows.
                Assert.Equal(0S, engineData.stage(0, engineData.tuneIndex).percentArray(10))
                output1.undoButton.PerformClick()
                ' Undo must restore the point held before Reset, not a value from the form's
                ' earlier load.
                Assert.Equal(777S, engineData.stage(0, engineData.tuneIndex).percentArray(10))
                resetDefaultData()
            End Sub)
    End Sub

    <Fact>
    Public Sub UndoAfterResetToStraightLineBringsBackTheWaterMethAndWheelieCurves()
        Ui.Run(
            Sub()
                startProgram()
                ' Output 4 as Water/Meth opens the Water/Meth window.
                engineData.stage4Type = 1
                ' setupStage4Type applies stage4Type to the menus; this is needed before
                ' menuWaterMeth can open the Water/Meth window.
                MainWindow.setupStage4Type()
                MainWindow.menuWaterMeth.PerformClick()
                MainWindow.menuWheelie.PerformClick()
                Dim waterMeth As frmWaterMethControl = brateLor.My.MyProject.Forms.frmWaterMethControl
                Dim wheelie As frmWheelieControl = brateLor.My.MyProject.Forms.frmWheelieControl
                ' Reset works on an enabled feature; the ends are 0, so Reset makes every point 0.
                engineData.waterMethControl.enable = 1
                engineData.waterMethControl.percentArray(5) = 777
                waterMeth.loadData()
                engineData.wheelieControl.enable = 1
                engineData.wheelieControl.percentArray(5) = 666
                wheelie.loadData()

                waterMeth.ResetButton.PerformClick()
                wheelie.ResetButton.PerformClick()
                ' The two arrays are checked together as one pair, both after Reset and after
                ' Undo.
                Assert.Equal({0S, 0S}, {engineData.waterMethControl.percentArray(5), engineData.wheelieControl.percentArray(5)})
                waterMeth.undoButton.PerformClick()
                wheelie.undoButton.PerformClick()
                Assert.Equal({777S, 666S}, {engineData.waterMethControl.percentArray(5), engineData.wheelieControl.percentArray(5)})
                resetDefaultData()
            End Sub)
    End Sub

    <Fact>
    Public Sub WheelieVoltsBoxesKeepHundredthsWhenLeft()
        Ui.Run(
            Sub()
                startProgram()
                MainWindow.menuWheelie.PerformClick()
                Dim wheelie As frmWheelieControl = brateLor.My.MyProject.Forms.frmWheelieControl
                ' Ramp from 1.23 V to 3.63 V, in hundredths of a volt.
                engineData.wheelieControl.enable = 1
                ' 123 and 363 are hundredths of a volt, as the ramp comment says, so the start box
                ' should read 1.23.
                engineData.wheelieControl.rampStart = 123
                engineData.wheelieControl.rampEnd = 363
                wheelie.loadData()
                ' The boxes in order: start percent, final percent, start volts, final volts.
                Dim startVolts As MyTextBox = wheelie.rampFrame.Controls.OfType(Of MyTextBox)().ElementAt(2)
                Assert.Equal("1.23", startVolts.Text)

                ' Leaving the box unedited keeps the ramp.
                GetType(MyTextBox).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(startVolts, {EventArgs.Empty})
                ' Losing focus with the text unchanged must store 123 again, not a value that has
                ' lost its hundredths.
                Assert.Equal(123S, engineData.wheelieControl.rampStart)
                resetDefaultData()
            End Sub)
    End Sub

    <Fact>
    Public Sub HeaterShowsTheEnableVoltsOnceAnInputIsChosen()
        Ui.Run(
            Sub()
                startProgram()
                engineData.heaterEnable = 1
                engineData.pressureEnable = 1
                ' No input channel is chosen at first, so the first updateForm runs with the
                ' enable input unused.
                engineData.heaterEnableChannel = INPUT_CHANNEL_NOT_USED
                MainWindow.menuHeater.PerformClick()
                Dim heater As frmHeaterControl = brateLor.My.MyProject.Forms.frmHeaterControl
                ' The main window's poll calls updateForm with each real-time reading.
                heater.updateForm()

                ' The heater window has only one combo, and choosing A1 in it stores the channel
                ' in engineData at once.
                heater.Controls.OfType(Of MyComboBox)().Single().SelectedIndex = INPUT_CHANNEL_A1
                Assert.Equal(CByte(INPUT_CHANNEL_A1), engineData.heaterEnableChannel)
                ' updateForm runs again so the Enable label's visibility follows the new channel.
                heater.updateForm()
                Dim enableVolts As Label = heater.Controls.OfType(Of Label)().Single(Function(l) l.Text.StartsWith("Enable "))
                Assert.True(enableVolts.Visible)
                resetDefaultData()
            End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheHelloVersionsAndItsLabelMakesASuperUser()
        ' shown is filled inside the UI run and checked after it returns.
        Dim shown As String() = Nothing
        Ui.Run(
            Sub()
                startProgram()
                superUserFlag = False
                MainWindow.menuFTDIConfig.Visible = False
                ' Help > About is modal: the dialog is read and used from a timer while it shows.
                Using user As New Timer With {.Interval = 20}
                    AddHandler user.Tick,
                        Sub()
                            For Each about In Application.OpenForms.OfType(Of frmAbout)().ToList()
                                ' The timer is stopped before the dialog is used, so later ticks
                                ' do not act on it again.
                                user.Stop()
                                shown = {about.lblECUVersion.Text, about.lblBootLoaderVersion.Text, about.lblHardwareRevLevel.Text, about.lblDisplayVersion.Text}
                                ' OnDoubleClick is protected, so the double-click on lblSuperUser
                                ' is raised through reflection.
                                GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(about.lblSuperUser, {EventArgs.Empty})
                                ' Closing the dialog ends the modal loop, which lets
                                ' menuAbout.PerformClick return.
                                about.Close()
                            Next
                        End Sub
                    user.Start()
                    MainWindow.menuAbout.PerformClick()
                End Using
                Assert.True(superUserFlag)
                ' Becoming a super user also makes the FTDI config menu visible.
                Assert.True(MainWindow.menuFTDIConfig.Visible)
            End Sub)
        ' The stand-in's hello: firmware 4.1.0, boot loader 1.2.0, hardware 2, communication 1.
        Assert.Equal({"4.1.0", "1.2.0", "2", "1"}, shown)
    End Sub

    <Fact>
    Public Sub DataWindowShowsATuneWithEveryOutputAndInputEnabled()
        Ui.Run(
            Sub()
                startProgram()
                ' A tune as read from the controller: all five outputs (3 items each), six sensors,
                ' water/meth, wheelie (2) and the three user inputs: 27 items, nine column pairs.
                For i As Integer = 0 To 4
                    engineData.stage(i, engineData.tuneIndex).enable = 1
                Next
                With engineData
                    .rpmEnable = 1 : .tpsEnable = 1 : .mapEnable = 1 : .pressureEnable = 1 : .lambdaEnable = 1 : .speedEnable = 1
                    .waterMethControl.enable = 1 : .wheelieControl.enable = 1
                    .user(0).enable = 1 : .user(1).enable = 1 : .user(2).enable = 1
                End With
                MainWindow.menuData.PerformClick()
                ' Nine column pairs give 18 columns in the window's single grid.
                Assert.Equal(18, brateLor.My.MyProject.Forms.frmData.Controls.OfType(Of DataGridView)().Single().ColumnCount)
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveDataReportsTheControllersCount()
        Ui.Run(
            Sub()
                startProgram()
                ' startProgram cleared the frames, so after these two writes the saved count is
                ' exactly 2.
                writeConfig()
                writeWheelie()
                MainWindow.menuSaveData.PerformClick()
                ' The stand-in counts the frames it holds: config and wheelie.
                Assert.Contains("Data Saved: 2", Ui.Messages)
                resetDefaultData()
            End Sub)
    End Sub

    <Fact>
    Public Sub ResetToDefaultsClearsWhatWasWritten()
        Ui.Run(
            Sub()
                startProgram()
                engineData.rpmMax = 9000
                writeConfig()
                ' Ui.Answer is the reply given to the confirmation box; with No, the reset is
                ' skipped and rpmMax keeps 9000.
                Ui.Answer = myMsgBoxAnswer.No
                MainWindow.menuResetDefaults.PerformClick()
                Assert.Equal(9000S, engineData.rpmMax)

                Ui.Answer = myMsgBoxAnswer.Yes
                MainWindow.menuResetDefaults.PerformClick()
                ' With Yes the reset runs, so this test does not call resetDefaultData at its end.
                Assert.Equal(0S, engineData.rpmMax)
            End Sub)
    End Sub

End Class
