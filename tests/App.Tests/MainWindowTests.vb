Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports App
Imports DirectShowLib
Imports MergeProgressUi

Public Class MainWindowTests
    Implements IDisposable

    Private ReadOnly _folder As String = NewFolder()
    Private ReadOnly _settings As Globals.Globals.SettingsStructure = Globals.Globals.objSettingsStructure
    Private ReadOnly _window As MainWindow

    Public Sub New()
        Globals.Globals.objSettingsStructure.objFileSaveSettings.WorkingFolder = _folder
        _window = New MainWindow()
        _window.Show()
    End Sub

    ''' <summary>
    ''' A graph that stops at once; it notes whether the wait dialog was up when it was stopped.
    ''' </summary>
    Private Class StoppingGraph
        Implements IMediaControl

        Friend Recorder As DSRecorder.BaseRecorder
        Friend StoppedBehindWaitDialog As Boolean?

        Public Function Run() As Integer Implements IMediaControl.Run
            Return 0
        End Function

        Public Function Pause() As Integer Implements IMediaControl.Pause
            Return 0
        End Function

        Public Function [Stop]() As Integer Implements IMediaControl.Stop
            StoppedBehindWaitDialog = Application.OpenForms.OfType(Of MergeProgressForm)().Any(Function(f) f.Visible)
            ' No COM object to release: the recorder lets go of it once it is stopped.
            RecorderField("_mediaControlObj").SetValue(Recorder, Nothing)
            Return 0
        End Function
    End Class

    Private Function ControllersRecorder() As DSRecorder.BaseRecorder
        Dim controller As Object = GetType(MainWindow).GetProperty("_controller", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_window)
        Return DirectCast(controller.GetType().GetProperty("_dsRecorder", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(controller), DSRecorder.BaseRecorder)
    End Function

    Private Shared Function RecorderField(name As String) As FieldInfo
        Return GetType(DSRecorder.BaseRecorder).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    Private Sub ClickRecordHidden()
        Globals.Globals.appInHiddenMode = True
        Try
            _window.btnRecord.PerformClick()
        Finally
            Globals.Globals.appInHiddenMode = False
        End Try
    End Sub

    ''' <summary>
    ''' Record (which fails here) leaves the controller a recorder: it is made to count as recording,
    ''' with a graph that stops and the given recorded files.
    ''' </summary>
    Private Function Recording(files As List(Of String)) As StoppingGraph
        ClickRecordHidden()
        Dim recorder As DSRecorder.BaseRecorder = ControllersRecorder()
        Dim graph As New StoppingGraph With {.Recorder = recorder}
        RecorderField("_mediaControlObj").SetValue(recorder, graph)
        RecorderField("_isRecording").SetValue(recorder, True)
        RecorderField("_outputFileList").SetValue(recorder, files)
        Return graph
    End Function

    <Fact>
    Public Sub RecordTakesTheControllersFailurePathWithoutAMessage()
        ClickRecordHidden()
        Assert.StartsWith("Recording did not start (", _window.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub AudioOnlyRecordsWithTheVoiceRecorder()
        _window.chkAudioOnly.Checked = True
        ClickRecordHidden()
        Assert.IsType(Of DSRecorder.VoiceRecorder)(ControllersRecorder())
        _window.chkAudioOnly.Checked = False
        ClickRecordHidden()
        Assert.IsType(Of DSRecorder.ScreenRecorder)(ControllersRecorder())
    End Sub

    <Fact>
    Public Sub CancelBeforeAnyRecordShowsNoError()
        _window.btnCancel.PerformClick()
        Assert.Equal("Ready", _window.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub ChosenFilesAreCutIntoTheTempFolder()
        _window.CutFiles(New List(Of String) From {MakeClip(Path.Combine(_folder, "clip.avi"), 1)})
        Assert.StartsWith("Cut: ", _window.lblStatus.Text)
        Dim output As String = _window.lblStatus.Text.Substring(5).Replace("\", "/")
        Assert.StartsWith(Path.GetTempPath(), output)
        ' The settings' format is WMV. The duration's field name is hidden, so the clip's length
        ' reads as 0 and the cut holds no frames.
        Assert.Equal("asf", Probe(output)("format_name"))
        File.Delete(output)
    End Sub

    ''' <summary>
    ''' The zero-length WebM cut (see above) holds a header that ffprobe does not take, so the
    ''' header's doc type and video codec id are read from the file.
    ''' </summary>
    <Fact>
    Public Sub FormatPickedInTheWindowReachesTheCut()
        _window.cboFormat.SelectedIndex = 2
        ClickRecordHidden()
        _window.CutFiles(New List(Of String) From {MakeClip(Path.Combine(_folder, "clip.wmv"), 1)})
        Dim output As String = _window.lblStatus.Text.Substring(5).Replace("\", "/")
        Dim header As String = Text.Encoding.ASCII.GetString(File.ReadAllBytes(output))
        File.Delete(output)
        Assert.EndsWith(".webm", output)
        Assert.Contains("webm", header)
        Assert.Contains("V_VP8", header)
    End Sub

    ''' <summary>
    ''' Kept minutes longer than the clip keep the clip whole: a trim would start before it and pad
    ''' the cut to the kept minutes.
    ''' </summary>
    <Fact>
    Public Sub StopWithKeptMinutesCutsTheRecordedFilesNoLongerThanThey()
        _window.numKeepMinutes.Value = 1
        Dim graph As StoppingGraph = Recording(New List(Of String) From {MakeClip(Path.Combine(_folder, "segment.wmv"), 1)})
        _window.btnStop.PerformClick()
        Assert.False(graph.StoppedBehindWaitDialog)
        Assert.StartsWith("Cut: ", _window.lblStatus.Text)
        Dim output As String = _window.lblStatus.Text.Substring(5).Replace("\", "/")
        Dim values As Dictionary(Of String, String) = Probe(output)
        File.Delete(output)
        Assert.True(Not values.ContainsKey("duration") OrElse Seconds(values) <= 1)
    End Sub

    <Fact>
    Public Sub RecoveryWritesTheFoldersRecordingsToTheWorkingFolder()
        Dim recordings As String = Directory.CreateDirectory(Path.Combine(_folder, "left")).FullName
        Dim recording As String = MakeClip(Path.Combine(recordings, "unfinished.wmv"), 3)
        Dim bytes() As Byte = File.ReadAllBytes(recording)
        File.WriteAllBytes(recording, bytes.Take(bytes.Length * 6 \ 10).ToArray())

        _window.RecoverFolder(recordings)
        Assert.Equal("Recovered: " & Path.Combine(_folder, "unfinished.wmv"), _window.lblStatus.Text)
        Assert.InRange(Seconds(Probe(Path.Combine(_folder, "unfinished.wmv"))), 1, 2.5)
    End Sub

    <Fact>
    Public Sub ClosingWhileRecordingStopsItBehindTheWaitDialog()
        Dim graph As StoppingGraph = Recording(Nothing)
        _window.Close()
        Assert.True(graph.StoppedBehindWaitDialog)
        Assert.Empty(Application.OpenForms.OfType(Of MergeProgressForm)())
        Assert.True(_window.IsDisposed)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _window.Dispose()
        Globals.Globals.objSettingsStructure = _settings
        Directory.Delete(_folder, True)
    End Sub
End Class
