Imports System.Runtime.InteropServices
Imports DirectShowLib
Imports DSRecorder

Public Class DSRecorderTests
    ''' <summary>
    ''' What RecordingController does to start: set up the recorder, then build its capture graph.
    ''' There is no DirectShow here, so both recorders return a failure (which the caller shows to
    ''' the user) instead of throwing, log why, and do not count as recording; starting without the
    ''' graph fails too.
    ''' </summary>
    <Fact>
    Public Sub CaptureGraphFailsWithoutDirectShowAndNothingStarts()
        Dim screen As New ScreenRecorder()
        Dim log As New List(Of String)
        AddHandler screen.OnWriteLog, Sub(line) log.Add(line)
        screen.SetRecordRegion(New Rectangle(10, 20, 640, 480))
        screen.SetFramerate = 15
        screen.VideoFormat = VideoFormats.WMV
        screen.SetStoragePath = IO.Path.GetTempPath()
        screen.SetOutputFileName = "capture.wmv"

        Assert.True(screen.ConstructCaptureGraph() < 0)
        Assert.False(screen.IsRecordingStarted())
        Assert.NotEmpty(log)
        Assert.True(screen.StartRecording() < 0)
        Assert.False(screen.IsRecordingStarted())

        Dim voice As New VoiceRecorder()
        voice.AudioDevice = New List(Of String) From {"Microphone"}
        voice.AudioRecording = True

        Assert.True(voice.ConstructCaptureGraph() < 0)
        Assert.False(voice.IsRecordingStarted())
    End Sub

    Private Shared Function Overlay(ByVal path As String) As ImageInfo
        Return New ImageInfo With {.Path = path, .Position = New Rect With {.Left = 10, .Top = 20, .Right = 110, .Bottom = 70},
            .TransparencyLevel = 0.5, .Duration = -1, .Width = 100, .Height = 50, .IsImageSelected = True}
    End Function

    ''' <summary>
    ''' Overlays are the same image when the eight compared members match: alignment and the
    ''' edited flag take no part, and equal values hash alike.
    ''' </summary>
    <Fact>
    Public Sub ImageInfoEqualityComparesTheOverlayMembers()
        Dim a As ImageInfo = Overlay("images\logo.png")
        Dim b As ImageInfo = Overlay("images\logo.png")
        b.UseAlignment = True
        b.ImagePosition = ContentAlignment.BottomRight
        b.OverlayEdited = True

        Assert.True(a = b)
        Assert.False(a <> b)
        Assert.True(a.Equals(b))
        Assert.Equal(a.GetHashCode(), b.GetHashCode())

        b.Duration = 5
        Assert.False(a = b)
        Assert.True(a <> b)
        Assert.False(a.Equals(b))
        Assert.False(a.Equals("images\logo.png"))
    End Sub

    ''' <summary>
    ''' An overlay without a path matches nothing, not even itself, but counts as equal to Nothing.
    ''' </summary>
    <Fact>
    Public Sub ImageInfoWithoutPathIsNeitherEqualNorUnequal()
        Dim empty As ImageInfo = Overlay(String.Empty)
        Dim other As ImageInfo = Overlay("logo.png")

        Assert.False(empty = empty)
        Assert.False(empty <> other)
        Assert.False(other = empty)
        Assert.False(empty.Equals(empty))
        Assert.True(New ImageInfo().Equals(Nothing))
        Assert.Equal(New ImageInfo().GetHashCode(), New ImageInfo().GetHashCode())
    End Sub

    ''' <summary>
    ''' A graph that runs, pauses and stops at once, counting its runs.
    ''' </summary>
    Private Class CountingGraph
        Implements IMediaControl
        Friend Runs As Integer

        Public Function Run() As Integer Implements IMediaControl.Run
            Runs += 1
            Return 0
        End Function

        Public Function Pause() As Integer Implements IMediaControl.Pause
            Return 0
        End Function

        Public Function [Stop]() As Integer Implements IMediaControl.Stop
            Return 0
        End Function
    End Class

    ''' <summary>
    ''' A screen recorder that counts as recording on the given graph.
    ''' </summary>
    Private Class RecordingOnGraph
        Inherits ScreenRecorder

        Friend Sub New(ByVal graph As IMediaControl)
            _mediaControlObj = graph
            _isRecording = True
        End Sub
    End Class

    ''' <summary>
    ''' A recording paused and then stopped is neither paused nor running, and Resume does not run
    ''' the stopped graph again.
    ''' </summary>
    <Fact>
    Public Sub PausedRecordingStopsForGood()
        Dim graph As New CountingGraph()
        Dim recorder As New RecordingOnGraph(graph)

        Assert.Equal(0, recorder.PauseRecording())
        Assert.True(recorder.IsRecordingPaused())
        Assert.Equal(0, recorder.StopRecording())

        Assert.False(recorder.IsRecordingPaused())
        Assert.Equal(0, recorder.ResumeRecording())
        Assert.Equal(0, graph.Runs)
        Assert.False(recorder.IsRecordingStarted())
    End Sub

    ''' <summary>
    ''' The date/time overlay's format strings that the capture filter gets: the date ones show the
    ''' month between day and year.
    ''' </summary>
    <Fact>
    Public Sub DateOverlayFormatShowsDayMonthAndYear()
        Dim recorder As New ScreenRecorder()
        Dim formatString = GetType(BaseRecorder).GetMethod("GetDateTimeFormatString", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)

        For Each format As DateTimeFormat In {DateTimeFormat.DATE, DateTimeFormat.DATE_AND_TIME}
            recorder.SetDateTimeFormat = format
            Dim text As IntPtr = CType(formatString.Invoke(recorder, Nothing), IntPtr)
            Assert.StartsWith("dd'/''MM'/''yyyy", Marshal.PtrToStringAuto(text))
            Marshal.FreeCoTaskMem(text)
        Next
    End Sub
End Class
