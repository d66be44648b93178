Option Explicit On
Imports Localization
Imports DirectShowLib
Imports DirectShowLib.BDA
Imports DirectShowLib.DMO
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

Namespace DSRecorder
''' <summary>
''' Reads stored filter properties through IPropertySetter, maps them, and pushes bitrate, sample
''' rate and channel mode into the encoder through IAudioEncoderProperties.
''' </summary>
Public Class MP3EncoderSettings
    ''' <summary>
    ''' The declaration order fixes the values: Stereo is 0, DualChannel 1, JntStereo 2 and Mono 3.
    ''' These values go to set_ChannelMode.
    ''' </summary>
    Private Enum ChannelMode
        Stereo
        DualChannel
        JntStereo
        Mono
    End Enum

    Private bitRate As ULong
    Private sampleRate As ULong
    Private channelModeValue As ULong
    Private audioEncoderProps As IAudioEncoderProperties = Nothing
    Private propertySetterIface As DirectShowLib.DES.IPropertySetter = Nothing
    Public Sub New(ByRef encoderFilter As IBaseFilter)
        ' The cast queries the filter's COM object for IAudioEncoderProperties, so the filter must
        ' implement that interface.
        audioEncoderProps = CType(encoderFilter, IAudioEncoderProperties)
    End Sub

    <SecurityPermission(SecurityAction.LinkDemand, Unrestricted:=True)> _
    Public Function ConfigureEncoder(ByVal propSetterObj As DirectShowLib.DES.IPropertySetter) As Integer
        Dim hr As Integer

        propertySetterIface = propSetterObj

        GetDefaultSettings()

        'Set PropertyBag properties
        hr = audioEncoderProps.set_Bitrate(bitRate)
        If (hr < 0) Then
            Return hr
        End If

        hr = audioEncoderProps.set_SampleRate(sampleRate)
        If (hr < 0) Then
            Return hr
        End If

        hr = audioEncoderProps.set_ChannelMode(channelModeValue)
        If (hr < 0) Then
            Return hr
        End If

        hr = audioEncoderProps.ApplyChanges()
        If (hr < 0) Then
            Return hr
        End If

        Return hr
    End Function

    <SecurityPermission(SecurityAction.LinkDemand, Unrestricted:=True)> _
    Private Sub GetDefaultSettings()
        Dim hr As Integer
        Dim cProperties As Integer
        Dim ppvData As IntPtr = IntPtr.Zero
        Dim ppPropArray As IntPtr = IntPtr.Zero
        Dim propertyValues As DirectShowLib.DES.DexterValue() = Nothing


        ' GetProps gives a count and a pointer to a packed DexterValue array. The loop advances
        ' a copy of the pointer by the marshalled struct size for each entry; FreeProps then frees
        ' both arrays.
        hr = propertySetterIface.GetProps(cProperties, ppvData, ppPropArray)
        ReDim propertyValues(cProperties - 1)
        Dim valuePtr As IntPtr = ppPropArray
        For i As Integer = 0 To cProperties - 1 Step 1
            propertyValues(i) = CType(Marshal.PtrToStructure(valuePtr, GetType(DirectShowLib.DES.DexterValue)), DirectShowLib.DES.DexterValue)
            valuePtr = New IntPtr(valuePtr.ToInt64() + Marshal.SizeOf(propertyValues(i)))
        Next
        propertySetterIface.FreeProps(cProperties, ppvData, ppPropArray)


        ' The properties are read by position: index 0 is bitrate, 2 is sample rate and 3 is
        ' channel mode, so at least four entries are needed.
        bitRate = CType(propertyValues(0).v, ULong)
        sampleRate = getSampleRate(CType(propertyValues(2).v, ULong))
        channelModeValue = getChannelMode(CType(propertyValues(3).v, Integer))
    End Sub

    ''' <summary>
    ''' A stored value of 2 maps to Stereo. A value of 1, and any other value, maps to Mono.
    ''' </summary>
    Private Function getChannelMode(ByVal filterChannelMode As Integer) As ChannelMode
        Select Case (filterChannelMode)
            Case 1
                Return ChannelMode.Mono
            Case 2
                Return ChannelMode.Stereo
            Case Else
                'This is the default Channel Mode value. Should something go wrong..
                Return ChannelMode.Mono
        End Select
    End Function

    ''' <summary>
    ''' Maps rounded rates to the standard ones: 44000 becomes 44100, 22000 becomes 22050 and 11000
    ''' becomes 11025. Other rates pass through unchanged, so 48000 stays 48000.
    ''' </summary>
    Private Function getSampleRate(ByVal filterSampleRate As ULong) As ULong
        Select Case (filterSampleRate)
            Case 44000
                Return 44100
            Case 22000
                Return 22050
            Case 11000
                Return 11025
            Case Else
                'This is the default Sample Rate value. Should something go wrong..
                Return filterSampleRate
        End Select
    End Function
End Class
End Namespace
