Public Class MainWindowTests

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

End Class
