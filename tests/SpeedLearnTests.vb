''' <summary>
''' Checks that the speed dialog learns pulses per mile by counting: Stop before Start only shows a
''' prompt, while Start then Stop stores the rise in speedCounter, which readConfig later brings
''' back.
''' </summary>
Public Class SpeedLearnTests

    <Fact>
    Public Sub StopStoresThePulsesCountedSinceStart()
        Ui.Run(
            Sub()
                initGlobalData()
                usbDriverLoadedFlag = True
                findTheEcu(False, False)
                engineData.speedPulsesPerMileLong = 0
                realTimeData.speedCounter = 1000
                Dim dialog As frmSpeed = brateLor.My.MyProject.Forms.frmSpeed
                dialog.Show()

                dialog.StopButton.PerformClick()
                Assert.Contains("Press Start first.", Ui.Messages)
                Assert.Equal(0UI, engineData.speedPulsesPerMileLong)

                dialog.StartButton.PerformClick()
                realTimeData.speedCounter = 1850
                dialog.StopButton.PerformClick()
                ' The counter rose from 1000 at Start to 1850 at Stop, so 850 is stored.
                Assert.Equal(850UI, engineData.speedPulsesPerMileLong)

                ' Cleared so the next assertion can only pass if readConfig reloads 850.
                engineData.speedPulsesPerMileLong = 0
                readConfig()
                Assert.Equal(850UI, engineData.speedPulsesPerMileLong)
                resetDefaultData()
            End Sub)
    End Sub

End Class
