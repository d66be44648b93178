/*
 * The output format that an ffmpeg job writes.
 */
namespace FFMPEGWrapper
{
    public enum Format
    {
        MPEG,
        AVI,
        WEBM,
        WMV2,
        MOV,
        MP4,
        WMV
    }

    /// <summary>
    /// How the output is encoded. Every value is text as ffmpeg takes it; an empty value leaves
    /// ffmpeg's default. Bit rates under 10000 are kbit/s (profile values such as 64 or 3000),
    /// larger ones bit/s. A Dimension with a zero side ("0x0") keeps the input's size.
    /// </summary>
    public class FormatSettings
    {
        public Format Format { get; set; }
        public string VideoCompressor { get; set; }
        public string FrameRate { get; set; }
        public string BitRate { get; set; }
        public string AudioCompressor { get; set; }
        public string AudioBitRate { get; set; }
        public string AudioFrequency { get; set; }
        public string AudioChannels { get; set; }
        /// <summary>Width x height, as "640x480".</summary>
        public string Dimension { get; set; }
    }

    /// <summary>
    /// One editing job handed to ffmpeg.
    /// </summary>
    public interface IEditingRequest
    {
    }
}
