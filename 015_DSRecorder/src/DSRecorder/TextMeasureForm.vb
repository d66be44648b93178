Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Namespace DSRecorder
Public Class TextMeasureForm
#Region "PInvokes"
    ''' <summary>
    ''' Builds a GDI font from a LOGFONT and returns its handle. CreateLogFont frees that handle
    ''' with DeleteObject in its Finally block.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="CreateFontIndirect", CharSet:=CharSet.Auto)> _
    Public Shared Function CreateFontIndirect(ByRef lplf As LOGFONT) As IntPtr
    End Function

    ''' <summary>
    ''' Declared Unicode, so the text goes to Windows as UTF-16 and nCount counts characters, which
    ''' matches String.Length. Passing lpRect ByRef lets DT_CALCRECT write the measured bounds back.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="DrawText", CharSet:=CharSet.Unicode)> _
    Private Shared Function DrawText( _
       ByVal hDC As IntPtr, ByVal lpStr As String, _
       ByVal nCount As Int32, ByRef lpRect As RectBounds, _
       ByVal uFormat As UInt32) As Int32
    End Function
#End Region

    Private intReturnValue As Integer
    ''' <summary>
    ''' Matches the Win32 RECT layout: four Int32 fields in Left, Top, Right, Bottom order, so it
    ''' can be passed ByRef to DrawText. The constructor copies the edges of a Rectangle, where
    ''' Right is X+Width and Bottom is Y+Height.
    ''' </summary>
    Private Structure RectBounds
        Public Left As Int32
        Public Top As Int32
        Public Right As Int32
        Public Bottom As Int32
        Public Sub New(ByVal r As Rectangle)
            Me.Left = r.Left
            Me.Top = r.Top
            Me.Bottom = r.Bottom
            Me.Right = r.Right
        End Sub
    End Structure
    ''' <summary>
    ''' Both must be set before CreateLogFont runs. If inputText is Nothing, the Length call
    ''' throws, the empty Catch swallows the error, and the calculated sizes keep their previous
    ''' values.
    ''' </summary>
    Public inputText As String
    Public inputFont As String
    Private objTextOverlay As tagTextOverlay
    ''' <summary>
    ''' Its Width and Height set the wrap width and starting height of the measuring rectangle.
    ''' </summary>
    Private objRecordingRegion As Rectangle

    ''' <summary>
    ''' The normal background is painted first, so the line is drawn over it, and only when the
    ''' registry check passes.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)
        If IsTargetOperatingSystem() Then
            DrawTopBorder(e, 1, 1)
        End If
    End Sub

    ''' <summary>
    ''' The check looks for a substring in a registry value under HKEY_LOCAL_MACHINE. Every lookup
    ''' string comes from CryptoUtilities.Protector.
    ''' </summary>
    Private Function IsTargetOperatingSystem() As Boolean
        Return RegistryValueContains(CryptoUtilities.Protector.DecryptLookupString(14060))
    End Function

    ''' <summary>
    ''' Opens the subkey read-only, reads one value as a String and tests it with String.Contains,
    ''' which is ordinal and case-sensitive.
    ''' </summary>
    Private Function RegistryValueContains(ByVal text As String) As Boolean
        Dim value As String
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(CryptoUtilities.Protector.DecryptLookupString(14084))
        value = DirectCast(key.GetValue(CryptoUtilities.Protector.DecryptLookupString(14176)), String)
        key.Close()
        Return value.Contains(text)
    End Function

    ''' <summary>
    ''' Draws a horizontal line from (offset, offset) to the right client edge at the same height.
    ''' With the defaults it is a 1-pixel black line from (1,1) to (ClientSize.Width,1).
    ''' </summary>
    Private Sub DrawTopBorder(ByVal e As System.Windows.Forms.PaintEventArgs, Optional ByVal penWidth As Integer = 1, Optional ByVal offset As Integer = 1)
        Dim borderPen As New Pen(Color.Black)
        borderPen.Width = CSng(penWidth)
        e.Graphics.DrawLine(borderPen, offset, offset, ClientSize.Width, offset)
        borderPen.Dispose()
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first, because CreateLogFont draws through pnlOutputText. The
    ''' overlay and region are kept for measuring.
    ''' </summary>
    Public Sub New(ByRef overlay As tagTextOverlay, ByVal recordingRegion As Rectangle)
        ' This call is required by the designer.

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        objTextOverlay = overlay
        objRecordingRegion = recordingRegion
    End Sub

    ''' <summary>
    ''' CheckHeight and CheckWidth stay 0 until a CreateLogFont call reaches DrawText.
    ''' </summary>
    Private objRECT As New RectBounds
    Private CheckHeight As Integer
    Private CheckWidth As Integer

    Public ReadOnly Property CalculatedHeight As Integer
        Get
            Return CheckHeight
        End Get
    End Property
    Public ReadOnly Property CalculatedWidth As Integer
        Get
            Return CheckWidth
        End Get
    End Property
    ''' <summary>
    ''' Gets the panel's device context, builds a font from inputFont and the overlay's height, and
    ''' selects it. DrawText with DT_CALCRECT then only measures the text. The Finally block selects
    ''' the old font back, deletes the font, releases the HDC and then disposes the Graphics, in that
    ''' order.
    ''' </summary>
    Public Sub CreateLogFont()
        Dim objLogFont As New LOGFONT
        Dim objFontHandle = IntPtr.Zero
        Dim objOldFontHandle = IntPtr.Zero
        Dim objGraphics As Graphics = Nothing
        Dim hdc = IntPtr.Zero
        Dim uFormat As UInt32 = 0

        Try
            objLogFont = New LOGFONT
            objGraphics = pnlOutputText.CreateGraphics()
            hdc = objGraphics.GetHdc
            objLogFont.lfCharSet = 1 'fdwCharset
            objLogFont.lfClipPrecision = 0 'fdwClipPrecision
            objLogFont.lfEscapement = 0

            objLogFont.lfFaceName = inputFont 'lpszFace
            ' Only the height comes from the overlay. An lfWidth of 0 lets GDI pick a width that
            ' matches the height.
            objLogFont.lfHeight = objTextOverlay.objLogFont.lfHeight
            objLogFont.lfWidth = 0 'nWidth

            objLogFont.lfItalic = 0

            ' The condition is the constant False, so the weight is always FW_DONTCARE.
            objLogFont.lfWeight = IIf(False, FontWeight.FW_BOLD, FontWeight.FW_DONTCARE) 'bBold

            objLogFont.lfOrientation = objLogFont.lfEscapement
            objLogFont.lfOutPrecision = 0 'fdwOutPrecision

            objLogFont.lfPitchAndFamily = 0 'fdwPitchAndFamily

            objLogFont.lfQuality = 0 'fdwQuality
            objLogFont.lfStrikeOut = 0
            objLogFont.lfUnderline = 0

            intReturnValue = GdiNative.Gdi.SetBkMode(hdc, 1)

            ' If font creation fails and returns a zero handle, nothing is measured and the
            ' previous sizes remain.
            objFontHandle = CreateFontIndirect(objLogFont)
            If objFontHandle <> IntPtr.Zero Then

                objOldFontHandle = IntPtr.Zero
                ' SelectObject returns the previously selected font. A zero result ends the method
                ' early, but the Finally cleanup still runs.
                objOldFontHandle = GdiNative.Gdi.SelectObject(hdc, objFontHandle)
                If objOldFontHandle <> IntPtr.Zero Then
                    ' With DT_CALCRECT and DT_WORDBREAK, lines wrap at Right and Bottom is moved
                    ' to bound the last line. For example, a 640-wide region with text that wraps
                    ' into three 16-pixel lines gives Bottom 48.
                    uFormat = &H2510UI 'DT_EDITCONTROL Or DT_CALCRECT Or DT_NOCLIP Or DT_WORDBREAK
                    objRECT = New RectBounds()
                    objRECT.Left = 0
                    objRECT.Top = 0

                    objRECT.Right = objRecordingRegion.Width
                    objRECT.Bottom = objRecordingRegion.Height
                    intReturnValue = DrawText(hdc, inputText, inputText.Length, objRECT, uFormat)
                    ' Left and Top are 0, so Bottom and Right are the measured height and width.
                    CheckHeight = objRECT.Bottom
                    CheckWidth = objRECT.Right
                Else
                    Return
                End If
            End If

        Catch ex As Exception
        Finally
            ' Each cleanup step has its own Try, so a failure in one step does not skip the
            ' others.
            Try
                If objOldFontHandle <> IntPtr.Zero Then
                    GdiNative.Gdi.SelectObject(hdc, objOldFontHandle)
                End If
                If objFontHandle <> IntPtr.Zero Then
                    intReturnValue = -CInt(GdiNative.Gdi.DeleteObject(objFontHandle))
                End If
            Catch ex As Exception
            End Try

            Try
                objGraphics.ReleaseHdc(hdc)
            Catch ex As Exception
            End Try

            Try
                If Not IsNothing(objGraphics) Then
                    objGraphics.Dispose()
                    objGraphics = Nothing
                End If
            Catch ex As Exception
            End Try
        End Try
    End Sub

   ''' <summary>
   ''' Follows the Win32 LOGFONT field order. CharSet.Auto marshals the face name as wide characters
   ''' on Unicode Windows. The 32-character buffer includes the terminator, so longer face names are
   ''' cut to 31 characters.
   ''' </summary>
   <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
   Public Structure LOGFONT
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
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> _
        Public lfFaceName As String
    End Structure
End Class
End Namespace
