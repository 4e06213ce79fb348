' STAND-IN for the display unit that src/usb.vb updates over USB HID. It is NOT the display's
' firmware: it is a plain device, in the same process, written from the way src/UpdateCommon.vb,
' src/updateDisplay.vb and src/UpdateBin.vb talk to it, that the Windows HID API stand-ins
' (Hid.vb, DeviceManagement.vb, FileIO.vb) put behind usb.vb.
'
' The "USB device" is a pseudo-terminal (Linux, under Mono): the display opens /dev/ptmx with a
' FileStream, makes the slave side raw (tcgetattr, cfmakeraw, tcsetattr) so no byte is
' translated, and serves the master side on a background thread. The slave's path is the
' device path that usb.vb opens with FileIO.CreateFile. Every 65-byte output report read from the
' master is one command; an answer goes back as one 65-byte input report. Start runs once per
' process, on the first device search.
'
' Boot protocol, as UpdateCommon.SendCommand frames it. A report is the report ID byte (0), then
' SOH, the body, the CRC-CCITT of the body (polynomial &H1021, starting at 0) low byte first, and
' EOT, with a DLE in front of every SOH, DLE or EOT byte among the body and CRC bytes; the rest of
' the report is padding. A command whose CRC does not match gets no answer. The first body byte
' is the command, and an answer's first body byte repeats it:
'   1  version       answers 1, mode, major, minor, build, bad-bitmap flag
'                    (mode &H44 = running, "OK"; &H42 = boot mode)
'   2  erase flash   in OK mode: goes to boot mode, no answer;
'                    in boot mode: erases the flash, answers 2
'   3  program flash body: the Intel hex record's bytes (length, address high, address low, type,
'                    data, checksum); a data record (type 0) stores its data bytes at the
'                    record's address, types 2 and 4 set the upper address that later data
'                    records add to, and an end-of-file record (type 1) clears it; answers 3
'   5  run           goes to OK mode, no answer
'   11 reboot        writes the flash to display-flash.bin and the SFM to display-sfm.bin in
'                    Path.GetTempPath(), goes to OK mode, no answer
'   12 SFM status    answers 12, 0 (0 = ready)
'   13 SFM erase     erases the SFM, answers 13
'   14 SFM write     body: address (3 bytes, high byte first), length (2 bytes, high byte first),
'                    data; stores the data at the address, answers 14
' Any other command gets no answer.
'
' Flash and SFM are erased to &HFF. The flash image runs from the lowest address written since it
' was last erased to the highest (so a file's bytes line up with the .hex's, as
' objcopy -I ihex -O binary --gap-fill 0xff lays them out); the SFM image runs from address 0 to
' the highest address written. FlashBytes, FlashBaseAddress and SfmBytes let a test read them.

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32.SafeHandles

Public NotInheritable Class StandInDisplay

    Friend Const VendorId As UShort = &H4D8US
    Friend Const ProductId As UShort = &H3CUS
    Friend Const ReportLength As Short = 65

    Private Const SOH As Byte = 1
    Private Const EOT As Byte = 4
    Private Const DLE As Byte = 16

    Private Const COMMAND_VERSION As Byte = 1
    Private Const COMMAND_ERASE_FLASH As Byte = 2
    Private Const COMMAND_PROGRAM_FLASH As Byte = 3
    Private Const COMMAND_RUN As Byte = 5
    Private Const COMMAND_REBOOT As Byte = 11
    Private Const COMMAND_SFM_STATUS As Byte = 12
    Private Const COMMAND_SFM_ERASE As Byte = 13
    Private Const COMMAND_SFM_WRITE As Byte = 14

    Private Const MODE_BOOT As Byte = &H42
    Private Const MODE_OK As Byte = &H44
    Private Const VERSION_MAJOR As Byte = 6
    Private Const VERSION_MINOR As Byte = 2
    Private Const VERSION_BUILD As Byte = 3
    Private Const BAD_BITMAP_FLAG As Byte = 0
    Private Const SFM_STATUS_READY As Byte = 0

    Private Const ERASED As Byte = &HFF
    ' The widest flash image kept, from its lowest address to its highest.
    Private Const MAX_FLASH_SPAN As Long = 256L * 1024 * 1024

    Private Const FLASH_FILE_NAME As String = "display-flash.bin"
    Private Const SFM_FILE_NAME As String = "display-sfm.bin"

    Private Shared ReadOnly startLock As New Object()
    Private Shared devicePathValue As String
    Private Shared master As FileStream
    Private Shared masterFd As Integer
    Private Shared slaveFd As Integer = -1

    ' The display's state, read and written under memoryLock.
    Private Shared ReadOnly memoryLock As New Object()
    Private Shared mode As Byte = MODE_OK
    Private Shared flash As Byte() = New Byte() {}
    Private Shared flashLength As Integer
    Private Shared flashBase As Long
    Private Shared sfm As Byte() = New Byte() {}
    Private Shared sfmLength As Integer
    Private Shared upperAddress As Long

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A copy of the flash image: FlashBaseAddress first, unwritten bytes &HFF. Empty when nothing
    ''' has been written since the flash was last erased.
    ''' </summary>
    Public Shared ReadOnly Property FlashBytes As Byte()
        Get
            SyncLock memoryLock
                Return CopyOf(flash, flashLength)
            End SyncLock
        End Get
    End Property

    ''' <summary>The address of FlashBytes(0).</summary>
    Public Shared ReadOnly Property FlashBaseAddress As Long
        Get
            SyncLock memoryLock
                Return flashBase
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' A copy of the SFM image from address 0 to the highest address written, unwritten bytes
    ''' &HFF. Empty when nothing has been written since the SFM was last erased.
    ''' </summary>
    Public Shared ReadOnly Property SfmBytes As Byte()
        Get
            SyncLock memoryLock
                Return CopyOf(sfm, sfmLength)
            End SyncLock
        End Get
    End Property

    ''' <summary>The device path (the pseudo-terminal's slave), or Nothing before Start.</summary>
    Friend Shared ReadOnly Property DevicePath As String
        Get
            SyncLock startLock
                Return devicePathValue
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Starts the display the first time it is called in the process, and gives its device path.
    ''' Gives Nothing, with the reason on standard error, when the pseudo-terminal cannot be set
    ''' up; a later call tries again.
    ''' </summary>
    Friend Shared Function Start() As String
        SyncLock startLock
            If devicePathValue IsNot Nothing Then Return devicePathValue
            Dim newMaster As FileStream = Nothing
            Dim newSlaveFd As Integer = -1
            Try
                newMaster = New FileStream("/dev/ptmx", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 4096, False)
                ' Under Mono the handle's value is the file descriptor.
                Dim fd As Integer = newMaster.SafeFileHandle.DangerousGetHandle().ToInt32()
                Check(Native.grantpt(fd), "grantpt")
                Check(Native.unlockpt(fd), "unlockpt")
                Dim namePointer As IntPtr = Native.ptsname(fd)
                If namePointer = IntPtr.Zero Then Throw New IOException("ptsname failed, errno " & Marshal.GetLastWin32Error())
                Dim slavePath As String = Marshal.PtrToStringAnsi(namePointer)

                ' The display keeps the slave open itself, so that the master stays readable while
                ' usb.vb closes and reopens its handles, and the raw settings stay in place.
                newSlaveFd = Native.open(slavePath, Native.O_RDWR Or Native.O_NOCTTY)
                Check(newSlaveFd, "open " & slavePath)
                Dim termios(511) As Byte
                Check(Native.tcgetattr(newSlaveFd, termios), "tcgetattr")
                Native.cfmakeraw(termios)
                Check(Native.tcsetattr(newSlaveFd, Native.TCSANOW, termios), "tcsetattr")

                master = newMaster
                masterFd = fd
                slaveFd = newSlaveFd
                Dim server As New Thread(AddressOf Serve) With {.IsBackground = True, .Name = "stand-in display"}
                server.Start()
                devicePathValue = slavePath
                Return devicePathValue
            Catch ex As Exception
                If newSlaveFd >= 0 Then Native.close(newSlaveFd)
                If newMaster IsNot Nothing Then newMaster.Dispose()
                Console.Error.WriteLine("Stand-in display: cannot set up its pseudo-terminal: " & ex.Message)
                Return Nothing
            End Try
        End SyncLock
    End Function

    ''' <summary>Discards the input reports waiting to be read on a handle opened on the display.</summary>
    Friend Shared Function DiscardWaitingInput(handle As SafeFileHandle) As Boolean
        Dim added As Boolean = False
        Try
            handle.DangerousAddRef(added)
            Return Native.tcflush(handle.DangerousGetHandle().ToInt32(), Native.TCIFLUSH) = 0
        Catch ex As ObjectDisposedException
            Return False
        Finally
            If added Then handle.DangerousRelease()
        End Try
    End Function

    ' The display's thread: reads one output report at a time from the master and answers it.
    Private Shared Sub Serve()
        Dim report(ReportLength - 1) As Byte
        Do
            Try
                ReadReport(report)
                Dim answer As Byte() = AnswerTo(report)
                If answer IsNot Nothing Then WriteAll(FrameAnswer(answer))
            Catch ex As ThreadAbortException
                Return
            Catch ex As Exception
                Console.Error.WriteLine("Stand-in display: " & ex.Message)
                Thread.Sleep(50)
            End Try
        Loop
    End Sub

    Private Shared Sub ReadReport(report As Byte())
        Dim chunk(report.Length - 1) As Byte
        Dim filled As Integer = 0
        Do While filled < report.Length
            Dim n As Long = Native.read(masterFd, chunk, New IntPtr(report.Length - filled)).ToInt64()
            If n > 0 Then
                Buffer.BlockCopy(chunk, 0, report, filled, CInt(n))
                filled += CInt(n)
            ElseIf n < 0 Then
                Dim errno As Integer = Marshal.GetLastWin32Error()
                If errno <> Native.EINTR Then Thread.Sleep(20)
            Else
                Thread.Sleep(20)
            End If
        Loop
    End Sub

    Private Shared Sub WriteAll(data As Byte())
        Dim written As Integer = 0
        Do While written < data.Length
            Dim rest(data.Length - written - 1) As Byte
            Buffer.BlockCopy(data, written, rest, 0, rest.Length)
            Dim n As Long = Native.write(masterFd, rest, New IntPtr(rest.Length)).ToInt64()
            If n > 0 Then
                written += CInt(n)
            ElseIf Marshal.GetLastWin32Error() <> Native.EINTR Then
                Throw New IOException("writing the answer failed, errno " & Marshal.GetLastWin32Error())
            End If
        Loop
    End Sub

    ' Gives the answer's body for one output report, or Nothing when there is none.
    Private Shared Function AnswerTo(report As Byte()) As Byte()
        Dim body As Byte() = Unframe(report)
        If body Is Nothing OrElse body.Length < 3 Then Return Nothing
        Dim length As Integer = body.Length - 2
        Dim crc As Integer = Crc16(body, length)
        If body(length) <> (crc And &HFF) OrElse body(length + 1) <> (crc >> 8) Then
            Console.Error.WriteLine("Stand-in display: CRC mismatch, command ignored")
            Return Nothing
        End If

        SyncLock memoryLock
            Select Case body(0)
                Case COMMAND_VERSION
                    Return New Byte() {COMMAND_VERSION, mode, VERSION_MAJOR, VERSION_MINOR, VERSION_BUILD, BAD_BITMAP_FLAG}
                Case COMMAND_ERASE_FLASH
                    If mode = MODE_BOOT Then
                        EraseFlash()
                        Return New Byte() {COMMAND_ERASE_FLASH}
                    End If
                    mode = MODE_BOOT
                    Return Nothing
                Case COMMAND_PROGRAM_FLASH
                    ProgramRecord(body, 1, length - 1)
                    Return New Byte() {COMMAND_PROGRAM_FLASH}
                Case COMMAND_RUN
                    mode = MODE_OK
                    Return Nothing
                Case COMMAND_REBOOT
                    SaveToFiles()
                    mode = MODE_OK
                    Return Nothing
                Case COMMAND_SFM_STATUS
                    Return New Byte() {COMMAND_SFM_STATUS, SFM_STATUS_READY}
                Case COMMAND_SFM_ERASE
                    sfm = New Byte() {}
                    sfmLength = 0
                    Return New Byte() {COMMAND_SFM_ERASE}
                Case COMMAND_SFM_WRITE
                    If length >= 6 Then
                        Dim address As Integer = (CInt(body(1)) << 16) Or (CInt(body(2)) << 8) Or body(3)
                        Dim count As Integer = Math.Min((CInt(body(4)) << 8) Or body(5), length - 6)
                        WriteSfm(address, body, 6, count)
                    End If
                    Return New Byte() {COMMAND_SFM_WRITE}
                Case Else
                    Console.Error.WriteLine("Stand-in display: command " & body(0) & " ignored")
                    Return Nothing
            End Select
        End SyncLock
    End Function

    ' The body of the first frame in the report (escapes removed, CRC bytes kept), or Nothing.
    Private Shared Function Unframe(report As Byte()) As Byte()
        Dim i As Integer = 1
        Do While i < report.Length AndAlso report(i) <> SOH
            i += 1
        Loop
        Dim body As New List(Of Byte)
        i += 1
        Do While i < report.Length
            Dim b As Byte = report(i)
            If b = DLE Then
                i += 1
                If i >= report.Length Then Exit Do
                body.Add(report(i))
            ElseIf b = EOT Then
                Return body.ToArray()
            ElseIf b = SOH Then
                body.Clear()
            Else
                body.Add(b)
            End If
            i += 1
        Loop
        Return Nothing
    End Function

    ' One 65-byte input report: report ID 0, then the framed body with its CRC.
    Private Shared Function FrameAnswer(body As Byte()) As Byte()
        Dim crc As Integer = Crc16(body, body.Length)
        Dim unescaped As New List(Of Byte)(body)
        unescaped.Add(CByte(crc And &HFF))
        unescaped.Add(CByte(crc >> 8))
        Dim report(ReportLength - 1) As Byte
        Dim n As Integer = 1
        report(n) = SOH : n += 1
        For Each b As Byte In unescaped
            If b = SOH OrElse b = DLE OrElse b = EOT Then
                report(n) = DLE : n += 1
            End If
            report(n) = b : n += 1
        Next
        report(n) = EOT
        Return report
    End Function

    ' CRC-CCITT: polynomial &H1021, starting at 0, most significant bit first.
    Private Shared Function Crc16(data As Byte(), count As Integer) As Integer
        Dim crc As Integer = 0
        For i As Integer = 0 To count - 1
            crc = crc Xor (CInt(data(i)) << 8)
            For bit As Integer = 0 To 7
                If (crc And &H8000) <> 0 Then
                    crc = ((crc << 1) Xor &H1021) And &HFFFF
                Else
                    crc = (crc << 1) And &HFFFF
                End If
            Next
        Next
        Return crc
    End Function

    ' Applies one Intel hex record: record(start) is its length byte, count the bytes present.
    Private Shared Sub ProgramRecord(record As Byte(), start As Integer, count As Integer)
        If count < 4 Then Return
        Dim dataLength As Integer = Math.Min(CInt(record(start)), count - 4)
        Dim address As Integer = (CInt(record(start + 1)) << 8) Or record(start + 2)
        Dim dataStart As Integer = start + 4
        Select Case record(start + 3)
            Case 0
                WriteFlash(upperAddress + address, record, dataStart, dataLength)
            Case 1
                upperAddress = 0
            Case 2
                If dataLength >= 2 Then upperAddress = ((CLng(record(dataStart)) << 8) Or record(dataStart + 1)) << 4
            Case 4
                If dataLength >= 2 Then upperAddress = ((CLng(record(dataStart)) << 8) Or record(dataStart + 1)) << 16
        End Select
    End Sub

    Private Shared Sub EraseFlash()
        flash = New Byte() {}
        flashLength = 0
        flashBase = 0
        upperAddress = 0
    End Sub

    Private Shared Sub WriteFlash(address As Long, data As Byte(), start As Integer, count As Integer)
        If count <= 0 Then Return
        If flashLength = 0 Then
            flashBase = address
        End If
        Dim low As Long = Math.Min(flashBase, address)
        Dim high As Long = Math.Max(flashBase + flashLength, address + count)
        If high - low > MAX_FLASH_SPAN Then
            Console.Error.WriteLine("Stand-in display: flash record at &H" & address.ToString("X") & " ignored, the image would span over " & MAX_FLASH_SPAN & " bytes")
            Return
        End If
        If low < flashBase Then
            ' Grow downwards: move what is held up by the difference.
            Dim shift As Integer = CInt(flashBase - low)
            Dim grown As Byte() = NewErased(flashLength + shift)
            Buffer.BlockCopy(flash, 0, grown, shift, flashLength)
            flash = grown
            flashLength += shift
            flashBase = low
        End If
        Dim needed As Integer = CInt(high - flashBase)
        flash = Reserve(flash, needed)
        Buffer.BlockCopy(data, start, flash, CInt(address - flashBase), count)
        flashLength = Math.Max(flashLength, needed)
    End Sub

    Private Shared Sub WriteSfm(address As Integer, data As Byte(), start As Integer, count As Integer)
        If count <= 0 Then Return
        Dim needed As Integer = address + count
        sfm = Reserve(sfm, needed)
        Buffer.BlockCopy(data, start, sfm, address, count)
        sfmLength = Math.Max(sfmLength, needed)
    End Sub

    ' The array, or a larger erased copy of it, with room for at least needed bytes.
    Private Shared Function Reserve(image As Byte(), needed As Integer) As Byte()
        If needed <= image.Length Then Return image
        Dim grown As Byte() = NewErased(CInt(Math.Max(needed, Math.Min(2L * image.Length, MAX_FLASH_SPAN))))
        Buffer.BlockCopy(image, 0, grown, 0, image.Length)
        Return grown
    End Function

    Private Shared Function NewErased(length As Integer) As Byte()
        Dim image(length - 1) As Byte
        For i As Integer = 0 To length - 1
            image(i) = ERASED
        Next
        Return image
    End Function

    Private Shared Function CopyOf(image As Byte(), length As Integer) As Byte()
        Dim copy(length - 1) As Byte
        Buffer.BlockCopy(image, 0, copy, 0, length)
        Return copy
    End Function

    ' Writes each file under a temporary name first, so that a file seen under its own name is
    ' complete.
    Private Shared Sub SaveToFiles()
        Dim folder As String = Path.GetTempPath()
        SaveFile(Path.Combine(folder, FLASH_FILE_NAME), CopyOf(flash, flashLength))
        SaveFile(Path.Combine(folder, SFM_FILE_NAME), CopyOf(sfm, sfmLength))
    End Sub

    Private Shared Sub SaveFile(fileName As String, bytes As Byte())
        Dim partFile As String = fileName & ".part"
        File.WriteAllBytes(partFile, bytes)
        If File.Exists(fileName) Then File.Delete(fileName)
        File.Move(partFile, fileName)
    End Sub

    Private Shared Sub Check(result As Integer, what As String)
        If result < 0 Then Throw New IOException(what & " failed, errno " & Marshal.GetLastWin32Error())
    End Sub

    ' libc, for the pseudo-terminal.
    Private NotInheritable Class Native
        Friend Const O_RDWR As Integer = 2
        Friend Const O_NOCTTY As Integer = &O400
        Friend Const TCSANOW As Integer = 0
        Friend Const TCIFLUSH As Integer = 0
        Friend Const EINTR As Integer = 4

        <DllImport("libc", SetLastError:=True)>
        Friend Shared Function grantpt(fd As Integer) As Integer
        End Function

        <DllImport("libc", SetLastError:=True)>
        Friend Shared Function unlockpt(fd As Integer) As Integer
        End Function

        <DllImport("libc", SetLastError:=True)>
        Friend Shared Function ptsname(fd As Integer) As IntPtr
        End Function

        <DllImport("libc", SetLastError:=True, CharSet:=CharSet.Ansi, BestFitMapping:=False)>
        Friend Shared Function open(path As String, flags As Integer) As Integer
        End Function

        <DllImport("libc", SetLastError:=True)>
        Friend Shared Function close(fd As Integer) As Integer
        End Function

        <DllImport("libc", SetLastError:=True)>
        Friend Shared Function tcgetattr(fd As Integer, <[In], Out> termios As Byte()) As Integer
        End Function

        <DllImport("libc", SetLastError:=True)>
        Friend Shared Sub cfmakeraw(<[In], Out> termios As Byte())
        End Sub

        <DllImport("libc", SetLastError:=True)>
        Friend Shared Function tcsetattr(fd As Integer, optionalActions As Integer, <[In]> termios As Byte()) As Integer
        End Function

        <DllImport("libc", SetLastError:=True)>
        Friend Shared Function tcflush(fd As Integer, queueSelector As Integer) As Integer
        End Function

        <DllImport("libc", SetLastError:=True)>
        Friend Shared Function read(fd As Integer, <Out> buffer As Byte(), count As IntPtr) As IntPtr
        End Function

        <DllImport("libc", SetLastError:=True)>
        Friend Shared Function write(fd As Integer, <[In]> buffer As Byte(), count As IntPtr) As IntPtr
        End Function
    End Class

End Class
