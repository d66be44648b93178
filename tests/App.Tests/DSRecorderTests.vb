Imports DSRecorder

Public Class DSRecorderTests
    ''' <summary>
    ''' What RecordingController does to start: set up the recorder, then build its capture graph.
    ''' There is no DirectShow here, so both recorders return a failure (which the caller shows to
    ''' the user) instead of throwing, log why, and do not count as recording.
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
    End Sub
End Class
