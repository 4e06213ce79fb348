Imports System.Net

Public Class Ftp

    Private log As New ErrorLogging()

    ''' <summary>
    ''' Check to see if FTP path exists
    ''' </summary>
    ''' <returns></returns>
    Public Function IsFTPRunning() As Boolean
        ' Each call makes a new network request and returns true only when a non-empty path comes
        ' back.
        If Not GetFTPNx6Path.Length = 0 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Attempt to get the Ftp nx6 folder, if not found return an empty string.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetFTPNx6Path() As String
        Try
            ' This sets TLS 1.2 for the whole process, not just this request.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' Make requests to FTP folder and file to checked if FTP home page is running.
            Dim FtpUrl As String = UpdateSettings.FTPBaseURL
            Dim ManifestFile As String = UpdateSettings.FTPManifestFile

            Using request As Net.WebClient = New Net.WebClient()
                request.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.2; .NET CLR 1.0.3705;)")

                Using result As IO.Stream = request.OpenRead(FtpUrl + ManifestFile)

                    Dim reader As IO.StreamReader = New IO.StreamReader(result)
                    ' Only the first manifest line is read and appended to the base URL, so an empty
                    ' manifest yields the base URL alone.
                    Dim ManifestFileData As String = reader.ReadLine()

                    result.Close()

                    Return FtpUrl + ManifestFileData
                End Using
            End Using
        Catch ex As Net.HttpListenerException
            frmGlobal.UpdateErrorException = ex.Message
            log.LogAppend(frmGlobal.UpdateErrorException & " - " & ex.Message & " (GetFTPNx6Path)")
        Catch ex As Exception
            frmGlobal.UpdateErrorException = ex.Message
            log.LogAppend(frmGlobal.UpdateErrorException & " - " & ex.Message & " (GetFTPNx6Path)")
        End Try

        ' Any failure leaves its message in frmGlobal.UpdateErrorException and returns empty,
        ' which reads as not running.
        Return String.Empty
    End Function

End Class
