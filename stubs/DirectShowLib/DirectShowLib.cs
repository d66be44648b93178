/*
 * Stand-in for the DirectShowLib interop library (namespace DirectShowLib), which no package
 * registry here serves. It declares, as a COM interop library does, only the interfaces,
 * coclasses, structs, enums, GUID constants and helpers that DSRecorder (015) and TestEngine (014)
 * call, written from those calls; the GUIDs are the Windows SDK's public ones. Uncalled
 * interface methods are left out, and _VtblGapN_M entries keep the called ones in their vtable
 * slots. DirectShow is absent on this machine: creating a coclass throws (DllNotFoundException for
 * ole32.dll under Mono), DsDevice.GetDevicesOfCat finds no device, and DsError.GetErrorText calls
 * quartz.dll, which is not here either.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Text;

namespace DirectShowLib
{
    [ComImport, Guid("56a86895-0ad4-11ce-b03a-0020af0ba770"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IBaseFilter
    {
        void _VtblGap1_7();
        [PreserveSig] int EnumPins(out IEnumPins ppEnum);
        void _VtblGap2_1();
        [PreserveSig] int QueryFilterInfo(out FilterInfo pInfo);
    }

    [ComImport, Guid("56a86891-0ad4-11ce-b03a-0020af0ba770"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IPin
    {
        void _VtblGap1_3();
        [PreserveSig] int ConnectedTo(out IPin ppPin);
        [PreserveSig] int ConnectionMediaType([Out] AMMediaType pmt);
        [PreserveSig] int QueryPinInfo(out PinInfo pInfo);
        [PreserveSig] int QueryDirection(out PinDirection pPinDir);
    }

    [ComImport, Guid("56a86892-0ad4-11ce-b03a-0020af0ba770"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IEnumPins
    {
        [PreserveSig] int Next(int cPins, [Out, MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] IPin[] ppPins, out int pcFetched);
    }

    [ComImport, Guid("56a86893-0ad4-11ce-b03a-0020af0ba770"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IEnumFilters
    {
        [PreserveSig] int Next(int cFilters, [Out, MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 0)] IBaseFilter[] ppFilter, out int pcFetched);
    }

    [ComImport, Guid("56a868a9-0ad4-11ce-b03a-0020af0ba770"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IGraphBuilder
    {
        [PreserveSig] int AddFilter(IBaseFilter pFilter, [MarshalAs(UnmanagedType.LPWStr)] string pName);
        [PreserveSig] int RemoveFilter(IBaseFilter pFilter);
        [PreserveSig] int EnumFilters(out IEnumFilters ppEnum);
        [PreserveSig] int FindFilterByName([MarshalAs(UnmanagedType.LPWStr)] string pName, out IBaseFilter ppFilter);
        void _VtblGap1_5();
        [PreserveSig] int Render(IPin ppinOut);
        [PreserveSig] int RenderFile([MarshalAs(UnmanagedType.LPWStr)] string lpcwstrFile, [MarshalAs(UnmanagedType.LPWStr)] string lpcwstrPlayList);
    }

    [ComImport, Guid("93E5A4E0-2D50-11d2-ABFA-00A0C9C6E38D"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface ICaptureGraphBuilder2
    {
        [PreserveSig] int SetFiltergraph(IGraphBuilder pfg);
        void _VtblGap1_1();
        [PreserveSig] int SetOutputFileName([In, MarshalAs(UnmanagedType.LPStruct)] Guid pType, [MarshalAs(UnmanagedType.LPWStr)] string lpstrFile, out IBaseFilter ppf, out IFileSinkFilter ppSink);
        void _VtblGap2_1();
        [PreserveSig] int RenderStream(DsGuid PinCategory, DsGuid MediaType, [MarshalAs(UnmanagedType.IUnknown)] object pSource, IBaseFilter pfCompressor, IBaseFilter pfRenderer);
    }

    /// <summary>
    /// This stub declares no methods, whereas DirectShowLib's IFileSinkFilter has SetFileName and
    /// GetCurFile, so the sink handed back by SetOutputFileName can only be held or released here.
    /// </summary>
    [ComImport, Guid("a2104830-7c70-11cf-8bce-00aa00a3f1a6"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFileSinkFilter
    {
    }

    [ComImport, Guid("56a868b1-0ad4-11ce-b03a-0020af0ba770"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IMediaControl
    {
        [PreserveSig] int Run();
        [PreserveSig] int Pause();
        [PreserveSig] int Stop();
    }

    [ComImport, Guid("56a868c0-0ad4-11ce-b03a-0020af0ba770"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IMediaEventEx
    {
        void _VtblGap1_6();
        [PreserveSig] int SetNotifyWindow(IntPtr hwnd, int lMsg, IntPtr lInstanceData);
    }

    [ComImport, Guid("36b73880-c2c8-11cf-8b46-00805f6cef60"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMediaSeeking
    {
        void _VtblGap1_7();
        [PreserveSig] int GetDuration(out long pDuration);
    }

    [ComImport, Guid("C6E13340-30AC-11d0-A18C-00A0C9118956"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IAMStreamConfig
    {
        void _VtblGap1_1();
        [PreserveSig] int GetFormat(out AMMediaType pmt);
    }

    [ComImport, Guid("54C39221-8380-11d0-B3F0-00AA003761C5"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IAMAudioInputMixer
    {
        void _VtblGap1_4();
        [PreserveSig] int put_MixLevel(double Level);
    }

    /// <summary>
    /// Empty in this stub, whereas DirectShowLib's IMediaSample declares the sample's methods such
    /// as GetPointer and GetSize, so a sample passed to SampleCB cannot be read through this type.
    /// </summary>
    [ComImport, Guid("56a8689a-0ad4-11ce-b03a-0020af0ba770"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMediaSample
    {
    }

    [ComImport, Guid("6B652FFF-11FE-4fce-92AD-0266B5D7C78F"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface ISampleGrabber
    {
        [PreserveSig] int SetOneShot([MarshalAs(UnmanagedType.Bool)] bool OneShot);
        [PreserveSig] int SetMediaType([In] AMMediaType pmt);
        void _VtblGap1_1();
        [PreserveSig] int SetBufferSamples([MarshalAs(UnmanagedType.Bool)] bool BufferThem);
        void _VtblGap2_2();
        [PreserveSig] int SetCallback(ISampleGrabberCB pCallback, int WhichMethodToCallback);
    }

    [ComImport, Guid("0579154A-2B53-4994-B0D0-E773148EFF85"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface ISampleGrabberCB
    {
        [PreserveSig] int SampleCB(double SampleTime, IMediaSample pSample);
        [PreserveSig] int BufferCB(double SampleTime, IntPtr pBuffer, int BufferLen);
    }

    [ComImport, Guid("b79bb0b0-33c1-11d1-abe1-00a0c905f375"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IFilterMapper2
    {
        void _VtblGap1_3();
        [PreserveSig] int EnumMatchingFilters(out IEnumMoniker ppEnum, int dwFlags, [MarshalAs(UnmanagedType.Bool)] bool bExactMatch, Merit dwMerit,
            [MarshalAs(UnmanagedType.Bool)] bool bInputNeeded, int cInputTypes, [MarshalAs(UnmanagedType.LPArray)] Guid[] pInputTypes,
            RegPinMedium pMedIn, DsGuid pPinCategoryIn, [MarshalAs(UnmanagedType.Bool)] bool bRender,
            [MarshalAs(UnmanagedType.Bool)] bool bOutputNeeded, int cOutputTypes, [MarshalAs(UnmanagedType.LPArray)] Guid[] pOutputTypes,
            RegPinMedium pMedOut, DsGuid pPinCategoryOut);
    }

    [ComImport, Guid("55272A00-42CB-11CE-8135-00AA004BB851"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IPropertyBag
    {
        [PreserveSig] int Read([MarshalAs(UnmanagedType.LPWStr)] string pszPropName, [MarshalAs(UnmanagedType.Struct)] out object pVar, [MarshalAs(UnmanagedType.IUnknown)] object pErrorLog);
    }

    [ComImport, Guid("e436ebb3-524f-11ce-9f53-0020af0ba770")]
    public class FilterGraph
    {
    }

    [ComImport, Guid("BF87B6E1-8C27-11d0-B3F0-00AA003761C5")]
    public class CaptureGraphBuilder2
    {
    }

    [ComImport, Guid("C1F400A0-3F08-11d3-9F0B-006008039E37")]
    public class SampleGrabber
    {
    }

    [ComImport, Guid("cda42200-bd88-11d0-bd4e-00a0c911ce86")]
    public class FilterMapper2
    {
    }

    /// <summary>AM_MEDIA_TYPE.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public class AMMediaType
    {
        public Guid majorType;
        public Guid subType;
        [MarshalAs(UnmanagedType.Bool)] public bool fixedSizeSamples;
        [MarshalAs(UnmanagedType.Bool)] public bool temporalCompression;
        public int sampleSize;
        public Guid formatType;
        public IntPtr unkPtr;
        public int formatSize;
        public IntPtr formatPtr;
    }

    /// <summary>A GUID passed by pointer where the pointer may be null (Nothing).</summary>
    [StructLayout(LayoutKind.Sequential)]
    public class DsGuid
    {
        /// <summary>
        /// This field is only written, never read. Unlike DirectShowLib's DsGuid, this one has no
        /// conversion back to Guid, no ToString of its own and no Empty member, so code can pass a
        /// DsGuid but not inspect it.
        /// </summary>
        private Guid guid;

        public DsGuid(Guid g)
        {
            guid = g;
        }

        public static implicit operator DsGuid(Guid g)
        {
            return new DsGuid(g);
        }
    }

    /// <summary>PIN_INFO.</summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct PinInfo
    {
        [MarshalAs(UnmanagedType.Interface)] public IBaseFilter filter;
        public PinDirection dir;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)] public string name;
    }

    /// <summary>FILTER_INFO.</summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct FilterInfo
    {
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)] public string achName;
        [MarshalAs(UnmanagedType.IUnknown)] public object pGraph;
    }

    /// <summary>REGPINMEDIUM.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public class RegPinMedium
    {
        public Guid clsMedium;
        public int dw1;
        public int dw2;
    }

    /// <summary>RECT.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct DsRect
    {
        public int left;
        public int top;
        public int right;
        public int bottom;
    }

    /// <summary>BITMAPINFOHEADER.</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 2)]
    public class BitmapInfoHeader
    {
        public int Size;
        public int Width;
        public int Height;
        public short Planes;
        public short BitCount;
        public int Compression;
        public int ImageSize;
        public int XPelsPerMeter;
        public int YPelsPerMeter;
        public int ClrUsed;
        public int ClrImportant;
    }

    /// <summary>VIDEOINFOHEADER.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public class VideoInfoHeader
    {
        public DsRect SrcRect;
        public DsRect TargetRect;
        public int BitRate;
        public int BitErrorRate;
        public long AvgTimePerFrame;
        public BitmapInfoHeader BmiHeader;
    }

    /// <summary>VIDEOINFOHEADER2.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public class VideoInfoHeader2
    {
        public DsRect SrcRect;
        public DsRect TargetRect;
        public int BitRate;
        public int BitErrorRate;
        public long AvgTimePerFrame;
        public int InterlaceFlags;
        public int CopyProtectFlags;
        public int PictAspectRatioX;
        public int PictAspectRatioY;
        public int ControlFlags;
        public int Reserved2;
        public BitmapInfoHeader BmiHeader;
    }

    /// <summary>WAVEFORMATEX.</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 2)]
    public class WaveFormatEx
    {
        public short wFormatTag;
        public short nChannels;
        public int nSamplesPerSec;
        public int nAvgBytesPerSec;
        public short nBlockAlign;
        public short wBitsPerSample;
        public short cbSize;
    }

    public enum PinDirection
    {
        Input,
        Output
    }

    /// <summary>
    /// Only DoNotUse is declared; DirectShowLib's Merit enum also names the other merit levels,
    /// such as Normal and Preferred.
    /// </summary>
    public enum Merit
    {
        DoNotUse = 0x200000
    }

    public static class FilterCategory
    {
        public static readonly Guid AudioInputDevice = new Guid("33D9A762-90C8-11d0-BD43-00A0C911CE86");
        public static readonly Guid AudioRendererCategory = new Guid("E0F158E1-CB04-11d0-BD4E-00A0C911CE86");
    }

    public static class MediaType
    {
        public static readonly Guid Video = new Guid("73646976-0000-0010-8000-00AA00389B71");
        public static readonly Guid Audio = new Guid("73647561-0000-0010-8000-00AA00389B71");
        public static readonly Guid Stream = new Guid("e436eb83-524f-11ce-9f53-0020af0ba770");
    }

    public static class FormatType
    {
        public static readonly Guid VideoInfo = new Guid("05589f80-c356-11ce-bf01-00aa0055595a");
        public static readonly Guid VideoInfo2 = new Guid("f72a76A0-eb0a-11d0-ace4-0000c0cc16ba");
        public static readonly Guid WaveEx = new Guid("05589f81-c356-11ce-bf01-00aa0055595a");
        public static readonly Guid Mpeg2Video = new Guid("e06d80e3-db46-11cf-b4d1-00805f6cbbea");
    }

    public static class MediaSubType
    {
        public static readonly Guid MPEG1Packet = new Guid("e436eb80-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1SystemStream = new Guid("e436eb82-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1System = new Guid("e436eb84-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1VideoCD = new Guid("e436eb85-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1Video = new Guid("e436eb86-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1Audio = new Guid("e436eb87-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid WAVE = new Guid("e436eb8b-524f-11ce-9f53-0020af0ba770");
        public static readonly Guid MPEG1AudioPayload = new Guid("00000050-0000-0010-8000-00AA00389B71");
        public static readonly Guid PCM = new Guid("00000001-0000-0010-8000-00AA00389B71");
        public static readonly Guid DOLBY_AC3_SPDIF = new Guid("00000092-0000-0010-8000-00AA00389B71");
        public static readonly Guid Mpeg2Program = new Guid("e06d8022-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid Mpeg2Transport = new Guid("e06d8023-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid Mpeg2Video = new Guid("e06d8026-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid Mpeg2Audio = new Guid("e06d802b-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid DolbyAC3 = new Guid("e06d802c-db46-11cf-b4d1-00805f6cbbea");
        public static readonly Guid Mpeg2TransportStride = new Guid("138aa9a4-1ee2-4c5b-988e-19abfdbc8a11");
        public static readonly Guid Mpeg2Data = new Guid("c892e55b-252d-42b5-a316-d997e7a5d995");
        public static readonly Guid Asf = new Guid("3db80f90-9412-11d1-aded-0000f8754b99");
    }

    /// <summary>A device of a filter category: its friendly name and its moniker.</summary>
    public class DsDevice
    {
        /// <summary>
        /// DirectShowLib's DsDevice implements IDisposable to release this moniker; this one has no
        /// Dispose.
        /// </summary>
        public IMoniker Mon { get; private set; }

        /// <summary>
        /// Here Name is a stored value, while DirectShowLib reads the name from the moniker's
        /// property bag (FriendlyName) on first use.
        /// </summary>
        public string Name { get; private set; }

        /// <summary>No system device enumerator here: every category is empty.</summary>
        public static DsDevice[] GetDevicesOfCat(Guid FilterCategory)
        {
            return new DsDevice[0];
        }
    }

    public static class DsUtils
    {
        /// <summary>Frees the format block and releases the pUnk of a media type.</summary>
        public static void FreeAMMediaType(AMMediaType mediaType)
        {
            // No null check comes before this: a null media type throws NullReferenceException
            // here, while DirectShowLib's FreeAMMediaType does nothing for null.
            if (mediaType.formatSize != 0)
            {
                Marshal.FreeCoTaskMem(mediaType.formatPtr);
            }
            if (mediaType.unkPtr != IntPtr.Zero)
            {
                Marshal.Release(mediaType.unkPtr);
            }
            mediaType.formatSize = 0;
            mediaType.formatPtr = IntPtr.Zero;
            mediaType.unkPtr = IntPtr.Zero;
        }
    }

    /// <summary>
    /// This stub has GetErrorText only; DirectShowLib's DsError also offers ThrowExceptionForHR.
    /// </summary>
    public static class DsError
    {
        [DllImport("quartz.dll", CharSet = CharSet.Unicode, EntryPoint = "AMGetErrorTextW")]
        private static extern int AMGetErrorText(int hr, StringBuilder buffer, int maxLength);

        /// <summary>DirectShow's text for an HRESULT, or null where it has none.</summary>
        public static string GetErrorText(int hr)
        {
            StringBuilder text = new StringBuilder(160);
            return AMGetErrorText(hr, text, text.Capacity) > 0 ? text.ToString() : null;
        }
    }
}

namespace DirectShowLib.SBE
{
    /// <summary>DirectShowLib's stream-buffer namespace: TestEngine imports it and calls nothing from it.</summary>
    internal static class NamespaceDoc
    {
    }
}

namespace DirectShowLib.Utils
{
    /// <summary>DirectShowLib's utility namespace: TestEngine imports it and calls nothing from it.</summary>
    internal static class NamespaceDoc
    {
    }
}

namespace DirectShowLib.BDA
{
    /// <summary>DirectShowLib's broadcast-driver namespace: DSRecorder imports it and calls nothing from it.</summary>
    internal static class NamespaceDoc
    {
    }
}

namespace DirectShowLib.DMO
{
    /// <summary>DirectShowLib's DirectX Media Objects namespace: DSRecorder imports it and calls nothing from it.</summary>
    internal static class NamespaceDoc
    {
    }
}
