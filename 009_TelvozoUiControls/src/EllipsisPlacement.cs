/*
 * Sides where clipped text may show its ellipsis; Left is the zero default.
 */
namespace TelvozoUiControls
{
    public enum EllipsisPlacement
    {
        Left,
        Center,
        Right
    }
}
