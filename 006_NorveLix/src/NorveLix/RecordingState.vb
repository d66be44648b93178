Namespace NorveLix
    ''' <summary>
    ''' An unset ZoomLevel reads as None, its zero value.
    ''' </summary>
    Public Enum ZoomLevel
        None
        First
        Second
    End Enum

    ''' <summary>
    ''' Stored as one byte, so an unset value reads as Started, which is zero.
    ''' </summary>
    Public Enum RecordingState As Byte
        Started
        Paused
    End Enum

End Namespace
