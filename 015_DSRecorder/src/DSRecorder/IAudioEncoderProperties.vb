Imports System.Runtime.InteropServices

Namespace DSRecorder
''' <summary>
''' Settings interface of an MP3 encoder filter, with the members MP3EncoderSettings calls; each
''' returns an HRESULT. No such encoder is on this machine and no IID for it is in the repository:
''' the Guid below is this declaration's own.
''' </summary>
<ComImport(), Guid("8E4C2B71-5D3A-4F96-A0C8-1B7E9D2F6A34"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IAudioEncoderProperties
    <PreserveSig()> Function set_Bitrate(ByVal bitrate As UInteger) As Integer
    <PreserveSig()> Function set_SampleRate(ByVal sampleRate As UInteger) As Integer
    <PreserveSig()> Function set_ChannelMode(ByVal channelMode As UInteger) As Integer
    <PreserveSig()> Function ApplyChanges() As Integer
End Interface
End Namespace
