/*
 * Event data of a grabbed frame.
 */
using System;

namespace ScreenCastGrabber
{
    public class FrameGrabbedEventArgs : EventArgs
    {
    }
}
