/*
 * Runs the ffmpeg program (found on the PATH) for one cut at a time. The cut's progress comes
 * from ffmpeg's own progress report (-progress pipe:1): each out_time against the cut's
 * duration gives a ProgressEvent percentage, and the end of the report gives 100.
 */
namespace FFMPEGWrapper
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Globalization;
    using System.Linq;
    using System.Text;

    public class ProgressEventArgs : EventArgs
    {
        public ProgressEventArgs(int percent)
        {
            Percent = percent;
        }

        /// <summary>0 to 100.</summary>
        public int Percent { get; }
    }

    public class FfmpegHelper : IDisposable
    {
        // Codec names that callers give by their container's name: 0x55 is MP3's wave format tag.
        private static readonly Dictionary<string, string> CodecAliases = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "netvideo", "mpeg4" },
            { "0x55", "libmp3lame" },
        };

        private static readonly Dictionary<Format, string> Muxers = new Dictionary<Format, string>
        {
            // MPEG output carries H.264 and AAC, which only the transport stream holds.
            { Format.MPEG, "mpegts" },
            { Format.AVI, "avi" },
            { Format.WEBM, "webm" },
            { Format.WMV2, "asf" },
            { Format.WMV, "asf" },
            { Format.MOV, "mov" },
            { Format.MP4, "mp4" },
        };

        private readonly object m_Lock = new object();
        private Process m_Process;
        private bool m_Interrupted;

        public event EventHandler<ProgressEventArgs> ProgressEvent;

        /// <summary>
        /// Runs the cut and returns once ffmpeg has ended: true when it wrote the output without
        /// an error, false when it failed, could not start or was interrupted.
        /// </summary>
        public bool StartCut(ICutRequest request)
        {
            var info = new ProcessStartInfo("ffmpeg", BuildArguments(request))
            {
                UseShellExecute = false,
                CreateNoWindow = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true,
            };
            double total = ToSeconds(request.Duration);
            int last = -1;

            lock (m_Lock)
            {
                m_Interrupted = false;
                m_Process = new Process { StartInfo = info };
                try
                {
                    m_Process.Start();
                }
                catch (Exception)
                {
                    m_Process.Dispose();
                    m_Process = null;
                    return false;
                }
                // Its error output is read and dropped, so a full pipe never stops it.
                m_Process.BeginErrorReadLine();
            }

            string line;
            while ((line = m_Process.StandardOutput.ReadLine()) != null)
            {
                int percent = last;
                if (line.StartsWith("out_time_us=", StringComparison.Ordinal) && total > 0 &&
                    long.TryParse(line.Substring(12), NumberStyles.Integer, CultureInfo.InvariantCulture, out long us))
                    percent = (int)Math.Max(0, Math.Min(100, us / 1e6 / total * 100));
                else if (line == "progress=end")
                    percent = 100;

                if (percent != last)
                {
                    last = percent;
                    ProgressEvent?.Invoke(this, new ProgressEventArgs(percent));
                }
            }

            lock (m_Lock)
            {
                m_Process.WaitForExit();
                bool ok = !m_Interrupted && m_Process.ExitCode == 0;
                m_Process.Dispose();
                m_Process = null;
                return ok;
            }
        }

        /// <summary>Stops the running ffmpeg, so that its StartCut returns false.</summary>
        public void InterruptOperation()
        {
            lock (m_Lock)
            {
                if (m_Process == null)
                    return;
                m_Interrupted = true;
                try
                {
                    m_Process.Kill();
                }
                catch (InvalidOperationException)
                {
                    // it had ended already
                }
            }
        }

        /// <summary>Stops a running cut. The helper holds nothing between cuts, so it stays usable.</summary>
        public void Dispose()
        {
            InterruptOperation();
        }

        private static string BuildArguments(ICutRequest request)
        {
            var s = request.OutputSettings ?? new FormatSettings();
            var args = new StringBuilder("-hide_banner -nostdin -y -loglevel error -nostats -progress pipe:1");
            Add(args, "-ss", request.StartTime);
            Add(args, "-i", Quote(request.InputFile));
            Add(args, "-t", request.Duration);
            Add(args, "-c:v", Codec(s.VideoCompressor));
            Add(args, "-r", s.FrameRate);
            Add(args, "-b:v", BitRate(s.BitRate));
            if (!string.IsNullOrEmpty(s.Dimension) && !s.Dimension.Split('x', 'X').Contains("0"))
                Add(args, "-s", s.Dimension);
            Add(args, "-c:a", Codec(s.AudioCompressor));
            Add(args, "-b:a", BitRate(s.AudioBitRate));
            Add(args, "-ar", s.AudioFrequency);
            Add(args, "-ac", s.AudioChannels);
            Add(args, "-f", Muxers[s.Format]);
            args.Append(' ').Append(Quote(request.OutputFile));
            return args.ToString();
        }

        private static void Add(StringBuilder args, string option, string value)
        {
            if (!string.IsNullOrEmpty(value))
                args.Append(' ').Append(option).Append(' ').Append(value);
        }

        // Callers join paths with "\"; where the system's separator is "/", ffmpeg gets that one.
        private static string Quote(string path) =>
            "\"" + (System.IO.Path.DirectorySeparatorChar == '/' ? path?.Replace('\\', '/') : path) + "\"";

        private static string Codec(string name) =>
            name != null && CodecAliases.TryGetValue(name, out string alias) ? alias : name;

        private static string BitRate(string value)
        {
            if (!double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out double rate))
                return value;
            return (rate < 10000 ? rate * 1000 : rate).ToString("0", CultureInfo.InvariantCulture);
        }

        /// <summary>Seconds in a time as ffmpeg reads it, 0 when it is none.</summary>
        private static double ToSeconds(string time)
        {
            if (string.IsNullOrEmpty(time))
                return 0;
            if (double.TryParse(time, NumberStyles.Float, CultureInfo.InvariantCulture, out double seconds))
                return seconds;
            return TimeSpan.TryParse(time, CultureInfo.InvariantCulture, out TimeSpan span) ? span.TotalSeconds : 0;
        }
    }
}
