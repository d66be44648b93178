/*
 * Decides whether a media file passes validation for the current product, given a set of formats
 * the caller marks as unsupported. ValidateMediaFile first resets the shared static state with
 * ResetState, then runs a fixed sequence of steps: it processes the file, reads stream counts,
 * runs general validation, runs DirectShow-mode checks, opens MediaInfo, runs test-mode and
 * file-format checks, runs an SWF check and ends with a fallback probe. Most steps report through
 * a ref handled flag, and once it is set their return value becomes the final answer. Static
 * fields such as Category, ContainerFormat, VideoCodec, AllowFallbackProbe and MediaInfoOpened
 * carry results from one step to the next. ValidateMpegFormat, ValidateContainerFormat and
 * ValidateWindowsMediaFormat each test one family of formats against IsFormatAllowed and return
 * false, with a log entry or error arguments, on the first rejection.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Windows.Forms;
using DexterLib;
using DirectShowLib;
using DirectShowLib.SBE;
using DirectShowLib.Utils;
using MCore;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using TestEngine.MediaInfoLib;

namespace TestEngine
{
    public sealed partial class GlobalsMod
    {
        /// <summary>
        /// Clears every per-file field so that results from a previously validated file cannot leak
        /// into this one, and records filePath. ProductTitle is chosen from CurrentProduct for five
        /// products; for any other value it keeps whatever it held before.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void ResetState(string filePath)
        {
            HasCodec = false;
            HasAudioStream = false;
            DecoderFailed = false;
            StreamCount = 0;
            Duration = 0.0;
            HasVideo = false;
            AudioStreamFound = false;
            VideoStreamFound = false;
            FrameRate = 0;
            VideoWidth = 0;
            VideoHeight = 0;
            VideoCodecName = string.Empty;
            ChannelCount = 0;
            AudioPresent = false;
            IsPlayable = false;
            LastException = null;
            MediaInfoOpened = false;
            AllowFallbackProbe = false;
            FilePath = filePath;
            AudioCodec = string.Empty;
            Category = string.Empty;
            ContainerFormat = string.Empty;
            // IsFormatAccepted starts true and is cleared when a later step rejects the format.
            IsFormatAccepted = true;
            VideoCodec = string.Empty;
            if (CurrentProduct == ProductName.DMCP)
            {
                ProductTitle = StringResources.ResourceStrings.GetString(8020);
            }
            else if (CurrentProduct == ProductName.DAP)
            {
                ProductTitle = StringResources.ResourceStrings.GetString(12472);
            }
            else if (CurrentProduct == ProductName.DMC)
            {
                ProductTitle = StringResources.ResourceStrings.GetString(12504);
            }
            else if (CurrentProduct == ProductName.TELVOZO)
            {
                ProductTitle = StringResources.ResourceStrings.GetString(12482);
            }
            else if (CurrentProduct == ProductName.MSR)
            {
                ProductTitle = StringResources.ResourceStrings.GetString(12494);
            }
        }

        /// <summary>
        /// Logs the exception message and stack trace, turns off the fallback probe and resets the
        /// media services, then classifies the exception by substrings of its message. It returns
        /// false on every path, and handled is true only when one of the two substrings matches.
        /// When neither matches, error is left untouched and the caller goes on with the later
        /// steps.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool HandleMediaException(ref Exception error, Exception mediaException, ref bool handled)
        {
            handled = false;
            string message = mediaException.Message;
            WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(17856), mediaException.Message, StringResources.ResourceStrings.GetString(3220), mediaException.StackTrace));
            AllowFallbackProbe = false;
            if (!Information.IsNothing(MediaInfoServices))
            {
                try
                {
                    // A DSMediaException thrown by this reset is swallowed, so the exception being
                    // classified is the one that stays in play.
                    MediaInfoServices.ResetAllExceptRecommendedDecoder();
                }
                catch (DSMediaException ex)
                {
                    ProjectData.SetProjectError(ex);
                    ProjectData.ClearProjectError();
                }
            }
            // The decoder-failure test runs first, so a message containing both substrings counts
            // as a decoder failure and keeps the original exception as the reported error.
            if (message.Contains(StringResources.ResourceStrings.GetString(2980)))
            {
                DecoderFailed = true;
                error = mediaException;
                handled = true;
                return false;
            }
            if (message.Contains(StringResources.ResourceStrings.GetString(18016)))
            {
                // The original exception is replaced by a catalog message, and LastError is set so
                // callers can tell this case apart.
                error = new DSMediaException(MessageCatalog.Messages.WtvH264NotSupported());
                LastError = ErrorMessage.WTVH264Found;
                handled = true;
                return false;
            }

            return false;
        }

        /// <summary>
        /// Returns the result of the first step that sets handled. Otherwise it returns false when
        /// nothing can inspect the file or when the DirectShow or SWF checks reject it, and true
        /// once every later step passes.
        /// </summary>
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static bool ValidateMediaFile(string filePath, ref Exception error, MediaFileFormats unsupportedFormats)
        {
            // Filled in by ProcessFile and later passed to ValidateStreamsForMode.
            bool probeResult = default(bool);
            bool handled = default(bool);
            bool result = default(bool);
            // Must run before anything else, because every later step reads the fields it resets.
            ResetState(filePath);
            try
            {
                WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(18048), filePath));
                try
                {
                    // When ProcessFile does not set handled, its result is only provisional and is
                    // overwritten by the steps below.
                    result = ProcessFile(filePath, ref error, ref probeResult, ref handled);
                    if (handled)
                    {
                        return result;
                    }
                }
                catch (DSMediaException ex)
                {
                    ProjectData.SetProjectError(ex);
                    // Only a decoder failure or the WTV/H.264 message ends validation here; any
                    // other DSMediaException falls through to the remaining steps.
                    result = HandleMediaException(ref error, ex, ref handled);
                    if (handled)
                    {
                        ProjectData.ClearProjectError();
                        return result;
                    }

                    ProjectData.ClearProjectError();
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    // Any other exception, such as an I/O or access error, is logged and
                    // classified by the same handler, so its own message is what is reported.
                    result = HandleMediaException(ref error, ex, ref handled);
                    if (handled)
                    {
                        ProjectData.ClearProjectError();
                        return result;
                    }

                    ProjectData.ClearProjectError();
                }
            }
            catch (Exception ex)
            {
                // Catches failures in the logging or the exception handlers above. It logs them,
                // clears FatalFailure and stores the exception in error, then continues with the
                // steps below instead of returning.
                ProjectData.SetProjectError(ex);
                string message = ex.Message;
                string stackTrace = ex.StackTrace;
                WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(18090), message, StringResources.ResourceStrings.GetString(3220), StringResources.ResourceStrings.GetString(3220), stackTrace) + StringResources.ResourceStrings.GetString(3220));
                // The fallback probe is turned off here only when there are no media services to
                // probe with.
                if (Information.IsNothing(MediaInfoServices))
                {
                    AllowFallbackProbe = false;
                }

                FatalFailure = false;
                error = ex;
                ProjectData.ClearProjectError();
            }

            // Stream counts are read only when an earlier step has already opened MediaInfo and
            // the handle exists.
            if (MediaInfoOpened && !Information.IsNothing(MediaInfoHandle))
            {
                result = ReadStreamCounts(ref error, ref handled);
                if (handled)
                {
                    return result;
                }
            }

            // With MediaInfo closed and no fallback probe allowed, nothing can inspect the file,
            // so the method returns false and error keeps whatever earlier steps put in it.
            if (!AllowFallbackProbe && !MediaInfoOpened)
            {
                return false;
            }

            result = TryValidateFile(filePath, unsupportedFormats, ref handled);
            if (handled)
            {
                return result;
            }

            if (MediaMode == MediaTestMode.Directshow)
            {
                // These stream checks run only in DirectShow mode.
                result = ValidateStreamsForMode(filePath, ref error, probeResult, handled, ref result, ref handled);
                if (handled)
                {
                    return result;
                }

                // An unhandled false result becomes a generic error only when the fallback probe
                // is off and no fatal failure was recorded. In any other case execution goes on to
                // the MediaInfo checks.
                if (!result && !AllowFallbackProbe && !FatalFailure)
                {
                    error = new Exception(StringResources.ResourceStrings.GetString(17048));
                    return false;
                }
            }

            // Opens MediaInfo only if no earlier step did, so the test-mode and format checks
            // below can read its data.
            OpenMediaInfo(filePath);
            result = ValidateTestMode(ref error, ref handled);
            if (handled)
            {
                return result;
            }

            result = ValidateFileFormat(filePath, ref error, ref handled);
            if (handled)
            {
                return result;
            }

            // The category is upper-cased and compared case-sensitively, while the extension is
            // compared ignoring case. Either match marks the file as SWF.
            bool isSwf = Operators.CompareString(Category.ToUpperInvariant(), StringResources.ResourceStrings.GetString(18222), false) == 0
                || string.Compare(Path.GetExtension(filePath), StringResources.ResourceStrings.GetString(18244), StringComparison.OrdinalIgnoreCase) == 0;
            // The non-short-circuit & means IsFormatAllowed is evaluated for every file, not only
            // for SWF ones.
            if (isSwf & IsFormatAllowed(MediaFileFormats.SWF, StringResources.ResourceStrings.GetString(18256), unsupportedFormats))
            {
                // The SWF object reads the file itself to tell whether it is compressed.
                Swf swf = new Swf(filePath);
                // A compressed SWF is always rejected; an uncompressed one is rejected only in
                // a file with one video stream when no video codec was found.
                if (swf.IsCompressed || VideoStreamCount == 1 && string.IsNullOrEmpty(VideoCodec))
                {
                    error = new Exception(MessageCatalog.Messages.SwfInteractiveContent());
                    LastError = ErrorMessage.SwfInteractiveContentNoCodec;
                    return false;
                }
            }

            // Checked again because OpenMediaInfo may have failed to open the file, which leaves
            // MediaInfoOpened false.
            if (!AllowFallbackProbe && !MediaInfoOpened)
            {
                WriteIntoLog(StringResources.ResourceStrings.GetString(18266));
                return false;
            }

            if (AllowFallbackProbe)
            {
                // The fallback probe runs only when allowed, and only a handled result from it
                // changes the outcome.
                result = ProbeStreams(filePath, ref error, ref handled);
                if (handled)
                {
                    return result;
                }
            }

            // Every step either passed or left handled unset, so the file is accepted.
            return true;
        }

        /// <summary>
        /// Creates and opens a MediaInfo handle only when none is open yet. Open returning 1 counts
        /// as success, and any other value leaves MediaInfoOpened false.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void OpenMediaInfo(string filePath)
        {
            if (!MediaInfoOpened)
            {
                MediaInfoHandle = new MediaInfo();
                if (MediaInfoHandle.Open(filePath) == 1)
                {
                    MediaInfoOpened = true;
                }
                else
                {
                    MediaInfoOpened = false;
                }
            }

            // The handle is kept even when opening failed, so the library version is logged on
            // both outcomes.
            if (!Information.IsNothing(MediaInfoHandle))
            {
                WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(18388), MediaInfoHandle.Option(Parameters.InfoVersion), StringResources.ResourceStrings.GetString(3220)));
            }
        }

        /// <summary>
        /// Runs the MPEG-family checks in order and returns false at the first rejection, or true
        /// when none applies. Some category tests are case-sensitive Contains calls, while others
        /// lower-case Category first.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool ValidateMpegFormat(string filePath, MediaFileFormats unsupportedFormats)
        {
            if (Category.Contains(StringResources.ResourceStrings.GetString(10232))
                && !IsFormatAllowed(MediaFileFormats.MPEG2_AVCHD, StringResources.ResourceStrings.GetString(18442), unsupportedFormats))
            {
                WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(18458)));
                return false;
            }

            // VOB needs both a category match and the given extension before its permission is
            // consulted.
            if (Category.Contains(StringResources.ResourceStrings.GetString(10214))
                && string.Compare(Path.GetExtension(filePath), StringResources.ResourceStrings.GetString(7410), StringComparison.OrdinalIgnoreCase) == 0
                && !IsFormatAllowed(MediaFileFormats.MPEG2_VOB, StringResources.ResourceStrings.GetString(18588), unsupportedFormats))
            {
                WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(18598)));
                return false;
            }

            // The formatted message is split on '*' into two parts stored in ErrorArguments[1] and
            // [2]; the message template must contain a '*' or reading parts[1] throws.
            if (CurrentProduct == ProductName.DMC
                && Category.ToLower(CultureInfo.InvariantCulture).Contains(StringResources.ResourceStrings.GetString(10232)))
            {
                // For DMC, this rejection happens whatever unsupportedFormats says, and it writes
                // no log entry. LastError and the error arguments describe it instead, with
                // ErrorArguments[0] supplied from elsewhere as input to the message.
                string[] parts = string.Format(CultureInfo.InvariantCulture,
                    MessageCatalog.Messages.FormatNotSupported(), StringResources.ResourceStrings.GetString(18442),
                    RuntimeHelpers.GetObjectValue(ErrorArguments[0]), StringResources.ResourceStrings.GetString(3220)).Split('*');
                LastError = ErrorMessage.FormatNotSupported;
                ErrorArguments[1] = parts[0];
                ErrorArguments[2] = parts[1];
                return false;
            }

            // The five category names are compared case-insensitively with the invariant culture.
            // A category outside this set passes the method unchecked.
            if (string.Compare(Category, StringResources.ResourceStrings.GetString(10098), true, CultureInfo.InvariantCulture) == 0
                || string.Compare(Category, StringResources.ResourceStrings.GetString(10156), true, CultureInfo.InvariantCulture) == 0
                || string.Compare(Category, StringResources.ResourceStrings.GetString(10214), true, CultureInfo.InvariantCulture) == 0
                || string.Compare(Category, StringResources.ResourceStrings.GetString(10196), true, CultureInfo.InvariantCulture) == 0
                || string.Compare(Category, StringResources.ResourceStrings.GetString(10138), true, CultureInfo.InvariantCulture) == 0)
            {
                // This branch handles category and video codec combinations that are not decided as
                // MPEG-1 below, provided the decoder did not fail; the other combinations fall to
                // the MPEG-1 permission check.
                if (!(Operators.CompareString(VideoCodec.ToLower(CultureInfo.InvariantCulture), StringResources.ResourceStrings.GetString(11950), false) == 0
                      || Operators.CompareString(Category, StringResources.ResourceStrings.GetString(10078), false) == 0)
                    && !DecoderFailed)
                {
                    // A transport stream is recognised either by a category substring or by the
                    // file extension, compared ignoring case.
                    if ((Category.Contains(StringResources.ResourceStrings.GetString(18722))
                         || string.Compare(Path.GetExtension(filePath), StringResources.ResourceStrings.GetString(18730), StringComparison.OrdinalIgnoreCase) == 0)
                        && !IsFormatAllowed(MediaFileFormats.MPEG2_TS, StringResources.ResourceStrings.GetString(18740), unsupportedFormats))
                    {
                        WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(18764)));
                        return false;
                    }

                    // DMC-only rejection. The extension, stripped of its leading dot and
                    // lower-cased, must equal the same resource that the category is searched for;
                    // for example, an extension of ".XYZ" is compared as "xyz".
                    if (CurrentProduct == ProductName.DMC
                        && (Category.ToLower(CultureInfo.InvariantCulture).Contains(StringResources.ResourceStrings.GetString(18722))
                            || Operators.CompareString(VideoCodec.ToLower(CultureInfo.InvariantCulture), StringResources.ResourceStrings.GetString(10138), false) == 0)
                        && Operators.CompareString(Path.GetExtension(filePath).TrimStart('.').ToLower(CultureInfo.InvariantCulture),
                            StringResources.ResourceStrings.GetString(18722), false) == 0)
                    {
                        string[] parts = string.Format(CultureInfo.InvariantCulture,
                            MessageCatalog.Messages.FormatNotSupported(), StringResources.ResourceStrings.GetString(18740),
                            RuntimeHelpers.GetObjectValue(ErrorArguments[0]), StringResources.ResourceStrings.GetString(3220)).Split('*');
                        // As in the earlier DMC branch, this is reported through LastError and the
                        // arguments rather than a log entry.
                        LastError = ErrorMessage.FormatNotSupported;
                        ErrorArguments[1] = parts[0];
                        ErrorArguments[2] = parts[1];
                        return false;
                    }

                    // An MPEG-2 rejection needs both a matching category and a matching video
                    // codec substring.
                    if (!DecoderFailed
                        && Category.ToLower(CultureInfo.InvariantCulture).Contains(StringResources.ResourceStrings.GetString(10214))
                        && VideoCodec.ToLower(CultureInfo.InvariantCulture).Contains(StringResources.ResourceStrings.GetString(10138))
                        && !IsFormatAllowed(MediaFileFormats.MPEG2, StringResources.ResourceStrings.GetString(12046), unsupportedFormats))
                    {
                        WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(12062)));
                        return false;
                    }
                }
                else if (!IsFormatAllowed(MediaFileFormats.MPEG1, StringResources.ResourceStrings.GetString(18902), unsupportedFormats))
                {
                    // Reached when the codec or category marks MPEG-1 or when the decoder failed,
                    // so the MPEG-1 permission decides.
                    WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(18918)));
                    return false;
                }
            }

            // No MPEG rule rejected the file.
            return true;
        }

        /// <summary>
        /// The container name is lower-cased once, and each pattern below is tested in order, so
        /// the first rejected pattern decides. A container that matches several patterns must be
        /// allowed under each of them to pass.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool ValidateContainerFormat(MediaFileFormats unsupportedFormats)
        {
            string lowerContainerFormat = ContainerFormat.ToLower(CultureInfo.InvariantCulture);
            if (lowerContainerFormat.Trim().Contains(StringResources.ResourceStrings.GetString(19048))
                && !IsFormatAllowed(MediaFileFormats.ThirdGen3G2, StringResources.ResourceStrings.GetString(19058), unsupportedFormats))
            {
                WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(19068)));
                return false;
            }

            // Reached only if the previous pattern was absent or allowed, so a name matching both
            // is tested against both permissions.
            if (lowerContainerFormat.Trim().Contains(StringResources.ResourceStrings.GetString(8502))
                && !IsFormatAllowed(MediaFileFormats.ThirdGen3GP, StringResources.ResourceStrings.GetString(19192), unsupportedFormats))
            {
                WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(19202)));
                return false;
            }

            if (lowerContainerFormat.Trim().Contains(StringResources.ResourceStrings.GetString(8292))
                && !IsFormatAllowed(MediaFileFormats.MPEG4_MOV, StringResources.ResourceStrings.GetString(19326), unsupportedFormats))
            {
                WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(19356)));
                return false;
            }

            // Any of three signals marks MPEG-4: the container name, a second container pattern
            // that also has a video codec, or the video codec name.
            if (lowerContainerFormat.Contains(StringResources.ResourceStrings.GetString(10290))
                || (ContainerFormat.ToLower(CultureInfo.InvariantCulture).Contains(StringResources.ResourceStrings.GetString(10280)) && !string.IsNullOrEmpty(VideoCodec))
                || VideoCodecName.ToLower(CultureInfo.InvariantCulture).Trim().Contains(StringResources.ResourceStrings.GetString(8248)))
            {
                if (!IsFormatAllowed(MediaFileFormats.MPEG4, StringResources.ResourceStrings.GetString(19500), unsupportedFormats))
                {
                    WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(19516)));
                    return false;
                }
            }

            // A container containing both of these patterns is also judged by the MPEG-4
            // permission, with the same log message as above.
            if (lowerContainerFormat.Trim().Contains(StringResources.ResourceStrings.GetString(19646))
                && ContainerFormat.ToLower(CultureInfo.InvariantCulture).Trim().Contains(StringResources.ResourceStrings.GetString(19664))
                && !IsFormatAllowed(MediaFileFormats.MPEG4, StringResources.ResourceStrings.GetString(19500), unsupportedFormats))
            {
                WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(19516)));
                return false;
            }

            // Every container pattern was absent or allowed.
            return true;
        }

        /// <summary>
        /// Checks Windows Media variants. A matching extension hands the whole decision to the
        /// DVR-MS permission and skips every other check.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool ValidateWindowsMediaFormat(string filePath, MediaFileFormats unsupportedFormats)
        {
            if (string.Compare(Path.GetExtension(filePath), StringResources.ResourceStrings.GetString(16412), true, CultureInfo.InvariantCulture) == 0)
            {
                if (!IsFormatAllowed(MediaFileFormats.DVRMS, StringResources.ResourceStrings.GetString(19674), unsupportedFormats))
                {
                    WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(19690)));
                    return false;
                }

                // The DVR-MS file is accepted without the ASF, G2M3 or codec checks below.
                return true;
            }

            // When only the audio codec is set, the extension decides between the ASF
            // video and ASF audio permissions.
            if (!string.IsNullOrEmpty(AudioCodec) && string.IsNullOrEmpty(VideoCodec))
            {
                // The extension is lower-cased and then compared ignoring case, so for example
                // ".WMV" and ".wmv" match alike.
                if (string.Compare(Path.GetExtension(filePath).ToLower(CultureInfo.InvariantCulture), StringResources.ResourceStrings.GetString(19820), StringComparison.OrdinalIgnoreCase) == 0)
                {
                    if (!IsFormatAllowed(MediaFileFormats.ASF_VIDEO, StringResources.ResourceStrings.GetString(19832), unsupportedFormats))
                    {
                        WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(19842)));
                        return false;
                    }
                }
                else if (!IsFormatAllowed(MediaFileFormats.ASF_Audio, StringResources.ResourceStrings.GetString(19998), unsupportedFormats))
                {
                    WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(19842)));
                    return false;
                }
            }

            // The G2M3 check runs for any codec containing the pattern, whatever the container or
            // extension.
            if (VideoCodec.ToLower(CultureInfo.InvariantCulture).Trim().Contains(StringResources.ResourceStrings.GetString(20008))
                && !IsFormatAllowed(MediaFileFormats.G2M3, StringResources.ResourceStrings.GetString(20020), unsupportedFormats))
            {
                WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(20062)));
                return false;
            }

            // Any file with a video codec is treated as ASF video here, whatever its
            // category or container.
            if (Category.ToLower(CultureInfo.InvariantCulture).Trim().Contains(StringResources.ResourceStrings.GetString(10558))
                || !string.IsNullOrEmpty(VideoCodec)
                || ContainerFormat.ToLower(CultureInfo.InvariantCulture).Trim().Contains(StringResources.ResourceStrings.GetString(10558)))
            {
                if (!IsFormatAllowed(MediaFileFormats.ASF_VIDEO, StringResources.ResourceStrings.GetString(20218), unsupportedFormats))
                {
                    WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(20260)));
                    return false;
                }
            }

            // None of the Windows Media rules rejected the file.
            return true;
        }
    }
}
