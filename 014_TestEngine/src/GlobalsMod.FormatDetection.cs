/*
 * Decides whether a media file may be transcoded and which media format it holds, working from
 * GlobalsMod's shared static state rather than from the file itself. ValidateFormat checks the
 * file against a set of unsupported formats through IsFormatAllowed, writing to the log or filling
 * LastError and ErrorArguments when it refuses. DetectFormat maps the container name in
 * ContainerFormat, with help from Category, VideoCodec and the extension of FilePath, onto a
 * MediaFileFormats value. Neither method calls the other. ValidateFormat dereferences Category and
 * VideoCodec, and DetectFormat dereferences ContainerFormat once MediaInfoHandle is set, so these
 * must be non-null first.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Management;
using System.Windows.Forms;
using System.ServiceProcess;
using Microsoft.Win32;
using System.Globalization;
using Microsoft.VisualBasic;
using System.Runtime.CompilerServices;

namespace TestEngine
{
    /// <summary>
    /// Contains Global Variables and Methods, which are used in Testing
    /// </summary>
    public sealed partial class GlobalsMod
    {
        /// <summary>
        /// Checks if the file properties are valid for transcode.
        /// </summary>
        /// <param name="filePath">The Name of the file to verify.</param>
        /// <param name="unsupportedFormats">The Media File Formats that are not supported.</param>
        /// <returns>True if successful.</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool ValidateFormat(string filePath, GlobalsMod.MediaFileFormats unsupportedFormats)
        {
            // The test is trimmed and uses Contains, so " CP3 " or "xcp3y" take this branch. Only
            // the .wm or .wmv branch below is tried when this one is not, and a cp3 file that
            // passes the MKV check still goes on to the later checks.
            if (Category.ToLower(System.Globalization.CultureInfo.InvariantCulture).Trim().Contains("cp3"))
            {
                // IsFormatAllowed is asked about MKV for cp3 files; a false answer stops
                // validation here with a logged reason.
                if (!IsFormatAllowed(GlobalsMod.MediaFileFormats.MKV, "MKV", unsupportedFormats))
                {
                    WriteIntoLog("TranscodeValidation Failed because " + string.Format(System.Globalization.CultureInfo.InvariantCulture, "CRIT_SEVERE_TRANSCODE_CP3", new object[] { }));
                    return false;
                }
            }
            else if (string.Compare(Path.GetExtension(filePath), ".wm", StringComparison.OrdinalIgnoreCase) == 0 | string.Compare(Path.GetExtension(filePath), ".wmv", StringComparison.OrdinalIgnoreCase) == 0)
            {
                // Windows Media extensions are checked against the RM entry, with ".wmv" passed as
                // the label. The single | means both extension comparisons run, so a file with no
                // extension simply fails both.
                if (!IsFormatAllowed(GlobalsMod.MediaFileFormats.RM, ".wmv", unsupportedFormats))
                {
                    WriteIntoLog("TranscodeValidation Failed because " + string.Format(System.Globalization.CultureInfo.InvariantCulture, "CRIT_SEVERE_TRANSCODE_CP3", new object[] { }));
                    return false;
                }
            }

            // This comparison is exact apart from case, unlike the trimmed Contains test above. So
            // "cp3" reaches here on DMC, while " cp3 " does not. On DMC a cp3 file is always
            // refused at this point, even after passing the MKV check.
            if (CurrentProduct == ProductName.DMC && string.Compare(Category, "cp3", StringComparison.OrdinalIgnoreCase) == 0)
            {
                string[] parts;
                // The catalog message is formatted with "MKV", the current ErrorArguments[0] and a
                // prefix, then split on '*'. The result must contain at least one '*', or parts[1]
                // does not exist.
                parts = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.DlnaMpeg2LocationFormat(), "MKV", ErrorArguments[0], "TranscodeValidation Failed because ").Split('*');
                LastError = GlobalsMod.ErrorMessage.FormatNotSupported;
                // ErrorArguments must hold at least three entries. Entry 0 is read for the message
                // above and entries 1 and 2 receive the two pieces.
                ErrorArguments[1] = parts[0];
                ErrorArguments[2] = parts[1];
                return false;
            }

            // Every file that gets this far is checked against exactly one of RMVB or RealMedia.
            // VideoCodec must not be null.
            if (VideoCodec.ToLower(System.Globalization.CultureInfo.InvariantCulture).Contains("real"))
            {
                if (!IsFormatAllowed(GlobalsMod.MediaFileFormats.RealMedia_RMVB, "RMVB", unsupportedFormats))
                {
                    WriteIntoLog("TranscodeValidation Failed because " + string.Format(System.Globalization.CultureInfo.InvariantCulture, "CRIT_SEVERE_TRANSCODE_CP3", new object[] { }));
                    return false;
                }
            }
            else if (!IsFormatAllowed(GlobalsMod.MediaFileFormats.RealMedia, ".rm", unsupportedFormats))
            {
                WriteIntoLog("TranscodeValidation Failed because " + string.Format(System.Globalization.CultureInfo.InvariantCulture, "CRIT_SEVERE_TRANSCODE_CP3", new object[] { }));
                return false;
            }

            // True means every check that applied to this file passed: at most one of the cp3 or
            // Windows Media checks, then one RealMedia check.
            return true;
        }


        /// <summary>
        /// Read Media File Properties from Media Info Tool and return its format
        /// </summary>
        /// <returns>Returns Media File Format, which needs to be converted into Standard File Format Type</returns>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static MediaFileFormats DetectFormat()
        {
            // Detection only runs when a MediaInfo handle exists. Otherwise the enum's zero value
            // is returned below.
            if (MediaInfoHandle != null)
            {
                string containerType = string.Empty;
                // The switch cases are upper-case and compared exactly, so without this step a
                // reported "Matroska" would fall through to None. ContainerFormat itself is
                // overwritten, so later readers of it also see the upper-case form.
                ContainerFormat = ContainerFormat.ToUpperInvariant();
                containerType = ContainerFormat;
                // The extension is used only when both ContainerFormat and Category are empty. If
                // Category is set but ContainerFormat is empty, containerType stays empty and the
                // switch returns None.
                if (string.IsNullOrEmpty(containerType) & string.IsNullOrEmpty(Category))
                {
                    // The leading dot is dropped, so "clip.mp4" gives ".mp4", which becomes
                    // "MP4"; a file with no extension gives an empty name.
                    containerType = Path.GetExtension(FilePath).TrimStart('.').ToUpperInvariant();
                }

                // A .wtv extension takes priority over any reported container.
                if (Path.GetExtension(FilePath).TrimStart('.').ToUpperInvariant() == "WTV")
                {
                    return GlobalsMod.MediaFileFormats.WTV;
                }

                // The match is exact and case-sensitive on the upper-case name, and the first
                // matching case returns. A name listed in no case, such as an extension like
                // "MP4", ends in the default branch.
                switch (containerType)
                {
                    case "MPEG1":
                    case "MPEG1VIDEO":
                    case "AUDIO_CD":
                    case "VCD":
                    case "DVD":
                        {
                            return GlobalsMod.MediaFileFormats.MPEG1;
                        }

                    case "MPEG VIDEO":
                    case "MPEGVIDEO":
                        {
                            // The extension keeps its dot here, so only ".TIVO" matches. Any other
                            // MPEG video becomes MPEG2_VOB.
                            if (Path.GetExtension(FilePath).ToUpperInvariant() == ".TIVO")
                            {
                                return GlobalsMod.MediaFileFormats.TIVO;
                            }
                            return GlobalsMod.MediaFileFormats.MPEG2_VOB;
                        }

                    case "MPEG-2":
                    case "MPEG2":
                        {
                            return GlobalsMod.MediaFileFormats.MPEG2;
                        }

                    case "BDAV/MPEG TRANSPORT STREAM":
                    case "BDAV/MPEG TRANSPORT":
                        {
                            return GlobalsMod.MediaFileFormats.MPEG2_TS;
                        }

                    case "BDAVCLIP":
                        {
                            return GlobalsMod.MediaFileFormats.MPEG2_AVCHD;
                        }

                    case "MPEG-4":
                    case "MPEG4":
                    case "AVC":
                    case "AVC1":
                    case "H264":
                    case "H.264":
                    case "FF8F":
                    case "VLD420":
                    case "MPEG-4V":
                    case "H.263":
                        {
                            // containerType equals ContainerFormat unless the extension fallback
                            // ran. So a reported "MPEG-4" gives MPEG4_MOV, and "AVC" or "H264"
                            // give MPEG4. A name taken from the extension leaves ContainerFormat
                            // empty and always gives MPEG4.
                            if (ContainerFormat == "MPEG-4")
                            {
                                return GlobalsMod.MediaFileFormats.MPEG4_MOV;
                            }
                            else
                            {
                                return GlobalsMod.MediaFileFormats.MPEG4;
                            }
                        }

                    case "MPEG-4 VISUAL":
                    case "VLD420 4:2:0 PLANAR":
                    case "H.264 / AVC":
                    case "FF8F4:2:0 SEMI-PLANAR":
                        {
                            return GlobalsMod.MediaFileFormats.ThirdGen3G2;
                        }

                    case "MPEG-4 ADVANCED SIMPLE PROFILE":
                    case "MPEG-ADVANCED SIMPLE PROFILE":
                    case "ADVANCED SIMPLE PROFILE":
                    case "XVID":
                    case "DIVX":
                    case "DX50":
                    case "DX 5":
                    case "MP42":
                    case "AP4X":
                    case "MP43":
                    case "MP4S":
                    case "FMP4":
                    case "XXAN":
                        {
                            return GlobalsMod.MediaFileFormats.ThirdGen3GP;
                        }

                    case "MP4V":
                    case "H263":
                    case "3IVX":
                    case "3IVE":
                        {
                            // Category is compared case-sensitively here, so "cp3" does not count
                            // and the result is QuickTime.
                            if (Category == "CP3")
                            {
                                return GlobalsMod.MediaFileFormats.MPEG4_MOV;
                            }
                            else
                            {
                                return GlobalsMod.MediaFileFormats.QuickTime;
                            }
                        }

                    case "MATROSKA":
                        {
                            return GlobalsMod.MediaFileFormats.MKV;
                        }

                    case "REAL MEDIA":
                        {
                            return GlobalsMod.MediaFileFormats.RealMedia;
                        }

                    case "WINDOWS MEDIA":
                    case "WMV":
                    case "WMA":
                    case "WM/PICTUREEXTRACTIONINDEX":
                    case "WMV3":
                        {
                            // A Category of exactly "WMV3" wins over the container name. Otherwise
                            // a container containing "WMA", such as "WMA", gives ASF_Audio, and
                            // "WMV" or "WINDOWS MEDIA" give ASF_VIDEO.
                            if (Category == "WMV3")
                            {
                                return GlobalsMod.MediaFileFormats.DVRMS;
                            }
                            else if (ContainerFormat.Contains("WMA"))
                            {
                                return GlobalsMod.MediaFileFormats.ASF_Audio;
                            }
                            else
                            {
                                return GlobalsMod.MediaFileFormats.ASF_VIDEO;
                            }
                        }

                    case "SHOCKWAVE FLASH":
                    case "SWF":
                        {
                            return GlobalsMod.MediaFileFormats.SWF;
                        }

                    case "AAC":
                    case "ADTS":
                        {
                            return GlobalsMod.MediaFileFormats.AAC;
                        }

                    case "FLASH VIDEO":
                    case "FLV":
                        {
                            return GlobalsMod.MediaFileFormats.FLV;
                        }

                    case "MPEG AUDIO":
                        {
                            return GlobalsMod.MediaFileFormats.MP3;
                        }

                    case "AVI":
                        {
                            // VideoCodec must not be null. A DVSD video codec marks the AVI as DV.
                            if (VideoCodec.ToUpperInvariant() == "DVSD")
                            {
                                return GlobalsMod.MediaFileFormats.DVAVI;
                            }
                            else
                            {
                                return GlobalsMod.MediaFileFormats.AVI;
                            }
                        }

                    case "FLAC":
                        {
                            return GlobalsMod.MediaFileFormats.FLAC;
                        }

                    case "MIDI":
                        {
                            return GlobalsMod.MediaFileFormats.MIDI;
                        }

                    // This name maps to the same RealMedia value as "REAL MEDIA".
                    case "RAW/RVA1":
                        {
                            return GlobalsMod.MediaFileFormats.RealMedia;
                        }

                    default:
                        {
                            // Unknown names and an empty containerType both end here. For example,
                            // a file with no extension and with an empty Category and
                            // ContainerFormat gives None.
                            return GlobalsMod.MediaFileFormats.None;
                        }
                }
            }
            else
            {
                // default(MediaFileFormats) is the enum member with value zero, which is not
                // necessarily the None returned above.
                return default(MediaFileFormats);
            }
        }

    }
}
