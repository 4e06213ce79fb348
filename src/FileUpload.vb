''' <summary>
''' Holds a file name, part number and area, which FileDownload inherits.
''' </summary>
Public Class FileUpload
    Public Property FileName As String
    Public Property PartNumber As String
    Public Property Area As String

End Class
