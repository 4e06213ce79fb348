Imports System.IO
Imports System.Net
Imports System.IO.Compression

''' <summary>
''' Downloads an update package into the temporary folder, reads version numbers from the entry
''' names in its zip archive, and loads the entries for one area into an in-memory list shared
''' through frmGlobal.Nx6FileList. DownloadFile saves the package. GetVersionsFromPath lists
''' matching entry names without extracting them. LoadFilesFromPath clears old copies, extracts the
''' entries, stores each file's bytes in that list and deletes the copies again. Paths are built
''' from frmGlobal.TmpFileLocation, and a failure comes back as False or Nothing with its message
''' left in frmGlobal.UpdateErrorException.
''' </summary>
Public Class DownloadNX6
    ''' <summary>
    ''' The file name is joined to localPath by plain concatenation, so localPath (or
    ''' TmpFileLocation) must already end with a directory separator; "C:\tmp" and "pkg.nx6" give
    ''' "C:\tmppkg.nx6".
    ''' </summary>
    Public Function DownloadFile(filePath As String, Optional localPath As String = "") As Boolean
        Dim fileName As String = Path.GetFileName(filePath)

        If localPath.Length = 0 Then
            localPath = frmGlobal.TmpFileLocation
        End If

        localPath += fileName

        Try
            Using client = New WebClient()
                client.DownloadFile(filePath, localPath)

                If Not (client Is Nothing) Then
                    'can't get here if there's an error...
                    Return True
                End If
            End Using
        Catch ex As Exception
            frmGlobal.UpdateErrorException = ex.Message
        End Try

        Return False
    End Function

    ''' <summary>
    ''' versions must be an existing dictionary. The ECU and display keys are reset first, but the
    ''' Bin keys are set only when a .bin entry exists, so otherwise they keep any earlier value.
    ''' zipPath is a name relative to the temporary folder.
    ''' </summary>
    Public Function GetVersionsFromPath(area As UpdateCommon.Area, zipPath As String, ByRef versions As Dictionary(Of String, String)) As Boolean
        Try
            versions("LatestECUVersion") = String.Empty
            versions("LatestECUFileName") = String.Empty
            versions("LatestDisplayVersion") = String.Empty
            versions("LatestDisplayFileName") = String.Empty
            zipPath = frmGlobal.TmpFileLocation + zipPath

            ' Version mode only lists entry names and writes nothing to disk. If the listing fails
            ' it returns Nothing, the keys stay empty and the method still returns True.
            Dim extractedFiles As List(Of String) = ZipFileAction(UpdateCommon.ZipAction.Version, zipPath, area)

            If extractedFiles IsNot Nothing Then
                ' A later entry with the same extension overwrites the version and name taken from
                ' an earlier one.
                For Each file As String In extractedFiles
                    If file.Contains(".s2") Then
                        'ECU
                        versions("LatestECUVersion") = ParseVersion(file, ".s2") 'versionX.XX.s2 or vX.XX.s2
                        versions("LatestECUFileName") = file
                    End If

                    If file.Contains(".hex") Then
                        'Display
                        versions("LatestDisplayVersion") = ParseVersion(file, ".hex") 'versionX.XX.hex or vX.XX.hex
                        versions("LatestDisplayFileName") = file
                    End If

                    If file.Contains(".bin") Then
                        'Display
                        versions("LatestBinVersion") = ParseVersion(file, ".bin") 'versionX.XX.bin or vX.XX.bin
                        versions("LatestBinFileName") = file
                    End If
                Next
            End If

        Catch ex As Exception
            frmGlobal.UpdateErrorException = "Failed loading the nx6 file."
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' After every ext is removed, the text is split on "version" or "v", case-sensitive and
    ''' anywhere in the name. Two pieces keep the second: "version1.23.s2" gives "1.23". Any other
    ''' count keeps the last five characters: "dev_v1.23" splits into three pieces, and Mid starting
    ''' at 5 yields "v1.23". Text under five characters gives Mid a start below 1, which throws, and
    ''' the caller turns that into False.
    ''' </summary>
    Private Function ParseVersion(version As String, ext As String) As String
        version = version.Replace(ext, "")
        Dim items As String() = version.Split(New String() {"version", "v"}, StringSplitOptions.None)
        If (items.Length = 2) Then
            'versionX.XX.hex (format pre 6.2.2)
            version = items(1)
        Else
            'vX.XX.hex
            Dim len As Integer = version.Length
            version = Mid(version, (len - 4))
        End If

        Return version
    End Function
    Public Function LoadFilesFromPath(area As UpdateCommon.Area, zipPath As String) As Boolean
        Try

            Dim filename As String = Path.GetFileName(zipPath)
            zipPath = frmGlobal.TmpFileLocation & filename

            ' Old copies are removed first because ExtractToFile without an overwrite flag throws
            ' when the target already exists.
            ZipFileAction(UpdateCommon.ZipAction.Delete, zipPath, area)
            Dim extractedFiles As List(Of String) = ZipFileAction(UpdateCommon.ZipAction.Extract, zipPath, area)

            If extractedFiles IsNot Nothing Then
                For Each file As String In extractedFiles
                    ' The first file that cannot be stored returns False before the closing delete
                    ' runs.
                    If Not Me.SetFilesFromPath(file, area) Then Return False
                Next
            Else
                Return False
            End If
            ' The copies on disk are no longer needed once their bytes are held in Nx6FileList.
            ZipFileAction(UpdateCommon.ZipAction.Delete, zipPath, area)


        Catch ex As Exception
            frmGlobal.UpdateErrorException = "Failed loading the nx6 file."
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Extract writes the matching entries and returns their full paths. Delete removes those same
    ''' targets and returns an empty list. Version returns the stored entry names. Any other area
    ''' leaves fileExt empty, and Contains("") matches every entry. A path without ".nx6" returns an
    ''' empty list; an exception returns Nothing.
    ''' </summary>
    Public Function ZipFileAction(zipAction As UpdateCommon.ZipAction, zipPath As String, area As UpdateCommon.Area) As List(Of String)
        Dim extractedFiles As New List(Of String)
        Try
            Dim fileExt As String = String.Empty

            If area = UpdateCommon.Area.Firmware Then
                fileExt = ".s2"
            ElseIf area = UpdateCommon.Area.Display Then
                fileExt = ".hex"
            ElseIf area = UpdateCommon.Area.Bin Then
                fileExt = ".bin"
            End If

            Dim extractPath As String = frmGlobal.TmpFileLocation
            If zipPath.Contains(".nx6") Then

                ' With the trailing separator, the prefix test rejects sibling folders whose names
                ' only begin with the temp folder's name.
                If Not extractPath.EndsWith(Path.DirectorySeparatorChar.ToString(), StringComparison.Ordinal) Then
                    extractPath += Path.DirectorySeparatorChar
                End If
                Using archive As ZipArchive = ZipFile.OpenRead(zipPath)
                    For Each Entry As ZipArchiveEntry In archive.Entries
                        If Entry.FullName.Contains(fileExt) Then
                            Dim FilePath As String = Path.GetFullPath(Path.Combine(extractPath, Entry.FullName))
                            ' An entry whose path leads out of the extract folder is passed over.
                            If Not FilePath.StartsWith(Path.GetFullPath(extractPath), StringComparison.Ordinal) Then Continue For
                            If zipAction = UpdateCommon.ZipAction.Extract Then
                                Entry.ExtractToFile(FilePath)
                                extractedFiles.Add(FilePath)
                            ElseIf zipAction = UpdateCommon.ZipAction.Delete Then
                                DeleteFile(FilePath)
                            ElseIf zipAction = UpdateCommon.ZipAction.Version Then
                                extractedFiles.Add(Entry.FullName)
                            End If
                        End If
                    Next
                End Using

            End If

        Catch ex As Exception
            frmGlobal.UpdateErrorException = ex.Message
            Return Nothing
        End Try

        Return extractedFiles
    End Function

    ''' <summary>
    ''' Keeps one entry per area. The bytes are added when the list is absent or has no entry for
    ''' area; otherwise they replace the bytes and name of the existing entry.
    ''' </summary>
    Public Function SetFilesFromPath(filePath As String, area As UpdateCommon.Area) As Boolean
        Try
            Dim update As New UpdateCommon
            Dim fileName As String = Path.GetFileName(filePath)
            Dim file As Byte() = update.FileToBytes(filePath)

            If frmGlobal.Nx6FileList Is Nothing Then
                'Add the first file to download
                AddFiles(file, area, fileName)
            Else
                If GetFile(frmGlobal.Nx6FileList, area) Is Nothing Then
                    'add the files to download (append)
                    AddFiles(file, area, fileName)
                Else
                    'update the files to update
                    UpdateFiles(frmGlobal.Nx6FileList, area, file, fileName)
                End If
            End If


        Catch ex As Exception
            frmGlobal.UpdateErrorException = ex.Message
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Area is stored as the enum's name, which GetFile and UpdateFiles compare against. An
    ''' existing list is appended to in place; otherwise a new list becomes Nx6FileList.
    ''' </summary>
    Public Sub AddFiles(fileRaw() As Byte, area As UpdateCommon.Area, fileName As String)
        Dim newFile As FileDownload
        newFile = New FileDownload()
        newFile.Area = area.ToString
        newFile.FileRaw = fileRaw
        newFile.FileName = fileName

        Dim fileList As New List(Of FileDownload)
        If Not frmGlobal.Nx6FileList Is Nothing Then
            fileList = frmGlobal.Nx6FileList
        End If

        fileList.Add(newFile)

        frmGlobal.Nx6FileList = fileList
    End Sub

    ''' <summary>
    ''' Every matching entry is changed, not just the first. Leaving out the optional arguments sets
    ''' the bytes to Nothing and the name to empty.
    ''' </summary>
    Public Sub UpdateFiles(ByRef fileDownload As IEnumerable(Of FileDownload), area As UpdateCommon.Area, Optional fileRaw() As Byte = Nothing, Optional fileName As String = "")
        For Each file As FileDownload In fileDownload
            If area.ToString = file.Area Then
                file.FileRaw = fileRaw
                file.FileName = fileName
            End If
        Next
    End Sub

    Public Function GetFile(fileDownload As IEnumerable(Of FileDownload), area As UpdateCommon.Area) As FileDownload
        For Each file As FileDownload In fileDownload
            If area.ToString = file.Area Then
                Return file
            End If
        Next
        Return Nothing
    End Function

    Public Sub DeleteFile(fileDelete As String)
        If System.IO.File.Exists(fileDelete) Then
            System.IO.File.Delete(fileDelete)
        End If
    End Sub

End Class
