Imports DirectShowLib

Namespace DSRecorder
''' <summary>
''' Sample grabber callback of one audio device (BaseRecorder's Windows 2000 path with peak
''' detection): each buffer is passed on through AudioSampleReceived with the device's number.
''' </summary>
Public Class CaptureSample
    Implements ISampleGrabberCB

    Private ReadOnly _deviceNumber As Integer

    Public Event AudioSampleReceived(ByVal forDevice As Integer, ByVal bufferPtr As IntPtr, ByVal bufferLength As Integer)

    Public Sub New(ByVal deviceNumber As Integer)
        _deviceNumber = deviceNumber
    End Sub

    ''' <summary>
    ''' Not used: the grabber is set to call BufferCB.
    ''' </summary>
    Public Function SampleCB(ByVal sampleTime As Double, ByVal sample As IMediaSample) As Integer Implements ISampleGrabberCB.SampleCB
        Return 0
    End Function

    Public Function BufferCB(ByVal sampleTime As Double, ByVal buffer As IntPtr, ByVal bufferLength As Integer) As Integer Implements ISampleGrabberCB.BufferCB
        RaiseEvent AudioSampleReceived(_deviceNumber, buffer, bufferLength)
        Return 0
    End Function
End Class
End Namespace
