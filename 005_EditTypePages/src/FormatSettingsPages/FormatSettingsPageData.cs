/*
 * Holds what the format settings page collects: output path, profile, FFmpeg format settings,
 * extra arguments, and the video width, height, bitrate, frame rate and preset.
 */
namespace FormatSettingsPages
{
    using FFMPEGWrapper;

    internal class FormatSettingsPageData : ObraNor.Templates.Wizard.IPageData
    {
        public string OutputPath { get; set; }
        public string ProfileName { get; set; }
        public FormatSettings Settings { get; set; }
        public string ExtraArguments { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public int Bitrate { get; set; }
        public int FrameRate { get; set; }
        public string Preset { get; set; }
    }
}
