' STAND-IN for the engine controller behind the FTDI D2XX driver's .NET wrapper. This is NOT the
' real controller (nor the real wrapper, see FTDI.vb): it is one plain object in the same process
' that answers the serial protocol exactly as src/frmCom.vb writes and reads it, and holds the
' FTDI chip's EEPROM. Beyond its identity bytes (hello) it has no canned answers: everything it
' sends back comes from what it was sent or from the sensors file.
'
' Protocol (every command is one byte; the answer is queued at once, nothing is ever sent unasked):
'   &H68 hello         -> 17 bytes: "P" "E" "E"(running), version 3-5, build date 6-8, 0 at 9,
'                         boot loader 10-12, hardware rev 13, comm interface rev 14, "E" "P".
'   write commands     -> "Z"; then the next N bytes written (in one Write or several) are the
'                         frame, stored as sent; nothing is answered after the frame.
'                         &H0E config 90, &H15 &H17 &H19 &H33 &H35 stages 128, &H1D user inputs
'                         90, &H37 water/meth 75, &H39 wheelie and heater 75.
'   read commands      -> (write code - 1) the frame last stored by its write command, byte for
'                         byte; before any write, N bytes "P" "E" 0 ... 0 "E" "P".
'   &H3A manage tune   -> "Z"; then takes its 6-byte frame.
'   &H3D reset default -> "Z"; forgets every stored frame.
'   &H0B save data     -> 6 bytes "P" "E" hi lo "E" "P": the count is the number of frames
'                         stored (0 to 9), high byte first.
'   &H0A &H0C &H20     -> 64 bytes "P" "E" b2 ... b61 "E" "P", b2..b61 from the sensors file.
'   anything else      -> no answer.
'
' Sensors file: its path is in the environment variable CONTROLLER_SENSORS. It is read again at
' every real-time request, so it can be edited while the program runs. Plain text, one line per
' command:
'     <command> <byte 2> <byte 3> ... <byte 61>
'   e.g.  0C 13 88 01     (rpm 5000, valid, for readRealTimeSensors)
' Every token is one or two hex digits (no prefix), separated by spaces or tabs. The first token
' is the command code (0A, 0C or 20); the rest are the frame's bytes from byte 2 on. Missing bytes
' are 0; bytes past byte 61 are ignored. Everything from a "#" to the end of a line is a comment;
' blank lines, and lines with a token that is not 1-2 hex digits, are ignored. When several lines
' give the same command, the last one counts. With no variable, no file, an unreadable file or no
' line for the command, bytes 2-61 are 0.
'
' EEPROM image (the stand-in's own layout, 256 bytes = 128 words, words little-endian):
'   bytes 0-1 VendorID, 2-3 ProductID, 4 flags (bit 0 SelfPowered, bit 1 SerNumEnable),
'   strings as a length byte then ASCII: Manufacturer at 8 (up to 31 chars), ManufacturerID at
'   40 (15), Description at 56 (63), SerialNumber at 120 (15); user area bytes 160-255 (96).
'   It starts as a unit programmed by frmCom.WriteEEprom: "Maximizer 6", serial " ",
'   manufacturer "Sample Devices", self powered.

Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace FTD2XX_NET

    Friend NotInheritable Class StandInController

        ''' <summary>The one controller every FTDI instance talks to.</summary>
        Friend Shared ReadOnly Device As New StandInController()

        Friend Const LocationId As UInteger = &H2011
        Friend Const DefaultVendorId As UShort = &H403
        Friend Const DefaultProductId As UShort = &H6015
        Friend Const UserAreaSize As Integer = 96
        Friend Const SensorsVariable As String = "CONTROLLER_SENSORS"

        ' Identity bytes of the hello answer.
        Private Shared ReadOnly FirmwareVersion As Byte() = {4, 1, 0}
        Private Shared ReadOnly BuildDate As Byte() = {12, 3, 24}
        Private Shared ReadOnly BootLoaderVersion As Byte() = {1, 2, 0}
        Private Const HardwareRev As Byte = 2
        Private Const CommInterfaceRev As Byte = 1

        Private Const LetterZ As Byte = 90          ' "Z"
        Private Const CmdHello As Integer = &H68
        Private Const CmdManageTune As Integer = &H3A
        Private Const CmdResetDefaults As Integer = &H3D
        Private Const CmdSaveData As Integer = &HB
        Private Const RealTimeFrameLength As Integer = 64
        Private Const TuneFrameLength As Integer = 6

        ''' <summary>Write command -> length of the frame that follows it. Its read command is one less.</summary>
        Private Shared ReadOnly WriteFrameLengths As New Dictionary(Of Integer, Integer) From {
            {&HE, 90},
            {&H15, 128}, {&H17, 128}, {&H19, 128}, {&H33, 128}, {&H35, 128},
            {&H1D, 90},
            {&H37, 75},
            {&H39, 75}}

        Private Shared ReadOnly RealTimeCommands As Integer() = {&HA, &HC, &H20}

        Private ReadOnly gate As New Object()
        Private ReadOnly rxQueue As New Queue(Of Byte)()
        Private ReadOnly stored As New Dictionary(Of Integer, Byte())()   ' write command -> frame
        Private frameCommand As Integer            ' command whose frame is being taken
        Private frame As Byte()                    ' Nothing when no frame is expected
        Private frameCount As Integer

        ' EEPROM image
        Private Const EepromSize As Integer = 256
        Private Const UserAreaStart As Integer = 160
        Private Const FlagSelfPowered As Byte = 1
        Private Const FlagSerNumEnable As Byte = 2
        Private Const ManufacturerAt As Integer = 8, ManufacturerRoom As Integer = 32
        Private Const ManufacturerIdAt As Integer = 40, ManufacturerIdRoom As Integer = 16
        Private Const DescriptionAt As Integer = 56, DescriptionRoom As Integer = 64
        Private Const SerialNumberAt As Integer = 120, SerialNumberRoom As Integer = 16
        Private ReadOnly eeprom(EepromSize - 1) As Byte

        Private Sub New()
            WriteEeprom(New FTDI.FT_XSERIES_EEPROM_STRUCTURE With {
                .Description = "Maximizer 6",
                .SerialNumber = " ",
                .Manufacturer = "Sample Devices",
                .SelfPowered = True})
        End Sub

        ' ================= Serial side =================

        ''' <summary>Bytes written by the program.</summary>
        Friend Sub Receive(data As Byte(), count As Integer)
            SyncLock gate
                For i As Integer = 0 To count - 1
                    TakeByte(data(i))
                Next
            End SyncLock
        End Sub

        ''' <summary>Moves up to count queued bytes into buffer; returns how many.</summary>
        Friend Function Send(buffer As Byte(), count As Integer) As Integer
            SyncLock gate
                Dim n As Integer = Math.Min(count, rxQueue.Count)
                For i As Integer = 0 To n - 1
                    buffer(i) = rxQueue.Dequeue()
                Next
                Return n
            End SyncLock
        End Function

        Friend ReadOnly Property Waiting As Integer
            Get
                SyncLock gate
                    Return rxQueue.Count
                End SyncLock
            End Get
        End Property

        Friend Sub DropWaiting()
            SyncLock gate
                rxQueue.Clear()
            End SyncLock
        End Sub

        Private Sub TakeByte(b As Byte)
            If frame IsNot Nothing Then
                frame(frameCount) = b
                frameCount += 1
                If frameCount = frame.Length Then
                    If frameCommand <> CmdManageTune Then stored(frameCommand) = frame
                    frame = Nothing
                End If
                Return
            End If

            Dim command As Integer = b
            If command = CmdHello Then
                Answer(HelloAnswer())
            ElseIf WriteFrameLengths.ContainsKey(command) Then
                Answer(LetterZ)
                ExpectFrame(command, WriteFrameLengths(command))
            ElseIf WriteFrameLengths.ContainsKey(command + 1) Then
                Dim saved As Byte() = Nothing
                If stored.TryGetValue(command + 1, saved) Then
                    Answer(saved)
                Else
                    Answer(EmptyFrame(WriteFrameLengths(command + 1)))
                End If
            ElseIf command = CmdManageTune Then
                Answer(LetterZ)
                ExpectFrame(command, TuneFrameLength)
            ElseIf command = CmdResetDefaults Then
                stored.Clear()
                Answer(LetterZ)
            ElseIf command = CmdSaveData Then
                Dim reply As Byte() = EmptyFrame(6)
                reply(2) = CByte(stored.Count \ 256)
                reply(3) = CByte(stored.Count Mod 256)
                Answer(reply)
            ElseIf Array.IndexOf(RealTimeCommands, command) >= 0 Then
                Dim reply As Byte() = EmptyFrame(RealTimeFrameLength)
                Dim values As Byte() = SensorBytes(command)
                Array.Copy(values, 0, reply, 2, values.Length)
                Answer(reply)
            End If
            ' Any other command gets no answer.
        End Sub

        Private Sub ExpectFrame(command As Integer, length As Integer)
            frameCommand = command
            frame = New Byte(length - 1) {}
            frameCount = 0
        End Sub

        Private Sub Answer(ParamArray bytes As Byte())
            For Each b As Byte In bytes
                rxQueue.Enqueue(b)
            Next
        End Sub

        Private Shared Function HelloAnswer() As Byte()
            Dim reply As Byte() = EmptyFrame(17)
            reply(2) = CByte(AscW("E"))   ' running, not in boot mode
            Array.Copy(FirmwareVersion, 0, reply, 3, 3)
            Array.Copy(BuildDate, 0, reply, 6, 3)
            Array.Copy(BootLoaderVersion, 0, reply, 10, 3)
            reply(13) = HardwareRev
            reply(14) = CommInterfaceRev
            Return reply
        End Function

        ''' <summary>"P" "E", zeros, "E" "P".</summary>
        Private Shared Function EmptyFrame(length As Integer) As Byte()
            Dim f(length - 1) As Byte
            f(0) = CByte(AscW("P"))
            f(1) = CByte(AscW("E"))
            f(length - 2) = CByte(AscW("E"))
            f(length - 1) = CByte(AscW("P"))
            Return f
        End Function

        ''' <summary>Bytes 2 to 61 of a real-time frame, from the sensors file (format at the top).</summary>
        Private Shared Function SensorBytes(command As Integer) As Byte()
            Dim result(RealTimeFrameLength - 5) As Byte
            Dim fileName As String = Environment.GetEnvironmentVariable(SensorsVariable)
            If String.IsNullOrEmpty(fileName) Then Return result

            Dim content As String
            Try
                Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete),
                      reader As New StreamReader(stream)
                    content = reader.ReadToEnd()
                End Using
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse
                                       TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
                Return result
            End Try

            For Each line As String In content.Split(ControlChars.Lf)
                Dim hash As Integer = line.IndexOf("#"c)
                If hash >= 0 Then line = line.Substring(0, hash)
                Dim tokens As String() = line.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                If tokens.Length = 0 Then Continue For
                Dim values(tokens.Length - 1) As Byte
                Dim valid As Boolean = True
                For i As Integer = 0 To tokens.Length - 1
                    If tokens(i).Length > 2 OrElse Not Byte.TryParse(tokens(i), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, values(i)) Then
                        valid = False
                        Exit For
                    End If
                Next
                If Not valid OrElse values(0) <> command Then Continue For
                Array.Clear(result, 0, result.Length)
                Array.Copy(values, 1, result, 0, Math.Min(values.Length - 1, result.Length))
            Next
            Return result
        End Function

        ' ================= USB side: EEPROM =================

        ''' <summary>Stores the fields; False (nothing written) when a string is too long for its place.</summary>
        Friend Function WriteEeprom(ee As FTDI.FT_XSERIES_EEPROM_STRUCTURE) As Boolean
            SyncLock gate
                If Not Fits(ee.Manufacturer, ManufacturerRoom) OrElse Not Fits(ee.ManufacturerID, ManufacturerIdRoom) OrElse
                   Not Fits(ee.Description, DescriptionRoom) OrElse Not Fits(ee.SerialNumber, SerialNumberRoom) Then Return False
                Array.Clear(eeprom, 0, UserAreaStart)
                PutWord(0, ee.VendorID)
                PutWord(2, ee.ProductID)
                If ee.SelfPowered Then eeprom(4) = eeprom(4) Or FlagSelfPowered
                If ee.SerNumEnable Then eeprom(4) = eeprom(4) Or FlagSerNumEnable
                PutString(ManufacturerAt, ee.Manufacturer)
                PutString(ManufacturerIdAt, ee.ManufacturerID)
                PutString(DescriptionAt, ee.Description)
                PutString(SerialNumberAt, ee.SerialNumber)
                Return True
            End SyncLock
        End Function

        Friend Sub ReadEeprom(ee As FTDI.FT_XSERIES_EEPROM_STRUCTURE)
            SyncLock gate
                ee.VendorID = GetWord(0)
                ee.ProductID = GetWord(2)
                ee.SelfPowered = (eeprom(4) And FlagSelfPowered) <> 0
                ee.SerNumEnable = (eeprom(4) And FlagSerNumEnable) <> 0
                ee.Manufacturer = GetString(ManufacturerAt)
                ee.ManufacturerID = GetString(ManufacturerIdAt)
                ee.Description = GetString(DescriptionAt)
                ee.SerialNumber = GetString(SerialNumberAt)
            End SyncLock
        End Sub

        ''' <summary>Word at a word address; False when the address is outside the image.</summary>
        Friend Function ReadEepromWord(address As UInteger, ByRef value As UShort) As Boolean
            If address >= EepromSize \ 2 Then Return False
            SyncLock gate
                value = GetWord(CInt(address) * 2)
            End SyncLock
            Return True
        End Function

        ''' <summary>Copies as much of the user area as the buffer holds; returns how many bytes.</summary>
        Friend Function ReadUserArea(buffer As Byte()) As Integer
            SyncLock gate
                Dim n As Integer = Math.Min(buffer.Length, UserAreaSize)
                Array.Copy(eeprom, UserAreaStart, buffer, 0, n)
                Return n
            End SyncLock
        End Function

        ''' <summary>Writes the bytes at the start of the user area; False when they do not fit.</summary>
        Friend Function WriteUserArea(data As Byte()) As Boolean
            If data.Length > UserAreaSize Then Return False
            SyncLock gate
                Array.Copy(data, 0, eeprom, UserAreaStart, data.Length)
            End SyncLock
            Return True
        End Function

        Private Shared Function Fits(s As String, room As Integer) As Boolean
            Return s Is Nothing OrElse s.Length < room
        End Function

        Private Sub PutWord(at As Integer, value As UShort)
            eeprom(at) = CByte(value And &HFF)
            eeprom(at + 1) = CByte(value >> 8)
        End Sub

        Private Function GetWord(at As Integer) As UShort
            Return CUShort(eeprom(at) Or (CInt(eeprom(at + 1)) << 8))
        End Function

        Private Sub PutString(at As Integer, s As String)
            Dim bytes As Byte() = Encoding.ASCII.GetBytes(If(s, ""))
            eeprom(at) = CByte(bytes.Length)
            Array.Copy(bytes, 0, eeprom, at + 1, bytes.Length)
        End Sub

        Private Function GetString(at As Integer) As String
            Return Encoding.ASCII.GetString(eeprom, at + 1, eeprom(at))
        End Function

    End Class

End Namespace
