/*
 * Stream categories; Max follows the seven real kinds, so its value is 7.
 */
namespace TestEngine.MediaInfoLib
{
    public enum StreamKind
    {
        General,
        Video,
        Audio,
        Text,
        Chapters,
        Image,
        Menu,
        Max
    }
}
