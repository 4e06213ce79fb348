''' <summary>
''' Holds shared settings for the update process: REST credentials, a part number, and the base
''' location, manifest name and help document name for firmware downloads.
''' </summary>
Module UpdateSettings
    Public RestUserID As String = "<REST_USER_ID>"
    Public RestPassword As String = "<REST_PASSWORD>"
    Public PartNumber As String = "MAX6_11000999"


    Public FTPBaseURL As String = "https://firmware.example/assets/products/firmware/70010006/"
    Public FTPManifestFile As String = "Manifeste.txt"
    Public FTPUpdateHelpFile As String = "UpdateMax6.pdf"


End Module

Public Class CurrentState
    Public LinesCounted As Object
    Public ProgressStatus As Object
End Class
