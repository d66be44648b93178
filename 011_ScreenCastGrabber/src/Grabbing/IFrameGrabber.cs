/*
 * Defines a disposable frame grabber that reports frames and errors through events, controlled by
 * Start and Stop.
 */
using System;
using ScreenCastGrabber;

namespace ScreenCastGrabber.Grabbing
{
    interface IFrameGrabber : IDisposable
    {
        event EventHandler<FrameGrabbedEventArgs> FrameGrabbed;
        event EventHandler<FrameGrabbingErrorEventArgs> FrameGrabbingError;

        void Start();
        void Stop();
    }
}
