' JSON shapes for the file and login service, bound through JsonProperty names: DownloadFiles
' parses a list of FileDownload, each holding FileOutput entries, while FileDld and
' AuthenticationModel wrap results under a result key.
Imports Newtonsoft.Json

Partial Public Class FileDownload
    <JsonProperty("cabinetSerial")> Property CabinetSerial As String


    <JsonProperty("fileOutputs")> Property FileOutputs As List(Of FileOutput)
End Class

Public Class FileOutput
    <JsonProperty("fileName")> Property FileName As String
    <JsonProperty("hash")> Property Hash As String
    <JsonProperty("contentType")> Property ContentType As String
    <JsonProperty("content")> Property Content As String
End Class

Public Class FileDld
    <JsonProperty("result")> Property Result As List(Of FileDownload)
    <JsonProperty("exception")> Property exception As Exception
End Class

Public Class AuthenticationModel
    <JsonProperty("result")> Property Result As Auth
End Class
