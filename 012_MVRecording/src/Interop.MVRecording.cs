/*
 * Declares the managed side of a COM recording component and routes its connection-point callbacks
 * to .NET delegates. The first add_MVFilterMessage looks up the connection point on the container
 * given to the provider's constructor. Each add then creates its own sink, Advises it and keeps it
 * with its cookie. The COM source calls MVFilterMessage on a sink, which forwards the integer to
 * the stored delegate. remove_MVFilterMessage Unadvises one matching sink, and when the last one
 * goes it releases the connection point so the next add looks it up again.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace MVRecording
{
    /// <summary>
    /// One sink exists per subscribed delegate; the COM source calls MVFilterMessage on it through
    /// the IMVFilterEvents interface it implements.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class IMVFilterEvents_SinkHelper : IMVFilterEvents  
    {
        /// <summary>
        /// Set by the provider only after Advise succeeds, so it stays null until then.
        /// </summary>
        public IMVFilterEvents_MVFilterMessageEventHandler m_MVFilterMessageDelegate;
        /// <summary>
        /// Cookie returned by Advise; Unadvise needs it to detach this exact sink.
        /// </summary>
        public int m_dwCookie;

        public void MVFilterMessage(
            int iMessage)
        {
            // Because add_MVFilterMessage calls Advise before assigning the delegate, a callback
            // arriving in that gap finds null here and is dropped instead of throwing.
            if (m_MVFilterMessageDelegate != null)
            {
                m_MVFilterMessageDelegate(iMessage);
            }
        }

        /// <summary>
        /// Only the provider creates sinks; cookie and delegate start empty until Advise returns.
        /// </summary>
        internal IMVFilterEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_MVFilterMessageDelegate = null;
        }
    }

    internal sealed partial class IMVFilterEvents_EventProvider : IMVFilterEvents_Event, IDisposable
    {
        /// <summary>
        /// Held from construction and used only by Init to locate the event connection point.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Sinks in subscription order; null before the first add and again after the last remove.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null means not yet looked up, or released after the last remove; add_MVFilterMessage
        /// tests it to decide whether to call Init.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;

        private void Init()
        {
            IConnectionPoint oConnectionPoint = null;
            // Same value as the Guid attribute on IMVFilterEvents, so the connection point found
            // is the one that calls that interface.
            Guid  IID_IMVFilterEvents = new Guid(0x9c33ecd8, 0x33c1, 0x4a37, 0x90, 0x76, 0xaa, 0xd0, 0x99, 0xf7, 0x77, 0x8b);
            
            // A failure here leaves m_ConnectionPoint null and the list untouched, so a later add
            // runs Init again.
            m_ConnectionPointContainer.FindConnectionPoint(ref IID_IMVFilterEvents, out oConnectionPoint);
            m_ConnectionPoint = oConnectionPoint;
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Each call Advises a new sink even for a delegate already added. Subscribing the same
        /// handler twice therefore gives two sinks and two calls per message.
        /// </summary>
        public void add_MVFilterMessage(IMVFilterEvents_MVFilterMessageEventHandler value)
        {
            // Serializes with remove so the list, the connection point and Init are never changed
            // concurrently.
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMVFilterEvents_SinkHelper oSink = new IMVFilterEvents_SinkHelper();
                int dwCookie = 0;

                // If Advise throws, the sink is not stored and no cookie is lost.
                m_ConnectionPoint.Advise(oSink, out dwCookie);
                oSink.m_dwCookie = dwCookie;
                oSink.m_MVFilterMessageDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
        }

        /// <summary>
        /// Removes only the first sink whose delegate equals value, so duplicate subscriptions need
        /// one remove each. A null or unknown value matches nothing and changes nothing.
        /// </summary>
        public void remove_MVFilterMessage(IMVFilterEvents_MVFilterMessageEventHandler value)
        {
            lock (this)
            {
                // Null when nothing was ever added or the last sink was already removed.
                if (m_aEventSinkHelpers == null)
                {
                    return;
                }
    
                // The count is taken before removal. The loop breaks right after RemoveAt, so
                // shifted indexes are never read.
                int dwSinkHelpers = m_aEventSinkHelpers.Count;
                for (int dwSinkHelper = 0; dwSinkHelper < dwSinkHelpers; dwSinkHelper++)
                {
                    IMVFilterEvents_SinkHelper oSinkHelper = (IMVFilterEvents_SinkHelper) m_aEventSinkHelpers[dwSinkHelper];
                    if (oSinkHelper.m_MVFilterMessageDelegate != null && oSinkHelper.m_MVFilterMessageDelegate.Equals(value))
                    {
                        m_aEventSinkHelpers.RemoveAt(dwSinkHelper);
                        m_ConnectionPoint.Unadvise(oSinkHelper.m_dwCookie);
                        // A count of 1 means the list held only this sink and is now empty. For
                        // example, with A and B subscribed, removing A sees 2 and keeps the
                        // connection point; removing B then sees 1 and releases it, and nulling
                        // both fields makes the next add call Init.
                        if (dwSinkHelpers == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Only casts here; the connection point lookup waits for the first add. An object without
        /// IConnectionPointContainer fails the cast with InvalidCastException.
        /// </summary>
        public IMVFilterEvents_EventProvider(object connectionPointContainer)
        {
            m_ConnectionPointContainer= (IConnectionPointContainer) connectionPointContainer;
        }

        /// <summary>
        /// Runs Finalize directly, then tells the garbage collector not to finalize this object
        /// again.
        /// </summary>
        public void Dispose()
        {
            Finalize();
            GC.SuppressFinalize(this);
        }
    }
    
    /// <summary>
    /// Outgoing callback interface; the component calls it on each advised sink with an integer
    /// message.
    /// </summary>
    [ComImport]
    [Guid("9C33ECD8-33C1-4A37-9076-AAD099F7778B")]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVFilterEvents
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        void MVFilterMessage([In] int iMessage);
    }
    
    /// <summary>
    /// Signature matches IMVFilterEvents.MVFilterMessage so a sink can pass the integer straight
    /// through.
    /// </summary>
    [ComVisible(false)]
    public delegate void IMVFilterEvents_MVFilterMessageEventHandler([In] int iMessage);
        
    [ComImport]
    [ComSourceInterfaces("MVRecording.IMVFilterEvents\0\0")]
    [Guid("BBC3051D-8D48-4FA4-82EB-6A7342C9623A")]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ClassInterface(ClassInterfaceType.None)]
    
    public partial class CMVRecordingClass : IMVRecording, CMVRecording, IMVFilterEvents_Event
    {
        /// <summary>
        /// These members have no body. The runtime forwards each call to the COM object created
        /// from the class GUID, and ComSourceInterfaces names IMVFilterEvents as the event source.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Snapshot();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void StartRecording();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void StopRecording();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void StartTimeLapse();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void StopTimeLapse();
        
        /// <summary>
        /// The result comes back as a raw int; no conversion to bool is done here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int IsRunning();
    }

    /// <summary>
    /// IUnknown-based interfaces are called by vtable slot in declaration order, so members here
    /// and in the interfaces below must not be reordered or inserted.
    /// </summary>
    [ComImport]
    [Guid("3D20EE29-5605-4FDD-B5AF-5BDBB60DC5C2")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVAbout
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void GetAboutData(out byte pbyAboutData);
    }
    
    [ComImport]
    [Guid("5125ADE2-346C-4ECF-B8D5-10F1E550B44D")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVFilterData
    {
        /// <summary>
        /// The BSTR result is marshaled to a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return:MarshalAs(UnmanagedType.BStr)]
        string GetFilterRegKey();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetFilterData([In] int cMax, out byte pFilterData);

        /// <summary>
        /// The byte is passed by reference with a separate count, so a caller typically passes the
        /// first element of a byte array and its length in cMax.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void PutFilterData([In] int cMax, [In] ref byte pFilterData);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int GetMaxDataSize();
    }
    
    [ComImport]
    [Guid("A60D8C9D-A16B-4E80-BB7B-252CEA4B7B70")]
    [ComConversionLoss]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVFilterInfo
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        int GetNumOfInPins();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        int GetNumOfOutPins();

        /// <summary>
        /// On this IUnknown interface the getter and setter each take their own vtable slot, in the
        /// order written.
        /// </summary>
        [DispId(1610678274)]
        int SelectedInfoPin
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [param: In]
            set;
        }

        [DispId(1610678276)]
        int InfoPinDirection
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [param: In]
            set;
        }

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void GetImageInfo(out int piWidth, out int piHeight, out int piChannel);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        int GetImageWidth();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        int GetImageHeight();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        int GetNumOfChannels();

        /// <summary>
        /// Both symbol calls return raw pointers as IntPtr; nothing is marshaled or freed here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        IntPtr GetSymbol16();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        IntPtr GetSymbol32();
    }

    /// <summary>
    /// Same methods in the same order as the ones CMVRecordingClass exposes.
    /// </summary>
    [ComImport]
    [Guid("6F19FBA2-AEAB-4CD6-A406-F48A4F6EEC69")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVRecording
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Snapshot();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void StartRecording();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void StopRecording();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void StartTimeLapse();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void StopTimeLapse();

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        int IsRunning();
    }

    [ComImport]
    [Guid("E458EE32-8997-4BBB-ACAF-E403325F19F0")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMVTrigger
    {
        /// <summary>
        /// Exposed as a plain int property; no value range is checked on the managed side.
        /// </summary>
        [DispId(1610678272)]
        int UseTrigger
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [param: In]
            set;
        }

        [DispId(1610678274)]
        int TriggerMode
        {
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
            [param: In]
            set;
        }

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        void Trigger();
    }
    
    /// <summary>
    /// Members take implicit values from 0 in declaration order, so MV_SNAPSHOTS is 0 and
    /// MV_VIDEO_RECORDING is 2; reordering changes the numbers exchanged with COM.
    /// </summary>
    public enum MV_RECORDING_MODE
    {
        MV_SNAPSHOTS,
        MV_TIME_LAPSE,
        MV_VIDEO_RECORDING
    }
    
    public enum MV_TIMING_MODE
    {
        MV_USE_ORIGINAL_TIMESTAMPS,
        MV_USE_CUSTOM_FRAMERATE,
        MV_USE_DEFAULT_FRAMERATE,
        MV_USE_ORIGINAL_FRAMERATE
    }
    
    /// <summary>
    /// Forty-three members numbered 0 through 42 in declaration order; for example
    /// MV_START_RECORDING_EVENT is 7 and MV_STOP_RECORDING_EVENT is 8.
    /// </summary>
    public enum _MV_COM_EVENTS
    {
        MV_ALGORITHM_START_EVENT,
        MV_ALGORITHM_END_EVENT,
        MV_IMAGE_CAPTURE_START_EVENT,
        MV_IMAGE_CAPTURE_END_EVENT,
        MV_IO_DATA_RECEIVE_EVENT,
        MV_CALIBRATION_VALID_IMAGE_EVENT,
        MV_CALIBRATION_FINISHED_EVENT,
        MV_START_RECORDING_EVENT,
        MV_STOP_RECORDING_EVENT,
        MV_CANT_OPEN_COM_PORT_EVENT,
        MV_CANT_WRITE_TO_COM_PORT_EVENT,
        MV_CANT_READ_FROM_COM_PORT_EVENT,
        MV_CANT_GET_EVENT_FROM_COM_PORT_EVENT,
        MV_PLAYLIST_ADD_ITEM_EVENT,
        MV_PLAYLIST_REMOVE_ITEM_EVENT,
        MV_PLAYLIST_NEW_CURRENT_ITEM_EVENT,
        MV_PLAYLIST_ITEM_CHANGED_EVENT,
        MV_MOTION_START_EVENT,
        MV_MOTION_END_EVENT,
        MV_RECORD_START_EVENT,
        MV_RECORD_END_EVENT,
        MV_WATCHDOG_RELEASE_EVENT,
        MV_WATCHDOG_FINISHED_EVENT,
        MV_FILEWRITER_NEXT_FILE_EVENT,
        MV_FILEWRITER_INVALID_OUTPUT_PATH_EVENT,
        MV_FILEWRITER_INVALID_VIDEO_ENCODER_EVENT,
        MV_FILEWRITER_INVALID_AUDIO_ENCODER_EVENT,
        MV_FILEWRITER_LOW_DISKSPACE_EVENT,
        MV_RXTXCONNECTION_ON_EVENT,
        MV_RXTXCONNECTION_OFF_EVENT,
        MV_IP_CAMERA_RECONNECT_EVENT,
        MV_IP_CAMERA_INITIALIZED_EVENT,
        MV_TICKER_TEXT_COMPLETE,
        MV_IP_CAMERA_GIO_START_EVENT,
        MV_IP_CAMERA_GIO_END_EVENT,
        MV_IP_CAMERA_VIDEO_LOST_EVENT,
        MV_BUFFER_ACCESS_BUFFERS_AVAILABLE,
        MV_BUFFER_ACCESS_BUFFERS_UNAVAILABLE,
        MV_SERIOUS_NETWORK_ERROR,
        MV_STREAM_CORRELATION_VIDEO_EVENT,
        MV_STREAM_CORRELATION_AUDIO_EVENT,
        MV_END_OF_FILE_EVENT,
        MV_OPEN_FILE_FINISHED_EVENT
    }

    /// <summary>
    /// Same members and values as MV_RECORDING_MODE.
    /// </summary>
    public enum _MV_RECORDING_MODE
    {
        MV_SNAPSHOTS,
        MV_TIME_LAPSE,
        MV_VIDEO_RECORDING
    }

    /// <summary>
    /// Same members and values as MV_TIMING_MODE, 0 through 3.
    /// </summary>
    public enum _MV_TIMING_MODE
    {
        MV_USE_ORIGINAL_TIMESTAMPS,
        MV_USE_CUSTOM_FRAMERATE,
        MV_USE_DEFAULT_FRAMERATE,
        MV_USE_ORIGINAL_FRAMERATE
    }

    /// <summary>
    /// Rising edge is 0 and falling edge is 1.
    /// </summary>
    public enum _MV_TRIGGER_MODE
    {
        MV_TRIGGER_RISING_EDGE,
        MV_TRIGGER_FALLING_EDGE
    }
}
