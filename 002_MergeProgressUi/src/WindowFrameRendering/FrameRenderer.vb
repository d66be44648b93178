' Wraps Desktop Window Manager and GDI calls for drawing on window frames. SetCompositionEnabled
' switches desktop composition and reports the outcome as a Boolean. DrawCaptionText draws glowing
' themed text into a 32-bit off-screen bitmap and copies it onto the window, but only while
' composition is on. RenderFrameToGraphics uses the same memory-DC and DIB-section steps to copy
' into a device context borrowed from a Graphics object.
Namespace WindowFrameRendering
Class FrameRenderer

    ''' <summary>
    ''' True only means the native call did not throw, since its return value is discarded; any
    ''' exception is logged and turned into False.
    ''' </summary>
    Public Shared Function SetCompositionEnabled(ByVal enabled As Boolean) As Boolean
        Try
            If enabled Then
                Interop.NativeMethods.DwmEnableComposition(1)
            Else
                Interop.NativeMethods.DwmEnableComposition(0)

            End If
            Return True
        Catch ex As Exception
            Globals.GlobalIO.WriteLog(ex.ToString)
        End Try
        Return False
    End Function

    Public Sub DrawCaptionText(ByVal handle As IntPtr, ByVal text As String, ByVal font As Font, ByVal r As Rectangle, ByVal glowSize As Integer)
        ' With composition off the method returns without drawing.
        If Interop.NativeMethods.DwmIsCompositionEnabled() Then
            Dim bitmap, oldBitmap, screenDc As IntPtr
            Dim bitmapInfo As Interop.NativeMethods.BitmapInfo
            Dim result As Integer
            Dim oldFont, memDc As IntPtr
            Dim rc As Interop.NativeMethods.NativeRect = New Interop.NativeMethods.NativeRect
            Dim erc As Interop.NativeMethods.NativeRect = New Interop.NativeMethods.NativeRect
            rc.Left = r.Left
            ' The area grows by twice the glow size to the right and down so the halo is not
            ' clipped: r from (10,5) to (110,25) with glowSize 8 gives rc (10,5)-(126,41) and erc
            ' (0,0,116,36).
            rc.Right = r.Right + (2 * glowSize)
            rc.Top = r.Top
            rc.Bottom = r.Bottom + (2 * glowSize)
            erc.Left = 0
            erc.Top = 0
            erc.Right = rc.Right - rc.Left
            erc.Bottom = rc.Bottom - rc.Top

            screenDc = Interop.NativeMethods.GetDC(handle)
            memDc = Interop.NativeMethods.CreateCompatibleDC(screenDc)
            oldBitmap = IntPtr.Zero
            Dim ret As Boolean
            Dim textFormat As Integer = &H845
            bitmapInfo = New Interop.NativeMethods.BitmapInfo
            ' A negative height makes the DIB top-down, so row 0 is the top of the area, matching
            ' erc's origin.
            bitmapInfo.Header.Height = 0 - (rc.Bottom - rc.Top)
            bitmapInfo.Header.Width = rc.Right - rc.Left
            bitmapInfo.Header.Planes = 1
            bitmapInfo.Header.Size = Runtime.InteropServices.Marshal.SizeOf(GetType(Interop.NativeMethods.BitmapHeader))
            bitmapInfo.Header.BitCount = 32
            bitmapInfo.Header.Compression = 0
            If Interop.NativeMethods.SaveDC(memDc) Then
                bitmap = Interop.NativeMethods.CreateDIBSection(memDc, bitmapInfo, 0, 0, IntPtr.Zero, 0)
                If bitmap <> IntPtr.Zero Then
                    oldBitmap = Interop.NativeMethods.SelectObject(memDc, bitmap)
                    Dim hFont As IntPtr = font.ToHfont
                    oldFont = Interop.NativeMethods.SelectObject(memDc, hFont)
                    Dim vsr As New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.Window.Caption.Active)
                    Dim options As Interop.NativeMethods.TextDrawOptions = New Interop.NativeMethods.TextDrawOptions
                    options.Size = CUInt(Runtime.InteropServices.Marshal.SizeOf(GetType(Interop.NativeMethods.TextDrawOptions)))
                    options.Flags = &H2800
                    options.GlowSize = glowSize
                    ' Text is laid out in bitmap coordinates through erc; a length of -1 lets the
                    ' call measure the string itself.
                    result = Interop.NativeMethods.DrawThemeTextEx(vsr.Handle, memDc, 0, 0, text, -1, textFormat, erc, options)
                    Trace.WriteLine(result)
                    ' Copies the whole off-screen bitmap to the window at rc's top-left corner, so
                    ' the glow margin extends right and below r.
                    ret = Interop.NativeMethods.BitBlt(screenDc, rc.Left, rc.Top, rc.Right - rc.Left, rc.Bottom - rc.Top, memDc, 0, 0, &HCC0020)
                    Trace.WriteLine(ret.ToString)
                    ' The original bitmap and font are put back before the new ones are deleted,
                    ' because a GDI object still selected into a DC cannot be deleted.
                    Interop.NativeMethods.SelectObject(memDc, oldBitmap)
                    Interop.NativeMethods.SelectObject(memDc, oldFont)
                    ret = Interop.NativeMethods.DeleteObject(bitmap)
                    ret = Interop.NativeMethods.DeleteObject(hFont)
                    Trace.WriteLine(ret.ToString)
                    result = Interop.NativeMethods.ReleaseDC(handle, screenDc)
                    Trace.WriteLine(result)
                    Interop.NativeMethods.DeleteDC(memDc)

                End If

            End If
        End If
    End Sub

    Public Sub RenderFrameToGraphics(ByVal gr As Graphics, ByVal r As Rectangle)
        Dim bitmap, oldBitmap, targetDc As IntPtr
        Dim bitmapInfo As Interop.NativeMethods.BitmapInfo
        Dim ret As Integer
        Dim memDc As IntPtr
        Dim rc As Interop.NativeMethods.NativeRect = New Interop.NativeMethods.NativeRect
        rc.Left = r.Left
        rc.Right = r.Right
        rc.Top = r.Top
        rc.Bottom = r.Bottom

        ' The Graphics stays locked for GDI use until ReleaseHdc at the end, so no Graphics
        ' drawing may happen in between.
        targetDc = gr.GetHdc
        memDc = Interop.NativeMethods.CreateCompatibleDC(targetDc)
        oldBitmap = IntPtr.Zero

        bitmapInfo = New Interop.NativeMethods.BitmapInfo
        bitmapInfo.Header.Height = 0 - (rc.Bottom - rc.Top)
        bitmapInfo.Header.Width = rc.Right - rc.Left
        bitmapInfo.Header.Planes = 1
        bitmapInfo.Header.Size = Runtime.InteropServices.Marshal.SizeOf(GetType(Interop.NativeMethods.BitmapHeader))
        bitmapInfo.Header.BitCount = 32
        bitmapInfo.Header.Compression = 0
        If Interop.NativeMethods.SaveDC(memDc) Then
            bitmap = Interop.NativeMethods.CreateDIBSection(memDc, bitmapInfo, 0, 0, IntPtr.Zero, 0)
            If bitmap <> IntPtr.Zero Then
                oldBitmap = Interop.NativeMethods.SelectObject(memDc, bitmap)
                ' The blit covers exactly r's size at r's position on the target.
                Interop.NativeMethods.BitBlt(targetDc, rc.Left, rc.Top, rc.Right - rc.Left, rc.Bottom - rc.Top, memDc, 0, 0, &HCC0020)
            End If
            Interop.NativeMethods.SelectObject(memDc, oldBitmap)
            Interop.NativeMethods.DeleteObject(bitmap)
            ret = Interop.NativeMethods.ReleaseDC(memDc, -1)
            Interop.NativeMethods.DeleteDC(memDc)
        End If
        gr.ReleaseHdc()
    End Sub
End Class
End Namespace
