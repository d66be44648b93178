/*
 * Grabbers report results only through events, so consumers subscribe and then control capture
 * with Start and Stop.
 */
using ScreenCastGrabber;
using System;

namespace ScreenCastGrabber.Contracts
{
    internal interface IFrameGrabber : IDisposable
    {
        event EventHandler<FrameGrabbedEventArgs> FrameGrabbed;

        event EventHandler<FrameGrabbingErrorEventArgs> FrameGrabbingError;

        void Start();
        void Stop();
    }
}
