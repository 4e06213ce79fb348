Imports System.IO
Imports System.ComponentModel

''' <summary>
''' Browse-only display update: a .nx6 file chosen on disk is copied into TmpFileLocation, the
''' versions it holds are listed, and Update writes its display firmware (.hex) and images (.bin)
''' to the display over USB, then reboots the display. The controller firmware (.s2) is only
''' listed, never written.
''' </summary>
Public Class frmDownloadBrowseOnly

    ' Name of the copy of the chosen .nx6 inside TmpFileLocation; empty until a file is loaded.
    Private _nx6FileName As String = String.Empty
    Private _versions As New Dictionary(Of String, String)

    Public Sub New()

        InitializeComponent()

        btnChooseFile.Text = Strings.strChooseFile
        btnUpdate.Text = Strings.strUpdate
        btnUpdate.Enabled = False

    End Sub

    ''' <summary>
    ''' Name of the loaded .nx6 inside TmpFileLocation, or an empty string.
    ''' </summary>
    Public ReadOnly Property Nx6FileName As String
        Get
            Return _nx6FileName
        End Get
    End Property

    ''' <summary>
    ''' What DownloadNX6.GetVersionsFromPath found in the loaded .nx6 (LatestDisplayVersion,
    ''' LatestBinVersion, LatestECUVersion and the matching ...FileName keys).
    ''' </summary>
    Public ReadOnly Property Versions As Dictionary(Of String, String)
        Get
            Return _versions
        End Get
    End Property

    Private Sub frmDownloadBrowseOnly_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing in the middle of a write would leave the display half programmed.
        If BackgroundWorker1.IsBusy Then
            e.Cancel = True
        End If
    End Sub

    Private Sub btnChooseFile_Click(sender As Object, e As EventArgs) Handles btnChooseFile.Click
        OpenFileDialog1.Title = Strings.strChooseFile
        OpenFileDialog1.FileName = String.Empty
        If OpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            LoadNx6(OpenFileDialog1.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Copies the .nx6 at path into TmpFileLocation, lists the versions it holds and enables
    ''' Update when it holds both a display file (.hex) and an image file (.bin). Returns whether
    ''' it did.
    ''' </summary>
    Public Function LoadNx6(path As String) As Boolean
        If BackgroundWorker1.IsBusy Then Return False

        _nx6FileName = String.Empty
        _versions = New Dictionary(Of String, String)
        btnUpdate.Enabled = False
        txtVersions.Text = String.Empty
        lblProgress.Text = String.Empty
        pbUpdate.Style = ProgressBarStyle.Blocks
        pbUpdate.Value = 0
        frmGlobal.UpdateErrorException = String.Empty

        ' DownloadNX6 only opens archives whose path contains ".nx6" (lower case), so the copy
        ' always gets that extension.
        Dim fileName As String = System.IO.Path.GetFileNameWithoutExtension(path) & ".nx6"
        Try
            Directory.CreateDirectory(frmGlobal.TmpFileLocation)
            Dim target As String = frmGlobal.TmpFileLocation & fileName
            If Not String.Equals(System.IO.Path.GetFullPath(path), System.IO.Path.GetFullPath(target), StringComparison.OrdinalIgnoreCase) Then
                File.Copy(path, target, True)
            End If
        Catch ex As Exception
            frmGlobal.UpdateErrorException = ex.Message
            txtVersions.Text = ex.Message
            Return False
        End Try

        Dim nx6 As New DownloadNX6
        Dim found As New Dictionary(Of String, String)
        If Not nx6.GetVersionsFromPath(UpdateCommon.Area.Version, fileName, found) Then
            txtVersions.Text = frmGlobal.UpdateErrorException
            Return False
        End If
        _versions = found

        Dim displayFile As String = VersionValue("LatestDisplayFileName")
        Dim binFile As String = VersionValue("LatestBinFileName")
        Dim ecuFile As String = VersionValue("LatestECUFileName")

        Dim lines As New List(Of String)
        If displayFile <> "" Then lines.Add("Display: " & VersionValue("LatestDisplayVersion") & "  (" & displayFile & ")")
        If binFile <> "" Then lines.Add("Images: " & VersionValue("LatestBinVersion") & "  (" & binFile & ")")
        If ecuFile <> "" Then lines.Add("Controller: " & VersionValue("LatestECUVersion") & "  (" & ecuFile & ")")

        If displayFile = "" OrElse binFile = "" Then
            ' ZipFileAction swallows a failed open and leaves its message in UpdateErrorException.
            If frmGlobal.UpdateErrorException <> "" Then
                lines.Add(frmGlobal.UpdateErrorException)
            End If
            If displayFile = "" Then lines.Add("No display file (.hex) in " & fileName)
            If binFile = "" Then lines.Add("No image file (.bin) in " & fileName)
            txtVersions.Text = String.Join(vbCrLf, lines)
            Return False
        End If

        txtVersions.Text = String.Join(vbCrLf, lines)
        _nx6FileName = fileName
        btnUpdate.Enabled = True
        Return True
    End Function

    Private Function VersionValue(key As String) As String
        Dim value As String = Nothing
        If _versions.TryGetValue(key, value) AndAlso value IsNot Nothing Then
            Return value
        End If
        Return String.Empty
    End Function

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        If frmMain.myMsgBox(Strings.strProceedwithUpdateQuestion, myMsgBoxType.YesNo) = myMsgBoxAnswer.Yes Then
            If Not StartUpdate() Then
                frmMain.myMsgBox(frmGlobal.UpdateErrorException, myMsgBoxType.Critical)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the display and image files of the loaded .nx6 into Nx6FileList and starts the
    ''' BackgroundWorker, without asking. Returns False (reason in UpdateErrorException) when the
    ''' files could not be loaded or an update is already running.
    ''' </summary>
    Public Function StartUpdate() As Boolean
        If BackgroundWorker1.IsBusy Then
            frmGlobal.UpdateErrorException = "An update is already running."
            Return False
        End If
        If Not LoadUpdateFiles() Then Return False

        SetBusy(True)
        frmGlobal.ProgressBarLabel = String.Empty
        BackgroundWorker1.RunWorkerAsync()
        Return True
    End Function

    ''' <summary>
    ''' Puts the display (.hex) and image (.bin) files of the loaded .nx6 into Nx6FileList.
    ''' Returns False, with the reason in UpdateErrorException, unless both are there and not empty.
    ''' </summary>
    Public Function LoadUpdateFiles() As Boolean
        frmGlobal.UpdateErrorException = String.Empty
        If _nx6FileName = "" Then
            frmGlobal.UpdateErrorException = Strings.strChooseFile
            Return False
        End If

        ' Drop display and image entries left from an earlier file, so that a failed extraction
        ' cannot leave them to be written.
        If frmGlobal.Nx6FileList IsNot Nothing Then
            frmGlobal.Nx6FileList.RemoveAll(Function(f) f.Area = UpdateCommon.Area.Display.ToString OrElse f.Area = UpdateCommon.Area.Bin.ToString)
        End If

        Dim nx6 As New DownloadNX6
        If Not nx6.LoadFilesFromPath(UpdateCommon.Area.Display, _nx6FileName) Then Return False
        If Not nx6.LoadFilesFromPath(UpdateCommon.Area.Bin, _nx6FileName) Then Return False

        If GetUpdateFile(UpdateCommon.Area.Display) Is Nothing Then
            If frmGlobal.UpdateErrorException = "" Then frmGlobal.UpdateErrorException = "No display file (.hex) loaded from " & _nx6FileName
            Return False
        End If
        If GetUpdateFile(UpdateCommon.Area.Bin) Is Nothing Then
            If frmGlobal.UpdateErrorException = "" Then frmGlobal.UpdateErrorException = "No image file (.bin) loaded from " & _nx6FileName
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The entry of Nx6FileList for area, or Nothing when it is missing or empty.
    ''' </summary>
    Private Function GetUpdateFile(area As UpdateCommon.Area) As FileDownload
        If frmGlobal.Nx6FileList Is Nothing Then Return Nothing
        Dim file As FileDownload = New DownloadNX6().GetFile(frmGlobal.Nx6FileList, area)
        If file Is Nothing OrElse file.FileRaw Is Nothing OrElse file.FileRaw.Length = 0 Then Return Nothing
        Return file
    End Function

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        e.Result = RunUpdate(DirectCast(sender, BackgroundWorker), e)
    End Sub

    ''' <summary>
    ''' The whole update, run on the calling thread without the window's BackgroundWorker;
    ''' progress goes to the same progress bar and label. See RunUpdate(worker, e).
    ''' </summary>
    Public Function RunUpdate() As Boolean
        ' A worker that was never started reports on the calling thread. BackgroundWorker1 cannot
        ' serve here once it has run, because its finished operation refuses further reports.
        Using reporter As New BackgroundWorker()
            reporter.WorkerReportsProgress = True
            AddHandler reporter.ProgressChanged, AddressOf BackgroundWorker1_ProgressChanged
            Return RunUpdate(reporter, New DoWorkEventArgs(Nothing))
        End Using
    End Function

    ''' <summary>
    ''' The whole update, on the calling thread: find the display and prepare it
    ''' (AutoLoadDisplay), write the display file, erase the image flash (PreUploadBin), write the
    ''' image file, reboot the display. Uses the Display and Bin entries of Nx6FileList (see
    ''' LoadUpdateFiles) and reports through worker, which must have WorkerReportsProgress set.
    ''' Returns True when every step succeeded; otherwise UpdateErrorException holds the reason.
    ''' </summary>
    Public Function RunUpdate(worker As BackgroundWorker, e As DoWorkEventArgs) As Boolean
        frmGlobal.UpdateErrorException = String.Empty

        Dim displayFile As FileDownload = GetUpdateFile(UpdateCommon.Area.Display)
        Dim binFile As FileDownload = GetUpdateFile(UpdateCommon.Area.Bin)
        If displayFile Is Nothing OrElse binFile Is Nothing Then
            frmGlobal.UpdateErrorException = "No display (.hex) and image (.bin) files loaded."
            Return False
        End If

        Dim display As New UpdateDisplay
        Dim bin As New UpdateBin
        Dim stepName As String = "AutoLoadDisplay"
        Try
            frmGlobal.ProgressBarLabel = "Searching for Display"
            worker.ReportProgress(-99, New CurrentState)
            If Not WaitFor(display.AutoLoadDisplay()) Then Return StepFailed(stepName)

            stepName = "ReadDisplayFile"
            frmGlobal.UpdateErrorException = String.Empty
            If Not WaitFor(display.ReadDisplayFile(worker, e, displayFile)) Then Return StepFailed(stepName)

            stepName = "PreUploadBin"
            frmGlobal.UpdateErrorException = String.Empty
            If Not WaitFor(bin.PreUploadBin(worker, e)) Then Return StepFailed(stepName)

            stepName = "ReadImageFile"
            frmGlobal.UpdateErrorException = String.Empty
            If Not WaitFor(bin.ReadImageFile(worker, e, binFile)) Then Return StepFailed(stepName)

            stepName = "RebootDisplay"
            frmGlobal.UpdateErrorException = String.Empty
            If Not WaitFor(display.RunTask(UpdateDisplay.BUTTON_REBOOT_DISPLAY)) Then Return StepFailed(stepName)
        Catch ex As Exception
            frmGlobal.UpdateErrorException = "Failed " & stepName & ": " & ex.Message
            Return False
        End Try

        frmGlobal.UpdateErrorException = String.Empty
        Return True
    End Function

    ''' <summary>
    ''' Blocks until the task is done. The update methods are Async Functions whose awaits finish
    ''' synchronously, and the worker thread has no SynchronizationContext, so this cannot
    ''' deadlock; GetResult rethrows the task's own exception.
    ''' </summary>
    Private Shared Function WaitFor(task As Task(Of Boolean)) As Boolean
        Return task.GetAwaiter().GetResult()
    End Function

    Private Shared Function StepFailed(stepName As String) As Boolean
        If String.IsNullOrEmpty(frmGlobal.UpdateErrorException) Then
            frmGlobal.UpdateErrorException = "Failed " & stepName
        End If
        Return False
    End Function

    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ' RunUpdate called outside the worker reports on its own thread.
        If InvokeRequired Then
            BeginInvoke(New Action(Of ProgressChangedEventArgs)(AddressOf ShowProgress), e)
        Else
            ShowProgress(e)
        End If
    End Sub

    Private Sub ShowProgress(e As ProgressChangedEventArgs)
        If e.ProgressPercentage = -99 Then
            ' Busy, no percentage (searching, erasing the image flash).
            If pbUpdate.Style <> ProgressBarStyle.Marquee Then pbUpdate.Style = ProgressBarStyle.Marquee
            lblProgress.Text = frmGlobal.ProgressBarLabel
            Return
        End If

        Dim maximum As Integer = Math.Max(1, frmGlobal.ProgressBarMaximum)
        Dim lines As Integer = 0
        Dim state As CurrentState = TryCast(e.UserState, CurrentState)
        If state IsNot Nothing AndAlso state.LinesCounted IsNot Nothing Then
            lines = CInt(state.LinesCounted)
        End If
        lines = Math.Min(Math.Max(lines, 0), maximum)

        If pbUpdate.Style <> ProgressBarStyle.Blocks Then pbUpdate.Style = ProgressBarStyle.Blocks
        If pbUpdate.Maximum <> maximum Then
            pbUpdate.Value = 0
            pbUpdate.Maximum = maximum
        End If
        pbUpdate.Value = lines
        lblProgress.Text = frmGlobal.ProgressBarLabel & "  " & CInt(CLng(lines) * 100 \ maximum) & "%"
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Dim success As Boolean = False
        If e.Error IsNot Nothing Then
            frmGlobal.UpdateErrorException = e.Error.Message
        Else
            success = CBool(e.Result)
        End If

        SetBusy(False)
        pbUpdate.Style = ProgressBarStyle.Blocks
        pbUpdate.Value = 0
        lblProgress.Text = String.Empty

        If success Then
            frmMain.myMsgBox(Strings.strUploadSuccess, myMsgBoxType.Ok)
        Else
            frmMain.myMsgBox(frmGlobal.UpdateErrorException, myMsgBoxType.Critical)
        End If
    End Sub

    Private Sub SetBusy(busy As Boolean)
        btnChooseFile.Enabled = Not busy
        btnUpdate.Enabled = (Not busy) AndAlso _nx6FileName <> ""
        UseWaitCursor = busy
    End Sub

End Class
