' Builds bootloader command packets, sends them over USB to a display or E4 device, and unpacks
' the reply, with helpers for reading files, parsing hex text and splitting integers into bytes.
' Callers first fill the shared public fields (dataToEcu and dataToEcuLength, or sfmAddress and
' sfmData), then call SendCommand with one of the command codes. SendCommand builds the payload,
' appends a CRC from Calcrc and byte-stuffs the result between SOH and EOT into
' frmGlobal.outputBuffer. It then exchanges reports through usb and unstuffs frmGlobal.inputBuffer
' into dataFromEcu. The 32-bit and 16-bit byte splitters provide the address and CRC bytes.
Imports System.IO
Imports System.Threading.Tasks

Public Class UpdateCommon

    ''' <summary>
    ''' Each command code becomes the first payload byte, and SendCommand chooses its packet layout
    ''' by this code.
    ''' </summary>
    Public Const BOOT_COMMAND_VERSION As Integer = 1
    Private Const BOOT_COMMAND_DISPLAY_ERASE_FLASH As Integer = 2
    Private Const BOOT_COMMAND_DISPLAY_PROGRAM_FLASH As Integer = 3
    Private Const BOOT_COMMAND_DISPLAY_READ_CRC As Integer = 4
    Private Const BOOT_COMMAND_DISPLAY_RUN_CODE As Integer = 5
    Private Const BOOT_COMMAND_E4_VERSION As Integer = 6
    Private Const BOOT_COMMAND_E4_ERASE_FLASH As Integer = 7
    Private Const BOOT_COMMAND_E4_PROGRAM_FLASH As Integer = 8
    Private Const BOOT_COMMAND_E4_FLASH_STATUS As Integer = 9
    Private Const BOOT_COMMAND_E4_FLASH_SETUP As Integer = 10
    Private Const BOOT_COMMAND_DISPLAY_REBOOT As Integer = 11
    Private Const BOOT_COMMAND_SFM_READ_STATUS As Integer = 12
    Private Const BOOT_COMMAND_SFM_BULK_ERASE As Integer = 13
    Private Const BOOT_COMMAND_SFM_WRITE_DATA As Integer = 14
    Private Const BOOT_COMMAND_E4_ERASE_CAL As Integer = 15
    Private Const BOOT_COMMAND_DISPLAY_ERASE_BOOT As Integer = 16
    Private Const BOOT_COMMAND_E4_ERASE_BOOT As Integer = 17
    ''' <summary>
    ''' Framing bytes: SOH opens a frame, EOT closes it, and DLE goes before any payload or CRC byte
    ''' equal to one of the three, so the receiver never mistakes data for framing.
    ''' </summary>
    Private Const BOOT_SOH As Integer = 1
    Private Const BOOT_EOT As Integer = 4
    Private Const BOOT_DLE As Integer = 16
    Public Enum DownloadType
        Browse
        FTP
        REST
        None
    End Enum
    Public Enum Area
        Firmware
        Display
        Bin
        Version
    End Enum
    Public Enum ZipAction
        Extract
        Delete
        Version
    End Enum

    ' this is general code for updating the display

    Private ReadOnly ecuFlashLength As Byte
    ''' <summary>
    ''' Payload source for the E4 program-flash command, which copies elements 0 through
    ''' ecuFlashLength after the command byte.
    ''' </summary>
    Private ReadOnly ecuFlashData(0 To 30) As Byte
                                                 'flash bootloader (commands 7,8,9,10)
    Public sfmAddress As UInteger
    Public sfmLength As UShort
    Public sfmData() As Byte
    Public sfmStatus As Byte
    ''' <summary>
    ''' Holds the unstuffed reply, which is everything after SOH up to and including the EOT byte,
    ''' with DLE escapes removed. It is zeroed at the start of every SendCommand.
    ''' </summary>
    Public dataFromEcu(0 To 300) As Byte
    ''' <summary>
    ''' Payload for the display program-flash command: the first dataToEcuLength bytes are sent
    ''' after the command byte.
    ''' </summary>
    Public dataToEcu(0 To 300) As Byte
    Public dataToEcuLength As Byte

    Public displayMode As Byte     'mode for display code
    Public diagnosticFlag As Boolean

    ''' <summary>
    ''' Filled by ConvertIntelData; intelDataLength is a Byte, so no more than 255 parsed bytes can
    ''' be counted.
    ''' </summary>
    Public intelData(0 To 300) As Byte 'intel
    Public intelDataLength As Byte   'intel
    Public LinesCounted As Integer = 0

    Public Function GetFileArray(fileDownload As FileDownload) As String()
        Dim fileText As String = String.Empty
        Try
            ' A failed read is only written to the console, and the method still returns normally.
            Using s As Stream = New MemoryStream(fileDownload.FileRaw)
                Dim reader As New StreamReader(s)
                fileText = reader.ReadToEnd()
            End Using
        Catch e As Exception
            Console.WriteLine("Exception caught in process: {0}", e)
        End Try

        ' Splits on LF or CRLF and drops blank lines. If the read fails, fileText is still empty,
        ' so an empty array is returned.
        Return fileText.Split(New String() {vbLf, vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Public Sub CheckForCommandLineArgs()
        Dim args As String() = System.Environment.GetCommandLineArgs()
        diagnosticFlag = False
        ' Index 0 is the program path, so it is checked as well; the "-d" match ignores case.
        For i As Integer = 0 To UBound(args)
            Select Case args(i).ToLower
                Case "-d"
                    diagnosticFlag = True
            End Select
        Next

        diagnosticFlag = False

        If diagnosticFlag Then

        End If

    End Sub

    ' crc-ccitt algorithm
    Public Function Calcrc(ByVal data() As Byte, ByVal count As Integer) As Integer
        ' CRC-CCITT, MSB first, starting at 0. Bits above 16 are never cleared inside the loop,
        ' but shifts only move bits upward, so they cannot affect the low 16 bits kept by the
        ' final mask. Example: data {&H01}, count 1 gives &H0100, and after eight shifts the
        ' result is &H1021.
        Dim crcValue As Integer = 0
        Dim tmp As Integer
        For loop1 As Integer = 0 To (count - 1)
            tmp = data(loop1)
            crcValue = (crcValue Xor (tmp << 8))
            For loop2 As Integer = 0 To 7
                If (crcValue And 32768) <> 0 Then
                    crcValue = ((crcValue << 1) Xor &H1021)   'use 0x1021 polynomial
                Else
                    crcValue = crcValue << 1
                End If
            Next loop2
        Next loop1
        Calcrc = crcValue And 65535
    End Function

    ''' <summary>
    ''' Starts at index 1, so the first character is skipped, and each following pair of hex digits
    ''' becomes one byte. Example: ":0A0B" gives intelData {10, 11} and intelDataLength 2. The text
    ''' after the first character must have an even length, or the last Substring throws.
    ''' </summary>
    Public Sub ConvertIntelData(ByVal x As String)  'intel

        Dim count As Byte = 0

        'parse hex data into byte array
        For loop1 = 1 To (x.Length - 1) Step 2
            intelData(count) = Convert.ToByte(x.Substring(loop1, 2), 16)
            count = count + 1
        Next
        intelDataLength = count

    End Sub

    ''' <summary>
    ''' Example: &amp;H1234 gives &amp;H34 here and &amp;H12 from HighByteUI.
    ''' </summary>
    Public Function LowByteUI(ByVal data As UShort) As Byte
        LowByteUI = data And &HFF
    End Function

    Public Function HighByteUI(ByVal data As UShort) As Byte
        HighByteUI = data \ &H100
    End Function

    ''' <summary>
    ''' Byte0UL, Byte1UL and Byte2UL take bits 0–7, 8–15 and 16–23. Example: &amp;H123456 gives
    ''' &amp;H56, &amp;H34 and &amp;H12.
    ''' </summary>
    Public Function Byte0UL(ByVal data As Integer) As Byte
        Byte0UL = data And &HFF
    End Function

    Public Function Byte1UL(ByVal data As Integer) As Byte
        Byte1UL = (data \ &H100) And &HFF
    End Function

    Public Function Byte2UL(ByVal data As Integer) As Byte
        Byte2UL = (data \ &H10000) And &HFF
    End Function

    Public Function FileToBytes(ByVal filePath As String) As Byte()
        ' Throws with the path in the message when the file does not exist, instead of returning
        ' an empty array.
        If System.IO.File.Exists(filePath) = False Then
            Throw New System.Exception("File Not Found: " & filePath)
        Else
            Dim data() As Byte = System.IO.File.ReadAllBytes(filePath)
            Return data
        End If
    End Function

    ''' <summary>
    ''' The command is untyped and is matched against the constants. The result is the USB exchange
    ''' outcome, and it is False when nothing is sent.
    ''' </summary>
    Public Async Function SendCommand(ByVal command) As Task(Of Boolean)
        Dim outputBytes(0 To 1000) As Byte
        Dim hasFrame As Boolean = True
        Dim sendFrame As Boolean = False
        Dim sendReport As Boolean = False
        Dim useReport As Boolean = False
        Dim result As Boolean = False
        Dim count As Byte
        Dim byte1 As Integer
        For byte1 = 0 To UBound(dataFromEcu)
            dataFromEcu(byte1) = 0
        Next
        Select Case command
            Case BOOT_COMMAND_VERSION
                count = 1
                outputBytes(0) = BOOT_COMMAND_VERSION
            Case BOOT_COMMAND_DISPLAY_ERASE_FLASH
                Debug.Print("SC: display erase flash")
                count = 1
                outputBytes(0) = BOOT_COMMAND_DISPLAY_ERASE_FLASH
            Case BOOT_COMMAND_DISPLAY_PROGRAM_FLASH
                count = dataToEcuLength + 1
                outputBytes(0) = BOOT_COMMAND_DISPLAY_PROGRAM_FLASH
                For byte1 = 0 To (dataToEcuLength - 1)
                    outputBytes(byte1 + 1) = dataToEcu(byte1)
                Next
                useReport = False
                sendReport = False
            Case BOOT_COMMAND_DISPLAY_READ_CRC
                MsgBox("Not Done", MsgBoxStyle.Critical, frmGlobal.msgBoxTitle)
            Case BOOT_COMMAND_DISPLAY_RUN_CODE
                count = 1
                outputBytes(0) = BOOT_COMMAND_DISPLAY_RUN_CODE
                ' With hasFrame False, the exchange is called with (True, False) and no reply is
                ' parsed.
                hasFrame = False
            Case BOOT_COMMAND_DISPLAY_ERASE_BOOT
                Debug.Print("SC: display Erase Boot Flash")
                count = 1
                ' The byte sent is the display erase-flash code; this case differs only in
                ' skipping reply parsing.
                outputBytes(0) = BOOT_COMMAND_DISPLAY_ERASE_FLASH
                hasFrame = False
            Case BOOT_COMMAND_E4_VERSION
                count = 1
                outputBytes(0) = BOOT_COMMAND_E4_VERSION
            Case BOOT_COMMAND_E4_ERASE_BOOT
                Debug.Print("SC: E4 Erase Boot Flash")
                count = 1
                outputBytes(0) = BOOT_COMMAND_E4_ERASE_FLASH
                hasFrame = False
            Case BOOT_COMMAND_E4_ERASE_FLASH
                Debug.Print("SC: E4 Erase Flash")
                count = 1
                outputBytes(0) = BOOT_COMMAND_E4_ERASE_FLASH
            Case BOOT_COMMAND_E4_PROGRAM_FLASH
                count = CByte(1 + ecuFlashLength)
                outputBytes(0) = BOOT_COMMAND_E4_PROGRAM_FLASH
                For byte1 = 0 To ecuFlashLength
                    outputBytes(byte1 + 1) = ecuFlashData(byte1)
                Next
                count = CByte(count + 3)
            Case BOOT_COMMAND_E4_FLASH_STATUS
                count = 1
                outputBytes(0) = BOOT_COMMAND_E4_FLASH_STATUS
            Case BOOT_COMMAND_E4_FLASH_SETUP
                count = 1
                outputBytes(0) = BOOT_COMMAND_E4_FLASH_SETUP
            Case BOOT_COMMAND_DISPLAY_REBOOT
                count = 1
                outputBytes(0) = BOOT_COMMAND_DISPLAY_REBOOT
                hasFrame = False
            Case BOOT_COMMAND_SFM_READ_STATUS
                count = 1
                outputBytes(0) = BOOT_COMMAND_SFM_READ_STATUS
                Debug.Print("sendCommand: send SFM Status")
            Case BOOT_COMMAND_SFM_BULK_ERASE
                count = 1
                outputBytes(0) = BOOT_COMMAND_SFM_BULK_ERASE
                Debug.Print("send SFM Bulk Erase")
            Case BOOT_COMMAND_SFM_WRITE_DATA
                ' Layout: code, 24-bit address high byte first, a zero, the length, then the data.
                ' Example: sfmAddress &H012345 with 4 data bytes gives 0E 01 23 45 00 04 d0..d3
                ' and count 10. Because count is a Byte, sfmData may hold at most 249 bytes.
                sfmLength = CUShort(sfmData.Length)
                count = CByte(sfmLength + 6)
                outputBytes(0) = BOOT_COMMAND_SFM_WRITE_DATA
                outputBytes(1) = Byte2UL(CInt(sfmAddress))
                outputBytes(2) = Byte1UL(CInt(sfmAddress))
                outputBytes(3) = Byte0UL(CInt(sfmAddress))
                outputBytes(4) = 0
                outputBytes(5) = CByte(sfmLength)
                For byte1 = 0 To (sfmLength - 1)
                    outputBytes(byte1 + 6) = sfmData(byte1)
                Next
            Case BOOT_COMMAND_E4_ERASE_CAL
                count = 1
                outputBytes(0) = BOOT_COMMAND_E4_ERASE_CAL
                Debug.Print("send E4 Erase Cal")
            Case Else
                ' A count of 0 skips sending, so SendCommand returns False.
                count = 0
                MsgBox("sendCommand: Unknown Command " & command)
        End Select

        If count > 0 Then
            ' sendFrame is never set to True in this method, so the framed branch is the one that
            ' runs.
            If sendFrame = False Then
                ' The CRC covers the unstuffed payload and is appended low byte first. Example:
                ' payload {01} has CRC &H1021, so the bytes 01 21 10 are stuffed into the frame 01
                ' 10 01 21 10 10 04, with length 7.
                Dim crc As UShort = CUShort(Calcrc(outputBytes, count))
                outputBytes(count) = LowByteUI(crc)
                outputBytes(count + 1) = HighByteUI(crc)
                count = CByte(count + 2)
                Dim byte2 As UShort = 0
                frmGlobal.outputBuffer(byte2) = BOOT_SOH
                byte2 = byte2 + 1
                For loop1 = 0 To (count - 1)
                    If (outputBytes(loop1) = BOOT_SOH Or outputBytes(loop1) = BOOT_DLE Or outputBytes(loop1) = BOOT_EOT) Then
                        frmGlobal.outputBuffer(byte2) = BOOT_DLE
                        byte2 = byte2 + 1
                    End If
                    frmGlobal.outputBuffer(byte2) = outputBytes(loop1)
                    byte2 = byte2 + 1
                Next
                frmGlobal.outputBuffer(byte2) = BOOT_EOT
                byte2 = byte2 + 1
                ' CByte throws when the stuffed frame exceeds 255 bytes.
                frmGlobal.outputBufferLength = CByte(byte2)
            Else
                frmGlobal.outputBufferLength = count
                For byte1 = 0 To count
                    frmGlobal.outputBuffer(byte1) = outputBytes(byte1)
                Next

            End If
            If hasFrame = True Then
                result = usb.ExchangeInputAndOutputReports(sendReport, useReport)
                Dim byte2 As Integer
                Dim ecuIndex As UShort
                Dim endFrame As Boolean
                byte2 = 0
                endFrame = False
                If result Then
                    Do While endFrame = False
                        ' Bytes before the first SOH are skipped.
                        If frmGlobal.inputBuffer(byte2) = BOOT_SOH Then
                            ecuIndex = 0
                            byte2 = byte2 + 1
                            Do While endFrame = False And byte2 <= UBound(frmGlobal.inputBuffer)
                                ' After a DLE, the next byte is stored as data without the EOT
                                ' check, so an escaped EOT does not end the frame. An unescaped
                                ' EOT is still stored and then ends the frame.
                                If frmGlobal.inputBuffer(byte2) = BOOT_DLE And byte2 < UBound(frmGlobal.inputBuffer) Then
                                    byte2 = byte2 + 1
                                ElseIf frmGlobal.inputBuffer(byte2) = BOOT_EOT Then
                                    endFrame = True
                                End If
                                dataFromEcu(ecuIndex) = frmGlobal.inputBuffer(byte2)
                                byte2 = byte2 + 1
                                ecuIndex = ecuIndex + 1
                            Loop
                        Else
                            byte2 = byte2 + 1
                        End If
                        ' If no EOT arrives, parsing stops at the end of inputBuffer with whatever
                        ' was collected. The CRC in the reply is not checked here.
                        If byte2 > UBound(frmGlobal.inputBuffer) Then
                            endFrame = True
                        End If
                    Loop
                Else
                    ' When the exchange fails, dataFromEcu stays all zeros from the reset at the
                    ' top.
                    endFrame = True
                End If
            Else
                result = usb.ExchangeInputAndOutputReports(True, False)
            End If
        End If

        Return result

    End Function

End Class
