Namespace RecordingManager
''' <summary>
''' The recording's counter, and the states the controller reports to it.
''' </summary>
Public Class RecordingCounter
    Public Enum RecordingState
        StartRecording
    End Enum
End Class
End Namespace
