/*
 * Decides whether a media file matches a candidate codec or format name, using three probes:
 * MediaInfo field reads, DirectShow media subtypes from MediaInfoServices, and the AVI header read
 * through the video file library. The Check methods read one field and fall back to related
 * fields, returning the first non-empty value. Most TryMatch methods copy candidate into result
 * and return true on a match. Their handled flag is false only on the few paths where the probe
 * could not run. They share static state (MediaInfoHandle, MediaInfoOpened, AllowFallbackProbe),
 * and TryMatchAviCodec also writes Duration and LastHResult.
 */
using System;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Text;
using DirectShowLib;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using TestEngine.MediaInfoLib;

namespace TestEngine
{
    public sealed partial class GlobalsMod
    {
		/// <summary>
		/// Reads video stream 0's Codec and falls back in steps. With exactly two video streams it
		/// tries stream 1, and with exactly three it tries stream 2, with stream 1 not tried in
		/// that case. If the value is still empty it takes stream 0's CodecId. Example: three
		/// streams, stream 0 Codec empty, stream 2 Codec set: the method returns stream 2's value.
		/// MediaInfoHandle must be set, since it is not checked for null here.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[SecurityPermission(SecurityAction.LinkDemand)]
		public static string CheckVideoCodecFormatFromMediaInfo()
		{
			string value = MediaInfoHandle.Get(StreamKind.Video, 0, MediaInfoLib.Parameters.Codec);
			if (VideoStreamCount == 2 & string.IsNullOrEmpty(value))
			{
				value = MediaInfoHandle.Get(StreamKind.Video, 1, MediaInfoLib.Parameters.Codec);
			}
			if (VideoStreamCount == 3 & string.IsNullOrEmpty(value))
			{
				value = MediaInfoHandle.Get(StreamKind.Video, 2, MediaInfoLib.Parameters.Codec);
			}
			if (string.IsNullOrEmpty(value))
			{
				value = MediaInfoHandle.Get(StreamKind.Video, 0, MediaInfoLib.Parameters.CodecId);
			}
			return value;
		}

		/// <summary>
		/// Returns an empty string when MediaInfoHandle is Nothing. Otherwise it tries the general
		/// CodecId, then the general Codec, then video stream 0's Codec, and stops at the first
		/// non-empty value. An empty result means all three were empty.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[SecurityPermission(SecurityAction.LinkDemand)]
		public static string CheckGeneralFormatFromMediaInfo()
		{
			string format = string.Empty;
			if (!Information.IsNothing(MediaInfoHandle))
			{
				format = MediaInfoHandle.Get(StreamKind.General, 0, MediaInfoLib.Parameters.CodecId);
				if (string.IsNullOrEmpty(format))
				{
					format = MediaInfoHandle.Get(StreamKind.General, 0, MediaInfoLib.Parameters.Codec);
					if (string.IsNullOrEmpty(format))
					{
						format = MediaInfoHandle.Get(StreamKind.Video, 0, MediaInfoLib.Parameters.Codec);
					}
				}
			}
			return format;
		}

		/// <summary>
		/// Audio stream 0's Codec, or its CodecIdInfo when Codec is null or empty; the result can
		/// still be empty.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[SecurityPermission(SecurityAction.LinkDemand)]
		public static string CheckAudioCodecNameMediaInfo()
		{
			string value = MediaInfoHandle.Get(StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec);
			if (string.IsNullOrEmpty(value))
			{
				value = MediaInfoHandle.Get(StreamKind.Audio, 0, MediaInfoLib.Parameters.CodecIdInfo);
			}
			return value;
		}

        /// <summary>
        /// Video stream 0's CodecInfo, falling back to CodecIdInfo when it is empty.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        [SecurityPermission(SecurityAction.LinkDemand)]
        public static string CheckVideoCodecInfoMediaInfo()
        {
            string value = MediaInfoHandle.Get(StreamKind.Video, 0, MediaInfoLib.Parameters.CodecInfo);
            if (string.IsNullOrEmpty(value))
            {
                value = MediaInfoHandle.Get(StreamKind.Video, 0, MediaInfoLib.Parameters.CodecIdInfo);
            }
            return value;
        }

        /// <summary>
        /// Video stream 0's Format, falling back to FormatInfo when it is empty.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        [SecurityPermission(SecurityAction.LinkDemand)]
        public static string CheckVideoFormatNameMediaInfo()
        {
            string value = MediaInfoHandle.Get(StreamKind.Video, 0, MediaInfoLib.Parameters.Format);
            if (string.IsNullOrEmpty(value))
            {
                value = MediaInfoHandle.Get(StreamKind.Video, 0, MediaInfoLib.Parameters.FormatInfo);
            }
            return value;
        }

        /// <summary>
        /// Audio stream 0's Format, falling back to FormatInfo when it is empty.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        [SecurityPermission(SecurityAction.LinkDemand)]
        public static string CheckAudioFormatNameMediaInfo()
        {
            string value = MediaInfoHandle.Get(StreamKind.Audio, 0, MediaInfoLib.Parameters.Format);
            if (string.IsNullOrEmpty(value))
            {
                value = MediaInfoHandle.Get(StreamKind.Audio, 0, MediaInfoLib.Parameters.FormatInfo);
            }
            return value;
        }

        /// <summary>
        /// Packs four chars into one int, first char in the low byte. For 'v','i','d','s' this
        /// gives 0x76 | 0x69&lt;&lt;8 | 0x64&lt;&lt;16 | 0x73&lt;&lt;24 = 0x73646976. Only the
        /// first char goes through a checked byte cast, which throws OverflowException when its
        /// code is above 255. A fourth char of 128 or more makes the result negative.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static int PackFourCc(char first, char second, char third, char fourth)
        {
            return checked((byte)Strings.Asc(first)) | (Strings.Asc(second) << 8) | (Strings.Asc(third) << 16) | (Strings.Asc(fourth) << 24);
        }

        /// <summary>
        /// Opens filePath through the video file library. It returns true, with result set to
        /// candidate, only when the first three chars of the main header's Title equal a fixed
        /// resource string. Along the way it sets Duration, either from the first video stream or,
        /// when the header reports zero streams or zero initial frames, from main header fields.
        /// Every exit runs the finally block. Errors are logged and give false.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchAviCodec(string filePath, ref string result, string candidate)
        {
            int openResult = default(int);
            IntPtr fileHandle = IntPtr.Zero;
            IntPtr streamHandle = IntPtr.Zero;
            bool matched;
            Avi.AviMainHeader mainHeader;
            int headerSize;
            AviStreamInformation aviStreamInformation;
            try
            {
                NativeMethods.AVIFileInit();
                mainHeader = default(Avi.AviMainHeader);
                // AVIFileOpen takes the handle as a ref int, so the zero handle is passed as an
                // int and the filled value is wrapped back into an IntPtr.
                int file = fileHandle.ToInt32();
                // 32 is the value of Avi.OfSharedDenyWrite. With no write flag set, the file is
                // opened for reading while other openers are denied write access.
                int openStatus = NativeMethods.AVIFileOpen(ref file, filePath, 32, 0);
                fileHandle = new IntPtr(file);
                openResult = openStatus;
                // One specific status skips all header work, and the method falls through to
                // return false after the finally block. Any other status, including other
                // failures, goes on to AVIFileInfo, and a nonzero result from that also ends in
                // false.
                if (openResult != -2147205018)
                {
                    // Passing the marshalled size of AviMainHeader limits AVIFileInfo to what the
                    // struct can hold.
                    headerSize = Marshal.SizeOf(default(Avi.AviMainHeader));
                    if (NativeMethods.AVIFileInfo(fileHandle.ToInt32(), ref mainHeader, headerSize) == 0)
                    {
                        if (!(mainHeader.StreamCount == 0) & !(mainHeader.InitialFrames == 0))
                        {
                            aviStreamInformation = default(AviStreamInformation);
                            // Asks for video stream 0 using the 'vids' code built by PackFourCc.
                            // The HRESULT is kept in the shared LastHResult.
                            LastHResult = NativeMethods.AVIFileGetStream(fileHandle.ToInt32(), ref streamHandle, PackFourCc('v', 'i', 'd', 's'), 0);
                            if (LastHResult == 0)
                            {
                                LastHResult = NativeMethods.AVIStreamInfo(streamHandle, ref aviStreamInformation, Marshal.SizeOf(aviStreamInformation));
                                if ((LastHResult == 0) & (streamHandle != IntPtr.Zero))
                                {
                                    // Frames divided by frames per second: Length 300, Rate 30,
                                    // Scale 1 gives 300 / (30 / 1.0) = 10. The double cast stops
                                    // integer division, so Rate 30000 and Scale 1001 give about
                                    // 29.97 frames per second rather than 29. If either stream
                                    // call fails, Duration keeps the value it already had.
                                    Duration = aviStreamInformation.Length / (aviStreamInformation.Rate / (double)aviStreamInformation.Scale);
                                }
                            }
                        }
                        else
                        {
                            // Computed in double, so a zero Width or SuggestedBufferSize gives
                            // infinity, zero or NaN instead of throwing.
                            Duration = mainHeader.Height / (mainHeader.Width / (double)mainHeader.SuggestedBufferSize);
                        }
                        // Compares the first three Title chars, case-sensitively, with a resource
                        // string. This alone decides the return value, whether or not Duration was
                        // set.
                        if (Operators.CompareString(Conversions.ToString(mainHeader.Title[0]) + Conversions.ToString(mainHeader.Title[1]) + Conversions.ToString(mainHeader.Title[2]), StringResources.ResourceStrings.ibDlAA8CF5(11054), TextCompare: false) == 0)
                        {
                            result = candidate;
                            matched = true;
                            return matched;
                        }
                        matched = false;
                        return matched;
                    }
                }
            }
            catch (Exception ex)
            {
                // Records the exception in the Visual Basic Err object while it is logged, then
                // clears it. The message and stack trace are written through resource format
                // strings.
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                WriteIntoLog(StringResources.ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.ibDlAA8CF5(22848), ex2.Message, StringResources.ResourceStrings.ibDlAA8CF5(3220), StringResources.ResourceStrings.ibDlAA8CF5(3220), ex2.StackTrace) + StringResources.ResourceStrings.ibDlAA8CF5(3220));
                matched = false;
                ProjectData.ClearProjectError();
                return matched;
            }
            finally
            {
                // Releases the stream and file handles only when the open did not return that one
                // status. AVIFileExit runs in every case to balance AVIFileInit. Cleanup
                // exceptions are swallowed so they cannot replace the method's return value.
                try
                {
                    if (openResult != -2147205018)
                    {
                        if (streamHandle != IntPtr.Zero)
                        {
                            LastHResult = NativeMethods.AVIStreamRelease(streamHandle);
                        }
                        if (fileHandle != IntPtr.Zero)
                        {
                            NativeMethods.AVIFileRelease(fileHandle);
                        }
                    }
                    NativeMethods.AVIFileExit();
                }
                catch (Exception ex3)
                {
                    ProjectData.SetProjectError(ex3);
                    ProjectData.ClearProjectError();
                }
            }
            // Reached only when the open status or AVIFileInfo ended the work without an
            // exception.
            return false;
        }

        /// <summary>
        /// Matches when the DirectShow audio subtype is PCM or WAVE, and only while
        /// AllowFallbackProbe is set. handled ends true on every return, so false means either no
        /// match or a disabled probe.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchPcmAudio(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            if (AllowFallbackProbe)
            {
                if ((MediaInfoServices.AudioAMMediaType.subType == MediaSubType.PCM) | (MediaInfoServices.AudioAMMediaType.subType == MediaSubType.WAVE))
                {
                    result = candidate;
                    handled = true;
                    return true;
                }
                handled = true;
                return false;
            }
            handled = true;
            return false;
        }

        /// <summary>
        /// Follows the PCM pattern for the DolbyAC3 and DOLBY_AC3_SPDIF subtypes; handled is true
        /// on every return.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchAc3Audio(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            if (AllowFallbackProbe)
            {
                if ((MediaInfoServices.AudioAMMediaType.subType == MediaSubType.DolbyAC3) | (MediaInfoServices.AudioAMMediaType.subType == MediaSubType.DOLBY_AC3_SPDIF))
                {
                    result = candidate;
                    handled = true;
                    return true;
                }
                handled = true;
                return false;
            }
            handled = true;
            return false;
        }

        /// <summary>
        /// Compares audio stream 0's Codec, ignoring case, with two resource strings. The
        /// non-short-circuit | runs both Get calls. When MediaInfo is not opened it returns false
        /// with handled still false.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchAudioCodecAlias(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            if (MediaInfoOpened)
            {
                if ((string.Compare(MediaInfoHandle.Get(StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec), StringResources.ResourceStrings.ibDlAA8CF5(22998), true, CultureInfo.InvariantCulture) == 0 ? true : false) | (string.Compare(MediaInfoHandle.Get(StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec), StringResources.ResourceStrings.ibDlAA8CF5(23014), true, CultureInfo.InvariantCulture) == 0 ? true : false))
                {
                    result = candidate;
                    handled = true;
                    return true;
                }
                handled = true;
                return false;
            }
            return false;
        }

        /// <summary>
        /// Reads seven bytes starting at offset 8 and compares them as ASCII, ignoring case, with a
        /// resource string. The FileStream is opened outside the try, so a missing or locked file
        /// throws out of the method with handled still false. Seek and read errors are caught and
        /// logged, and give false with handled true.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchFileHeader(string filePath, ref string result, string candidate, ref bool handled)
        {
            handled = false;
            using (FileStream fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                try
                {
                    byte[] header = new byte[7];
                    fileStream.Seek(8L, SeekOrigin.Begin);
                    // On a short file Read can return fewer than seven bytes; the unread bytes
                    // stay zero and decode as NUL chars that take part in the comparison.
                    fileStream.Read(header, 0, header.Length);
                    string signature = Encoding.ASCII.GetString(header);
                    if (string.Compare(signature, StringResources.ResourceStrings.ibDlAA8CF5(5072), StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        result = candidate;
                        handled = true;
                        return true;
                    }
                    handled = true;
                    return false;
                }
                catch (Exception ex)
                {
                    ProjectData.SetProjectError(ex);
                    WriteIntoLog(StringResources.ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.ibDlAA8CF5(22848), ex.Message, StringResources.ResourceStrings.ibDlAA8CF5(3220), StringResources.ResourceStrings.ibDlAA8CF5(3220), ex.StackTrace) + StringResources.ResourceStrings.ibDlAA8CF5(3220));
                    handled = true;
                    bool matched = false;
                    ProjectData.ClearProjectError();
                    return matched;
                }
            }
        }

        /// <summary>
        /// Returns true with result set to candidate in every case but one: MediaInfo is opened,
        /// the candidate equals one of three resource names, and neither video stream 0 nor audio
        /// stream 0 has, in a field named by a resource string, one of the listed values. Only then
        /// does it return false. handled is true on every return.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchMediaFormat(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            if (MediaInfoOpened)
            {
                MediaInfo mediaInfo = MediaInfoHandle;
                // Lower-casing changes nothing for an OrdinalIgnoreCase comparison, but a null
                // candidate throws NullReferenceException here.
                if ((string.Compare(candidate.ToLower(CultureInfo.InvariantCulture), StringResources.ResourceStrings.ibDlAA8CF5(23034), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(candidate.ToLower(CultureInfo.InvariantCulture), StringResources.ResourceStrings.ibDlAA8CF5(23042), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(candidate.ToLower(CultureInfo.InvariantCulture), StringResources.ResourceStrings.ibDlAA8CF5(23050), StringComparison.OrdinalIgnoreCase) == 0 ? true : false))
                {
                    // Each of the four accepted video values is checked with its own Get call. The
                    // last comparison uses culture-invariant ignore-case instead of ordinal
                    // ignore-case.
                    if ((string.Compare(mediaInfo.Get(StreamKind.Video, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23072), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Video, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23084), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Video, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23096), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Video, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23108), true, CultureInfo.InvariantCulture) == 0 ? true : false))
                    {
                        result = candidate;
                        handled = true;
                        return true;
                    }
                    // Ten accepted audio values, each read with its own Get call; any one of them
                    // equal accepts the candidate.
                    if ((string.Compare(mediaInfo.Get(StreamKind.Audio, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23122), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Audio, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23134), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Audio, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(11342), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Audio, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23146), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Audio, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23158), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Audio, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23170), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Audio, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23182), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Audio, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23194), StringComparison.OrdinalIgnoreCase) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Audio, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23206), true, CultureInfo.InvariantCulture) == 0 ? true : false) | (string.Compare(mediaInfo.Get(StreamKind.Audio, 0, StringResources.ResourceStrings.ibDlAA8CF5(23058)), StringResources.ResourceStrings.ibDlAA8CF5(23236), StringComparison.OrdinalIgnoreCase) == 0 ? true : false))
                    {
                        result = candidate;
                        handled = true;
                        return true;
                    }
                    handled = true;
                    return false;
                }
                // A candidate outside the three names is accepted without looking at any stream.
                result = candidate;
                handled = true;
                return true;
            }
            // Without an opened MediaInfo the candidate is accepted too.
            result = candidate;
            handled = true;
            return true;
        }

        /// <summary>
        /// Ordinal ignore-case match of audio stream 0's Codec against one resource string. handled
        /// is true on every return, including when MediaInfo is not opened.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchAudioCodec(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            if (MediaInfoOpened)
            {
                if (string.Compare(MediaInfoHandle.Get(StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec), StringResources.ResourceStrings.ibDlAA8CF5(10650), StringComparison.OrdinalIgnoreCase) == 0)
                {
                    result = candidate;
                    handled = true;
                    return true;
                }
                handled = true;
                return false;
            }
            handled = true;
            return false;
        }

        /// <summary>
        /// Same pattern as TryMatchAudioCodec, but it reads the general stream's Codec.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchGeneralCodec(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            if (MediaInfoOpened)
            {
                if (string.Compare(MediaInfoHandle.Get(StreamKind.General, 0, MediaInfoLib.Parameters.Codec), StringResources.ResourceStrings.ibDlAA8CF5(10640), StringComparison.OrdinalIgnoreCase) == 0)
                {
                    result = candidate;
                    handled = true;
                    return true;
                }
                handled = true;
                return false;
            }
            handled = true;
            return false;
        }

        /// <summary>
        /// Matches when the DirectShow video subtype is Asf, checked only while AllowFallbackProbe
        /// is set; handled is true on every return.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchAsfVideo(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            if (AllowFallbackProbe)
            {
                if (MediaInfoServices.VideoAMMediaType.subType == MediaSubType.Asf)
                {
                    result = candidate;
                    handled = true;
                    return true;
                }
                handled = true;
                return false;
            }
            handled = true;
            return false;
        }

        /// <summary>
        /// Compares audio stream 0's Codec with one resource string using culture-invariant
        /// ignore-case; handled is true on every return.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchAudioCodecIgnoreCase(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            if (MediaInfoOpened)
            {
                if (string.Compare(MediaInfoHandle.Get(StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec), StringResources.ResourceStrings.ibDlAA8CF5(23248), true, CultureInfo.InvariantCulture) == 0)
                {
                    result = candidate;
                    handled = true;
                    return true;
                }
                handled = true;
                return false;
            }
            handled = true;
            return false;
        }

        /// <summary>
        /// Compares audio stream 0's Codec field, not its Format, with one resource string, ordinal
        /// ignoring case.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryMatchAudioFormat(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            if (MediaInfoOpened)
            {
                if (string.Compare(MediaInfoHandle.Get(StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec), StringResources.ResourceStrings.ibDlAA8CF5(23272), StringComparison.OrdinalIgnoreCase) == 0)
                {
                    result = candidate;
                    handled = true;
                    return true;
                }
                handled = true;
                return false;
            }
            handled = true;
            return false;
        }

        /// <summary>
        /// Always returns true with handled true. result becomes video stream 0's FormatFamily when
        /// that is non-empty and contains candidate (an ordinal, case-sensitive check), and
        /// candidate otherwise. Example: family "ABC-2" with candidate "ABC" gives "ABC-2", while
        /// candidate "XYZ" gives "XYZ". An empty candidate is contained in every family, so it
        /// yields the family. MediaInfoHandle must be set.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryResolveVideoFamily(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            string family = MediaInfoHandle.Get(StreamKind.Video, 0, MediaInfoLib.Parameters.FormatFamily);
            if (!string.IsNullOrEmpty(family))
            {
                if (family.Contains(candidate))
                {
                    result = family;
                }
                else
                {
                    result = candidate;
                }
            }
            else
            {
                result = candidate;
            }
            handled = true;
            return true;
        }

        /// <summary>
        /// Resolves result the same way as TryResolveVideoFamily. When MediaInfoHandle is null it
        /// returns false instead, leaving handled false and result unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool TryResolveVideoFamilyDirect(ref string result, string candidate, ref bool handled)
        {
            handled = false;
            bool resolved = default(bool);
            if (MediaInfoHandle != null)
            {
                string family = MediaInfoHandle.Get(StreamKind.Video, 0, MediaInfoLib.Parameters.FormatFamily);
                if (!string.IsNullOrEmpty(family))
                {
                    if (family.Contains(candidate))
                    {
                        result = family;
                    }
                    else
                    {
                        result = candidate;
                    }
                }
                else
                {
                    result = candidate;
                }
                handled = true;
                return true;
            }
            return resolved;
        }
    }
}
