Namespace ProfileManager
Public Enum Formats
    WMV
    AVI
    MPEG
    MPEG2
    WEBM
End Enum

''' <summary>
''' What a recording profile sets: bit rates in kbit/s, the audio frequency in Hz, Channels the
''' number of audio channels.
''' </summary>
Public MustInherit Class RecordingProfile
    Public Property FrameRate As Integer
    Public Property VideoBitRate As Integer
    Public Property AudioBitRate As Integer
    Public Property AudioFrequency As Integer
    Public Property Channels As Integer
    Public Property Width As Integer
    Public Property Height As Integer
End Class

''' <summary>
''' A Windows Media recording profile.
''' </summary>
Public Class WMV
    Inherits RecordingProfile

    Public Property VideoCodec As String
    Public Property AudioCodec As String
    Public Property VideoCodecGUID As Guid
    Public Property AudioCodecGUID As Guid
    ''' <summary>
    ''' 0 to 100: from sharp frames to smooth motion.
    ''' </summary>
    Public Property VideoSmoothness As Integer
    ''' <summary>
    ''' Seconds between key frames.
    ''' </summary>
    Public Property KeyFrameInterval As Integer
    ''' <summary>
    ''' Milliseconds.
    ''' </summary>
    Public Property BufferSize As Integer

    Public Function GetNumberOfChannels(channelId As Integer) As Integer
        Return channelId
    End Function

    ''' <summary>
    ''' The channel id of a channel name in an audio format's description ("mono" 1, "stereo" 2);
    ''' 0 for any other.
    ''' </summary>
    Public Function GetChannelID(channelName As String) As Integer
        Select Case channelName.ToLowerInvariant()
            Case "mono"
                Return 1
            Case "stereo"
                Return 2
            Case Else
                Return 0
        End Select
    End Function
End Class

Public Class AVI
    Public Property FrameRate As Integer
    Public Property AudioFrequency As Integer
    Public Property Width As Integer
    Public Property Height As Integer
End Class

Public Class MPEG
    Inherits RecordingProfile
End Class

Public Class MPEG4
    Inherits MPEG
End Class

Public Class WEBM
    Public Property FrameRate As Integer
    Public Property VideoBitRate As Integer
    Public Property Width As Integer
    Public Property Height As Integer
End Class
End Namespace
