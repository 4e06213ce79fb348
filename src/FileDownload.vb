' Extends FileUpload, so it adds raw bytes, string data, path, revision, hardware version,
' firmware type and modification date to the inherited name, part number and area; Id starts at -1
' and FileMode at Nothing until assigned.
Partial Public Class FileDownload
    Inherits FileUpload

    Public Property Id As Integer = -1
    Public Property Customer As String
    Public Property FileExtension As String
    Public Property FileRaw As Byte()
    Public Property HardwareVersion As String
    Public Property Revision As Integer
    Public Property Description As String
    Public Property DateModified As DateTime

    Public Property Token As String
    Public Property FilePath As String
    Public Property FirmwareType As String
    Public Property FileMode As String = Nothing

    Public Property FileData As String

End Class
