' Runs a display's bootloader update over a USB HID link. Commands go out through SendCommand, and
' the code shares state it does not declare here (displayMode, dataToEcu, dataToEcuLength,
' dataFromEcu, LinesCounted). AutoLoadDisplay finds the device and reads its version; in OK mode
' it also erases the boot sector and finds the device again, then erases flash if the device
' reports boot mode. ReadDisplayFile then sends each non-blank file line, converted by
' ConvertIntelData, as a program-flash command and reports progress to a BackgroundWorker.
' Failures are stored in frmGlobal.UpdateErrorException and logged, and the methods return False
' instead of throwing.
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.IO.Compression

Public Class UpdateDisplay
    Inherits UpdateCommon

    ''' <summary>
    ''' Command codes passed to SendCommand. EraseDisplayFlash also expects its code echoed back in
    ''' the first reply byte.
    ''' </summary>
    Const BOOT_COMMAND_DISPLAY_ERASE_FLASH As Integer = 2
    Const BOOT_COMMAND_DISPLAY_PROGRAM_FLASH As Integer = 3

    Const BOOT_COMMAND_DISPLAY_RUN_CODE As Integer = 5
    Const BOOT_COMMAND_DISPLAY_REBOOT As Integer = 11
    Const BOOT_COMMAND_DISPLAY_ERASE_BOOT As Integer = 16

    ''' <summary>
    ''' RunTask indexes. FindTheDisplay also sends BUTTON_FIND_DEVICE as a command and expects it
    ''' echoed back as reply byte 0.
    ''' </summary>
    Public Const BUTTON_FIND_DEVICE As Integer = 1
    Public Const BUTTON_GET_DISPLAY_VERSION As Integer = 2
    Const BUTTON_ERASE_DISPLAY_BOOT As Integer = 3
    Const BUTTON_ERASE_DISPLAY_FLASH As Integer = 4
    Const BUTTON_RUN_DISPLAY As Integer = 6
    Public Const BUTTON_REBOOT_DISPLAY As Integer = 7

    ''' <summary>
    ''' Values compared against displayMode, which FindTheDisplay takes from reply byte 1.
    ''' </summary>
    Public Const DISPLAY_MODE_BOOT As Integer = &H42
    Public Const DISPLAY_MODE_OK As Integer = &H44

    ''' <summary>
    ''' Filled by FindTheDisplay from reply bytes 2 to 5. They are zeroed only when the reply echo
    ''' does not match.
    ''' </summary>
    Dim displayVersionMajor As Byte
    Dim displayVersionMinor As Byte
    Dim displayVersionBuild As Byte
    Dim displayBadBmpFlag As Byte
    Public displayVersionString As String

    Private log As ErrorLogging = New ErrorLogging()

    Public Async Function AutoLoadDisplay() As Task(Of Boolean)
        If Await RunTask(BUTTON_FIND_DEVICE) = True Then
            If Await RunTask(BUTTON_GET_DISPLAY_VERSION) = True Then
                ' Only a display reporting OK mode gets its boot sector erased and is found again.
                If displayMode = DISPLAY_MODE_OK Then
                    'erase boot
                    If Await RunTask(BUTTON_ERASE_DISPLAY_BOOT) = False Then
                        frmGlobal.UpdateErrorException = "Failed BUTTON_ERASE_DISPLAY_BOOT"
                        log.LogAppend(frmGlobal.UpdateErrorException & " (AutoLoadDisplay)")
                        Return False
                    End If
                    ' Blocks the calling thread for three seconds before searching for the device
                    ' again.
                    Thread.Sleep(3000)

                    'find device
                    If Await RunTask(BUTTON_FIND_DEVICE) = True Then
                        ' get version
                        If Await RunTask(BUTTON_GET_DISPLAY_VERSION) = True Then
                            'ok
                        Else
                            frmGlobal.UpdateErrorException = "Failed BUTTON_GET_DISPLAY_VERSION"
                            log.LogAppend(frmGlobal.UpdateErrorException & " (AutoLoadDisplay)")
                            Return False
                        End If
                    Else
                        frmGlobal.UpdateErrorException = "Failed BUTTON_FIND_DEVICE"
                        log.LogAppend(frmGlobal.UpdateErrorException & " (AutoLoadDisplay)")
                        Return False
                    End If
                End If
            Else
                frmGlobal.UpdateErrorException = "Failed BUTTON_GET_DISPLAY_VERSION"
                log.LogAppend(frmGlobal.UpdateErrorException & " (AutoLoadDisplay)")
                Return False
            End If
        Else
            frmGlobal.UpdateErrorException = "Failed BUTTON_FIND_DEVICE"
            log.LogAppend(frmGlobal.UpdateErrorException & " (AutoLoadDisplay)")
            Return False
        End If

        ' displayMode now holds the most recent reply, taken after the second find when that
        ' happened. Only boot mode (&H42) leads to a flash erase. If the device still reports
        ' &H44, the method returns True without erasing.
        If displayMode = DISPLAY_MODE_BOOT Then
            If Await RunTask(BUTTON_ERASE_DISPLAY_FLASH) Then
                'ok
            Else
                frmGlobal.UpdateErrorException = "Failed BUTTON_ERASE_DISPLAY_FLASH"
                log.LogAppend(frmGlobal.UpdateErrorException & " (AutoLoadDisplay)")
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' index is a Byte matched against Integer constants. Any unmatched code, such as 5, shows a
    ''' message box, is logged and returns False.
    ''' </summary>
    Public Async Function RunTask(index As Byte) As Task(Of Boolean)

        Dim _return As Boolean = False
        Select Case index
            Case BUTTON_ERASE_DISPLAY_BOOT
                _return = Await EraseDisplayBootSector()
            Case BUTTON_ERASE_DISPLAY_FLASH
                _return = Await EraseDisplayFlash()
            Case BUTTON_RUN_DISPLAY
                _return = Await RunProgram()
            Case BUTTON_REBOOT_DISPLAY
                _return = Await RebootDisplay()
            Case BUTTON_FIND_DEVICE
                ' The notification window is set before the HID search. FindTheHid is called
                ' directly, without Await.
                usb.NotificationWindow = My.Forms.frmDownloadBrowseOnly
                _return = usb.FindTheHid()
            Case BUTTON_GET_DISPLAY_VERSION
                _return = Await FindTheDisplay()
            Case Else
                MsgBox("UpdateDisplay - Not Done " & index.ToString)
                log.LogAppend("UpdateDisplay - Not Done " & index.ToString & " (RunTask)")
        End Select
        Return _return
    End Function

    ''' <summary>
    ''' Expected reply layout: byte 0 echo, byte 1 mode, bytes 2 to 4 version, byte 5 bad-bitmap
    ''' flag. For example, the reply 1, &amp;H42, 2, 5, 17, 0 gives boot mode and version "2.5.17".
    ''' </summary>
    Public Async Function FindTheDisplay() As Task(Of Boolean)

        If Await SendCommand(BUTTON_FIND_DEVICE) Then
            If dataFromEcu(0) = BUTTON_FIND_DEVICE Then
                displayMode = dataFromEcu(1)
                displayVersionMajor = dataFromEcu(2)
                displayVersionMinor = dataFromEcu(3)
                displayVersionBuild = dataFromEcu(4)

                displayVersionString = displayVersionMajor & "." & displayVersionMinor & "." & displayVersionBuild
                displayBadBmpFlag = dataFromEcu(5)

            Else
                ' A reply with the wrong echo clears every field and sets the version string to
                ' "N/A". A failed send leaves the earlier values untouched.
                displayVersionMajor = 0
                displayVersionMinor = 0
                displayVersionBuild = 0
                displayMode = 0
                displayBadBmpFlag = 0
                displayVersionString = "N/A"
                frmGlobal.UpdateErrorException = "Failed matching version."
                log.LogAppend(frmGlobal.UpdateErrorException & " (FindTheDisplay)")
                Return False
            End If
        Else
            frmGlobal.UpdateErrorException = "Failed finding version."
            log.LogAppend(frmGlobal.UpdateErrorException & " (FindTheDisplay)")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sends one program-flash command per non-blank line and stops at the first failed send.
    ''' Progress goes out through worker.ReportProgress with a CurrentState that carries the line
    ''' count.
    ''' </summary>
    Public Async Function ReadDisplayFile(worker As System.ComponentModel.BackgroundWorker, e As System.ComponentModel.DoWorkEventArgs, fileDownload As FileDownload) As Task(Of Boolean)

        Dim _moreInfo As Boolean = True
        Dim _currentState As New CurrentState
        Dim progressPercentage As Double = 0
        Dim cntr As Integer
        Dim oneLine As String

        Dim _lines() As String
        Dim _lineTotal As Integer
        Dim _progressMulti As Double
        Dim _linesRead As Integer

        ' LinesCounted is shared state. Resetting it here makes the count start at zero for each
        ' file.
        LinesCounted = 0

        ' reads the ecu file into lines() array
        _lines = GetFileArray(fileDownload)

        _lineTotal = _lines.Length
        ' Per-line fraction of the whole file. For 400 lines each line adds 0.0025, so after 200
        ' lines the progress is 0.5 and 50 is reported.
        _progressMulti = System.Math.Round(1 / _lineTotal, 10)
        frmGlobal.ProgressBarLabel = fileDownload.FileName
        frmGlobal.ProgressBarMaximum = _lineTotal

        _linesRead = 0

        Try

            For Each oneLine In _lines

                _linesRead += 1
                ' A blank line sends nothing but still goes through NextLine, so it counts toward
                ' the line total and the progress.
                If oneLine = "" Then
                    GoTo NextLine
                End If

                ConvertIntelData(oneLine)

                ' Copies the bytes decoded from the line into the outgoing buffer and sets the
                ' length that SendCommand will use.
                For cntr = 0 To intelDataLength - 1
                    dataToEcu(cntr) = intelData(cntr)
                Next
                dataToEcuLength = intelDataLength
                _moreInfo = Await SendCommand(BOOT_COMMAND_DISPLAY_PROGRAM_FLASH)
                ' Leaves the loop without counting or reporting the failed line.
                If Not _moreInfo Then Exit For

NextLine:
                LinesCounted += 1

                progressPercentage = progressPercentage + _progressMulti
                _currentState.LinesCounted = LinesCounted
                ' The fraction is scaled to a whole percentage. The state object carries the
                ' running line count.
                worker.ReportProgress(CInt(progressPercentage * 100), _currentState)

            Next

        Catch ex As Exception
            ' Any exception in conversion, sending or reporting ends the loop. Its message becomes
            ' the update error.
            frmGlobal.UpdateErrorException = ex.Message
            log.LogAppend(frmGlobal.UpdateErrorException & " (ReadDisplayFile)")
            _moreInfo = False
        End Try

        ' The loop stops on the first failed send. This holds False if a send failed or an
        ' exception ended the loop.
        Return _moreInfo
    End Function

    ''' <summary>
    ''' RunProgram, EraseDisplayBootSector and RebootDisplay report only whether the send succeeded.
    ''' Of the command wrappers here, only EraseDisplayFlash checks the reply echo.
    ''' </summary>
    Public Async Function RunProgram() As Task(Of Boolean)
        Return Await SendCommand(BOOT_COMMAND_DISPLAY_RUN_CODE)

    End Function
    Public Async Function EraseDisplayBootSector() As Task(Of Boolean)
        Return Await SendCommand(BOOT_COMMAND_DISPLAY_ERASE_BOOT)
    End Function

    Public Async Function EraseDisplayFlash() As Task(Of Boolean)

        ' Success needs both a successful send and reply byte 0 equal to the erase code 2. Either
        ' failure sets the same error text.
        If Await SendCommand(BOOT_COMMAND_DISPLAY_ERASE_FLASH) Then
            If dataFromEcu(0) <> BOOT_COMMAND_DISPLAY_ERASE_FLASH Then
                frmGlobal.UpdateErrorException = "Failed to BOOT_COMMAND_DISPLAY_ERASE_FLASH"
                log.LogAppend(frmGlobal.UpdateErrorException & " (EraseDisplayFlash)")
                Return False
            End If
        Else
            frmGlobal.UpdateErrorException = "Failed to BOOT_COMMAND_DISPLAY_ERASE_FLASH"
            log.LogAppend(frmGlobal.UpdateErrorException & " (EraseDisplayFlash)")
            Return False
        End If

        Debug.Print("eraseDisplayFlash done")
        log.LogAppend("EraseDisplayFlash done  (EraseDisplayFlash)")

        Return True
    End Function

    ''' <summary>
    ''' Any failed send is logged and returns False. A successful send returns True without reading
    ''' the reply.
    ''' </summary>
    Public Async Function RebootDisplay() As Task(Of Boolean)

        If Await SendCommand(BOOT_COMMAND_DISPLAY_REBOOT) Then
            'ok
            Return True
        End If
        frmGlobal.UpdateErrorException = "Failed BOOT_COMMAND_DISPLAY_REBOOT"
        log.LogAppend(frmGlobal.UpdateErrorException & " (RebootDisplay)")
        Return False

    End Function

End Class
