Namespace Globals
''' <summary>
''' The images laid over a recording and the box that encloses them all.
''' </summary>
Public Class ImageOverlaySettings
    ''' <summary>
    ''' 1 when the overlay is on.
    ''' </summary>
    Public Property EnableImageOverlay As Integer

    Public ReadOnly Property OverlayImages As List(Of DSRecorder.ImageInfo) = New List(Of DSRecorder.ImageInfo)

    Public Property TotalOverlayRectArea As DSRecorder.Rect

    Public Sub SetOverlayImageInfoList(images As List(Of DSRecorder.ImageInfo))
        _OverlayImages = images
    End Sub
End Class
End Namespace
