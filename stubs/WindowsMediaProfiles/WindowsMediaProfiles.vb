' Stand-in for the program's Windows Media Format SDK wrappers (ProfileManager.GenerateProfile,
' WMProfileEditor and CodecExtractor), which build recording profiles (.prx) and list the codecs
' through the SDK and are not in the repository. Written from their callers in
' RecordingController, with only the members they call. There is no Windows Media Format SDK here:
' no profile can be built (the result is empty, as when the SDK fails) and no codec is installed.
' App.vbproj compiles this file, as GenerateProfile takes the program's own WMV profile.

Namespace ProfileManager
Public Class GenerateProfile
    Public Event WriteLog(data As String)
    Public Event ShowErrorReporter(ex As Exception)

    Private ReadOnly _profile As WMV

    Public Sub New(profile As WMV)
        _profile = profile
    End Sub

    Public Function CreateProfile(streaming As Boolean, width As Integer, height As Integer, withAudio As Boolean, retryCount As Integer) As String
        Return String.Empty
    End Function

    Public Function GetLog() As String
        Return "No Windows Media Format SDK: no profile built."
    End Function
End Class

Public Class WMProfileEditor
    Public Sub New(isScreenRecording As Boolean, videoCodec As Guid, width As Integer, height As Integer, videoBitRate As Integer,
                   videoSmoothness As Integer, frameRate As Integer, keyFrameInterval As Integer, bufferSize As Integer,
                   withAudio As Boolean, audioCodec As Guid, audioBitRate As Integer, audioFrequency As Integer, channels As Integer)
    End Sub

    Public Function CreateProfile(retryCount As Integer) As String
        Return String.Empty
    End Function
End Class

Public Class CodecExtractor
    Public Shared Function ReturnCodecIsVideo9(codecName As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The WMV2 media subtype (Windows Media Video 8).
    ''' </summary>
    Public Shared Function ReturnVideo8GUIDString() As String
        Return "32564D57-0000-0010-8000-00AA00389B71"
    End Function

    Public Shared Function ReturnIsScreenCodec(codecName As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The audio formats of an installed codec, as "bit rate, kHz, channels" texts: none here.
    ''' </summary>
    Public Shared Function GetWMVAudioFormats(codecName As String, isVBR As Boolean, isOnePass As Boolean) As List(Of String)
        Return New List(Of String)
    End Function
End Class
End Namespace
