''' <summary>
''' The main window's jobs, through its own menu and timer, on the stand-in controller.
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' Shows the main window on the test's UI thread, with the controller's frames cleared.
    ''' </summary>
    Private Sub startProgram()
        initGlobalData()
        usbDriverLoadedFlag = True
        findTheEcu(False, False)
        resetDefaultData()
        MainWindow.Show()
        MainWindow.Timer3.Enabled = False
    End Sub

    <Fact>
    Public Sub StartReadsEverySettingFromTheController()
        Ui.Run(
            Sub()
                initGlobalData()
                usbDriverLoadedFlag = True
                Assert.True(findTheEcu(False, False))
                engineData.rpmMin = 1234
                engineData.stage(2, 0).percentArray(5) = 321
                Assert.True(writeConfig())
                Assert.True(writeStage(2, 0))
                engineData.rpmMin = 0
                engineData.stage(2, 0).percentArray(5) = 0

                MainWindow.Show()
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
                brateLor.My.MyProject.Forms.frmConfig.controllerCombo.SelectedIndex = 2
                engineData.controllerType = 0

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
                    Dim endTime As DateTime = Now.AddSeconds(5)
                    While realTimeData.rpm.raw = 0 And Now < endTime
                        Application.DoEvents()
                    End While
                    Assert.Equal(3000.0!, realTimeData.rpm.raw)
                End Sub)
        Finally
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
                Dim output1 As frmStage = MainWindow.frmStageOne
                ' Reset works on an enabled output.
                engineData.stage(0, engineData.tuneIndex).enable = 1
                engineData.stage(0, engineData.tuneIndex).percentArray(10) = 777
                output1.loadData()

                output1.ResetButton.PerformClick()
                Assert.Equal(0S, engineData.stage(0, engineData.tuneIndex).percentArray(10))
                output1.undoButton.PerformClick()
                Assert.Equal(777S, engineData.stage(0, engineData.tuneIndex).percentArray(10))
                resetDefaultData()
            End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheHelloVersionsAndItsLabelMakesASuperUser()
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
                                user.Stop()
                                shown = {about.lblECUVersion.Text, about.lblBootLoaderVersion.Text, about.lblHardwareRevLevel.Text, about.lblDisplayVersion.Text}
                                GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(about.lblSuperUser, {EventArgs.Empty})
                                about.Close()
                            Next
                        End Sub
                    user.Start()
                    MainWindow.menuAbout.PerformClick()
                End Using
                Assert.True(superUserFlag)
                Assert.True(MainWindow.menuFTDIConfig.Visible)
            End Sub)
        ' The stand-in's hello: firmware 4.1.0, boot loader 1.2.0, hardware 2, communication 1.
        Assert.Equal({"4.1.0", "1.2.0", "2", "1"}, shown)
    End Sub

    <Fact>
    Public Sub SaveDataReportsTheControllersCount()
        Ui.Run(
            Sub()
                startProgram()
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
                Ui.Answer = myMsgBoxAnswer.No
                MainWindow.menuResetDefaults.PerformClick()
                Assert.Equal(9000S, engineData.rpmMax)

                Ui.Answer = myMsgBoxAnswer.Yes
                MainWindow.menuResetDefaults.PerformClick()
                Assert.Equal(0S, engineData.rpmMax)
            End Sub)
    End Sub

End Class
