/*
 * Chooses the testing approach: DirectShow alone, MediaInfo with DirectShow, or data only.
 */
namespace TestEngine
{
    public enum MediaTestMode
    {
        Directshow,
        MediaInfoAndDirectshow,
        Data
    }
}
