/*
 * Declares static P/Invoke entry points into user32, shell32 and avifil32 for sending window
 * messages, freeing icon handles, querying shell file information and reading AVI file and stream
 * headers. Other code calls these members directly. The AVI functions follow the library's usual
 * order: AVIFileInit first, then open and query, release streams and files, and AVIFileExit last.
 */
using Microsoft.VisualBasic;
using System;
using System.Drawing.Imaging;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TestEngine
{
    public sealed class NativeMethods
    {
        // Methods
        [DllImport("user32.dll", EntryPoint="SendMessage", CharSet=CharSet.Auto)]
        internal static extern IntPtr SendMessage([In] IntPtr hWnd, int msg, [In] IntPtr wParam, [In] IntPtr lParam);

        /// <summary>
        /// Returns nonzero on success; SetLastError lets callers read the Win32 error through
        /// Marshal.GetLastWin32Error.
        /// </summary>
        [DllImport("user32.dll", EntryPoint="DestroyIcon", SetLastError=true, CharSet=CharSet.Ansi, ExactSpelling=true)]
        internal static extern int DestroyIcon([In] IntPtr hIcon);

        /// <summary>
        /// The fileInfoSize argument is expected to be the marshaled size of ShellFileInfo, and
        /// flags choose which fields are filled.
        /// </summary>
        [DllImport("shell32.dll", EntryPoint="SHGetFileInfo", SetLastError=true, CharSet=CharSet.Auto)]
        internal static extern IntPtr SHGetFileInfo([MarshalAs(UnmanagedType.VBByRefStr)] [In, Out] ref string path, int fileAttributes, [In, Out] ref GlobalsMod.ShellFileInfo fileInfo, int fileInfoSize, int flags);

        [DllImport("avifil32.dll", EntryPoint="AVIFileInit")]
        internal static extern void AVIFileInit();

        /// <summary>
        /// Writes the new handle into fileHandle and returns an HRESULT, zero meaning success.
        /// </summary>
        [DllImport("avifil32.dll", EntryPoint="AVIFileOpen", CharSet=CharSet.Unicode)]
        internal static extern int AVIFileOpen(ref int fileHandle, [In] string fileName, int mode, int handler);

        [DllImport("avifil32.dll", EntryPoint="AVIFileInfo")]
        internal static extern int AVIFileInfo(int fileHandle, ref Avi.AviMainHeader info, int size);

        /// <summary>
        /// The stream pointer received here is later passed to AVIStreamInfo and released with
        /// AVIStreamRelease.
        /// </summary>
        [DllImport("avifil32.dll", EntryPoint="AVIFileGetStream")]
        internal static extern int AVIFileGetStream(int fileHandle, ref IntPtr stream, int streamType, int streamIndex);

        [DllImport("avifil32.dll", EntryPoint="AVIFileRelease")]
        internal static extern long AVIFileRelease([In] IntPtr fileHandle);

        [DllImport("avifil32.dll", EntryPoint="AVIFileExit")]
        internal static extern void AVIFileExit();

        [DllImport("avifil32.dll", EntryPoint="AVIStreamInfo")]
        internal static extern int AVIStreamInfo([In] IntPtr stream, ref AviStreamInformation info, int size);

        [DllImport("avifil32.dll", EntryPoint="AVIStreamRelease")]
        internal static extern int AVIStreamRelease([In] IntPtr stream);

        /// <summary>
        /// A private constructor keeps the class from being instantiated.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private NativeMethods()
        {
        }
    }
}
