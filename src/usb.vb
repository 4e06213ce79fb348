Option Explicit On
Imports System.IO
Imports System.Timers
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting.Messaging
''' <summary>
''' All routines here share one handle, one FileStream and one detected flag, so CloseCommunications
''' drops the connection for every caller at once.
''' </summary>
Module usb '----------------------------------------------------------------------------------------------------
    ' Module that implement usb communications.
    Private Const MODULE_NAME As String = "USB"
    Friend NotificationWindow As brateLor.frmDownloadBrowseOnly
    Dim MyHid As New Hid()
    Dim MyDeviceManagement As New DeviceManagement
    Private deviceNotificationHandle As IntPtr
    Public Sub usbSetup()
    End Sub
    ''' <summary>
    ''' A read timeout closes the whole connection and clears myDeviceDetected, so the next
    ''' ReadAndWriteToDevice searches for the device again.
    ''' </summary>
    Public Sub OnReadTimeout(source As Object, e As ElapsedEventArgs)
        CloseCommunications()
    End Sub
    ''' <summary>
    ''' Returns True when a device with the vendor and product IDs below answers HidD_GetAttributes.
    ''' The read/write stream is only prepared when Result is still True at the check further down.
    ''' </summary>
    Public Function FindTheHid() As Boolean

        REM		Uses a series of API calls to locate a HID-class device
        REM		by its Vendor ID and Product ID.
        Dim detailData() As Byte
        Dim deviceFound As Boolean
        ' Room for up to 128 paths. The search loop runs until a match is found or all 128 slots
        ' have been visited.
        Dim devicePathName(127) As String
        Dim hidGuid As Guid
        Dim myProductId As Integer
        Dim myVendorId As Integer
        Dim Result As Boolean

        myDeviceDetected = False                           'Default to device NOT found.
        myVendorId = &H4D8
        myProductId = &H3C

        ' The same GUID is used for the device search and for the removal-notification
        ' registration.
        Hid.HidD_GetHidGuid(hidGuid)					'Fills a System.Guid object with the HID device's GUID.

        deviceFound = MyDeviceManagement.FindDeviceFromGuid(hidGuid, devicePathName)

        REM		Fills DevicePathName() with the device paths for any and all
        REM		devices that match the GUID.
        REM		Returns with True if one or more matches are found, False otherwise.

        Dim devicesTried As Integer = 0
        Dim devicesAnswered As Integer = 0

        Dim Device As Integer
        If deviceFound = True Then

            ' device found... loop until we find theright one or go through all devices connected.
            Device = 0
            Do

                devicesTried += 1

                REM			For each device in DevicePathName(), open a handle to the device 
                REM			with CreateFile().
                REM	Open communications with the device and get a handle for it.

                hidHandle = FileIO.CreateFile(devicePathName(Device), 0UL, FileIO.FILE_SHARE_READ Or FileIO.FILE_SHARE_WRITE, IntPtr.Zero, FileIO.OPEN_EXISTING, 0, 0)   'No access rights requested, otherwise we would be locking the MAX6 to the app

                REM			If the handle is valid,
                REM			try getting the device's attributes.

                If (hidHandle.IsInvalid = False) Then
                    ' Size must be filled in before HidD_GetAttributes, because the API uses it to
                    ' check the structure.
                    MyHid.DeviceAttributes.Size = Marshal.SizeOf(MyHid.DeviceAttributes)
                    Result = Hid.HidD_GetAttributes(hidHandle, MyHid.DeviceAttributes)
                    REM				Fills the DeviceInformation.Attributes structure with
                    REM				the IDs, Version Number, and Product Number for the device.
                    REM				Ignore devices for which this request fails.

                    If (Result = True) Then
                        devicesAnswered += 1

                        REM					Compare the Vendor and Product IDs to those of the target.
                        If ((MyHid.DeviceAttributes.VendorID = myVendorId) And (MyHid.DeviceAttributes.ProductID = myProductId)) Then

                            myDeviceDetected = True
                            myDevicePathName = devicePathName(Device)

                        Else
                            myDeviceDetected = False
                            hidHandle.Close()                    'If it's not a match, close the handle.
                        End If
                    Else

                        REM				There was a problem in retrieving the information.

                        myDeviceDetected = False
                        hidHandle.Close()

                    End If
                End If

                REM			Keep looking until we find the device or get to the last device.

                Device += 1                     'Next device.

            Loop Until (myDeviceDetected Or Device = devicePathName.Length)
        End If

        '   If the target device was detected, prepare to send and receive reports.
        If (myDeviceDetected = True) Then

            REM		The HID device was found, so store its capabilities 
            REM		and report buffer lengths.

            REM		Register to receive notifications if the device is removed.

            Try
                If NotificationWindow IsNot Nothing Then                        'The handle to the window to receive notifications.
                    ' Without NotificationWindow no removal notifications are registered, and
                    ' Result keeps the True from HidD_GetAttributes.
                    Result = MyDeviceManagement.RegisterForDeviceNotifications(myDevicePathName, NotificationWindow.Handle, hidGuid, deviceNotificationHandle)

                End If
            Catch ex As Exception
                ' A registration failure is swallowed, and Result keeps its earlier value, so
                ' setup continues.
            End Try

            REM	Get the Device Capabilities.

            MyHid.Capabilities = MyHid.GetDeviceCapabilities(hidHandle)

            ' If registration returns False, the device counts as not found, and no read/write
            ' handle or stream is created.
            If (Result = True) Then

                REM     Get the Usage and Usage Page for the device.

                hidUsage = MyHid.GetHidUsage(MyHid.Capabilities)

                GetInputReportBufferSize()

                REM     Close communications before reopening the device for reading and writing.

                hidHandle.Close()

                REM     Open communications with the device and get a handle for it.

                hidHandle = FileIO.CreateFile(myDevicePathName, FileIO.GENERIC_READ Or FileIO.GENERIC_WRITE, FileIO.FILE_SHARE_READ Or FileIO.FILE_SHARE_WRITE, IntPtr.Zero, FileIO.OPEN_EXISTING, 0, 0)

                ' If the read/write open fails, the device counts as not found and no new
                ' FileStream is created.
                If (hidHandle.IsInvalid = True) Then

                    REM		The returned handle isn't valid.
                    myDeviceDetected = False

                Else
                    REM		The returned handle is valid,
                    REM		so prepare the FileStream IO objects for reading and writing to the device.

                    If (MyHid.Capabilities.InputReportByteLength > 0) Then
                        ' The array length equals the report length including the report ID byte,
                        ' e.g. InputReportByteLength 65 gives indices 0 to 64.
                        ReDim detailData(CInt(MyHid.Capabilities.InputReportByteLength - 1))
                        ' The stream is created only when the device has input reports, yet
                        ' ExchangeInputAndOutputReports also writes through it.
                        fileStreamdevicedata = New FileStream(hidHandle, FileAccess.ReadWrite, detailData.Length, False)
                    End If

                    If (MyHid.Capabilities.OutputReportByteLength > 0) Then
                        ReDim detailData(CInt(MyHid.Capabilities.OutputReportByteLength - 1))
                    End If

                    MyHid.FlushQueue(hidHandle)                     '   Discard any reports waiting in the input buffer. (From a prior instance of this application.)

                End If
            Else
                myDeviceDetected = False
                hidHandle.Close()
            End If
        Else
            REM		The device wasn't detected.
        End If



        FindTheHid = myDeviceDetected
    End Function
    Private Sub GetInputReportBufferSize()
        Dim numberOfInputBuffers As Integer
        MyHid.GetNumberOfInputBuffers(hidHandle, numberOfInputBuffers)
    End Sub
    ''' <summary>
    ''' Asks the driver to queue up to 256 input reports. Any error shows a message box and is then
    ''' rethrown to the caller.
    ''' </summary>
    Private Sub SetInputReportBufferSize()
        Try
            Dim numberOfInputBuffers As Integer
            numberOfInputBuffers = 256
            MyHid.SetNumberOfInputBuffers(hidHandle, numberOfInputBuffers)
            GetInputReportBufferSize()
        Catch ex As Exception
            MsgBox(ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Searches again whenever the flag is False, either before the first exchange or after
    ''' CloseCommunications has cleared it.
    ''' </summary>
    Private Sub ReadAndWriteToDevice()
        REM	Perform an Input report read and an Output Report write.
        If (myDeviceDetected = False) Then
            myDeviceDetected = FindTheHid()
        End If
        If (myDeviceDetected = True) Then
            ExchangeInputAndOutputReports()
        End If
    End Sub

    ''' <summary>
    ''' Writes one output report. Then, unless doNotWaitForResponse is set, it starts a read and
    ''' polls for the reply. Exceptions are caught and reported through UpdateErrorException, and
    ''' the function returns False.
    ''' </summary>
    Public Function ExchangeInputAndOutputReports(Optional ByVal doNotWaitForResponse As Boolean = False, Optional ByVal callBack As Boolean = False) As Boolean

        Dim inputReport() As Byte
        Dim outputReport() As Byte


        REM	Exchange Input and Output reports with the device.

        Try
            ExchangeInputAndOutputReports = False

            ' If hidHandle was never assigned, this line throws and the Catch returns False.
            If (hidHandle.IsInvalid = False) Then

                ' 
                ' ================================================================================================
                '               Output report (write)
                ' ================================================================================================
                '               only if the device supports this... some devices may not
                If (MyHid.Capabilities.OutputReportByteLength > 0) Then
                    ' Byte 0 holds the report ID and the payload starts at byte 1.
                    ReDim outputReport(CInt(MyHid.Capabilities.OutputReportByteLength - 1))
                    outputReport(0) = 0      'Byte 0 is the report ID. Windows uses this array to determine the Report ID For devices with only one report, set byte 0 to zero.

                    '   The first byte of the array is the report ID.

                    Dim x1 As Integer
                    ' Copies outputBuffer(0..outputBufferLength) into bytes
                    ' 1..outputBufferLength+1, so outputBufferLength must be at most
                    ' OutputReportByteLength - 2. For a 65-byte report that is 63, which carries
                    ' 64 payload bytes.
                    For x1 = 0 To frmGlobal.outputBufferLength
                        outputReport(x1 + 1) = frmGlobal.outputBuffer(x1)
                    Next
                    REM	Each report that the device can output must contain this number of bytes,
                    REM	including the leading ReportID byte -- even if the last bytes are empty.

                    For x1 = (frmGlobal.outputBufferLength + 2) To UBound(outputReport)
                        outputReport(x1) = 0
                    Next

                    REM	Write the report to the device.

                    If (fileStreamdevicedata.CanWrite = True) Then
                        fileStreamdevicedata.Write(outputReport, 0, outputReport.Length)

                        ExchangeInputAndOutputReports = True
                    Else
                        ' A stream that can no longer write (for example one already closed) ends
                        ' the connection.
                        CloseCommunications()
                    End If

                    REM	A FileStream error has occurred
                    REM
                    REM	Write error

                    If (ExchangeInputAndOutputReports = False) Then
                        CloseCommunications()
                    ElseIf (ExchangeInputAndOutputReports = True) Then
                        REM	Do nothing

                    End If 'EXCHANGEINPUTANDOUTPUTREPORTS
                Else                    '   Device does not support an Output report. (Or error, or still initializing.)
                End If


                REM		Read and Write Input and Output reports.
                REM		Set doNotWaitForResponse to true to set up for continuous reads.

                ' ================================================================================================
                '            Input report (read)
                ' ================================================================================================
                If Not doNotWaitForResponse Then
                    ' Reset here so that, when waiting, the result reflects the read and not the
                    ' write.
                    ExchangeInputAndOutputReports = False
                    If (MyHid.Capabilities.InputReportByteLength > 0) Then
                        ReDim inputReport(CInt(MyHid.Capabilities.InputReportByteLength - 1))

                        REM	Read a report from the device.

                        If (fileStreamdevicedata.CanRead = True) Then

                            frmGlobal.waitForDataFlag = True            'Important. This flags tells the system that we are waiting for the usb to come back with the data from the max6 before doing anything more.

                            ' The buffer is also passed as state, so the callback receives the
                            ' same array that the polling loop below inspects.
                            fileStreamdevicedata.BeginRead(inputReport, 0, inputReport.Length, AddressOf GetInputReportData, inputReport)

                            Dim dataReceivedFlag As Boolean = False
                            Dim passCount As Integer = 1
                            Do
                                ' Data counts as received once any byte is nonzero and
                                ' GetInputReportData has cleared waitForDataFlag, so the read has
                                ' filled the whole report. Otherwise the loop runs all 100,000,000
                                ' passes. How long that takes depends on CPU speed, not on a time
                                ' limit.
                                For Each d As Integer In inputReport
                                    If d > 0 Then
                                        dataReceivedFlag = True
                                        Exit For
                                    End If
                                Next
                                If dataReceivedFlag = True And frmGlobal.waitForDataFlag = False Then Exit Do     'Dont hang around if we already have got the data from the Max6!
                                passCount += 1
                            Loop Until passCount > 100000000
                            ' A read that has not ended by the pass limit fails the exchange and
                            ' closes the connection, which ends the pending read.
                            If frmGlobal.waitForDataFlag Then
                                CloseCommunications()
                                Return False
                            End If
                            For x2 = 0 To inputReport.Length - 1
                                inputBuffer(x2) = inputReport(x2)            'Copy new data to inputBuffer
                            Next
                            ' This is the last index, not the count. A 65-byte report gives 64,
                            ' with the report ID at inputBuffer(0).
                            inputBufferLength = inputReport.Length - 1           'The length of the input incoming buffer

                            ExchangeInputAndOutputReports = True
                        Else
                            CloseCommunications()
                        End If 'fileStreamdevicedata.CanRead = True

                    Else                    'Device doesn't support an Input report (no error, still initializing).
                    End If               'MyHid.Capabilities.InputReportByteLength > 0.

                Else                    'Overlapped

                End If                  'doNotWaitForResponse

            End If                      'hidHandleValue <> INVALID_HANDLE_VALUE
        Catch ex As Exception
            ' Errors are reported only through this text and the connection stays open.
            UpdateErrorException = "Failed (usb) " & ex.Message
        End Try

        Return ExchangeInputAndOutputReports
    End Function
    ''' <summary>
    ''' Can be called when the stream or handle was never created. The closed stream stays in the
    ''' field, where CanRead and CanWrite return False.
    ''' </summary>
    Public Sub CloseCommunications()
        If Not (fileStreamdevicedata Is Nothing) Then
            fileStreamdevicedata.Close()
        End If
        If (Not hidHandle Is Nothing) AndAlso (hidHandle.IsInvalid = False) Then
            hidHandle.Close()
        End If
        ' The next ReadAndWriteToDevice starts a fresh device search.
        myDeviceDetected = False                          'Default to device NOT found.
    End Sub

    ''' <summary>
    ''' Runs on another thread when the read completes. Its only effect is clearing waitForDataFlag.
    ''' </summary>
    Public Sub GetInputReportData(ByVal ar As IAsyncResult)      'is an asynchronous callback routine that receives the data returned from the device. This routine executes whenever the callback method is invoked.

        Dim DATA2 As Integer
        Dim detailData() As Byte = Nothing

        Try

            detailData = DirectCast(ar.AsyncState, Byte())
            ' EndRead completes the read and raises any I/O error. On error, waitForDataFlag stays
            ' True.
            fileStreamdevicedata.EndRead(ar)

            If ar.IsCompleted = True Then

                waitForDataFlag = False         'This flag tells the rest of the system that we can start looking at what is in the input buffer as we have received from the max6

                For DATA2 = 1 To UBound(detailData)
                Next

            Else
            End If
        Catch ex As Exception
            UpdateErrorException = "Failed " & MODULE_NAME & " " & ex.Message
        End Try

    End Sub

    Private myDeviceDetected As Boolean
    Private myDevicePathName As String
    Private fileStreamdevicedata As FileStream
    Private hidHandle As Microsoft.Win32.SafeHandles.SafeFileHandle
    Private hidUsage As String
End Module

Public Structure axisType
    Public timeMin As Single        'Start time, if zoomed can be less than min value in overall data (time value, not array index)
    Public timeMax As Single        'End time, if zoomed can be greater than max value in overall data (time value, not array index)
    Public time() As Single         'The time axis data values for the whole series of data
    Public timeScreenData() As Single 'The time axis data values restricted to what can display on screen i.e. usually between the Min and max values above)
    Public timeFormat As String     'Formatter strings
    Public lines() As lineType      'If 2 or more lines are needed. Normally there is only 1 line (xy plot), but sometimes (i.e. a histogram) there are more.
    Public zoomState As Boolean      'Zoom state.
    Public backColor As Color
    Public borderColor As Color
    Public thickness As Single
    Public top As Single
    Public left As Single
    Public height As Single
    Public width As Single
    Public grid As gridType
    Public cursorSelectedIndex As Integer   '0 = no cursor 1= cursor1 etc
    Public cursor() As cursorType       'Includes all the background cursor data such as time index values for the cursors
    Public indexMin As Integer      'If zoomed then shows which is the start index value from the full beginning of the data
    Public indexMax As Integer      'If zoomed then shows which is the end index value from the full beginning of the data
    Public fullPlot As fullPlotType 'Has the time and temp data for the complete ovvrall dataset (ie for not zoomed)
End Structure

Public Enum UpdateStatus
    NotRunning              'The button hasn't been pressed yet
    Started              'The update process has started (probably searching for the Max6 controller)
    Finished
End Enum
Public Enum comStatus
    ok = 1
    timeout = 2
    wrongSync = 3
    offline = 4
End Enum
