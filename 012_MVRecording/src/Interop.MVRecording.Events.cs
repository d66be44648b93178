using System.Runtime.InteropServices;

namespace MVRecording
{
    /// <summary>
    /// The .NET side of IMVFilterEvents: subscribing goes through IMVFilterEvents_EventProvider,
    /// which advises a sink on the component's connection point.
    /// </summary>
    [ComEventInterface(typeof(IMVFilterEvents), typeof(IMVFilterEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface IMVFilterEvents_Event
    {
        event IMVFilterEvents_MVFilterMessageEventHandler MVFilterMessage;
    }

    /// <summary>
    /// The coclass interface: IMVRecording, the default interface, with the events. New of it
    /// creates CMVRecordingClass.
    /// </summary>
    [ComImport]
    [Guid("6F19FBA2-AEAB-4CD6-A406-F48A4F6EEC69")]
    [CoClass(typeof(CMVRecordingClass))]
    public interface CMVRecording : IMVRecording, IMVFilterEvents_Event
    {
    }

    public partial class CMVRecordingClass
    {
        public virtual extern event IMVFilterEvents_MVFilterMessageEventHandler MVFilterMessage;
    }

    internal sealed partial class IMVFilterEvents_EventProvider
    {
        event IMVFilterEvents_MVFilterMessageEventHandler IMVFilterEvents_Event.MVFilterMessage
        {
            add { add_MVFilterMessage(value); }
            remove { remove_MVFilterMessage(value); }
        }

#pragma warning disable CS0465 // Dispose calls this clean-up by name.
        /// <summary>
        /// Unadvises every sink still attached and releases the connection point.
        /// </summary>
        public void Finalize()
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    return;
                }
                foreach (IMVFilterEvents_SinkHelper oSinkHelper in m_aEventSinkHelpers)
                {
                    m_ConnectionPoint.Unadvise(oSinkHelper.m_dwCookie);
                }
                Marshal.ReleaseComObject(m_ConnectionPoint);
                m_ConnectionPoint = null;
                m_aEventSinkHelpers = null;
            }
        }
#pragma warning restore CS0465
    }
}
