''' <summary>
''' The update site's address, as Ftp's requests start from it.
''' </summary>
Public Class Protocol
    Public ReadOnly BaseUrl As String

    Public Sub New(url As String)
        BaseUrl = url
    End Sub
End Class
