' Declares the COM vtable through which the recorder configures the screen-capture filter: region
' and frame rate, cursor and click effects, date/time, elapsed-time and text overlays, time lapse
' and image overlays. Because the interface is ComImport and derives from IUnknown, its members
' map to vtable slots in declaration order, so adding, removing or reordering a member shifts
' every later call to the wrong slot. PreserveSig hands back each HRESULT as an Integer instead of
' throwing, so callers test for a negative value. Strings go either as IntPtr, marshaled by the
' caller, or as LPWStr, marshaled by the runtime for the call alone.
Imports System.Runtime.InteropServices

Namespace DSRecorder
''' <summary>
''' Settings interface of the screen-capture filter (ConfigureCaptureVideoDevice), with the members
''' the recorder calls; each returns an HRESULT. The filter is not on this machine and no IID for it
''' is in the repository: the Guid below is this declaration's own, so a cast of a real filter to it
''' would fail.
''' </summary>
<ComImport(), Guid("3C1B5A2E-8F47-4D36-9B0E-6A2D7E5C4F10"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IDSScreenCaptureSettings
    ''' <summary>
    ''' Flags declared Boolean marshal by default as a four-byte Win32 BOOL, unlike the Byte flags
    ''' further down, which take one byte; the declared type must match the width of the filter's
    ''' parameter.
    ''' </summary>
    <PreserveSig()> Function put_TrailVersion(ByVal value As Boolean) As Integer
    ''' <summary>
    ''' The tag text is passed as a raw pointer, so the caller must marshal the string itself and
    ''' keep that memory alive until the call returns.
    ''' </summary>
    <PreserveSig()> Function put_TagText(ByVal text As IntPtr) As Integer
    <PreserveSig()> Function put_ForcePausing(ByVal value As Boolean) As Integer
    <PreserveSig()> Function put_FrameRate(ByVal value As Integer) As Integer
    ''' <summary>
    ''' Layered-window capture is a one-byte flag that can be read back through
    ''' get_CaptureLayeredWindows.
    ''' </summary>
    <PreserveSig()> Function put_CaptureLayeredWindows(ByVal value As Byte) As Integer
    <PreserveSig()> Function get_CaptureLayeredWindows(ByRef value As Byte) As Integer
    <PreserveSig()> Function put_BoostPerformance(ByVal value As Byte) As Integer
    <PreserveSig()> Function put_CustomCursor(ByVal cursor As IntPtr) As Integer
    <PreserveSig()> Function put_CaptureMouse(ByVal value As Boolean) As Integer
    ''' <summary>
    ''' Unlike Rect, the region goes as origin plus size: a region from (10, 20) to (650, 500) is
    ''' sent as 10, 20, 640, 480.
    ''' </summary>
    <PreserveSig()> Function put_Region(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer) As Integer

    ''' <summary>
    ''' The highlight is enabled with an Integer but read back as Boolean; both are four bytes
    ''' across the call, so zero reads False and any other value reads True.
    ''' </summary>
    <PreserveSig()> Function put_EnableMouseHighlight(ByVal value As Integer) As Integer
    <PreserveSig()> Function get_EnableMouseHighlight(ByRef value As Boolean) As Integer
    ''' <summary>
    ''' Colour arrives as three separate Integer channels rather than one packed value, so a caller
    ''' splits a colour into red, green and blue first.
    ''' </summary>
    <PreserveSig()> Function put_MouseHighlightColor(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As Integer
    <PreserveSig()> Function put_MouseHighlightSize(ByVal value As Integer) As Integer
    ''' <summary>
    ''' Opacity is a Byte here, so its range is fixed at 0 to 255, whereas the overlays' bkOpacity
    ''' is an Integer.
    ''' </summary>
    <PreserveSig()> Function put_MouseHighlightOpacity(ByVal value As Byte) As Integer
    ''' <summary>
    ''' Shapes travel as Integer; MOUSEEFFECTSHAPE_CIRCLE, the enum's first member, is sent as 0.
    ''' </summary>
    <PreserveSig()> Function put_MouseHighlightShape(ByVal value As Integer) As Integer

    ''' <summary>
    ''' The left-click group mirrors the highlight group: an Integer enable with a Boolean getter,
    ''' then size, border width, shape and colour, plus a separate colour and shape for the
    ''' button-down state.
    ''' </summary>
    <PreserveSig()> Function put_EnableMouseLeftClick(ByVal value As Integer) As Integer
    <PreserveSig()> Function get_EnableMouseLeftClick(ByRef value As Boolean) As Integer
    <PreserveSig()> Function put_MouseLeftClickSize(ByVal value As Integer) As Integer
    <PreserveSig()> Function put_MouseLeftClickBorderWidth(ByVal value As Integer) As Integer
    <PreserveSig()> Function put_MouseLeftClickShape(ByVal value As Integer) As Integer
    <PreserveSig()> Function put_MouseLeftClickColor(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As Integer
    <PreserveSig()> Function put_MouseLeftButtonDownHighlightColor(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As Integer
    <PreserveSig()> Function put_MouseLeftButtonDownHighlightShape(ByVal value As Integer) As Integer

    ''' <summary>
    ''' Same members, order and argument types as the left-click group above.
    ''' </summary>
    <PreserveSig()> Function put_EnableMouseRightClick(ByVal value As Integer) As Integer
    <PreserveSig()> Function get_EnableMouseRightClick(ByRef value As Boolean) As Integer
    <PreserveSig()> Function put_MouseRightClickSize(ByVal value As Integer) As Integer
    <PreserveSig()> Function put_MouseRightClickBorderWidth(ByVal value As Integer) As Integer
    <PreserveSig()> Function put_MouseRightClickShape(ByVal value As Integer) As Integer
    <PreserveSig()> Function put_MouseRightClickColor(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As Integer
    <PreserveSig()> Function put_MouseRightButtonDownHighlightColor(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As Integer
    <PreserveSig()> Function put_MouseRightButtonDownHighlightShape(ByVal value As Integer) As Integer

    <PreserveSig()> Function put_EnableDateTimeOverlay(ByVal value As Integer) As Integer
    <PreserveSig()> Function put_EnableElapsedTimeOverlay(ByVal value As Integer) As Integer
    <PreserveSig()> Function put_EnableTextOverlays(ByVal value As Integer) As Integer
    ''' <summary>
    ''' Alongside this Integer, the format text goes separately through put_DateTimeFormatString as
    ''' a caller-marshaled pointer.
    ''' </summary>
    <PreserveSig()> Function put_DateTimeFormat(ByVal value As Integer) As Integer
    <PreserveSig()> Function put_DateTimeFormatString(ByVal format As IntPtr) As Integer
    <PreserveSig()> Function put_ElapsedTimeString(ByVal text As IntPtr) As Integer
    ''' <summary>
    ''' Besides put_DateTimeOverlay's text, the locale is the only string here that the runtime
    ''' marshals: it is copied as a wide string for the call and released afterwards.
    ''' </summary>
    <PreserveSig()> Function put_Locale(<MarshalAs(UnmanagedType.LPWStr)> ByVal locale As String) As Integer
    ''' <summary>
    ''' put_TextOverlay addresses each text overlay by an Integer index alongside this count.
    ''' </summary>
    <PreserveSig()> Function put_TextOverlayCount(ByVal count As Integer) As Integer

    ''' <summary>
    ''' The date/time overlay, field by field as tagTextOverlay and tagLogFont hold them.
    ''' </summary>
    <PreserveSig()> Function put_DateTimeOverlay(<MarshalAs(UnmanagedType.LPWStr)> ByVal text As String, ByVal duration As Integer,
        ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer,
        ByVal enableBackground As Integer, ByVal enableOutline As Integer, ByVal enableShadow As Integer,
        ByVal textRed As Integer, ByVal textGreen As Integer, ByVal textBlue As Integer,
        ByVal bkRed As Integer, ByVal bkGreen As Integer, ByVal bkBlue As Integer,
        ByVal outlineRed As Integer, ByVal outlineGreen As Integer, ByVal outlineBlue As Integer,
        ByVal shadowRed As Integer, ByVal shadowGreen As Integer, ByVal shadowBlue As Integer,
        ByVal shadowOffsetX As Integer, ByVal shadowOffsetY As Integer, ByVal bkOpacity As Integer, ByVal bkRightMargin As Integer, ByVal format As UInteger,
        ByVal lfHeight As Integer, ByVal lfWidth As Integer, ByVal lfEscapement As Integer, ByVal lfOrientation As Integer, ByVal lfWeight As Integer,
        ByVal lfItalic As Byte, ByVal lfUnderline As Byte, ByVal lfStrikeOut As Byte, ByVal lfCharSet As Byte,
        ByVal lfOutPrecision As Byte, ByVal lfClipPrecision As Byte, ByVal lfQuality As Byte, ByVal lfPitchAndFamily As Byte, ByVal lfFaceName As IntPtr) As Integer

    ''' <summary>
    ''' Text overlay slot <paramref name="index"/>; the other arguments as put_DateTimeOverlay.
    ''' </summary>
    <PreserveSig()> Function put_TextOverlay(ByVal index As Integer, ByVal text As IntPtr, ByVal duration As Integer,
        ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer,
        ByVal enableBackground As Integer, ByVal enableOutline As Integer, ByVal enableShadow As Integer,
        ByVal textRed As Integer, ByVal textGreen As Integer, ByVal textBlue As Integer,
        ByVal bkRed As Integer, ByVal bkGreen As Integer, ByVal bkBlue As Integer,
        ByVal outlineRed As Integer, ByVal outlineGreen As Integer, ByVal outlineBlue As Integer,
        ByVal shadowRed As Integer, ByVal shadowGreen As Integer, ByVal shadowBlue As Integer,
        ByVal shadowOffsetX As Integer, ByVal shadowOffsetY As Integer, ByVal bkOpacity As Integer, ByVal bkRightMargin As Integer, ByVal format As UInteger,
        ByVal lfHeight As Integer, ByVal lfWidth As Integer, ByVal lfEscapement As Integer, ByVal lfOrientation As Integer, ByVal lfWeight As Integer,
        ByVal lfItalic As Byte, ByVal lfUnderline As Byte, ByVal lfStrikeOut As Byte, ByVal lfCharSet As Byte,
        ByVal lfOutPrecision As Byte, ByVal lfClipPrecision As Byte, ByVal lfQuality As Byte, ByVal lfPitchAndFamily As Byte, ByVal lfFaceName As IntPtr) As Integer

    ''' <summary>
    ''' Time lapse is a one-byte flag, while its frame rate is a Double, so rates below one, such as
    ''' 0.5, can be passed.
    ''' </summary>
    <PreserveSig()> Function put_EnableTimeLapse(ByVal value As Byte) As Integer
    <PreserveSig()> Function put_TimeLapseFrameRate(ByVal value As Double) As Integer

    <PreserveSig()> Function put_EnableImageOverlays(ByVal value As Byte) As Integer
    <PreserveSig()> Function put_ImageOverlayCount(ByVal count As Integer) As Integer
    ''' <summary>
    ''' Each image overlay is a path pointer, a duration, its box as edges and a Double
    ''' transparency; a Rect of Left 10, Top 20, Right 110, Bottom 70 gives a box 100 wide and 50
    ''' high.
    ''' </summary>
    <PreserveSig()> Function put_ImageOverlay(ByVal index As Integer, ByVal path As IntPtr, ByVal duration As Integer,
        ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal transparency As Double) As Integer
    ''' <summary>
    ''' The total area also goes as four edges, not as origin and size like put_Region.
    ''' </summary>
    <PreserveSig()> Function put_ImageOverlayTotalRectangleArea(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer) As Integer
    ''' <summary>
    ''' Graphics-factory use is a one-byte flag that can be read back through
    ''' get_UseGraphicsFactory.
    ''' </summary>
    <PreserveSig()> Function put_UseGraphicsFactory(ByVal value As Byte) As Integer
    <PreserveSig()> Function get_UseGraphicsFactory(ByRef value As Byte) As Integer
End Interface
End Namespace
