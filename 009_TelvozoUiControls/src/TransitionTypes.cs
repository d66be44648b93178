/*
 * Animations for changing content; None, valued zero, is the default.
 */
namespace TelvozoUiControls
{
    public enum TransitionTypes
    {
        None,
        FadeIn,
        FadeOut,
        RightToLeft,
        BottomToTop
    }
}
