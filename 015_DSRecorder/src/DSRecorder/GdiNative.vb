Imports System.Runtime.InteropServices

Namespace DSRecorder.GdiNative
''' <summary>
''' The GDI and desktop-composition calls of TextMeasureForm and BaseRecorder.
''' </summary>
Friend NotInheritable Class Gdi
    Private Sub New()
    End Sub

    <DllImport("gdi32.dll")>
    Public Shared Function SetBkMode(ByVal hdc As IntPtr, ByVal mode As Integer) As Integer
    End Function

    <DllImport("gdi32.dll")>
    Public Shared Function SelectObject(ByVal hdc As IntPtr, ByVal gdiObject As IntPtr) As IntPtr
    End Function

    <DllImport("gdi32.dll")>
    Public Shared Function DeleteObject(ByVal gdiObject As IntPtr) As Boolean
    End Function

    <DllImport("dwmapi.dll")>
    Private Shared Function DwmIsCompositionEnabled(ByRef enabled As Boolean) As Integer
    End Function

    ''' <summary>
    ''' True when desktop composition is on; a failing call leaves it False.
    ''' </summary>
    Public Shared Function IsDwmCompositionEnabled() As Boolean
        Dim enabled As Boolean
        DwmIsCompositionEnabled(enabled)
        Return enabled
    End Function
End Class
End Namespace
