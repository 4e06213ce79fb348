Imports System.IO
Imports System.IO.Compression
Imports System.Text

Public Class DisplayUpdateTests

    ' The three file names use both version forms DownloadNX6.ParseVersion's comments name:
    ' "versionX.XX.hex" and "vX.XX.bin" / "vX.XX.s2".
    Private Const DisplayName As String = "version6.2.1.hex"
    Private Const ImageName As String = "v1.0.12.bin"
    Private Const ControllerName As String = "v6.21.s2"
    ' A small S-record file (header and end records, checksums FC); it is only listed, never written.
    Private Shared ReadOnly ControllerFile As Byte() = Encoding.ASCII.GetBytes("S0030000FC" & vbCrLf & "S9030000FC" & vbCrLf)

    <Fact>
    Public Sub UpdateWritesTheFilesDataToTheDisplaysFlashAndSfm()
        ' Two data records at &H10100 and &H10110 (the second holds SOH, EOT and DLE, which the
        ' frame must escape), after an extended linear address record giving &H0001 0000.
        Dim first As Byte() = Enumerable.Range(0, 16).Select(Function(i) CByte(&HA0 + i)).ToArray()
        Dim second As Byte() = {1, 4, 16, &H55, &HAA, 0, &HFF, &H10}
        Dim hex As String = String.Join(vbCrLf, Record(4, 0, {0, 1}), Record(0, &H100, first),
                                        Record(0, &H110, second), Record(1, 0, {})) & vbCrLf
        ' 300 image bytes: nine 32-byte blocks and a 12-byte tail.
        Dim image As Byte() = Enumerable.Range(0, 300).Select(Function(i) CByte((i * 37 + 5) And &HFF)).ToArray()
        Dim nx6 As String = MakeNx6(Path.Combine(Path.GetTempPath(), "DisplayUpdateTests"), "update",
                                    Encoding.ASCII.GetBytes(hex), image)

        Assert.True(UpdateThroughTheWindow(nx6), frmGlobal.UpdateErrorException)

        Assert.Equal(&H10100L, StandInDisplay.FlashBaseAddress)
        Assert.Equal(first.Concat(second).ToArray(), StandInDisplay.FlashBytes)
        Assert.Equal(image, StandInDisplay.SfmBytes)
    End Sub

    <Fact>
    Public Sub ALineThatIsNotSentFailsTheUpdateAndEndsTheWrite()
        ' The 54-byte record's frame (SOH, 62 body and CRC bytes, none escaped, EOT) is 64 bytes,
        ' one more than a report carries, so its send fails; the record after it must not be sent.
        Dim first As Byte() = Enumerable.Range(0, 16).Select(Function(i) CByte(&HA0 + i)).ToArray()
        Dim big As Byte() = Enumerable.Range(0, 54).Select(Function(i) CByte(&H20 + i Mod &H40)).ToArray()
        Dim hex As String = String.Join(vbCrLf, Record(4, 0, {0, 1}), Record(0, &H100, first),
                                        Record(0, &H200, big), Record(0, &H300, first), Record(1, 0, {})) & vbCrLf
        Dim nx6 As String = MakeNx6(Path.Combine(Path.GetTempPath(), "DisplayUpdateTests"), "midfail",
                                    Encoding.ASCII.GetBytes(hex), {0})

        Assert.False(UpdateThroughTheWindow(nx6))

        Assert.Equal(first, StandInDisplay.FlashBytes)
    End Sub

    <Fact>
    Public Sub AReplyIsTakenOnlyOnceItsReadHasEnded()
        ' As in the window's BackgroundWorker: the exchanges run on a pool thread while the UI
        ' thread pumps its messages. A reply taken before GetInputReportData has ended the read
        ' can be cut short, so each must find the read ended and the version whole.
        Dim failures As New List(Of String)
        Ui.Run(
            Sub()
                initGlobalData()
                Assert.True(usb.FindTheHid())
                OnAPoolThread(
                    Function()
                        Dim display As New UpdateDisplay
                        For n As Integer = 1 To 2000
                            Dim found As Boolean = display.FindTheDisplay().GetAwaiter().GetResult()
                            If frmGlobal.waitForDataFlag Or Not found Or display.displayVersionString <> "6.2.3" Then
                                failures.Add(n & ": " & display.displayVersionString & " " & frmGlobal.UpdateErrorException)
                            End If
                        Next
                        Return True
                    End Function)
            End Sub)
        Assert.Empty(failures)
    End Sub

    ' Loads the .nx6 into the update window and runs the update, as Choose .nx6 and Update do,
    ' and gives whether the update succeeded.
    Private Shared Function UpdateThroughTheWindow(nx6 As String) As Boolean
        Dim updated As Boolean
        Ui.Run(
            Sub()
                initGlobalData()
                Using window As New frmDownloadBrowseOnly()
                    window.Show()
                    Assert.True(window.LoadNx6(nx6), window.txtVersions.Text)
                    Assert.True(window.LoadUpdateFiles(), frmGlobal.UpdateErrorException)
                    updated = OnAPoolThread(Function() window.RunUpdate())
                End Using
            End Sub)
        Return updated
    End Function

    ' Runs work on a pool thread, as the window's BackgroundWorker does, while this UI thread
    ' pumps its messages (the progress the work reports), and gives its result.
    Private Shared Function OnAPoolThread(work As Func(Of Boolean)) As Boolean
        Dim running As Task(Of Boolean) = Task.Run(work)
        Do Until running.IsCompleted
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        Loop
        Return running.GetAwaiter().GetResult()
    End Function

    <Fact>
    Public Sub GetVersionsFromPathReadsBothVersionForms()
        Directory.CreateDirectory(frmGlobal.TmpFileLocation)
        MakeNx6(frmGlobal.TmpFileLocation, "versions", Encoding.ASCII.GetBytes(Record(1, 0, {})), {0})

        Dim versions As New Dictionary(Of String, String)
        Assert.True(New DownloadNX6().GetVersionsFromPath(UpdateCommon.Area.Version, "versions.nx6", versions))

        Assert.Equal("6.2.1", versions("LatestDisplayVersion"))
        Assert.Equal("1.0.12", versions("LatestBinVersion"))
        Assert.Equal("6.21", versions("LatestECUVersion"))
    End Sub

    <Fact>
    Public Sub DownloadFilesWithNoServerGivesNothing()
        ' Nothing listens on the list's address on this machine, so the connection is refused.
        Assert.Null(New HttpAPI().DownloadFiles("token"))
    End Sub

    <Fact>
    Public Sub SendCommandEscapesTheFrameAndCarriesTheBodysCrc()
        ' Program flash (3) with data 16 4 1: the body is 03 10 04 01.
        ' CRC-CCITT (polynomial &H1021, start 0): per byte, crc Xor= byte << 8, then 8 times
        ' "shift left; if bit 16 came out, Xor &H1021" (all kept to 16 bits):
        '   03: 0300 0600 0C00 1800 3000 6000 C000 9021 3063
        '   10: 2063 40C6 818C 1339 2672 4CE4 99C8 23B1 4762
        '   04: 4362 86C4 1DA9 3B52 76A4 ED48 CAB1 8543 1AA7
        '   01: 1BA7 374E 6E9C DD38 AA51 4483 8906 022D 045A
        ' so the CRC is &H045A, sent 5A 04, and its 04 is escaped too.
        Dim expected As Byte() = {1, 3, 16, 16, 16, 4, 16, 1, &H5A, 16, 4, 4}

        Ui.Run(
            Sub()
                initGlobalData()
                Dim update As New UpdateCommon
                update.dataToEcu(0) = 16
                update.dataToEcu(1) = 4
                update.dataToEcu(2) = 1
                update.dataToEcuLength = 3
                ' Only the frame is checked: with the connection closed the exchange fails at once
                ' instead of waiting for an answer.
                usb.CloseCommunications()
                update.SendCommand(3).GetAwaiter().GetResult()
            End Sub)

        Assert.Equal(expected.Length, CInt(frmGlobal.outputBufferLength))
        Assert.Equal(expected, frmGlobal.outputBuffer.Take(expected.Length).ToArray())
    End Sub

    <Fact>
    Public Sub AnImageBlockThatCannotBeFramedFailsTheImageWrite()
        ' The first block goes out as it is; the second, 32 DLE bytes, needs 32 escapes, more
        ' than the 65-byte report buffer holds, so the write cannot succeed.
        Dim image As Byte() = Enumerable.Range(32, 32).Select(Function(i) CByte(i)).Concat(Enumerable.Repeat(CByte(16), 32)).ToArray()
        Ui.Run(
            Sub()
                initGlobalData()
                Assert.True(usb.FindTheHid())
                Using worker As New ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True}
                    Dim file As New FileDownload With {.FileName = ImageName, .FileRaw = image}
                    Assert.False(New UpdateBin().ReadImageFile(worker, New ComponentModel.DoWorkEventArgs(Nothing), file).GetAwaiter().GetResult())
                End Using
            End Sub)
    End Sub

    ' One Intel hex record: ":", length, address (high, low), type, data, checksum (the two's
    ' complement of the sum of the other bytes), e.g. Record(1, 0, {}) = ":00000001FF".
    Private Shared Function Record(type As Byte, address As Integer, data As Byte()) As String
        Dim bytes As New List(Of Byte) From {CByte(data.Length), CByte(address >> 8), CByte(address And &HFF), type}
        bytes.AddRange(data)
        bytes.Add(CByte((256 - bytes.Sum(Function(b) CInt(b)) Mod 256) Mod 256))
        Return ":" & String.Concat(bytes.Select(Function(b) b.ToString("X2")))
    End Function

    ' Writes folder\name.nx6 holding the display file, the image file and the controller file.
    Private Shared Function MakeNx6(folder As String, name As String, display As Byte(), image As Byte()) As String
        Directory.CreateDirectory(folder)
        Dim nx6 As String = Path.Combine(folder, name & ".nx6")
        Using stream As New FileStream(nx6, FileMode.Create), archive As New ZipArchive(stream, ZipArchiveMode.Create)
            For Each entry In {(DisplayName, display), (ImageName, image), (ControllerName, ControllerFile)}
                Using output As Stream = archive.CreateEntry(entry.Item1).Open()
                    output.Write(entry.Item2, 0, entry.Item2.Length)
                End Using
            Next
        End Using
        Return nx6
    End Function

End Class
