/*
 * Stand-in for DirectShowLib.DES, the DirectShow Editing Services part of the DirectShowLib
 * interop library: only what DSRecorder (015) and TestEngine (014) call, written from those calls,
 * with the Windows SDK's public GUIDs. Creating MediaDet or Xml2Dex throws here, as on a machine
 * without DirectShow.
 */
using System;
using System.Runtime.InteropServices;

namespace DirectShowLib.DES
{
    [ComImport, Guid("65BD0710-24D2-4ff7-9324-ED2E5D3ABAFA"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMediaDet
    {
        void _VtblGap1_2();
        [PreserveSig] int get_OutputStreams(out int pVal);
        void _VtblGap2_1();
        [PreserveSig] int put_CurrentStream(int newVal);
        void _VtblGap3_4();
        [PreserveSig] int put_Filename([MarshalAs(UnmanagedType.BStr)] string newVal);
        void _VtblGap4_2();
        [PreserveSig] int get_StreamMediaType([Out] AMMediaType pVal);
    }

    [ComImport, Guid("AE9472BD-B0C3-11D2-8D24-00A0C9441E20"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IPropertySetter
    {
        void _VtblGap1_4();
        [PreserveSig] int GetProps(out int pcFilterProps, out IntPtr paFilterProps, out IntPtr paValueProps);
        [PreserveSig] int FreeProps(int cFilterProps, IntPtr paFilterProps, IntPtr paValueProps);
    }

    [ComImport, Guid("18C628ED-962A-11D2-8D08-00A0C9441E20"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IXml2Dex
    {
        void _VtblGap1_1();
        [PreserveSig] int WriteGrfFile([MarshalAs(UnmanagedType.IUnknown)] object pGraph, [MarshalAs(UnmanagedType.BStr)] string FileName);
    }

    [ComImport, Guid("65BD0711-24D2-4ff7-9324-ED2E5D3ABAFA")]
    public class MediaDet
    {
    }

    [ComImport, Guid("18C628EE-962A-11D2-8D08-00A0C9441E20")]
    public class Xml2Dex
    {
    }

    /// <summary>DEXTER_VALUE: one value of a filter property.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct DexterValue
    {
        [MarshalAs(UnmanagedType.Struct)] public object v;
        public long rt;
        public int dwInterp;
    }

    public static class DESError
    {
        /// <summary>Throws the exception that a failed HRESULT stands for; does nothing on success.</summary>
        public static void ThrowExceptionForHR(int hr)
        {
            if (hr < 0)
            {
                Marshal.ThrowExceptionForHR(hr);
            }
        }
    }
}
