/*
 * Stand-in for the DSMediaDetExLib interop library: the extended media detector interface that
 * DSRecorder (015) asks of a media detector object before it renders a file. Only the members it
 * calls, each returning an HRESULT, written from those calls. That library's interface id is not
 * in the repository and no public header gives it: the Guid below is this declaration's own.
 */
using System.Runtime.InteropServices;

namespace DSMediaDetExLib
{
    [ComImport, Guid("631f0793-6c3e-4a7a-9481-c60066ee8cbe"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMediaDetEx
    {
        [PreserveSig] int SetApplicationName([MarshalAs(UnmanagedType.BStr)] string applicationName);
        [PreserveSig] int ResetAllExceptRecommendedDecoders();
        [PreserveSig] int RegisterGraph([MarshalAs(UnmanagedType.IUnknown)] object graph);
    }
}
