/*
 * Stand-in for DexterLib, the interop library imported from DirectShow Editing Services' type
 * library (qedit.dll): the media detector with only the members that DexterClassLib.Qedit (016)
 * calls, written from those calls, with the Windows SDK's public GUIDs; _VtblGapN_M entries keep
 * them in their vtable slots. Creating MediaDetClass throws here (no DirectShow), and Qedit.Open
 * catches that.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace DexterLib
{
    [ComImport, Guid("65BD0710-24D2-4FF7-9324-ED2E5D3ABAFA"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMediaDet
    {
        void _VtblGap1_2();
        int OutputStreams { get; }
        int CurrentStream { get; set; }
        void _VtblGap2_2();
        double StreamLength { get; }
        string Filename { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        void _VtblGap3_2();
        _AMMediaType StreamMediaType { get; }
        void _VtblGap4_1();
        double FrameRate { get; }
    }

    /// <summary>
    /// Unlike the class imported from the type library, which exposes every IMediaDet member
    /// (Filter, StreamType, GetBitmapBits, EnterBitmapGrabMode and the rest), this one implements
    /// only the properties below, so any other member cannot be called here.
    /// </summary>
    [ComImport, Guid("65BD0711-24D2-4FF7-9324-ED2E5D3ABAFA"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class MediaDetClass : IMediaDet
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        extern void IMediaDet._VtblGap1_2();

        public virtual extern int OutputStreams { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; }

        public virtual extern int CurrentStream
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set;
        }

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        extern void IMediaDet._VtblGap2_2();

        public virtual extern double StreamLength { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; }

        public virtual extern string Filename
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] [param: MarshalAs(UnmanagedType.BStr)] set;
        }

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        extern void IMediaDet._VtblGap3_2();

        public virtual extern _AMMediaType StreamMediaType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; }

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        extern void IMediaDet._VtblGap4_1();

        public virtual extern double FrameRate { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; }
    }

    /// <summary>AM_MEDIA_TYPE as the type library gives it.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct _AMMediaType
    {
        public Guid majortype;
        public Guid subtype;
        public int bFixedSizeSamples;
        public int bTemporalCompression;
        public uint lSampleSize;
        public Guid formattype;
        [MarshalAs(UnmanagedType.IUnknown)] public object pUnk;
        public uint cbFormat;
        public IntPtr pbFormat;
    }
}
