Imports System.Runtime.InteropServices

Namespace DSRecorder
''' <summary>
''' Edges of a box, in the Win32 RECT order. Image boxes hold region-relative pixels; overlay
''' positions hold percentages in Left and Top.
''' </summary>
<Serializable()>
<StructLayout(LayoutKind.Sequential)>
Public Structure Rect
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
End Structure

''' <summary>
''' A text, date/time or elapsed-time overlay. Callers copy it to unmanaged memory
''' (StructureToPtr) and the recorder reads it back (PtrToStructure), so it holds no managed
''' references but strings.
''' </summary>
<Serializable()>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
Public Structure tagTextOverlay
    Public strText As String
    ''' <summary>
    ''' The text as shown; put_TextOverlay sends this one.
    ''' </summary>
    Public actualString As String
    Public FontName As String
    Public lDuration As Integer
    ''' <summary>
    ''' Left and Top are percentages of the recording region.
    ''' </summary>
    Public rcTextPosition As Rect
    Public IsChecked As Boolean
    Public bEnableBackground As Integer
    Public bEnableOutline As Integer
    Public bEnableShadow As Integer
    Public TextColorRed As Integer
    Public TextColorGreen As Integer
    Public TextColorBlue As Integer
    Public BkColorRed As Integer
    Public BkColorGreen As Integer
    Public BkColorBlue As Integer
    Public OutlineColorRed As Integer
    Public OutlineColorGreen As Integer
    Public OutlineColorBlue As Integer
    Public ShadowColorRed As Integer
    Public ShadowColorGreen As Integer
    Public ShadowColorBlue As Integer
    Public iShadowOffsetX As Integer
    Public iShadowOffsetY As Integer
    Public BkOpacity As Integer
    Public iBkRightMargin As Integer
    ''' <summary>
    ''' DrawText format flags.
    ''' </summary>
    Public uFormat As UInteger
    Public IsButtonPressedPositionUsed As Boolean
    Public ButtonPressedPosition As ContentAlignment
    Public objLogFont As tagLogFont
End Structure

''' <summary>
''' The overlay's font in LOGFONT order, with the face name as a pointer to a wide string.
''' </summary>
<Serializable()>
<StructLayout(LayoutKind.Sequential)>
Public Structure tagLogFont
    Public lfHeight As Integer
    Public lfWidth As Integer
    Public lfEscapement As Integer
    Public lfOrientation As Integer
    Public lfWeight As Integer
    Public lfItalic As Byte
    Public lfUnderline As Byte
    Public lfStrikeOut As Byte
    Public lfCharSet As Byte
    Public lfOutPrecision As Byte
    Public lfClipPrecision As Byte
    Public lfQuality As Byte
    Public lfPitchAndFamily As Byte
    Public lfFaceName As IntPtr
End Structure

''' <summary>
''' Shape of a mouse highlight or click marker, sent to the capture filter as Integer.
''' </summary>
Public Enum MOUSEEFFECTSHAPE
    MOUSEEFFECTSHAPE_CIRCLE
End Enum

''' <summary>
''' Which format string the date/time overlay gets (BaseRecorder.GetDateTimeFormatString).
''' </summary>
Public Enum DateTimeFormat
    [DATE]
    DATE_AND_TIME
    LONG_DATE
    LONG_DATE_AND_TIME
End Enum

''' <summary>
''' Output of an audio-only recording: VoiceRecorder writes Windows Media audio.
''' </summary>
Public Enum AudioFormats
    WMA
End Enum

''' <summary>
''' Output of a screen recording (ScreenRecorder).
''' </summary>
Public Enum VideoFormats
    WMV
    MOV
    WEBM
End Enum

''' <summary>
''' Messages of the motion-detection filter, numbered as MVRecording's _MV_COM_EVENTS
''' (MV_MOTION_START_EVENT, MV_MOTION_END_EVENT).
''' </summary>
Public Enum MotionMessage
    MVMSG_MOTIONSTARTED = 17
    MVMSG_MOTIONENDED = 18
End Enum

''' <summary>
''' LOGFONT weights.
''' </summary>
Public Enum FontWeight
    FW_DONTCARE = 0
    FW_BOLD = 700
End Enum
End Namespace
