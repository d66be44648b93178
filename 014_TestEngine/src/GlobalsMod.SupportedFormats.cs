/*
 * Screens a media file before it is loaded and reads a few facts about its streams.
 * IsSupportedFile lets everything through in data mode. Otherwise it rejects some files by
 * extension and product, then maps the lower-cased Category text to a validator or to
 * IsFormatAllowed, which tests the product's blocked-format flags. Refusals go through shared
 * static state rather than exceptions: LastError holds the error kind, ErrorArguments[1] and [2]
 * hold the halves of a '*'-split catalog message, and ErrorArguments[0] is read into that message.
 * The other helpers check for video through MediaInfoServices or an open MediaInfoHandle, unpack a
 * four-character code, and replace a doubtful transport stream duration with one read from its
 * headers.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.VisualBasic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;
using DirectShowLib;
using System.Management;
using System.Globalization;

namespace TestEngine
{
    public sealed partial class GlobalsMod
    {
        /// <summary>
        /// Decides whether the file at FilePath may be loaded, given unsupportedFormats, a set of MediaFileFormats
        /// flags for the current product. A false result leaves the reason in LastError and the two
        /// halves of the message in ErrorArguments[1] and [2].
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        static bool IsSupportedFile(MediaFileFormats unsupportedFormats, string FilePath)
        {
            // Data mode returns before any check, so LastError and ErrorArguments are left as they
            // were.
            if (GlobalsMod.MediaMode == TestEngine.MediaTestMode.Data)
            {
                return true;
            }
            // FileInfo.Extension keeps the leading dot, so it is trimmed before the comparison
            // with "cda".
            FileInfo fileInfo = new FileInfo(FilePath);
            if (string.Compare(fileInfo.Extension.TrimStart('.'), "cda", StringComparison.OrdinalIgnoreCase) == 0)
            {
                // Category is only reassigned for .cda files. For any other file, the switch below
                // uses whatever Category held before this call.
                Category = CheckFormat(FilePath);
                if (!string.IsNullOrEmpty(Category))
                {
                    // Only these two products redirect. For other products, a .cda file with a
                    // non-empty category goes on to the extension checks and the switch.
                    if ((CurrentProduct == ProductName.DMCP) | (CurrentProduct == ProductName.DMC))
                    {
                        // Catalog messages hold two parts separated by '*'. The message must
                        // contain at least one '*', or reading parts[1] throws.
                        string[] parts = MessageCatalog.Messages.CddaLoadRedirectMessage().Split('*');
                        // The error is set and the message is split before returning false, so
                        // callers can read LastError and both message halves together.
                        LastError = ErrorMessage.CDDALoadRedirect;
                        ErrorArguments[1] = parts[0];
                        ErrorArguments[2] = parts[1];
                        return false;
                    }
                }
            }

            // Path.GetExtension keeps the dot and the comparison ignores case, so "clip.IDX"
            // matches ".idx".
            if (string.Compare(System.IO.Path.GetExtension(FilePath), ".idx", StringComparison.OrdinalIgnoreCase) == 0)
            {
                if (!IsFormatAllowed(MediaFileFormats.WTV, MessageCatalog.Messages.WtvFormatName(), unsupportedFormats))
                {
                    // IsFormatAllowed has already set LastError and the message halves when it
                    // returned false, so this only adds a log line.
                    WriteIntoLog("" + string.Format(CultureInfo.InvariantCulture, "Microsoft WTV ", new object[0]));
                    return false;
                }
                // DMC refuses .idx files even when WTV is not blocked. Other products with WTV
                // allowed go on to the category switch.
                if (CurrentProduct == ProductName.DMC)
                {
                    // The catalog text is a composite format whose arguments 0 to 2 are the format
                    // name, ErrorArguments[0] and an empty string. The formatted result must still
                    // contain a '*' for parts[1] to exist.
                    string[] parts = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.FormatNotSupportedMessage(), MessageCatalog.Messages.WtvFormatName(), ErrorArguments[0], "").Split('*');
                    LastError = ErrorMessage.FormatNotSupported;
                    ErrorArguments[1] = parts[0];
                    ErrorArguments[2] = parts[1];
                    return false;
                }
            }
            // .dvr-ms files are refused for every product, whatever unsupportedFormats holds.
            if (string.Compare(System.IO.Path.GetExtension(FilePath), ".dvr-ms", StringComparison.OrdinalIgnoreCase) == 0)
            {
                string[] parts = MessageCatalog.Messages.FileNotSupportedMessage().Split('*');
                LastError = ErrorMessage.FileNotSupported;
                ErrorArguments[1] = parts[0];
                ErrorArguments[2] = parts[1];
                return false;
            }
            // .mod files are refused in the same way as .dvr-ms, without consulting the flags.
            if (string.Compare(System.IO.Path.GetExtension(FilePath), ".mod", StringComparison.OrdinalIgnoreCase) == 0)
            {
                string[] parts = MessageCatalog.Messages.FileNotSupportedMessage().Split('*');
                LastError = ErrorMessage.FileNotSupported;
                ErrorArguments[1] = parts[0];
                ErrorArguments[2] = parts[1];
                return false;
            }
            // This step requires Category to be non-null. Invariant lowering plus Trim turns "
            // AVI " into "avi", the same under any locale.
            Category = Category.ToLower(CultureInfo.InvariantCulture).Trim();
            switch (Category)
            {
                case "divx":
                case "mp4":
                case "h.264":
                case "mpeg-4":
                case "quicktime":
                case "matroska":
                case "avchd":
                case "avc-intra":
                case "asf":
                case "ivf":
                    {
                        // Container-style categories are delegated whole. The result of that
                        // validator is the result of this method.
                        return ValidateMpegFormat(GlobalsMod.FilePath, unsupportedFormats);
                    }

                case "mpeg image":
                case "mpeg-ps":
                case "mpeg-ts":
                case "mpeg-video":
                case "mpeg psb":
                case "avi":
                case "mxf":
                case "flash":
                case "atsc a65":
                case "bdav":
                case "m2ts":
                case "ps2 video":
                case "hdv":
                    {
                        return ValidateContainerFormat(unsupportedFormats);
                    }
                // Only the exact text "w" matches after normalization.
                case "w":
                    {
                        return ValidateFormat(FilePath, unsupportedFormats);
                    }

                case "mp3":
                case "mp2":
                case "mp1":
                    {
                        // The formatName argument only changes the wording of the message and log
                        // line. The flag alone decides whether the file is refused.
                        return IsFormatAllowed(MediaFileFormats.MPEG1, "3GPP", unsupportedFormats);
                    }

                case "aac":
                    {
                        return IsFormatAllowed(MediaFileFormats.MPEG2, "AAC", unsupportedFormats);
                    }

                case "wav":
                case "raw audio":
                case "audio-video interleaved":
                case "multiplexed audio-video":
                    {
                        return ValidateWindowsMediaFormat(FilePath, unsupportedFormats);
                    }

                case "au":
                case "au(compressed)":
                    {
                        // DMC refuses "au" categories outright. Other products refuse them only
                        // when the flag is blocked.
                        if (CurrentProduct == ProductName.DMC)
                        {
                            string[] parts = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.FormatNotSupportedMessage(), "au", ErrorArguments[0], "").Split('*');
                            LastError = ErrorMessage.FormatNotSupported;
                            ErrorArguments[1] = parts[0];
                            ErrorArguments[2] = parts[1];
                            return false;
                        }
                        else
                        {
                            return IsFormatAllowed(MediaFileFormats.SWF, "au", unsupportedFormats);
                        }
                    }

                case "sowt":
                case "flac":
                case "ogg":
                case "midi":
                    {
                        // Same pattern as the "au" case, under the "raw PCM" name.
                        if (CurrentProduct == ProductName.DMC)
                        {
                            string[] parts = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.FormatNotSupportedMessage(), "raw PCM", ErrorArguments[0], "").Split('*');
                            LastError = ErrorMessage.FormatNotSupported;
                            ErrorArguments[1] = parts[0];
                            ErrorArguments[2] = parts[1];
                            return false;
                        }
                        else
                        {
                            return IsFormatAllowed(MediaFileFormats.AAC, "raw PCM", unsupportedFormats);
                        }
                    }

                // Normalization only trims the ends and lowers case, so the inner slash and space
                // must match these labels exactly.
                case "quicktime/ magic header":
                case "mastroska/ magic header":
                    {
                        return IsFormatAllowed(MediaFileFormats.QuickTime, "Embedded audio", unsupportedFormats);
                    }

                case "moto. ad. fix. pws. seq.":
                case "sdp":
                    {
                        return IsFormatAllowed(MediaFileFormats.FLV, "RPM", unsupportedFormats);
                    }

                case "moto. raw audio":
                    {
                        return IsFormatAllowed(MediaFileFormats.MP3, "raw audio PCM", unsupportedFormats);
                    }

                case "wma":
                    {
                        return IsFormatAllowed(MediaFileFormats.AVI, "Windows Media audio", unsupportedFormats);
                    }

            }
            // Categories not listed here are accepted. This includes a Category value left over
            // from an earlier call.
            return true;
        }

        /// <summary>
        /// unsupportedFormats works as a block list. The file is refused only when every bit of the format flag is
        /// set in unsupportedFormats. For example, a format flag of 0b0100 is refused when unsupportedFormats is 0b0110 and
        /// allowed when unsupportedFormats is 0b0010.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        static bool IsFormatAllowed(MediaFileFormats format, string formatName, MediaFileFormats unsupportedFormats)
        {
            try
            {
                // None means nothing is blocked, so the bit test is skipped.
                if (unsupportedFormats != MediaFileFormats.None)
                {
                    // A flag made of several bits is refused only when all of them are blocked.
                    // For example, a flag of 0b0110 is allowed when unsupportedFormats is 0b0100.
                    if ((unsupportedFormats & format) == format)
                    {
                        string[] parts = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.FormatNotSupportedMessage(), formatName, ErrorArguments[0], "").Split('*');
                        LastError = ErrorMessage.FormatNotSupported;
                        ErrorArguments[1] = parts[0];
                        ErrorArguments[2] = parts[1];
                        // The log line uses formatName only. The extra empty argument is ignored
                        // by the format string.
                        WriteIntoLog("" + string.Format(CultureInfo.InvariantCulture, "{0} format is not supported", formatName, ""));
                        return false;
                    }
                    else
                    {
                        return true;
                    }
                }
                else
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
                // Any exception while building the message is logged with its stack trace, and
                // control falls through to return false. For example, a formatted message without
                // '*' makes parts[1] throw. LastError and ErrorArguments may already be partly
                // updated by then.
                WriteIntoLog("" + string.Format(CultureInfo.InvariantCulture, "{0}{1}{2}{3}", ex.Message, "", ex.StackTrace, "") + "");
            }
            // This is reached only after the catch.
            return false;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static bool HasRequiredVideo(InfoKindSelector kind)
        {
            // Only the Video kind is checked. Audio and every other kind return true.
            if (kind == InfoKindSelector.Video)
            {
                if (!MediaInfoServices.HasVideo)
                {
                    return false;
                }
            }

            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static bool HasVideoStreams(InfoKindSelector kind)
        {
            // For the Video kind the result matches HasRequiredVideo.
            if (kind == InfoKindSelector.Video)
            {
                if (MediaInfoServices.HasVideo == false)
                {
                    return false;
                }
            }
            else if (kind == InfoKindSelector.Audio)
            {
                // For the Audio kind, true means a video stream was found. An open MediaInfoHandle
                // is preferred as the source.
                if (MediaInfoOpened)
                {
                    try
                    {
                        // VideoCount is read as text from general stream 0 and parsed with the
                        // invariant culture. Text "2" gives 2 and the method returns true.
                        int videoCount = int.Parse(MediaInfoHandle.Get(MediaInfoLib.StreamKind.General, 0, MediaInfoLib.Parameters.VideoCount, MediaInfoLib.InfoKind.Text, MediaInfoLib.InfoKind.Name), CultureInfo.InvariantCulture);
                        if (videoCount == 0)
                        {
                            return false;
                        }
                    }
                    catch (Exception)
                    {
                        // Any parse or read failure counts as no video.
                        return false;
                    }

                }
                else if (AllowFallbackProbe)
                {
                    // With MediaInfo not open, AllowFallbackProbe lets MediaInfoServices decide.
                    if (MediaInfoServices.HasVideo == false)
                    {
                        return false;
                    }
                }
                else
                {
                    // With neither source available, the Audio kind reports no video.
                    return false;
                }
            }

            // This covers kinds other than Video and Audio, and checks that passed.
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string FromIntToFourCC(int FourCC)
        {
            // Bytes are read from the lowest upward, so the first character is the low byte.
            char[] ParseChars = new char[4];
            // Example: 0x34363248 yields bytes 0x48, 0x32, 0x36, 0x34, giving "H264". Masking with
            // 0xFF keeps each character within one byte, even for negative inputs.
            ParseChars[0] = (Strings.ChrW((FourCC >> 0) & 0xFF));
            ParseChars[1] = (Strings.ChrW(FourCC >> 8 & 0xFF));
            ParseChars[2] = (Strings.ChrW(FourCC >> 16 & 0xFF));
            ParseChars[3] = (Strings.ChrW(FourCC >> 24 & 0xFF));
            return new string(ParseChars);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static void ReadMpegDuration(ref double MediaDuration, string FilePath, ref bool MediaDurationCheckedByTSHeaderReader, bool MediaInfoOfDirectShow)
        {
            // The reread happens only for .TS files, in either of two cases. One is when the flag
            // says the header reader is needed and the duration did not come from DirectShow. The
            // other is when the current duration is at most 1. For example, 0.5 for "clip.ts"
            // triggers parsing.
            if (((MediaDurationCheckedByTSHeaderReader & !MediaInfoOfDirectShow) | (MediaDuration <= 1)) && Path.GetExtension(FilePath).ToUpperInvariant() == ".TS")
            {
                // Parse stores its result in Mpeg2HeaderReader's static state, which is read right
                // after.
                Mpeg2HeaderReader.Parse(FilePath);
                // A header duration below 1 is ignored, and the existing duration and flag are
                // kept.
                if (Mpeg2HeaderReader.MpegDuration >= 1)
                {
                    MediaDuration = Mpeg2HeaderReader.MpegDuration;
                    // Clearing the flag means a later call with a duration above 1 skips parsing
                    // again.
                    MediaDurationCheckedByTSHeaderReader = false;
                }
            }
        }
    }
}
