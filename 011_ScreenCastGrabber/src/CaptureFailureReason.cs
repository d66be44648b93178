/*
 * Lists the causes under which a capture failure can be classified.
 */
namespace ScreenCastGrabber
{
    public enum CaptureFailureReason
    {
        /// <summary>
        /// Zero value, so an unassigned field of this type reads as None.
        /// </summary>
        None,
        ConnectionFailed,
        NetworkFailed,
        PreviewNotAvailable,
        StreamingServerNotFound,
        AccessDenied,
        ProxyAuthenticationNeeded,
        RequestAbortedByUser,
        ContentTypeError,
        FrameNotReceived
    }
}
