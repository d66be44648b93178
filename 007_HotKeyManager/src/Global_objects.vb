''' <summary>
''' Members get implicit values 0 to 5 in the listed order, so inserting or reordering them shifts
''' any stored or compared numbers.
''' </summary>
Public Enum DisplayRecordingsOptionsHelpFor
    FullScreen
    CustomRegion
    RecordAudio
    AdvancedRecordingOptions
    TimedRecordingOptions
    ScreenCast
End Enum

Public Delegate Sub HotKeyPressedEventHandler(ByVal sender As Object, ByVal e As HotKeyPressedEventArgs)

Public Delegate Sub PrintDesktopPressedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

Public Delegate Sub PrintWindowPressedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

''' <summary>
''' Unlike the sender-and-arguments handlers above, this callback receives only a name string.
''' </summary>
Public Delegate Sub hotKeyFailed(ByVal name As String)
