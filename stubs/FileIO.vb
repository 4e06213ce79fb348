' STAND-IN for the Windows HID API's kernel32.dll wrapper (FileIO: CreateFile and its constants),
' used by src/usb.vb together with the hid.dll and setupapi.dll stand-ins in Hid.vb and
' DeviceManagement.vb. It is NOT the real wrapper and calls no Windows API: it has only what
' usb.vb calls, written from those calls.
'
' CreateFile opens the stand-in display's device path (the slave side of the pseudo-terminal that
' StandInDisplay.vb serves, as DeviceManagement.FindDeviceFromGuid gives it) for reading and
' writing, whatever access is asked for, and returns a handle that Mono knows, so that usb.vb can
' wrap it in a FileStream. Any other path, Nothing included, gives an invalid handle.
'
' The class is in the global namespace on purpose: usb.vb (root namespace brateLor, with
' Microsoft.VisualBasic imported project-wide) writes plain FileIO.CreateFile, and the global
' namespace is searched before the imported namespace Microsoft.VisualBasic.FileIO.

Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32.SafeHandles

Public NotInheritable Class FileIO

    Public Const FILE_SHARE_READ As Integer = 1
    Public Const FILE_SHARE_WRITE As Integer = 2
    Public Const GENERIC_READ As UInteger = &H80000000UI
    Public Const GENERIC_WRITE As UInteger = &H40000000UI
    Public Const OPEN_EXISTING As Integer = 3

    ' Handles this class opened on the display's path, so that Hid can tell them from any other.
    Private Shared ReadOnly displayHandles As New ConditionalWeakTable(Of SafeFileHandle, Object)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Opens the stand-in display's path for reading and writing. The access, share mode,
    ''' disposition, flags and template are accepted and ignored. Any other path, or a path that
    ''' cannot be opened, gives an invalid handle (IsInvalid True), as the real call does.
    ''' </summary>
    Public Shared Function CreateFile(lpFileName As String, dwDesiredAccess As ULong, dwShareMode As Integer,
                                      lpSecurityAttributes As IntPtr, dwCreationDisposition As Integer,
                                      dwFlagsAndAttributes As Integer, hTemplateFile As Integer) As SafeFileHandle
        Dim displayPath As String = StandInDisplay.DevicePath
        If lpFileName Is Nothing OrElse displayPath Is Nothing OrElse
           Not String.Equals(lpFileName, displayPath, StringComparison.Ordinal) Then
            Return InvalidHandle()
        End If
        Dim stream As FileStream
        Try
            stream = New FileStream(lpFileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 4096, False)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            Return InvalidHandle()
        End Try
        ' The caller owns the handle from here on: the stream is dropped without being finalized,
        ' so only closing the handle (or losing it) closes the file.
        Dim handle As SafeFileHandle = stream.SafeFileHandle
        GC.SuppressFinalize(stream)
        displayHandles.Add(handle, Nothing)
        Return handle
    End Function

    ''' <summary>True for a handle that CreateFile opened on the display and that is still open.</summary>
    Friend Shared Function IsDisplayHandle(handle As SafeFileHandle) As Boolean
        If handle Is Nothing OrElse handle.IsInvalid OrElse handle.IsClosed Then Return False
        Dim unused As Object = Nothing
        Return displayHandles.TryGetValue(handle, unused)
    End Function

    Private Shared Function InvalidHandle() As SafeFileHandle
        Return New SafeFileHandle(New IntPtr(-1), True)
    End Function

End Class
