''' <summary>
''' Shared user-facing texts for the controller search, download and firmware update steps, held as
''' public module fields so any form can read them. Because they are fields and not constants, any
''' code can reassign them at run time.
''' </summary>
Module Strings
    Public strSearchingforController As String = "Searching for Controller"
    Public strDownloadAndUpdate As String = "Download and Update"
    Public strUpdate As String = "Update"
    Public strFTP As String = "FTP"
    Public strLocalPath = "Local Path"
    Public strChooseFile As String = "Choose .nx6"
    Public strDownloadFTP As String = "Download FTP"

    Public strUploadSuccess As String = "Upload Success."
    Public strComplete As String = " Complete"
    Public strFirmwareUpdateWarning As String = "All tuning data will be erased! Be sure to save your tuning file to the PC before continuing."
    Public strProceedwithUpdateQuestion As String = "Proceed with Update?"
    Public strPreparingforFirmwareUpdate As String = "Preparing for Firmware Update"
    Public strProcessCanceled As String = "Process Canceled"
End Module
