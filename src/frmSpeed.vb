''' <summary>
''' Speed sensor learn mode: counts the sensor's pulses over one mile (one kilometre when
''' engineData.speedUnits is not 0) from realTimeData.speedCounter, which the main window's
''' real-time poll keeps current, and stores the count as the pulses per mile.
''' </summary>
Public Class frmSpeed

    ''' <summary>
    ''' This holds the counter value at the moment Start was pressed. Every count shown or saved is
    ''' the difference from it.
    ''' </summary>
    Private startCount As UInteger
    Private startedFlag As Boolean

    Private Sub frmSpeed_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        startedFlag = False
        If engineData.speedUnits = speedUnitsOptions.mph Then
            instructionLabel.Text = "Press Start, drive exactly one mile, then press Stop."
        Else
            instructionLabel.Text = "Press Start, drive exactly one kilometer, then press Stop."
        End If
        countLabel.Text = ""
        Timer1.Enabled = True
    End Sub

    Private Sub frmSpeed_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Timer1.Enabled = False
    End Sub

    Private Function pulsesCounted() As Long
        ' The value is widened to Long before subtracting, so a counter that drops below
        ' startCount gives a negative count instead of an overflow. For example, a start of 1000
        ' and a current value of 1500 give 500.
        Return CLng(realTimeData.speedCounter) - startCount
    End Function

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If startedFlag Then countLabel.Text = "Pulses counted: " & pulsesCounted()
    End Sub

    Private Sub StartButton_Click(sender As Object, e As EventArgs) Handles StartButton.Click
        ' Pressing Start again restarts the count from the current counter value.
        startCount = realTimeData.speedCounter
        startedFlag = True
        countLabel.Text = "Pulses counted: 0"
    End Sub

    Private Sub StopButton_Click(sender As Object, e As EventArgs) Handles StopButton.Click
        If Not startedFlag Then
            frmMain.myMsgBox("Press Start first.", myMsgBoxType.Ok)
        ElseIf pulsesCounted() <= 0 Then
            frmMain.myMsgBox("No pulses counted: nothing changed.", myMsgBoxType.Ok)
        Else
            ' A count over one kilometre goes into this same field when the units are not mph. The
            ' window closes only after writeConfig has been called.
            engineData.speedPulsesPerMileLong = pulsesCounted()
            com.writeConfig()
            Me.Close()
        End If
    End Sub

    Private Sub CancelButton1_Click(sender As Object, e As EventArgs) Handles CancelButton1.Click
        Me.Close()
    End Sub

End Class
