Namespace Interop
    Partial Friend Class NativeMethods
        ''' <summary>
        ''' The buffer BeginBufferedPaint draws into (BP_BUFFERFORMAT).
        ''' </summary>
        Public Enum BufferedPaintFormat
            BPBF_COMPATIBLEBITMAP
            BPBF_DIB
            BPBF_TOPDOWNDIB
            BPBF_TOPDOWNMONODIB
        End Enum
    End Class
End Namespace
