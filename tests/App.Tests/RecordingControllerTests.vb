Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports Globals
Imports j36cKVotx2DukOe8tUG
Imports MessageHandler
Imports RecorderControl

Public Class RecordingControllerTests
    Implements IDisposable

    Private ReadOnly _folder As String = NewFolder()
    Private ReadOnly _currentFolder As String = Environment.CurrentDirectory

    Public Sub New()
        ' The storage folders' names come from hidden format strings: with the stand-in the working
        ' folder is "1288" and the storage folder "6532", both below the current folder.
        Environment.CurrentDirectory = _folder
        Directory.CreateDirectory("1288")
        With Globals.Globals.objSettingsStructure.objRecordingSettings
            .RecordVideo = 1
            .RecordAudio = 1
            .IsMicroPhoneSelected = 1
            .IsSpeakerSelected = 0
        End With
    End Sub

    <Fact>
    Public Sub StartRecordingWithTheDefaultsReachesTheGraphAndTakesItsFailurePath()
        Dim states As New List(Of String)
        Using controller As New RecordingController(New Rectangle(0, 0, 641, 481), True)
            AddHandler controller.WindowState, Sub(state) states.Add(state.ToString())
            Using answers As New DialogAnswers(DialogResult.Yes, DialogResult.OK)
                Assert.True(controller.StartRecording() < 0)
                ' No audio device here: asked whether to record without sound (Yes), then the graph
                ' could not be built.
                Assert.Equal({modMessages.GetText(Messages.IDS_MainWindow_ErrorMsgForAudioRecordingWithNoAudioDeviceSelection),
                              modMessages.GetText(Messages.IDS_MainWindow_ErrorMessageInBuildRecordingGraph)}, answers.Shown)
            End Using
            Assert.Equal({"Maximized", "Maximized"}, states)
            Assert.False(controller.IsAudioEnabled())
            Assert.True(controller.IsScreenRecording())
            Assert.True(Directory.Exists("6532"))
        End Using
    End Sub

    <Fact>
    Public Sub MovWithAnMpeg4ProfileNotInTheListTakesTheCustomProfile()
        With Globals.Globals.objSettingsStructure.objFormatSettings
            Dim format As String = .DefaultRecFormat
            Dim profile As String = .SelectedMPEG4Profile
            .DefaultRecFormat = ResourceLookup.GDDczct0Cl(2260)
            .SelectedMPEG4Profile = "No such profile"
            Try
                Using controller As New RecordingController(New Rectangle(0, 0, 640, 480), True)
                    Using answers As New DialogAnswers(DialogResult.Yes, DialogResult.OK)
                        Assert.True(controller.StartRecording() < 0)
                        Assert.Equal({modMessages.GetText(Messages.IDS_MainWindow_ErrorMsgForAudioRecordingWithNoAudioDeviceSelection),
                                      modMessages.GetText(Messages.IDS_MainWindow_ErrorMessageInBuildRecordingGraph)}, answers.Shown)
                    End Using
                End Using
            Finally
                .DefaultRecFormat = format
                .SelectedMPEG4Profile = profile
            End Try
        End With
    End Sub

    <Fact>
    Public Sub StopPauseResumeCancelPassToTheRecorderOnceThereIsOne()
        Dim events As New List(Of String)
        Using controller As New RecordingController(New Rectangle(0, 0, 640, 480), True)
            AddHandler controller.WindowState, Sub(state) events.Add(state.ToString())
            AddHandler controller.RecordingStopped, Sub(files, completed, status) events.Add("stopped")
            AddHandler controller.RecordingPaused, Sub() events.Add("paused")
            AddHandler controller.RecordingResumed, Sub() events.Add("resumed")
            AddHandler controller.RecordingCancelled, Sub(files) events.Add("cancelled")
            ' Before any start there is no recorder: nothing happens, and Cancel fails.
            Assert.Equal(0, controller.StopRecording())
            Assert.Equal(0, controller.PauseRecording())
            Assert.Equal(0, controller.ResumeRecording())
            Assert.Throws(Of NullReferenceException)(Sub() controller.CancelRecording())
            Assert.Empty(events)

            Globals.Globals.appInHiddenMode = True
            Try
                controller.StartRecording()
            Finally
                Globals.Globals.appInHiddenMode = False
            End Try
            events.Clear()
            ' The recorder that failed to start is not recording: each call returns 0 and raises
            ' nothing. Resume first plays the audio graph, which needs DirectShow: not here.
            Assert.Equal(0, controller.StopRecording())
            Assert.Equal(0, controller.PauseRecording())
            Assert.Throws(Of DllNotFoundException)(Function() controller.ResumeRecording())
            Assert.Equal(0, controller.CancelRecording())
            Assert.Empty(events)
            Assert.False(controller.IsRecorderStarted())
            ' No file was recorded.
            Assert.Null(controller.GetLastRecordedFiles())
        End Using
    End Sub

    <Fact>
    Public Sub CleanupRecordingFolderEmptiesTheStorageFolder()
        Using controller As New RecordingController(New Rectangle(0, 0, 640, 480), True)
            controller.SetStoragePath(_folder)
            File.WriteAllText(Path.Combine(_folder, "left.wmv"), "")
            Assert.Equal(0, controller.CleanupRecordingFolder())
            Assert.Empty(Directory.GetFiles(_folder))
            ' The duration's field name is a hidden string: with the stand-in MediaInfo has no such
            ' field, so even a real clip gives 0.
            Assert.Equal(0.0, controller.GetMediaDuration(MakeClip(Path.Combine(_folder, "clip.wmv"), 1)))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = _currentFolder
        Directory.Delete(_folder, True)
    End Sub
End Class
