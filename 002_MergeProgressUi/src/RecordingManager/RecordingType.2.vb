Namespace RecordingManager

Public Enum RecordingType
    ''' <summary>
    ''' Value 0, so an unassigned RecordingType defaults to this.
    ''' </summary>
    NORMAL_RECORDING
    TIME_LAPSE
    SIZE_SEGMENTATION
    AUDIO_RECORDING
End Enum

End Namespace
