/*
 * Selects which parts of a file a test covers: data, audio, video or both.
 */
namespace TestEngine
{
    public enum FileTestMode
    {
        Data,
        AudioOnly,
        VideoOnly,
        AudioVideo
    }
}
