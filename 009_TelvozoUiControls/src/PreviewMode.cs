/*
 * Preview orientation choices; Portrait, valued zero, is the default.
 */
namespace TelvozoUiControls
{
    public enum PreviewMode
    {
        Portrait,
        Landscape
    }
}
