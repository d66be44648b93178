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

    public class FormatSettings
    {
        public Format Format { get; set; }
    }

    /// <summary>
    /// One editing job handed to ffmpeg.
    /// </summary>
    public interface IEditingRequest
    {
    }
}
