/*
 * A cut: the part of one input file, from StartTime for Duration, written to OutputFile in the
 * format that OutputSettings describes. Times are as ffmpeg reads them: seconds ("0", "1.5") or
 * [hh:]mm:ss[.fraction] ("00:08:00", "00:00:01.5000000").
 */
namespace FFMPEGWrapper
{
    public interface ICutRequest : IEditingRequest
    {
        string InputFile { get; set; }
        string StartTime { get; set; }
        string Duration { get; set; }
        string OutputFile { get; set; }
        FormatSettings OutputSettings { get; set; }
    }

    public class CutRequest : ICutRequest
    {
        public string InputFile { get; set; }
        public string StartTime { get; set; }
        public string Duration { get; set; }
        public string OutputFile { get; set; }
        public FormatSettings OutputSettings { get; set; }
    }

    /// <summary>
    /// Options of a clip that the cut dialog carries along with its job.
    /// </summary>
    public class ClipOptions
    {
    }
}
