Namespace DSRecorder
''' <summary>
''' Records the chosen audio devices alone: the screen source is off, so the writer that
''' ScreenRecorder adds takes only audio, into a .wma file. Callers also play files back with it
''' (RenderFile).
''' </summary>
Public Class VoiceRecorder
    Inherits ScreenRecorder

    Public Sub New()
        VideoRecording = False
    End Sub
End Class
End Namespace
