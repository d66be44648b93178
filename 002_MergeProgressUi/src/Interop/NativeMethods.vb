' Declares the Win32 functions from gdi32, user32, UxTheme, dwmapi and Shell32, plus the
' sequential structures they marshal, so managed code can build memory DCs and bitmaps, draw
' themed text, copy pixels between DCs and control Desktop Window Manager glass. Every handle
' comes back as a raw IntPtr that the caller owns. The caller releases it with the matching call:
' DeleteDC for CreateDC or CreateCompatibleDC, ReleaseDC for GetDC or GetWindowDC, DeleteObject
' for bitmaps, EndBufferedPaint for BeginBufferedPaint, and CloseThemeData for theme handles.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System
#End Region

Namespace Interop

    '''  <summary>
    ''' Class to hold the references to the Win32 imports
    ''' </summary>
    Partial Friend Class NativeMethods

#Region "Other - DLL Wrapers"


        ''' <summary>
        ''' The bitmap matches the device format of hdc, not of any memory DC, so passing a fresh
        ''' memory DC here yields a monochrome bitmap.
        ''' </summary>
        <DllImport("gdi32.dll")> _
        Public Shared Function CreateCompatibleBitmap(ByVal hdc As IntPtr, ByVal cx As Integer, ByVal cy As Integer) As IntPtr
        End Function

        <DllImport("user32.dll")> _
        Public Shared Function GetDC(ByVal hWnd As IntPtr) As IntPtr
        End Function

        <DllImport("gdi32.dll")> _
        Public Shared Function CreateDC(ByVal lpszDriver As IntPtr, ByVal lpszDevice As String, ByVal lpszOutput As IntPtr, ByVal lpInitData As IntPtr) As IntPtr
        End Function

        <DllImport("gdi32.dll")> _
        Public Shared Function DeleteDC(ByVal hdc As IntPtr) As IntPtr
        End Function

        ''' <summary>
        ''' Returns a positive index identifying the saved DC state, or zero when saving fails.
        ''' </summary>
        <DllImport("gdi32.dll")> _
        Public Shared Function SaveDC(ByVal hdc As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' Overload resolution chooses between this declaration and the IntPtr one by the type of
        ''' the hDC argument.
        ''' </summary>
        <DllImport("user32.dll")> _
        Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As Integer) As Integer
        End Function

        <DllImport("gdi32.dll")> _
        Public Shared Function CreateCompatibleDC(ByVal hdc As IntPtr) As IntPtr
        End Function

        ''' <summary>
        ''' Returns the object previously selected into hdc; reselect it before deleting the DC or
        ''' the new object, because a selected object cannot be freed.
        ''' </summary>
        <DllImport("gdi32.dll")> _
        Public Shared Function SelectObject(ByVal hdc As IntPtr, ByVal h As IntPtr) As IntPtr
        End Function

        <DllImport("gdi32.dll")> _
        Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
        End Function

        ''' <summary>
        ''' rop is the raster operation code applied when combining source and destination pixels.
        ''' </summary>
        <DllImport("gdi32.dll")> _
        Public Shared Function BitBlt(ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, _
    ByVal hdcSrc As IntPtr, ByVal x1 As Integer, ByVal y1 As Integer, _
    ByVal rop As System.UInt32) As Boolean
        End Function

        ''' <summary>
        ''' ExactSpelling stops the marshaller from probing for A or W suffixed names. SetLastError
        ''' lets a failure be read with Marshal.GetLastWin32Error. pRect is ByRef so the native call
        ''' can write back a computed rectangle, and pOptions.Size must hold
        ''' Marshal.SizeOf(TextDrawOptions) before the call.
        ''' </summary>
        <DllImport("UxTheme.dll", CharSet:=CharSet.Unicode, ExactSpelling:=True, SetLastError:=True)> _
        Public Shared Function DrawThemeTextEx(ByVal hTheme As IntPtr, _
                                               ByVal hdc As IntPtr, _
                                               ByVal iPartID As Integer, _
                                               ByVal iStateD As Integer, _
                                               ByVal pszText As String, _
                                               ByVal iCharCount As Integer, _
                                               ByVal dwFlags As Integer, ByRef pRect As NativeRect, ByRef pOptions As TextDrawOptions) As Integer
        End Function

        <DllImport("UxTheme.dll", CharSet:=CharSet.Unicode)> _
        Public Shared Function DrawThemeText(ByVal hTheme As IntPtr, _
                                             ByVal hdc As IntPtr, _
                                             ByVal iPartID As Integer, _
                                             ByVal iStateD As Integer, _
                                             ByVal pszText As String, _
                                             ByVal iCharCount As Integer, _
                                             ByVal dwFlags As Integer, _
                                             ByVal dwFlags2 As Integer, _
                                             ByRef pRect As NativeRect) As Integer
        End Function

        ''' <summary>
        ''' Width, height and bit depth come from pbmi.Header. A negative Header.Height gives a
        ''' top-down bitmap whose first row is the top.
        ''' </summary>
        <DllImport("gdi32.dll")> _
        Public Shared Function CreateDIBSection(ByVal hdc As IntPtr, ByRef pbmi As BitmapInfo, ByVal iUsage As UInt32, ByVal ppvBits As Integer, ByVal hSection As IntPtr, ByVal dwOffset As UInt32) As IntPtr
        End Function

        ''' <summary>
        ''' With PreserveSig False, a failing HRESULT is raised as an exception instead of being
        ''' returned, so callers need Try blocks when composition is unavailable.
        ''' </summary>
        <DllImport("dwmapi.dll", PreserveSig:=False)> _
        Public Shared Sub DwmExtendFrameIntoClientArea(ByVal hWnd As IntPtr, ByRef pMarinset As FrameMargins)
        End Sub

        ''' <summary>
        ''' Under PreserveSig False the native out parameter becomes the Boolean return value.
        ''' </summary>
        <DllImport("dwmapi.dll", PreserveSig:=False)> _
        Public Shared Function DwmIsCompositionEnabled() As Boolean
        End Function

        <DllImport("dwmapi.dll", PreserveSig:=False)> _
        Public Shared Sub DwmEnableComposition(ByVal uCompositionAction As System.UInt32)
        End Sub

        ''' <summary>
        ''' Returns a buffered-paint handle and writes a buffer DC into phdc, and the caller draws
        ''' into that DC. Zero means failure, in which case phdc cannot be used.
        ''' </summary>
        <DllImport("UxTheme.dll")> _
       Public Shared Function BeginBufferedPaint(ByVal hdcTarget As IntPtr, ByRef pRect As NativeRect, _
ByVal dwFormat As BufferedPaintFormat, _
ByVal pPaintParams As IntPtr, _
ByRef phdc As IntPtr) _
As System.IntPtr
        End Function

        ''' <summary>
        ''' Passing True for fUpdateTarget copies the buffer to the target DC given to
        ''' BeginBufferedPaint before the buffer is freed.
        ''' </summary>
        <DllImport("UxTheme.dll")>
        Public Shared Function EndBufferedPaint(ByVal hBufferedPaint As IntPtr, ByVal fUpdateTarget As Boolean) As IntPtr
        End Function

        <DllImport("UxTheme.dll")> _
        Public Shared Function CloseThemeData(ByVal themeHandle As IntPtr) As Int32
        End Function

        <DllImport("user32.dll")> _
        Public Shared Function GetDesktopWindow() As IntPtr
        End Function

        <DllImport("user32.dll")> _
        Public Shared Function GetWindowDC(ByVal hWnd As IntPtr) As IntPtr
        End Function

        <DllImport("user32.dll")> _
        Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As IntPtr
        End Function

        ''' <summary>
        ''' Coordinates are in screen space, and Right and Bottom are exclusive, so Left 100 and
        ''' Right 400 give a width of 300.
        ''' </summary>
        <DllImport("user32.dll")> _
        Public Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef lpRect As NativeRect) As IntPtr
        End Function

        <DllImport("Shell32.dll")> _
        Public Shared Function SHChangeNotify(ByVal wEventId As Integer, ByVal uFlags As Integer, ByVal dwItem1 As IntPtr, ByVal dwItem2 As IntPtr) As Integer
        End Function

#End Region

#Region "Other - Structures"



        ''' <summary>
        ''' Sequential layout means field order must match the native structure exactly; reordering
        ''' or inserting fields corrupts every call that marshals it.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure NativeRect
            Public Left As Integer
            Public Top As Integer
            Public Right As Integer
            Public Bottom As Integer
        End Structure

        ''' <summary>
        ''' Four bytes in native order, with AlphaFormat marking whether the source carries
        ''' per-pixel alpha.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure AlphaBlendOptions
            Public BlendOp As Byte
            Public BlendFlags As Byte
            Public SourceConstantAlpha As Byte
            Public AlphaFormat As Byte
        End Structure

        ''' <summary>
        ''' Field order mirrors the native text-draw options block. The Flags bits select which of
        ''' the following fields the native call reads.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
        Public Structure TextDrawOptions
            Public Size As UInteger
            Public Flags As UInteger
            Public TextColor As UInteger
            Public BorderColor As UInteger
            Public ShadowColor As UInteger
            Public ShadowType As Integer
            ''' <summary>
            ''' Embedded by value, so its two integers sit inline between ShadowType and BorderSize.
            ''' </summary>
            Public ShadowOffset As OffsetPoint
            Public BorderSize As Integer
            Public FontPropertyId As Integer
            Public ColorPropertyId As Integer
            Public StatePropertyId As Integer
            Public ApplyOverlay As Integer
            Public GlowSize As Integer
            Public TextCallback As IntPtr
            Public CallbackData As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Public Structure OffsetPoint
            Public X As Integer
            Public Y As Integer
        End Structure


        <StructLayout(LayoutKind.Sequential)> _
        Public Structure ColorEntry
            ''' <summary>
            ''' Blue comes first because device-independent bitmap colour entries store bytes in
            ''' blue, green, red order.
            ''' </summary>
            Public Blue As Byte
            Public Green As Byte
            Public Red As Byte
            Public Reserved As Byte
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
 Public Structure BitmapHeader
            ''' <summary>
            ''' Size must be set to the byte size of this structure, which is 40 with these eleven
            ''' fields.
            ''' </summary>
            Public Size As Integer
            Public Width As Integer
            Public Height As Integer
            Public Planes As Short
            Public BitCount As Short
            Public Compression As Integer
            Public SizeImage As Integer
            Public XPelsPerMeter As Integer
            Public YPelsPerMeter As Integer
            Public ClrUsed As Integer
            Public ClrImportant As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
 Public Structure BitmapInfo
            Public Header As BitmapHeader
            ''' <summary>
            ''' A single colour entry is enough for 32-bit bitmaps, which use no colour table.
            ''' </summary>
            Public Colors As ColorEntry
        End Structure

        ''' <summary>
        ''' Negative margins such as -1 on every side extend the frame across the entire client
        ''' area.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
 Public Structure FrameMargins
            Public LeftWidth As Int32
            Public RightWidth As Int32
            Public TopHeight As Int32
            Public BottomHeight As Int32
        End Structure

        ''' <summary>
        ''' Combines a size, a bounding NativeRect and an AlphaBlendOptions in one sequential block.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)> _
 Public Structure LayeredWindowInfo
            Public Width As Integer
            Public Height As Integer
            Public Bounds As NativeRect
            Public Blend As AlphaBlendOptions
        End Structure

#End Region

    End Class
End Namespace
