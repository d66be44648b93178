' Runs ProgressForm modally, as the program does, over clips that ffmpeg makes, for both cut jobs
' and recovery requests. Each test checks the dialog result, the order of the form's events and,
' through ffprobe, the container, size, length and picture of what was written. Prompts are
' answered by DialogAnswers. Each test class instance writes into its own temporary folder, which
' Dispose deletes with everything in it.
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports MergeProgressUi
Imports ProfileManager

Public Class ProgressFormTests
    Implements IDisposable

    Private ReadOnly _folder As String = NewFolder()

    ''' <summary>
    ''' Builds a one-file WebM job at 160x120, 25 frames a second. Any trimMinutes above 0 turns
    ''' trimming on, and 0 keeps the whole clip.
    ''' </summary>
    Private Shared Function WebmJob(input As String, seconds As Double, trimMinutes As Double) As ProgressForm.CutJob
        Return New ProgressForm.CutJob With {
            .InputFiles = New List(Of String) From {input}, .ClipDurations = New List(Of Double) From {seconds},
            .Format = Formats.WEBM, .WebmProfile = New WEBM With {.FrameRate = 25, .VideoBitRate = 500, .Width = 160, .Height = 120},
            .TrimEnabled = trimMinutes > 0, .TrimMinutes = trimMinutes}
    End Function

    ''' <summary>
    ''' Runs the cut dialog as the program would and returns its output file ("/"-joined).
    ''' </summary>
    Private Function Cut(job As ProgressForm.CutJob, Optional events As List(Of String) = Nothing) As String
        ' OutputFolder is set before ShowDialog so every output lands in the test's folder and is
        ' removed with it.
        Using form As New ProgressForm(job) With {.OutputFolder = _folder}
            ' The null-conditional add lets callers pass no list, in which case the events are
            ' simply not recorded.
            AddHandler form.CutStarting, Sub() events?.Add("starting")
            ' Completed comes on the form's own thread, as its listeners' work does.
            AddHandler form.Completed, Sub() events?.Add(If(form.InvokeRequired, "completed on another thread", "completed"))
            ' Single() also asserts that a one-input job yields exactly one output path.
            Assert.Equal(DialogResult.OK, form.ShowDialog())
            Assert.Equal("100%", form.lblPercentCompleted.Text)
            ' The form joins paths with "\".
            Return form.GetOutputFilePaths().Single().Replace("\", "/")
        End Using
    End Function

    <Fact>
    Public Sub CutJobsWriteTrimmedReencodedFilesUnderNewNames()
        Dim outputs As New List(Of String)
        ' Two 3 s inputs in different containers (WMV and AVI) go through the same kind of job.
        For Each input As String In {MakeClip(Path.Combine(_folder, "first.wmv"), 3), MakeClip(Path.Combine(_folder, "second.avi"), 3)}
            Dim events As New List(Of String)
            ' 0.025 minutes is 1.5 s, which is why the probed length below must fall between 1.3
            ' and 1.8 s.
            outputs.Add(Cut(WebmJob(input, 3, 0.025), events))
            Assert.Equal({"starting", "completed"}, events)
        Next

        ' The second cut into the same folder gets the suffix 1 instead of reusing the first name.
        Assert.Equal({Path.Combine(_folder, "lastfinishedMergeFiles.webm"), Path.Combine(_folder, "lastfinishedMergeFiles1.webm")}, outputs)
        For Each output As String In outputs
            Dim probed = Probe(output)
            Assert.Contains("webm", probed("format_name"))
            ' The width comes from the profile (160), not from the 320-wide source.
            Assert.Equal("160", probed("width"))
            Assert.InRange(Seconds(probed), 1.3, 1.8)
            Assert.True(Decodes(output))
        Next
    End Sub

    <Fact>
    Public Sub TrimKeepsTheLastTrimMinutesAndNoTrimKeepsTheClip()
        ' Black for the first 2 s, white for the last 2 s: the trimmed cut starts white.
        Dim input As String = Path.Combine(_folder, "halves.wmv")
        ' The filter concatenates two 2 s solid-colour clips into one 4 s video, with no audio
        ' stream.
        RunFfmpeg("-f lavfi -i ""color=black:s=160x120:d=2[a];color=white:s=160x120:d=2[b];[a][b]concat[out0]"" """ & input & """")
        ' 0.02 minutes is 1.2 s taken from the end, so every kept frame comes from the white half.
        Dim trimmed As String = Cut(WebmJob(input, 4, 0.02))
        Assert.InRange(Seconds(Probe(trimmed)), 1.1, 1.4)
        Assert.True(FirstFrameLuma(trimmed) > 200)

        ' With 0 minutes, trimming is off: the full 4 s remains and the first frame is black.
        Dim whole As String = Cut(WebmJob(input, 4, 0))
        Assert.InRange(Seconds(Probe(whole)), 3.9, 4.2)
        Assert.True(FirstFrameLuma(whole) < 50)
    End Sub

    <Fact>
    Public Sub EachFormatIsWrittenInItsOwnContainer()
        Dim input As String = MakeClip(Path.Combine(_folder, "clip.wmv"), 1)
        ' One job object serves all three formats; only Format changes per pass, so every profile
        ' is filled in up front.
        Dim job As New ProgressForm.CutJob With {.InputFiles = New List(Of String) From {input}, .ClipDurations = New List(Of Double) From {1},
            .MpegProfile = New MPEG4 With {.FrameRate = 25, .VideoBitRate = 500, .AudioBitRate = 64, .AudioFrequency = 44100, .Width = 160, .Height = 120},
            .AviProfile = New AVI With {.FrameRate = 15, .AudioFrequency = 22050, .Width = 160, .Height = 120},
            .WmvProfile = New WMV With {.FrameRate = 15, .VideoBitRate = 300, .AudioBitRate = 64, .AudioFrequency = 44100, .Width = 160, .Height = 120}}
        ' Where the decimal sign is a comma, the encoder's numbers keep the point.
        Dim culture As CultureInfo = CultureInfo.DefaultThreadCurrentCulture
        ' The default thread culture applies to threads that set none of their own, such as any
        ' the form starts. de-DE writes decimals with a comma. The Finally block restores the
        ' default so later tests are unaffected.
        CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("de-DE")
        Try
            ' Each pair gives the format to request and the format_name ffprobe must report for
            ' it.
            For Each kind In {(Formats.MPEG2, "mpegts"), (Formats.AVI, "avi"), (Formats.WMV, "asf")}
                job.Format = kind.Item1
                Dim output As String = Cut(job)
                Assert.Equal(kind.Item2, Probe(output)("format_name"))
                Assert.True(Decodes(output))
            Next
        Finally
            CultureInfo.DefaultThreadCurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub ACutFfmpegCannotMakeFails()
        Dim events As New List(Of String)
        ' The first of two cuts fails: the job fails, though the second file could be cut.
        Dim job As ProgressForm.CutJob = WebmJob(Path.Combine(_folder, "missing.wmv"), 3, 0)
        ' The added list entries keep InputFiles and ClipDurations the same length, one duration
        ' for each file.
        job.InputFiles.Add(MakeClip(Path.Combine(_folder, "clip.wmv"), 1))
        job.ClipDurations.Add(1)
        Using form As New ProgressForm(job) With {.OutputFolder = _folder}
            AddHandler form.Completed, Sub() events.Add("completed")
            AddHandler form.Failed, Sub() events.Add("failed")
            ' Abort, with only Failed raised, shows that a failure in the first file stops the job
            ' before Completed.
            Assert.Equal(DialogResult.Abort, form.ShowDialog())
        End Using
        Assert.Equal({"failed"}, events)
    End Sub

    <Fact>
    Public Sub CancelAsksAndStopsFfmpeg()
        ' A 300 s clip keeps ffmpeg busy long enough for both Cancel clicks to land during the
        ' cut.
        Dim input As String = MakeClip(Path.Combine(_folder, "long.wmv"), 300)
        ' A second file waits behind the first: cancelling ends the whole job.
        Dim job As ProgressForm.CutJob = WebmJob(input, 300, 0)
        job.InputFiles.Add(MakeClip(Path.Combine(_folder, "short.wmv"), 1))
        job.ClipDurations.Add(1)
        Dim events As New List(Of String)
        Using answers As New DialogAnswers(DialogResult.No, DialogResult.Yes)
            Using form As New ProgressForm(job)
                form.OutputFolder = _folder
                AddHandler form.Completed, Sub() events.Add("completed")
                AddHandler form.Failed, Sub() events.Add("failed")
                AddHandler form.Cancelled, Sub() events.Add("cancelled")
                ' Cancel once the cut runs, answer No, then Cancel again and answer Yes.
                Dim clicks As Integer = 0
                ' This Forms timer ticks on the test's thread, inside ShowDialog's loop.
                Dim poll As New Timer With {.Interval = 200}
                AddHandler poll.Tick, Sub()
                                          ' Ticks are skipped until the progress label leaves 0%,
                                          ' so Cancel is only pressed once the cut is running.
                                          If form.lblPercentCompleted.Text = "0%" Then Return
                                          clicks += 1
                                          ' The first counted tick clicks Cancel, which gets No.
                                          ' The fifth, about 800 ms later, clicks again only if
                                          ' exactly one prompt has been answered, and that second
                                          ' prompt gets Yes.
                                          If clicks = 1 OrElse (clicks = 5 AndAlso answers.Shown.Count = 1) Then form.btnCancel.PerformClick()
                                      End Sub
                poll.Start()
                Assert.Equal(DialogResult.Cancel, form.ShowDialog())
                poll.Dispose()
                ' The cut's own thread ends with Failed once ffmpeg is stopped.
                Dim deadline As DateTime = DateTime.Now.AddSeconds(20)
                ' DoEvents pumps messages so events posted to the form's thread can arrive. The 20
                ' s deadline bounds the wait if they never come.
                While events.Count < 3 AndAlso DateTime.Now < deadline
                    Application.DoEvents()
                End While
                Assert.Equal({"failed", "cancelled", "failed"}, events)
                ' Both queued answers were used, one for each Cancel.
                Assert.Equal(2, answers.Shown.Count)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RecoveryWritesTheUnfinishedRecordingsAnew()
        Dim recording As String = MakeClip(Path.Combine(_folder, "unfinished.wmv"), 3)
        ' An unfinished recording: the file ends part way.
        Dim bytes() As Byte = File.ReadAllBytes(recording)
        ' Keeps the first 60% of a 3 s file, which is why the recovered length must lie between 1
        ' and 2.5 s.
        File.WriteAllBytes(recording, bytes.Take(bytes.Length * 6 \ 10).ToArray())
        Dim output As String = Directory.CreateDirectory(Path.Combine(_folder, "out")).FullName
        ' Remains Nothing unless RecoveredFilesReady is raised, so the check below also proves the
        ' event fired.
        Dim ready As List(Of String) = Nothing

        Dim request As New ProgressForm.RecoveryRequest With {.FilesToRecover = New List(Of String) From {recording},
            .PrxFiles = New List(Of String), .WorkingFolder = output}
        Using form As New ProgressForm(request)
            AddHandler form.RecoveredFilesReady, Sub(files) ready = files
            Assert.Equal(DialogResult.OK, form.ShowDialog())
            ' The recovered file keeps the input's name, placed in the request's WorkingFolder.
            Assert.Equal({Path.Combine(output, "unfinished.wmv")}, form.RecoveredFiles)
        End Using

        Assert.Equal({Path.Combine(output, "unfinished.wmv")}, ready)
        Dim probed = Probe(ready(0))
        Assert.Equal("asf", probed("format_name"))
        Assert.InRange(Seconds(probed), 1, 2.5)
    End Sub

    <Fact>
    Public Sub RecoveryWithNothingRecoverableReportsTheError()
        ' The only file to recover does not exist, so nothing can be recovered.
        Dim request As New ProgressForm.RecoveryRequest With {.FilesToRecover = New List(Of String) From {Path.Combine(_folder, "missing.wmv")},
            .PrxFiles = New List(Of String), .WorkingFolder = _folder}
        ' One OK answer closes the error message the form is expected to show.
        Using answers As New DialogAnswers(DialogResult.OK)
            Using form As New ProgressForm(request)
                Assert.Equal(DialogResult.Abort, form.ShowDialog())
                Assert.Empty(form.RecoveredFiles)
            End Using
            ' The shown text must be the merge-error message from the message table.
            Assert.Equal({MessageHandler.modMessages.GetText(MessageHandler.Messages.msgErrorOcurredDuringMergeProcessMessage)}, answers.Shown)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes the generated clips, the cuts and the out subfolder.
        Directory.Delete(_folder, True)
    End Sub
End Class
