/*
 * Works out a media file's playing time in seconds and keeps it in the shared Duration member. It
 * tries several sources in turn: a MediaInfo handle, a DirectShow probe through GetInfoValue, the
 * value already held in Duration, and MediaInfoServices. TryGetDuration is the entry point. It
 * picks a path from the format returned by CheckFormat and from the General playtime string, then
 * hands off to TryGetDurationFallback or ReadDurationFromName. Those helpers return a handled flag
 * by reference, which tells the caller whether to return their result or go on to its own final
 * store. Static flags such as MediaInfoOpened, AllowFallbackProbe, FatalFailure and
 * OverflowRetryEnabled decide which sources are tried, while IsMpeg2ChapterFound and
 * ReadMediaValue read the same MediaInfo data.
 */
using System;
using System.Text;
using System.Diagnostics;
using System.IO;
using System.Xml.XPath;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Security.Permissions;

using TestEngine.MediaInfoLib;

using ErrorReporter;
using MCore;

using File = System.IO.File;
using PathName = System.IO.Path;

namespace TestEngine
{
    public sealed partial class GlobalsMod
    {
        /// <summary>
        /// Returns the duration in seconds, if the media sample is a media file
        /// </summary>
        /// <param name="duration">Gets the duration, if the media sample is a media file</param>
        /// <param name="inputFile">File path to be checked for Duration</param>
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
        internal static bool TryGetDuration(
            ref double duration,
            string inputFile,
            ref string format)
        {
            // Both flags start false and only the helpers write them, through ref. A helper that
            // leaves its flag false lets control fall through to the store of Duration and the
            // true result at the end of the method. A false return does not always mean duration
            // is untouched: the fatal-failure path writes a value and still returns false.
            bool fallbackHandled = false;
            bool nameHandled = false;

            // An exception that no inner handler catches, including one thrown by CheckFormat,
            // reaches the outermost catch and yields false without being logged.
            try
            {
                // The format goes back to the caller's ref parameter before any duration lookup,
                // so the caller sees it even when the lookup fails.
                format = CheckFormat(inputFile);
                if (MediaInfoOpened)
                {
                    try
                    {
                        try
                        {
                            // Operator precedence groups this test as (Flac | DFrame) ||
                            // (dimensionm & extension .flac). The first two names match on their
                            // own, ignoring case. A dimensionm format enters only when the file's
                            // extension is .flac. For example, format "FLAC" with "a.mp3" enters
                            // this branch, but "DimensionM" with "a.mp3" goes on to the playtime
                            // checks.
                            if (string.Compare(
                                    format,
                                    "Flac",
                                    true,
                                    System.Globalization.CultureInfo.InvariantCulture) == 0
                                | string.Compare(
                                    format,
                                    "DFrame",
                                    true,
                                    System.Globalization.CultureInfo.InvariantCulture) == 0
                                || string.Compare(
                                    format.ToLower(System.Globalization.CultureInfo.InvariantCulture),
                                    "dimensionm",
                                    true,
                                    System.Globalization.CultureInfo.InvariantCulture) == 0
                                & Microsoft.VisualBasic.CompilerServices.Operators.CompareString(
                                    PathName.GetExtension(inputFile).ToLower(System.Globalization.CultureInfo.InvariantCulture),
                                    ".flac",
                                    false) == 0)
                            {
                                // For these formats the duration comes straight from the
                                // DirectShow probe, and the returned object is converted with
                                // Visual Basic conversion rules.
                                duration = Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(
                                    GetInfoValue(
                                        "DURATION",
                                        InfoKindSelector.DirectShow,
                                        VideoHeader,
                                        AudioFormat));
                                if (duration == 0d)
                                {
                                    // When FatalFailure is set, the DirectShow source duration is
                                    // copied into the ref parameter. The method still returns
                                    // false and does not store that value in Duration.
                                    if (FatalFailure && DirectShowSource != null)
                                    {
                                        duration = DirectShowSource.Duration;
                                        return false;
                                    }
                                    // A .DFRAME file gets one more try through the MediaInfo
                                    // reader, which passes no headers. Every other extension gives
                                    // up here with false.
                                    if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(
                                            PathName.GetExtension(inputFile).ToUpperInvariant(),
                                            ".DFRAME",
                                            false) == 0
                                        && MediaInfoOpened)
                                    {
                                        duration = Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(
                                            ReadMediaValue(
                                                "DURATION",
                                                InfoKindSelector.MediaInfo));
                                        if (duration == 0d)
                                        {
                                            return false;
                                        }
                                        Duration = duration;
                                        return true;
                                    }
                                    return false;
                                }
                                Duration = duration;
                                return true;
                            }

                            // The General stream playtime is read as a string. If it is empty or
                            // equals resource string 22136, the fallback helper runs. Any other
                            // value is parsed by ReadDurationFromName as milliseconds.
                            string playtime = MediaInfoHandle.Get(
                                TestEngine.MediaInfoLib.StreamKind.General,
                                0,
                                TestEngine.MediaInfoLib.Parameters.Playtime);
                            if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(playtime, string.Empty, false) == 0
                                | Microsoft.VisualBasic.CompilerServices.Operators.CompareString(
                                    playtime,
                                    StringResources.ResourceStrings.GetString(22136),
                                    false) == 0)
                            {
                                // TryGetDurationFallback leaves fallbackHandled false only when
                                // its probe returned a non-zero duration. That case skips this
                                // block and reaches the final store and true result at the end of
                                // the method.
                                bool fallbackResult = TryGetDurationFallback(ref duration, inputFile, ref format, ref fallbackHandled);
                                if (fallbackHandled)
                                {
                                    // A handled result is still turned into false when the
                                    // upper-cased extension matches resource string 22076 or 22148
                                    // and the duration is below one second, for example 0.6.
                                    if ((Microsoft.VisualBasic.CompilerServices.Operators.CompareString(
                                            PathName.GetExtension(inputFile).ToUpperInvariant(),
                                            StringResources.ResourceStrings.GetString(22076),
                                            false) == 0
                                        | Microsoft.VisualBasic.CompilerServices.Operators.CompareString(
                                            PathName.GetExtension(inputFile).ToUpperInvariant(),
                                            StringResources.ResourceStrings.GetString(22148),
                                            false) == 0)
                                        && duration < 1d)
                                    {
                                        return false;
                                    }
                                    return fallbackResult;
                                }
                            }
                            else
                            {
                                // playtime is passed by ref as the text to parse, and the helper
                                // may shorten it. The helper can also throw if the text is not a
                                // valid int, which sends control to the catch handlers below.
                                bool nameResult = ReadDurationFromName(ref duration, inputFile, ref playtime, ref nameHandled);
                                // Convert.ToInt32 rounds to the nearest integer, so 0.4 seconds
                                // becomes 0 and ReadMpegDuration is tried. A duration outside the
                                // int range throws OverflowException, which the handler below
                                // catches.
                                if (Convert.ToInt32(duration) <= 0)
                                {
                                    ReadMpegDuration(ref duration, inputFile, ref nameHandled, nameResult);
                                }
                                // ReadDurationFromName sets nameHandled true on every return, but
                                // ReadMpegDuration also receives the flag by reference. If the
                                // flag ends up false, control falls through to the final store and
                                // true result.
                                if (nameHandled)
                                {
                                    // Only resource string 22076 is checked on this path, with the
                                    // same sub-second cutoff used in the fallback branch.
                                    if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(
                                            PathName.GetExtension(inputFile).ToUpperInvariant(),
                                            StringResources.ResourceStrings.GetString(22076),
                                            false) == 0
                                        && duration < 1d)
                                    {
                                        return false;
                                    }
                                    return nameResult;
                                }
                            }
                        }
                        catch (OverflowException overflowEx)
                        {
                            // SetProjectError records the exception in the Visual Basic Err
                            // object, and each path out of this handler clears it again with
                            // ClearProjectError.
                            Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(overflowEx);
                            // A retry happens only when duration is still zero and
                            // OverflowRetryEnabled is set. When this test fails, the error is
                            // cleared and control goes on to the final store and true result.
                            if (duration == 0d & OverflowRetryEnabled)
                            {
                                if (AllowFallbackProbe)
                                {
                                    try
                                    {
                                        // This is the same DirectShow probe as in the format
                                        // branch, and a zero result counts as failure.
                                        duration = Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(
                                            GetInfoValue(
                                                "DURATION",
                                                InfoKindSelector.DirectShow,
                                                VideoHeader,
                                                AudioFormat));
                                        if (duration == 0d)
                                        {
                                            Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                                            return false;
                                        }
                                        Duration = duration;
                                        Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                                        return true;
                                    }
                                    catch (Exception probeEx)
                                    {
                                        Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(probeEx);
                                        // If the retry probe also throws, the log entry carries
                                        // the overflow exception's message and stack trace,
                                        // separated by a blank line.
                                        WriteIntoLog(
                                            System.Environment.NewLine +
                                            string.Format(
                                                System.Globalization.CultureInfo.InvariantCulture,
                                                "{0}{1}{2}{3}",
                                                overflowEx.Message,
                                                System.Environment.NewLine,
                                                System.Environment.NewLine,
                                                overflowEx.StackTrace) +
                                            System.Environment.NewLine);
                                        Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                                        return false;
                                    }
                                }
                                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                                return false;
                            }
                            Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                        }
                    }
                    catch (Exception ex)
                    {
                        Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                        if (AllowFallbackProbe)
                        {
                            try
                            {
                                duration = Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(
                                    GetInfoValue(
                                        "DURATION",
                                        InfoKindSelector.DirectShow,
                                        VideoHeader,
                                        AudioFormat));
                                if (duration == 0d)
                                {
                                    Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                                    return false;
                                }
                                Duration = duration;
                                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                                return true;
                            }
                            catch (Exception probeEx)
                            {
                                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(probeEx);
                                // The log entry holds the first exception, not the one from the
                                // failed probe.
                                WriteIntoLog(
                                    System.Environment.NewLine +
                                    string.Format(
                                        System.Globalization.CultureInfo.InvariantCulture,
                                        "{0}{1}{2}{3}",
                                        ex.Message,
                                        System.Environment.NewLine,
                                        System.Environment.NewLine,
                                        ex.StackTrace) +
                                    System.Environment.NewLine);
                                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                                return false;
                            }
                        }
                        Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                        return false;
                    }
                }
                else
                {
                    // Without an open MediaInfo handle, the duration comes from MediaInfoServices.
                    // A DSMediaException is swallowed and leaves duration at its incoming value.
                    try
                    {
                        try
                        {
                            duration = MediaInfoServices.Duration;
                        }
                        catch (DSMediaException mediaEx)
                        {
                            Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(mediaEx);
                            Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                        }

                        // A non-zero value skips this block and reaches the final store and true
                        // result.
                        if (duration == 0d)
                        {
                            // The MediaInfo reader is the only second source here. If it is not
                            // opened, a zero duration means failure.
                            if (MediaInfoOpened)
                            {
                                duration = Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(
                                    ReadMediaValue(
                                        "DURATION",
                                        InfoKindSelector.MediaInfo));
                                if (duration == 0d)
                                {
                                    return false;
                                }
                                Duration = duration;
                                return true;
                            }
                            return false;
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any other error in this branch is logged with its message and stack
                        // trace, and the method returns false.
                        Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                        WriteIntoLog(
                            System.Environment.NewLine +
                            string.Format(
                                System.Globalization.CultureInfo.InvariantCulture,
                                "{0}{1}{2}{3}",
                                ex.Message,
                                System.Environment.NewLine,
                                System.Environment.NewLine,
                                ex.StackTrace) +
                            System.Environment.NewLine);
                        Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                        return false;
                    }
                }
            }
            catch (Exception ex)
            {
                // This outermost handler clears the Err object and reports failure without
                // logging.
                Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                return false;
            }

            // This is the common success exit. It is reached, for example, when the fallback's
            // probe returned a non-zero value, or when MediaInfoServices gave a non-zero value.
            Duration = duration;
            return true;
        }

        /// <summary>
        /// Parses a millisecond count from format into seconds, checks the result against the
        /// DirectShow probe, and stores it in Duration. handled is set true on every return. An
        /// exception from the first int.Parse is not caught here and goes to the caller.
        /// </summary>
        private static bool ReadDurationFromName(
            ref double duration,
            string inputFile,
            ref string format,
            ref bool handled)
        {
            handled = false;
            // The text is cut at the first occurrence of resource string 9450, or failing that
            // 22292. The cut point is found ignoring case, and only the part before the marker is
            // kept.
            if (format.Contains(StringResources.ResourceStrings.GetString(9450)))
            {
                format = format.Substring(
                    0,
                    format.IndexOf(StringResources.ResourceStrings.GetString(9450),
                                   StringComparison.OrdinalIgnoreCase));
            }
            else if (format.Contains(StringResources.ResourceStrings.GetString(22292)))
            {
                format = format.Substring(
                    0,
                    format.IndexOf(StringResources.ResourceStrings.GetString(22292),
                                   StringComparison.OrdinalIgnoreCase));
            }

            // int.MaxValue has ten digits (2147483647), so any text of up to ten characters other
            // than "N/A" is parsed. "125000" becomes 125 seconds. "3000000000" throws
            // OverflowException and "abc" throws FormatException. The & operator evaluates both
            // tests.
            if (int.MaxValue.ToString(System.Globalization.CultureInfo.InvariantCulture).Length >= format.Length
                & !(Microsoft.VisualBasic.CompilerServices.Operators.CompareString(format, "N/A", false) == 0))
            {
                duration = int.Parse(format, System.Globalization.CultureInfo.InvariantCulture);
                duration = duration / 1000d;
                // For a .dimensionm file, a video stream playtime that exactly equals the probe
                // result is accepted at once. Any other outcome keeps the General value and
                // continues.
                if (string.Compare(
                        PathName.GetExtension(inputFile).ToLower(System.Globalization.CultureInfo.InvariantCulture),
                        ".dimensionm",
                        StringComparison.OrdinalIgnoreCase) == 0)
                {
                    if (AllowFallbackProbe)
                    {
                        try
                        {
                            double probedDuration = Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(
                                GetInfoValue(
                                    "DURATION",
                                    InfoKindSelector.DirectShow,
                                    VideoHeader,
                                    AudioFormat));

                            if (probedDuration != 0d)
                            {
                                string videoPlaytime = MediaInfoHandle.Get(
                                    TestEngine.MediaInfoLib.StreamKind.Video,
                                    0,
                                    TestEngine.MediaInfoLib.Parameters.Playtime);

                                // The video playtime is also in milliseconds. A parse failure here
                                // is swallowed by the catch below, leaving the General result in
                                // place.
                                double videoDuration = int.Parse(videoPlaytime, System.Globalization.CultureInfo.InvariantCulture);

                                videoDuration /= 1000d;

                                if (videoDuration == probedDuration)
                                {
                                    duration = videoDuration;
                                    Duration = duration;
                                    handled = true;
                                    return true;
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                            Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                        }
                    }
                }
            }
            else if (duration == 0d
                     | int.MaxValue.ToString(System.Globalization.CultureInfo.InvariantCulture).Length >= format.Length)
            {
                // When probing is allowed, the probe result replaces duration, and a zero result
                // is caught by the check below. Without probing there is no other source, so the
                // helper reports handled and false.
                if (AllowFallbackProbe)
                {
                    try
                    {
                        duration = Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(
                            GetInfoValue(
                                "DURATION",
                                InfoKindSelector.DirectShow,
                                VideoHeader,
                                AudioFormat));
                    }
                    catch (Exception ex)
                    {
                        Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                        WriteIntoLog(
                            System.Environment.NewLine +
                            string.Format(
                                System.Globalization.CultureInfo.InvariantCulture,
                                "{0}{1}{2}{3}",
                                ex.Message,
                                System.Environment.NewLine,
                                System.Environment.NewLine,
                                ex.StackTrace) +
                            System.Environment.NewLine);
                        handled = true;
                        Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                        return false;
                    }
                }
                else
                {
                    handled = true;
                    return false;
                }
            }

            // A zero duration from any earlier step ends with handled and false.
            if (duration == 0d)
            {
                handled = true;
                return false;
            }

            // Files whose MediaInfo extension name is ".flac" skip this cross-check. For all
            // others the probe is read again, and its failures are swallowed.
            if (AllowFallbackProbe
                && Microsoft.VisualBasic.CompilerServices.Operators.CompareString(
                    MediaInfoHandle.Get(
                        TestEngine.MediaInfoLib.StreamKind.General,
                        0,
                        TestEngine.MediaInfoLib.Parameters.FileExtension,
                        TestEngine.MediaInfoLib.InfoKind.Text,
                        TestEngine.MediaInfoLib.InfoKind.Name),
                    ".flac",
                    false) != 0)
            {
                try
                {
                    double probedDuration = Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(
                        GetInfoValue(
                            "DURATION",
                            InfoKindSelector.DirectShow,
                            VideoHeader,
                            AudioFormat));
                    // Only a parsed value larger than the probe by more than 2000 is replaced. For
                    // example, parsed 2500 and probed 100 differ by 2400, so 100 is used. Parsed
                    // 100 and probed 2500 give a negative difference, so 100 is kept.
                    if ((duration - probedDuration) > 2000d)
                    {
                        duration = probedDuration;
                    }
                }
                catch (Exception ex)
                {
                    Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                    Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                }
            }

            // Every value reaching this point is non-zero. It is stored in the shared Duration
            // before success is reported.
            Duration = duration;
            handled = true;
            return true;
        }

        /// <summary>
        /// Returns true when the extension is .wav, .aif, .amr, .vob or .gif, compared ignoring
        /// case, so "clip.WAV" matches. The object argument is first converted to a string with
        /// Visual Basic rules. The non-short-circuit | runs all five comparisons.
        /// </summary>
        private static bool IsKnownExtension(object inputFile)
        {
            if (string.Compare(
                    PathName.GetExtension(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(inputFile)),
                    ".wav",
                    StringComparison.OrdinalIgnoreCase) == 0
                | string.Compare(
                    PathName.GetExtension(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(inputFile)),
                    ".aif",
                    StringComparison.OrdinalIgnoreCase) == 0
                | string.Compare(
                    PathName.GetExtension(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(inputFile)),
                    ".amr",
                    StringComparison.OrdinalIgnoreCase) == 0
                | string.Compare(
                    PathName.GetExtension(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(inputFile)),
                    ".vob",
                    StringComparison.OrdinalIgnoreCase) == 0
                | string.Compare(
                    PathName.GetExtension(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(inputFile)),
                    ".gif",
                    StringComparison.OrdinalIgnoreCase) == 0)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Runs when the General playtime is empty or equals resource string 22136. handled stays
        /// false only when the probe gives a non-zero duration. In that case Duration is stored and
        /// false returned, and TryGetDuration then finishes with true.
        /// </summary>
        private static bool TryGetDurationFallback(
            ref double duration,
            string inputFile,
            ref string format,
            ref bool handled)
        {
            handled = false;
            if (AllowFallbackProbe)
            {
                try
                {
                    duration = Microsoft.VisualBasic.CompilerServices.Conversions.ToDouble(
                        GetInfoValue(
                            "DURATION",
                            InfoKindSelector.DirectShow,
                            VideoHeader,
                            AudioFormat));
                    if (duration == 0d)
                    {
                        // When FatalFailure is set, a non-zero DirectShowSource duration is placed
                        // in duration but reported as false.
                        if (FatalFailure)
                        {
                            duration = DirectShowSource.Duration;
                            if (duration != 0d)
                            {
                                handled = true;
                                return false;
                            }
                        }

                        handled = true;
                        // With duration still zero, the result depends only on the file extension.
                        // For example, a .wav file returns true with a zero duration.
                        return IsKnownExtension(inputFile);
                    }
                }
                catch (Exception ex)
                {
                    // A probe exception is logged with its message and stack trace, and the helper
                    // reports handled and false.
                    Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                    WriteIntoLog(
                        System.Environment.NewLine +
                        string.Format(
                            System.Globalization.CultureInfo.InvariantCulture,
                            "{0}{1}{2}{3}",
                            ex.Message,
                            System.Environment.NewLine,
                            System.Environment.NewLine,
                            ex.StackTrace) +
                        System.Environment.NewLine);
                    handled = true;
                    Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                    return false;
                }
            }
            else
            {
                // Without probing, a known extension counts as success and duration is left
                // unchanged.
                if (IsKnownExtension(inputFile))
                {
                    handled = true;
                    return true;
                }
                // A format of exactly "N/A" reuses the non-zero value already held in the shared
                // Duration, copying it into the ref parameter.
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(format, "N/A", false) == 0
                    && Duration != 0d)
                {
                    duration = Duration;
                    handled = true;
                    return true;
                }

                handled = true;
                return false;
            }

            // This line is reached only after a non-zero probe result.
            Duration = duration;
            return false;
        }

        /// <summary>
        /// Returns true when MediaInfo reports any chapter, or more than two streams in total
        /// across video, audio, text, image and menu. Each non-empty count is parsed with
        /// int.Parse, so a non-numeric value throws. The checked sums throw OverflowException on
        /// overflow.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand)]
        public static bool IsMpeg2ChapterFound()
        {
            int chapterCount = 0;
            int streamTotal = 0;

            string videoCount = MediaInfoHandle.Get(
                TestEngine.MediaInfoLib.StreamKind.General,
                0,
                TestEngine.MediaInfoLib.Parameters.VideoCount);
            string audioCount = MediaInfoHandle.Get(
                TestEngine.MediaInfoLib.StreamKind.General,
                0,
                TestEngine.MediaInfoLib.Parameters.AudioCount);
            string textCount = MediaInfoHandle.Get(
                TestEngine.MediaInfoLib.StreamKind.General,
                0,
                TestEngine.MediaInfoLib.Parameters.TextCount);
            string chaptersCount = MediaInfoHandle.Get(
                TestEngine.MediaInfoLib.StreamKind.General,
                0,
                TestEngine.MediaInfoLib.Parameters.ChaptersCount);
            string imageCount = MediaInfoHandle.Get(
                TestEngine.MediaInfoLib.StreamKind.General,
                0,
                TestEngine.MediaInfoLib.Parameters.ImageCount);
            string menuCount = MediaInfoHandle.Get(
                TestEngine.MediaInfoLib.StreamKind.General,
                0,
                TestEngine.MediaInfoLib.Parameters.MenuCount);

            // Any non-zero chapter count returns true before the other counts are parsed.
            if (!string.IsNullOrEmpty(chaptersCount))
            {
                chapterCount = int.Parse(chaptersCount, System.Globalization.CultureInfo.InvariantCulture);
                if (chapterCount != 0)
                {
                    streamTotal = checked(streamTotal + chapterCount);
                }

                if (chapterCount != 0)
                {
                    return true;
                }
            }

            // Empty counts are skipped and add nothing to the total.
            if (!string.IsNullOrEmpty(videoCount))
            {
                int videoStreams = int.Parse(videoCount, System.Globalization.CultureInfo.InvariantCulture);
                if (videoStreams != 0)
                {
                    streamTotal = checked(streamTotal + videoStreams);
                }
            }

            if (!string.IsNullOrEmpty(audioCount))
            {
                int audioStreams = int.Parse(audioCount, System.Globalization.CultureInfo.InvariantCulture);
                if (audioStreams != 0)
                {
                    streamTotal = checked(streamTotal + audioStreams);
                }
            }

            if (!string.IsNullOrEmpty(textCount))
            {
                int textStreams = int.Parse(textCount, System.Globalization.CultureInfo.InvariantCulture);
                if (textStreams != 0)
                {
                    streamTotal = checked(streamTotal + textStreams);
                }
            }

            if (!string.IsNullOrEmpty(imageCount))
            {
                int imageStreams = int.Parse(imageCount, System.Globalization.CultureInfo.InvariantCulture);
                if (imageStreams != 0)
                {
                    streamTotal = checked(streamTotal + imageStreams);
                }
            }

            if (!string.IsNullOrEmpty(menuCount))
            {
                int menuStreams = int.Parse(menuCount, System.Globalization.CultureInfo.InvariantCulture);
                if (menuStreams != 0)
                {
                    streamTotal = checked(streamTotal + menuStreams);
                }
            }

            // For example, one video and one audio stream give a total of 2, so the result is
            // false. One video and two audio streams give 3, so the result is true.
            if (chapterCount == 0 & streamTotal <= 2)
            {
                return false;
            }

            return true;
        }

        [SecurityPermission(SecurityAction.LinkDemand)]
        internal static object ReadMediaValue(string key, InfoKindSelector selector)
        {
            // The initial object is replaced on both branches. GetObjectValue returns a boxed copy
            // for a boxed value type and the same reference otherwise.
            object value = RuntimeHelpers.GetObjectValue(new object());

            if (selector == InfoKindSelector.MediaInfo)
            {
                value = RuntimeHelpers.GetObjectValue(GetInfoValue(key, selector, null, null));
            }
            else
            {
                value = RuntimeHelpers.GetObjectValue(GetInfoValue(key, selector, VideoHeader, AudioFormat));
            }

            return value;
        }
    }
}
