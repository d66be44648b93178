/*
 * Connection states a live preview can report; None, valued zero, is the default.
 */
namespace TelvozoUiControls
{
    public enum PreviewImageControlState
    {
        None,
        Connecting,
        Connected,
        Disconnected,
        NetWorkFailed,
        Error,
        AccessDenied,
        ConnectionTimeout
    }
}
