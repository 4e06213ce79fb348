' Runs the serial-flash stage of a firmware update through the command channel that SendCommand
' provides. PreUploadBin finds the display and reads its version. If the display mode allows it,
' PreUploadBin sends a bulk erase and polls the status until it reads zero. ReadImageFile then
' sends the downloaded image in 32-byte chunks with the write command and moves sfmAddress forward
' after each one. The methods share sfmData, sfmLength, sfmAddress, sfmStatus and dataFromEcu, so
' the erase must finish before any chunk is written. Failures store a message in
' frmGlobal.UpdateErrorException and append it to the log.
Imports System.Threading
Imports System.ComponentModel
Partial Public Class UpdateBin
    Inherits UpdateCommon

    Private Const BOOT_COMMAND_SFM_READ_STATUS As Integer = 12
    Private Const BOOT_COMMAND_SFM_BULK_ERASE As Integer = 13
    Private Const BOOT_COMMAND_SFM_WRITE_DATA As Integer = 14
    Private Const BUTTON_SFM_STATUS As Integer = 8
    Private Const BUTTON_SFM_ERASE As Integer = 9
    ''' <summary>
    ''' ReadImageFile checks this flag on each pass and ends the write loop when it is set.
    ''' </summary>
    Private ReadOnly stopTaskFlag As Boolean
    Private log As ErrorLogging = New ErrorLogging()

    ''' <summary>
    ''' Maps a button index to a flash command: 9 erases and 8 reads the status. Any other index
    ''' shows a message and returns False.
    ''' </summary>
    Public Async Function RunTask(index As Byte) As Task(Of Boolean)
        Dim result = False
        Select Case index
            Case BUTTON_SFM_ERASE
                result = Await SfmBulkErase()
            Case BUTTON_SFM_STATUS
                result = Await GetSfmStatus()
            Case Else
                MsgBox("Not Done " & index)
        End Select
        Return result
    End Function

    Public Async Function PreUploadBin(worker As BackgroundWorker, e As DoWorkEventArgs) As Task(Of Boolean)

        frmGlobal.ProgressBarMaximum = Integer.MaxValue
        Dim state As New CurrentState
        Dim display As New UpdateDisplay

        If Await display.RunTask(UpdateDisplay.BUTTON_FIND_DEVICE) Then
            If Await display.RunTask(UpdateDisplay.BUTTON_GET_DISPLAY_VERSION) Then
                ' Only display modes OK and BOOT erase the flash; any other mode returns True
                ' without erasing.
                If display.displayMode = UpdateDisplay.DISPLAY_MODE_OK _
                    Or display.displayMode = UpdateDisplay.DISPLAY_MODE_BOOT Then
                    If Await RunTask(BUTTON_SFM_ERASE) Then
                        ' The result of this first status read is not checked; the loop below does
                        ' the real polling.
                        Await GetSfmStatus()
                        Dim sfmEraseDone As Boolean = False
                        frmGlobal.ProgressBarLabel = "Preparing for download"

                        Dim dots As String()
                        Do While Not sfmEraseDone
                            Dim eraseStatus = Await GetSfmStatus()
                            If eraseStatus Then
                                ' A status of 0 is the only value that ends the poll. Any other
                                ' value keeps the loop going with no limit on the number of
                                ' passes.
                                If sfmStatus = 0 Then
                                    sfmEraseDone = True
                                End If
                            Else
                                sfmEraseDone = True
                                frmGlobal.UpdateErrorException = "Failed GetSfmStatusAsync "
                                log.LogAppend(frmGlobal.UpdateErrorException & " (PreUploadBin)1")
                                Return False
                            End If
                            ' Each pass adds one dot at each end of the label. "Preparing for
                            ' download" splits into 1 part, so after n passes the label splits
                            ' into 2n+1 parts. At n=25 that is 51 parts, and the label resets.
                            dots = frmGlobal.ProgressBarLabel.Split("."c)
                            If dots.Length > 50 Then
                                frmGlobal.ProgressBarLabel = "Preparing for download"
                            Else
                                frmGlobal.ProgressBarLabel = "." & frmGlobal.ProgressBarLabel & "."

                            End If
                            ' Blocks the worker thread for 15 ms per poll. -99 is passed in place
                            ' of a real percentage.
                            Thread.Sleep(15)
                            worker.ReportProgress(-99, state)
                        Loop

                    Else
                        frmGlobal.UpdateErrorException = "Failed BUTTON_SFM_ERASE"
                        log.LogAppend(frmGlobal.UpdateErrorException & " (PreUploadBin)2")
                        Return False
                    End If

                End If
            Else
                frmGlobal.UpdateErrorException = "Failed BUTTON_GET_DISPLAY_VERSION"
                log.LogAppend(frmGlobal.UpdateErrorException & " (PreUploadBin)3")
                Return False
            End If
        Else
            frmGlobal.UpdateErrorException = "Failed to find display. - Please press 'Menu/Update/Update' on display and try again or restart the display."
            log.LogAppend(frmGlobal.UpdateErrorException & " (PreUploadBin)4")
            Return False
        End If

        Return True

    End Function

    Public Async Function ReadImageFile(worker As BackgroundWorker, e As DoWorkEventArgs, fileDownload As FileDownload) As Task(Of Boolean)
        Dim eofFound As Boolean = False
        Dim uploadSuccess As Boolean = False
        Dim fileRaw As Byte()
        Dim totalLines As Double
        Dim eventProgress As Double
        Dim state As CurrentState
        Dim currentProgress As Double
        Dim indexJump As Integer
        Dim index As Integer
        Dim ex As Exception

        Try
            fileRaw = fileDownload.FileRaw
            ' Counts 32-byte chunks as a Double. For example, a 1024-byte file gives 32 chunks, so
            ' each chunk adds 0.03125 to currentProgress.
            totalLines = fileRaw.Length / 32
            eventProgress = Math.Round(1 / totalLines, 10)
            state = New CurrentState
            currentProgress = 0
            indexJump = 0
            frmGlobal.ProgressBarMaximum = CInt(totalLines)
            frmGlobal.ProgressBarLabel = fileDownload.FileName
            index = 0
            Do
                ' Takes the next slice of up to 32 bytes. Only the final slice can be shorter.
                sfmData = fileRaw.Skip(indexJump).Take(32).ToArray
                If Not eofFound Then
                    ' A short slice is still sent; it only marks this pass as the last one.
                    If sfmData.Length < 32 Then eofFound = True
                    sfmLength = 32
                    uploadSuccess = Await SendCommand(BOOT_COMMAND_SFM_WRITE_DATA)
                    sfmAddress = sfmAddress + sfmLength
                End If

                ' A failed write ends the loop, and uploadSuccess stays False for the return
                ' value.
                If Not uploadSuccess Or stopTaskFlag Then eofFound = True
                indexJump += 32
                ' Ends the loop when the file length is an exact multiple of 32, because then no
                ' short slice ever appears.
                If indexJump >= fileRaw.Length Then eofFound = True
                index += 1
                ' LinesCounted keeps counting across calls; it is copied into state for the
                ' progress handler.
                LinesCounted += 1

                currentProgress += eventProgress
                state.LinesCounted = LinesCounted
                worker.ReportProgress(CInt(currentProgress * 100), state)
            Loop Until eofFound


        Catch ex
            ' Any exception during reading or sending is logged and makes the method return False.
            log.LogAppend(ex.Message & " (ReadImageFile)")
            uploadSuccess = False
        End Try


        Return uploadSuccess
    End Function

    Public Async Function SfmBulkErase() As Task(Of Boolean)
        If Await SendCommand(BOOT_COMMAND_SFM_BULK_ERASE) Then
            ' The erase counts as accepted only when the first response byte echoes command code
            ' 13.
            If dataFromEcu(0) = BOOT_COMMAND_SFM_BULK_ERASE Then
                Return True
            End If
        End If
        frmGlobal.UpdateErrorException = "Failed BOOT_COMMAND_SFM_BULK_ERASE"
        log.LogAppend(frmGlobal.UpdateErrorException & " (SfmBulkErase)")
        Return False

    End Function
    Public Async Function GetSfmStatus() As Task(Of Boolean)
        If Await SendCommand(BOOT_COMMAND_SFM_READ_STATUS) Then
            ' The status value is the second response byte. A wrong echo sets 255 and returns
            ' False without setting an error message; only a failed send sets one.
            If dataFromEcu(0) = BOOT_COMMAND_SFM_READ_STATUS Then
                sfmStatus = dataFromEcu(1)
            Else
                sfmStatus = 255
                Return False
            End If
        Else
            frmGlobal.UpdateErrorException = "Failed: BOOT_COMMAND_SFM_READ_STATUS"
            log.LogAppend(frmGlobal.UpdateErrorException & " (GetSfmStatus)")
            Return False
        End If
        Return True
    End Function

End Class
