/*
 * Names which streams a media file carries; the attribute allows binary serialization.
 */
using System;

namespace TestEngine
{
    [Serializable]
    public enum MediaFormatType
    {
        AudioVideo,
        VideoOnly,
        AudioOnly
    }
}
