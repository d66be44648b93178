/*
 * Reads single media properties by key from one of two sources: the DirectShow header structures
 * plus MediaInfoServices, or the MediaInfoHandle text API. GetInfoValue compares the key against
 * strings fetched through Res and returns a boxed value whose type depends on both key and source.
 * Failures are logged through LogException and become null or zero. IsLengthConsistent
 * cross-checks a length against frame count and frame rate (mode 1) or against the DirectShow
 * source duration (mode 0), and calls back into GetInfoValue for a fallback frame rate.
 * CheckFormat prefers the MediaInfo general format and falls back to DetectFileType, and every
 * MediaInfo read here targets stream index 0.
 */
using System;
using System.Globalization;
using System.Security.Permissions;
using DirectShowLib;
using MCore;

namespace TestEngine
{
    public sealed partial class GlobalsMod
    {
        #region "Methods"

        /// <summary>
        /// Looks up a string by integer id. Every key, log format and label in this file comes
        /// through here, so if two key ids yield the same text, the earlier branch in
        /// GetInfoValue's if chain wins.
        /// </summary>
        static string Res(int id)
        {
            return StringResources.ResourceStrings.GetString(id);
        }

        /// <summary>
        /// Builds one log entry with the resource 3220 separator before and after it. The format
        /// resource at formatId receives four arguments in this order: exception message,
        /// separator, separator, stack trace.
        /// </summary>
        static void LogException(Exception ex, int formatId)
        {
            string separator = Res(3220);
            WriteIntoLog(separator + string.Format(CultureInfo.InvariantCulture, Res(formatId), ex.Message, separator, separator, ex.StackTrace) + separator);
        }

        /// <summary>
        /// returns a single media property, read either through DirectShow or through MediaInfo
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand)]
        internal static object GetInfoValue(string key, InfoKindSelector selector, VideoInfoHeader videoHeader, WaveFormatEx audioFormat)
        {
            // These locals start at zero and result starts at null. A MediaInfo branch that skips
            // its parse returns zero of its own type (aspect ratio, duration, channels), while a
            // branch that leaves the switch through break without assigning result returns null.
            // An unmatched key or selector also yields null.
            decimal aspectRatio = 0m;
            double duration = 0d;
            short channels = 0;
            int frameRate = 0;
            int sampleRate = 0;
            int width = 0;
            int height = 0;
            object result = null;
            try
            {
                // The same key can produce different types per source. Key 22522 gives a double
                // from DirectShow but a decimal from MediaInfo, and key 22602 gives a label string
                // from DirectShow but a short from MediaInfo, so an unboxing cast written for one
                // source fails for the other.
                switch (selector)
                {
                    case InfoKindSelector.DirectShow:
                        if (key == Res(22522))
                        {
                            // A zero width or height leaves result null instead of dividing. For
                            // example, 1920 by 1080 gives about 1.778.
                            if (videoHeader.BmiHeader.Width != 0 && videoHeader.BmiHeader.Height != 0)
                            {
                                result = (double)videoHeader.BmiHeader.Width / (double)videoHeader.BmiHeader.Height;
                            }
                        }
                        else if (key == Res(22116))
                        {
                            // A DSMediaException is mapped to -1 and then clamped below, so a
                            // failure or any non-positive duration is reported as 0.
                            try
                            {
                                duration = MediaInfoServices.Duration;
                            }
                            catch (DSMediaException)
                            {
                                duration = -1d;
                            }
                            if (duration <= 0d)
                            {
                                duration = 0d;
                            }
                            result = duration;
                        }
                        else if (key == Res(22538))
                        {
                            // A DSMediaException here reports a frame rate of 0 rather than null.
                            try
                            {
                                frameRate = MediaInfoServices.FrameRate;
                            }
                            catch (DSMediaException)
                            {
                                frameRate = 0;
                            }
                            result = frameRate;
                        }
                        else if (key == Res(22548))
                        {
                            // Width and height are returned straight from the bitmap header with
                            // no zero check, unlike the ratio branch above.
                            width = videoHeader.BmiHeader.Width;
                            result = width;
                        }
                        else if (key == Res(22562))
                        {
                            height = videoHeader.BmiHeader.Height;
                            result = height;
                        }
                        else if (key == Res(22578))
                        {
                            // Converts hertz to rounded kilohertz: 44100 gives 44.1, which rounds
                            // to 44, and 48000 gives 48. The checked cast throws on overflow, and
                            // the outer catch turns that into a logged null.
                            sampleRate = checked((int)Math.Round(audioFormat.nSamplesPerSec / 1000d));
                            result = sampleRate;
                        }
                        else if (key == Res(22602))
                        {
                            string channelsText;
                            // Exactly one and exactly two channels get their own resource labels.
                            // Zero, three or more channels all share the third label.
                            channels = audioFormat.nChannels;
                            if (channels == 1)
                            {
                                channelsText = Res(22620);
                            }
                            else if (channels == 2)
                            {
                                channelsText = Res(22632);
                            }
                            else
                            {
                                channelsText = Res(22648);
                            }
                            result = channelsText;
                        }
                        else if (key == Res(22662))
                        {
                            int streamCount = MediaInfoServices.StreamCount;
                            result = streamCount;
                        }
                        break;

                    case InfoKindSelector.MediaInfo:
                        if (key == Res(22522))
                        {
                            // The ratio text is parsed as an invariant-culture decimal only if it
                            // is no longer than decimal.MaxValue printed (29 characters).
                            // Otherwise, or when the text is empty, the result stays 0m.
                            string ratioText = GetAspectRatio();
                            if (!string.IsNullOrEmpty(ratioText))
                            {
                                if (decimal.MaxValue.ToString(CultureInfo.InvariantCulture).Length >= ratioText.Length)
                                {
                                    aspectRatio = decimal.Parse(ratioText, CultureInfo.InvariantCulture);
                                }
                            }
                            result = aspectRatio;
                        }
                        else if (key == Res(22116))
                        {
                            // Reads the general stream's playtime as text. The parsed integer is
                            // divided by 1000 below, so "125400" becomes 125.4.
                            string playtime = MediaInfoHandle.Get(MediaInfoLib.StreamKind.General, 0, MediaInfoLib.Parameters.Playtime, MediaInfoLib.InfoKind.Text, MediaInfoLib.InfoKind.Name);
                            if (!string.IsNullOrEmpty(playtime))
                            {
                                // Everything from the first occurrence of resource 9450 onward is
                                // cut off so that the remainder can be parsed as an integer. Text
                                // longer than the ten characters of int.MaxValue is skipped,
                                // leaving duration at 0.
                                string suffix = Res(9450);
                                if (playtime.Contains(suffix))
                                {
                                    playtime = playtime.Substring(0, playtime.IndexOf(suffix, StringComparison.OrdinalIgnoreCase));
                                }
                                if (int.MaxValue.ToString(CultureInfo.InvariantCulture).Length >= playtime.Length)
                                {
                                    duration = int.Parse(playtime, CultureInfo.InvariantCulture);
                                    duration /= 1000d;
                                    // The seconds are rounded (125.4 to 125) and passed to the
                                    // mode-1 check in IsLengthConsistent.
                                    IsLengthConsistent(checked((int)Math.Round(duration)), 1);
                                }
                            }
                            result = duration;
                        }
                        else if (key == Res(22538))
                        {
                            try
                            {
                                // The FrameRate text is preferred. When it is empty, the rate is
                                // derived from the frame count and the Duration property instead,
                                // and an empty frame count leaves the switch with result null.
                                string frameRateText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.FrameRate);
                                if (string.IsNullOrEmpty(frameRateText))
                                {
                                    string frameCountText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.FrameCount);
                                    if (string.IsNullOrEmpty(frameCountText))
                                    {
                                        break;
                                    }
                                    try
                                    {
                                        int frameCount = int.Parse(frameCountText, CultureInfo.InvariantCulture);
                                        // For example, 3000 frames over a Duration of 120 gives
                                        // 25. Any parse or overflow failure is logged under format
                                        // 22688 and yields null.
                                        frameRate = checked((int)Math.Round(frameCount / Duration));
                                    }
                                    catch (Exception ex)
                                    {
                                        LogException(ex, 22688);
                                        break;
                                    }
                                }
                                else
                                {
                                    // Convert.ToInt32 on a decimal rounds half to even: 29.97
                                    // becomes 30, 23.976 becomes 24, and 24.5 becomes 24.
                                    frameRate = Convert.ToInt32(decimal.Parse(frameRateText, CultureInfo.InvariantCulture));
                                }
                            }
                            catch (Exception ex)
                            {
                                // When reading or parsing the FrameRate text throws, the
                                // frame-count fallback is tried here. Both the first failure and
                                // any fallback failure are logged with format 22160.
                                LogException(ex, 22160);
                                try
                                {
                                    string frameCountText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.FrameCount);
                                    if (string.IsNullOrEmpty(frameCountText))
                                    {
                                        break;
                                    }
                                    int frameCount = int.Parse(frameCountText, CultureInfo.InvariantCulture);
                                    frameRate = checked((int)Math.Round(frameCount / Duration));
                                }
                                catch (Exception innerEx)
                                {
                                    LogException(innerEx, 22160);
                                    break;
                                }
                            }
                            result = frameRate;
                        }
                        else if (key == Res(22548))
                        {
                            try
                            {
                                // Empty width text leaves result null. A parse failure is logged
                                // and also yields null. The height branch below follows the same
                                // pattern.
                                string widthText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.Width, MediaInfoLib.InfoKind.Text);
                                if (string.IsNullOrEmpty(widthText))
                                {
                                    break;
                                }
                                width = int.Parse(widthText, CultureInfo.InvariantCulture);
                            }
                            catch (Exception ex)
                            {
                                LogException(ex, 22160);
                                break;
                            }
                            result = width;
                        }
                        else if (key == Res(22562))
                        {
                            try
                            {
                                string heightText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.Height, MediaInfoLib.InfoKind.Text);
                                if (string.IsNullOrEmpty(heightText))
                                {
                                    break;
                                }
                                height = int.Parse(heightText, CultureInfo.InvariantCulture);
                            }
                            catch (Exception ex)
                            {
                                LogException(ex, 22160);
                                break;
                            }
                            result = height;
                        }
                        else if (key == Res(22578))
                        {
                            try
                            {
                                // Parses the sampling rate in hertz and rounds it to kilohertz, so
                                // 48000 becomes 48.
                                string sampleRateText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.SamplingRate);
                                if (string.IsNullOrEmpty(sampleRateText))
                                {
                                    break;
                                }
                                sampleRate = int.Parse(sampleRateText, CultureInfo.InvariantCulture);
                                sampleRate = checked((int)Math.Round(sampleRate / 1000d));
                            }
                            catch (Exception ex)
                            {
                                // The fallback derives the rate from the sample count: 5292000
                                // samples over a Duration of 120 gives 44.1, which rounds to 44. A
                                // zero rate returns null at once.
                                LogException(ex, 22160);
                                try
                                {
                                    string samplingCountText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.SamplingCount);
                                    if (string.IsNullOrEmpty(samplingCountText))
                                    {
                                        break;
                                    }
                                    int samplingCount = int.Parse(samplingCountText, CultureInfo.InvariantCulture);
                                    sampleRate = checked((int)Math.Round(samplingCount / Duration / 1000d));
                                    if (sampleRate == 0)
                                    {
                                        return null;
                                    }
                                }
                                catch (Exception innerEx)
                                {
                                    LogException(innerEx, 22160);
                                    break;
                                }
                            }
                            result = sampleRate;
                        }
                        else if (key == Res(22808))
                        {
                            try
                            {
                                // Runs only when at least one audio stream exists. It tries
                                // Bitrate, then BitrateNominal, and parses the integer without
                                // scaling. Any exception is swallowed without logging and leaves
                                // result null.
                                if (MediaInfoHandle.CountGet(MediaInfoLib.StreamKind.Audio) > 0)
                                {
                                    string bitrateText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.Bitrate);
                                    if (string.IsNullOrEmpty(bitrateText))
                                    {
                                        bitrateText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.BitrateNominal);
                                    }
                                    if (!string.IsNullOrEmpty(bitrateText))
                                    {
                                        result = int.Parse(bitrateText, CultureInfo.InvariantCulture);
                                    }
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                        else if (key == Res(22602))
                        {
                            try
                            {
                                // Empty channel text returns a count of 0. A parse failure, or a
                                // value outside the short range under the checked cast, leaves the
                                // switch with null.
                                string channelsText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.Channels);
                                if (!string.IsNullOrEmpty(channelsText))
                                {
                                    channels = checked((short)int.Parse(channelsText, CultureInfo.InvariantCulture));
                                }
                            }
                            catch (Exception)
                            {
                                break;
                            }
                            result = channels;
                        }
                        else if (key == Res(17810))
                        {
                            // Returns the first video stream's Codec text, falling back to CodecId
                            // when it is empty. No video stream leaves result null, and the audio
                            // branch below mirrors this.
                            if (MediaInfoHandle.CountGet(MediaInfoLib.StreamKind.Video) > 0)
                            {
                                result = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.Codec);
                                if (string.IsNullOrEmpty(result.ToString()))
                                {
                                    result = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.CodecId);
                                }
                            }
                        }
                        else if (key == Res(17244))
                        {
                            if (MediaInfoHandle.CountGet(MediaInfoLib.StreamKind.Audio) > 0)
                            {
                                result = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec);
                                if (string.IsNullOrEmpty(result.ToString()))
                                {
                                    result = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.CodecId);
                                }
                            }
                        }
                        else if (key == Res(22828))
                        {
                            try
                            {
                                // Mirrors the audio bitrate branch for the first video stream,
                                // including silently swallowed exceptions.
                                if (MediaInfoHandle.CountGet(MediaInfoLib.StreamKind.Video) > 0)
                                {
                                    string bitrateText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.Bitrate);
                                    if (string.IsNullOrEmpty(bitrateText))
                                    {
                                        bitrateText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.BitrateNominal);
                                    }
                                    if (!string.IsNullOrEmpty(bitrateText))
                                    {
                                        result = int.Parse(bitrateText, CultureInfo.InvariantCulture);
                                    }
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                        break;
                }
                return result;
            }
            catch (Exception ex)
            {
                // Catches anything not handled inside a branch, such as checked-cast overflow on
                // the DirectShow path. It logs with format 22160 and returns null.
                LogException(ex, 22160);
                return null;
            }
        }

        /// <summary>
        /// checks whether the given length agrees with the stream data
        /// </summary>
        static bool IsLengthConsistent(int length, int mode)
        {
            // The mode selects which check runs. Any mode other than 0 or 1 returns false.
            switch (mode)
            {
                case 0:
                    // The comparison runs only while FatalFailure is set. A zero source duration
                    // also gives false. For example, a source duration of 119.6 rounds to 120, and
                    // a length of 120400 gives 120.4, which also rounds to 120, so the result is
                    // true.
                    if (FatalFailure)
                    {
                        double sourceDuration = DirectShowSource.Duration;
                        if (sourceDuration == 0d)
                        {
                            return false;
                        }
                        if (checked((int)Math.Round(sourceDuration) == (int)Math.Round(length / 1000d)))
                        {
                            return true;
                        }
                    }
                    else
                    {
                        return false;
                    }
                    return false;

                case 1:
                    {
                        int maxLength = int.MaxValue.ToString(CultureInfo.InvariantCulture).Length;
                        // Spaces are trimmed from the frame count text. An empty count returns
                        // false before the frame rate is read.
                        string frameCountText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.FrameCount).Trim(' ');
                        if (frameCountText == string.Empty)
                        {
                            return false;
                        }
                        string frameRateText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.FrameRate).Trim(' ');
                        double frameRate;
                        if (frameRateText == string.Empty)
                        {
                            if (AllowFallbackProbe && VideoHeader != null)
                            {
                                frameRate = Convert.ToDouble(GetInfoValue(Res(22538), InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
                                if (frameRate == 0d)
                                {
                                    return false;
                                }
                            }
                            else
                            {
                                return false;
                            }
                        }
                        else if (maxLength >= frameRateText.Length)
                        {
                            frameRate = Convert.ToDouble(decimal.Parse(frameRateText, CultureInfo.InvariantCulture));
                        }
                        else
                        {
                            return false;
                        }

                        int frameCount;
                        if (maxLength >= frameCountText.Length)
                        {
                            frameCount = int.Parse(frameCountText, CultureInfo.InvariantCulture);
                        }
                        else
                        {
                            return false;
                        }
                        // Compares whole seconds from length/1000 with frameCount/frameRate and
                        // accepts a difference of up to 50. For example, 3600000 gives 3600, and
                        // 90000 frames at 25 gives 3600, so the difference is 0 and the result is
                        // true. With 91500 frames, 3660 differs by 60, so the result is false.
                        return !(Math.Abs(Math.Floor(length / 1000d) - Math.Floor(frameCount / frameRate)) > 50d);
                    }

                default:
                    return false;
            }
        }

        /// <summary>
        /// When MediaInfo is open, its general format is used, and DetectFileType is tried only if
        /// that format is empty. Otherwise DetectFileType runs directly. In every path, format is
        /// returned as it stands after the call, whether detection reported success or not.
        /// LinkDemand checks only the immediate caller for unmanaged-code permission.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
        public static string CheckFormat(string fileName)
        {
            string format = string.Empty;
            if (MediaInfoOpened)
            {
                format = CheckFormatFromMediaInfo();
                // An ordinal comparison with the empty string equals zero only when format is
                // exactly empty.
                if (string.Compare(format, string.Empty, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    if (DetectFileType(fileName, ref format))
                    {
                        return format;
                    }
                }
            }
            else if (DetectFileType(fileName, ref format))
            {
                return format;
            }
            return format;
        }

        [SecurityPermission(SecurityAction.LinkDemand)]
        public static string CheckFormatFromMediaInfo()
        {
            // Returns the raw Format text of the general stream at index 0, unparsed.
            return MediaInfoHandle.Get(MediaInfoLib.StreamKind.General, 0, MediaInfoLib.Parameters.Format);
        }

        /// <summary>
        /// Passes the parameter name straight to MediaInfoHandle, always for stream index 0 of the
        /// given kind.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand)]
        public static string GetInfoFromMediaInfo(MediaInfoLib.StreamKind stream, string parameter)
        {
            return MediaInfoHandle.Get(stream, 0, parameter);
        }

        #endregion "Methods"
    }
}
