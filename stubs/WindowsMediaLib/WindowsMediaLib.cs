/*
 * Stand-in for the WindowsMediaLib interop library (Windows Media Format SDK), which no package
 * registry here serves. It declares, as a COM interop library does, only what DSRecorder (015) and
 * TestEngine (014) call, written from those calls, with the SDK's public GUIDs; _VtblGapN_M
 * entries keep the called methods in their vtable slots. WMUtils calls WMVCore.dll, which is not
 * on this machine: its calls throw DllNotFoundException, as on Windows without the runtime.
 */
using System.Runtime.InteropServices;

namespace WindowsMediaLib
{
    [ComImport, Guid("96406BDB-2B2B-11d3-B36B-00C04F6108FF"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IWMProfile
    {
    }

    [ComImport, Guid("d16679f2-6ca0-472d-8d31-2f5d55aee155"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IWMProfileManager
    {
        void _VtblGap1_2();
        [PreserveSig] int LoadProfileByData([MarshalAs(UnmanagedType.LPWStr)] string pwszProfile, out IWMProfile ppProfile);
    }

    [ComImport, Guid("45086030-F7E4-486a-B504-826BB5792A3B"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IConfigAsfWriter
    {
        void _VtblGap1_4();
        [PreserveSig] int ConfigureFilterUsingProfile(IWMProfile pProfile);
    }

    [ComImport, Guid("14282BA7-4AEF-4205-8CE5-C229035A05BC"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IWMWriterFileSink2
    {
    }

    [ComImport, Guid("96406BD9-2B2B-11d3-B36B-00C04F6108FF"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IWMMetadataEditor
    {
        void Open([MarshalAs(UnmanagedType.LPWStr)] string pwszFilename);
    }

    [ComImport, Guid("15CC68E3-27CC-4ecd-B222-3F5D02D80BD5"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IWMHeaderInfo3
    {
        void GetAttributeCount(ushort wStreamNum, out ushort pcAttributes);

        void GetAttributeByIndex(ushort wIndex, ref ushort pwStreamNum, [MarshalAs(UnmanagedType.LPWStr)] string pwszName, ref ushort pcchNameLen,
            out AttrDataType pType, [Out] byte[] pValue, ref ushort pcbLength);
    }

    /// <summary>WMT_ATTR_DATATYPE.</summary>
    public enum AttrDataType
    {
        DWORD = 0,
        STRING = 1,
        BOOL = 3,
        QWORD = 4
    }

    public static class WMUtils
    {
        [DllImport("WMVCore.dll")]
        public static extern int WMCreateProfileManager(out IWMProfileManager ppProfileManager);

        [DllImport("WMVCore.dll")]
        public static extern int WMCreateEditor(out IWMMetadataEditor ppMetadataEditor);
    }
}
