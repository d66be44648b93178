Imports System.IO
Imports System.Linq
Imports Globals
Imports MergeProgressUi
Imports ProfileManager
Imports RecorderControl

Namespace App
''' <summary>
''' The main window: the recording controller for the primary screen with its buttons, the cut and
''' the recovery of media files, and a status line with the recording's state and the files
''' reported.
''' </summary>
Friend Class MainWindow
    Inherits Form

    ' There is no licence here: the program records as a trial.
    Private WithEvents _controller As New RecordingController(Screen.PrimaryScreen.Bounds, True)
    ' Set by the first Record: from then on the controller holds a recorder to ask.
    Private _recorderMade As Boolean

    Friend WithEvents btnRecord As New Button With {.Text = "Record", .AutoSize = True}
    Friend WithEvents btnPause As New Button With {.Text = "Pause", .AutoSize = True}
    Friend WithEvents btnResume As New Button With {.Text = "Resume", .AutoSize = True}
    Friend WithEvents btnStop As New Button With {.Text = "Stop", .AutoSize = True}
    Friend WithEvents btnCancel As New Button With {.Text = "Cancel", .AutoSize = True}
    Friend WithEvents btnCut As New Button With {.Text = "Cut files...", .AutoSize = True}
    Friend WithEvents btnRecover As New Button With {.Text = "Recover folder...", .AutoSize = True}
    Friend ReadOnly chkAudioOnly As New CheckBox With {.Text = "Audio only", .AutoSize = True}
    Friend ReadOnly cboFormat As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 70}
    Friend ReadOnly numKeepMinutes As New NumericUpDown With {.Width = 50, .Maximum = 600}
    Friend ReadOnly lblStatus As New Label With {.Dock = DockStyle.Fill, .Text = "Ready"}

    ' The formats that the list offers, by the names that SetVideoFormat and RecordingFormat compare.
    Private Shared ReadOnly FormatNames As String() = {ResourceLookup.GDDczct0Cl(2144), ResourceLookup.GDDczct0Cl(2260), ResourceLookup.GDDczct0Cl(2286)}

    Friend Sub New()
        Text = "Recorder"
        ClientSize = New Size(980, 140)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        cboFormat.Items.AddRange({"WMV", "MPEG", "WebM"})
        cboFormat.SelectedIndex = 0
        Dim keepLabel As New Label With {.Text = "Keep last minutes", .AutoSize = True, .Margin = New Padding(3, 7, 0, 0)}
        buttons.Controls.AddRange({btnRecord, btnPause, btnResume, btnStop, btnCancel, btnCut, btnRecover, chkAudioOnly, cboFormat, keepLabel, numKeepMinutes})
        Controls.Add(lblStatus)
        Controls.Add(buttons)

        _controller.SetStoragePath(objSettingsStructure.objFileSaveSettings.WorkingFolder)
        _controller.SetTempFolder(Path.GetTempPath())
        _controller.SetOutputExtension(RecordingFormat().Extension)
    End Sub

    ''' <summary>
    ''' The settings' recording format as the cut's format and the recording's extension, by the
    ''' names that the controller's SetVideoFormat compares with.
    ''' </summary>
    Private Shared Function RecordingFormat() As (Format As Formats, Extension As String)
        Select Case objSettingsStructure.objFormatSettings.DefaultRecFormat
            Case ResourceLookup.GDDczct0Cl(2260)
                Return (Formats.MPEG2, ResourceLookup.GDDczct0Cl(1220))
            Case ResourceLookup.GDDczct0Cl(2286)
                Return (Formats.WEBM, ResourceLookup.GDDczct0Cl(1232))
            Case Else
                Return (Formats.WMV, ResourceLookup.GDDczct0Cl(1208))
        End Select
    End Function

    ''' <summary>
    ''' The window's choices as the settings that Record and the cut read: audio only, the format
    ''' with the recording's extension, and the last minutes kept (0 keeps whole files).
    ''' </summary>
    Private Sub ApplyChoices()
        objSettingsStructure.objRecordingSettings.RecordVideo = If(chkAudioOnly.Checked, 0, 1)
        If chkAudioOnly.Checked Then objSettingsStructure.objRecordingSettings.RecordAudio = 1
        objSettingsStructure.objFormatSettings.DefaultRecFormat = FormatNames(cboFormat.SelectedIndex)
        _controller.SetOutputExtension(RecordingFormat().Extension)
        objSettingsStructure.objGeneralSettings.ApplyTimeSegment = If(numKeepMinutes.Value > 0, 1, 0)
        If numKeepMinutes.Value > 0 Then objSettingsStructure.objGeneralSettings.TrimMinutes = numKeepMinutes.Value
    End Sub

    Private Sub ShowStatus(state As String, Optional files As List(Of String) = Nothing)
        lblStatus.Text = state & If(files Is Nothing OrElse files.Count = 0, "", ": " & String.Join(", ", files))
    End Sub

    Private Sub MainWindow_Load(sender As Object, e As EventArgs) Handles Me.Load
        _controller.SetWindowHandle(Handle)
    End Sub

    Private Sub btnRecord_Click(sender As Object, e As EventArgs) Handles btnRecord.Click
        _recorderMade = True
        ApplyChoices()
        Dim hr As Integer = _controller.StartRecording()
        If hr < 0 Then ShowStatus("Recording did not start (" & hr & ")")
    End Sub

    Private Sub btnPause_Click(sender As Object, e As EventArgs) Handles btnPause.Click
        _controller.PauseRecording()
    End Sub

    Private Sub btnResume_Click(sender As Object, e As EventArgs) Handles btnResume.Click
        _controller.ResumeRecording()
    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        _controller.StopRecording()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        If _recorderMade Then _controller.CancelRecording()
    End Sub

    Private Sub btnCut_Click(sender As Object, e As EventArgs) Handles btnCut.Click
        ApplyChoices()
        Using dialog As New OpenFileDialog With {.Multiselect = True, .Title = "Media files to cut"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then CutFiles(dialog.FileNames.ToList())
        End Using
    End Sub

    Private Sub btnRecover_Click(sender As Object, e As EventArgs) Handles btnRecover.Click
        Using dialog As New FolderBrowserDialog With {.Description = "Folder with unfinished recordings"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then RecoverFolder(dialog.SelectedPath)
        End Using
    End Sub

    ''' <summary>
    ''' Cuts the files in the settings' format and profile into the temp folder; with time segments
    ''' on, each keeps the settings' last trim minutes when every clip is longer than that, else the
    ''' clips are cut whole.
    ''' </summary>
    Friend Sub CutFiles(files As List(Of String))
        Dim profiles As New ProfileExtractor()
        Dim format As FormatSettings = objSettingsStructure.objFormatSettings
        Dim general As GeneralSettings = objSettingsStructure.objGeneralSettings
        Dim durations As List(Of Double) = files.Select(Function(file) _controller.GetMediaDuration(file)).ToList()
        Dim webm As Dictionary(Of String, String) = profiles.GetWebmProfileSettingsByName(format.SelectedWebmProfile)
        Dim job As New ProgressForm.CutJob With {
            .InputFiles = files, .ClipDurations = durations,
            .Format = RecordingFormat().Format,
            .WmvProfile = profiles.GetWMVProfiles(False)(format.SelectedWMVProfile),
            .AviProfile = profiles.GetAVIProfiles(False)(format.SelectedAVIProfile),
            .MpegProfile = profiles.GetMPEG4Profiles(False)(format.SelectedMPEG4Profile),
            .WebmProfile = New WEBM With {.FrameRate = CInt(webm(ResourceLookup.GDDczct0Cl(5712)))},
            .TrimEnabled = general.ApplyTimeSegment = 1 AndAlso durations.All(Function(seconds) seconds > general.TrimMinutes * 60),
            .TrimMinutes = general.TrimMinutes}
        Using progress As New ProgressForm(job) With {.OutputFolder = _controller.GetTempFolder()}
            If progress.ShowDialog(Me) = DialogResult.OK Then
                ShowStatus("Cut", progress.GetOutputFilePaths())
            Else
                ShowStatus("Cut failed")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Recovers the folder's recordings into the settings' working folder.
    ''' </summary>
    Friend Sub RecoverFolder(folder As String)
        Dim request As New ProgressForm.RecoveryRequest With {.FilesToRecover = Directory.GetFiles(folder).ToList(),
            .PrxFiles = Directory.GetFiles(folder, "*.prx").ToList(), .WorkingFolder = objSettingsStructure.objFileSaveSettings.WorkingFolder}
        Using progress As New ProgressForm(request)
            ShowStatus(If(progress.ShowDialog(Me) = DialogResult.OK, "Recovered", "Recovery failed"), progress.RecoveredFiles)
        End Using
    End Sub

    ''' <summary>
    ''' A running or paused recording is stopped while the wait dialog shows.
    ''' </summary>
    Private Sub MainWindow_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not _recorderMade OrElse Not (_controller.IsRecorderStarted() OrElse _controller.IsRecorderPaused()) Then Return
        Using wait As New MergeProgressForm()
            AddHandler wait.Shown, Sub()
                                       wait.Refresh()
                                       _controller.StopRecording()
                                       wait.SetCanClose(False)
                                   End Sub
            wait.ShowDialog(Me)
        End Using
    End Sub

    Private Sub MainWindow_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        _controller.Dispose()
    End Sub

    Private Sub Controller_WindowState(state As FormWindowState) Handles _controller.WindowState
        WindowState = state
    End Sub

    Private Sub Controller_RecordingState(state As RecordingManager.RecordingCounter.RecordingState) Handles _controller.RecordingState
        ShowStatus(state.ToString())
    End Sub

    Private Sub Controller_RecordingStarted(fileName As String) Handles _controller.RecordingStarted
        ShowStatus("Recording", New List(Of String) From {fileName})
    End Sub

    Private Sub Controller_RecordingPaused() Handles _controller.RecordingPaused
        ShowStatus("Paused")
    End Sub

    Private Sub Controller_RecordingResumed() Handles _controller.RecordingResumed
        ShowStatus("Recording")
    End Sub

    Private Sub Controller_RecordingCancelled(files As List(Of String)) Handles _controller.RecordingCancelled
        ShowStatus("Cancelled", files)
    End Sub

    ''' <summary>
    ''' With time segments on, the recorded files go through the cut.
    ''' </summary>
    Private Sub Controller_RecordingStopped(files As List(Of String), completed As Boolean, status As Boolean) Handles _controller.RecordingStopped
        ShowStatus("Stopped", files)
        If files IsNot Nothing AndAlso files.Count > 0 AndAlso objSettingsStructure.objGeneralSettings.ApplyTimeSegment = 1 Then CutFiles(files)
    End Sub
End Class
End Namespace
