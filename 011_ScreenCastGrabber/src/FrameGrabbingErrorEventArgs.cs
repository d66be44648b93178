/*
 * Event data of a failed grab, with the cause it is classified under.
 */
using System;

namespace ScreenCastGrabber
{
    public class FrameGrabbingErrorEventArgs : EventArgs
    {
        public FrameGrabbingErrorEventArgs(CaptureFailureReason reason)
        {
            Reason = reason;
        }

        public CaptureFailureReason Reason { get; }
    }
}
