/*
 * Reads one media file's stream properties (frame height and width, interlacing, video and audio
 * bitrates, aspect ratio, channels, sample rate, codec names and frame rate) and stores them in a
 * MediaInfoRecord passed by reference and in static fields of GlobalsMod. Most methods start from
 * the DirectShow VideoHeader and AudioFormat structures and query the MediaInfo handle when a
 * header value is zero or out of range, while others start from MediaInfo and fall back to
 * GetInfoValue with the DirectShow selector when AllowFallbackProbe is set and VideoHeader is not
 * null. Validation failures are reported through a failed flag together with messageLines and
 * GlobalsMod.LastError; most read errors are caught and discarded, with the VB project error set
 * and then cleared. ReadContainerCodec clears IsPlayable and AudioPresent, and ScanStreamPresence
 * only ever sets them, so a scan that runs before the codec read has its results cleared.
 */
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Globalization;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;
using System.ServiceProcess;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using TestEngine.MediaInfoLib;

namespace TestEngine
{
	public sealed partial class GlobalsMod
	{
		/// <summary>
		/// Takes the height from MediaInfoServices or from the DirectShow bitmap header, depending
		/// on the file extension, and may replace it with the probe's value. Every path returns
		/// false, so callers must read failed to learn the outcome. On failure, messageLines holds
		/// the catalog message split at '*' and record.Height is left unchanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool ValidateHeight(ref GlobalsMod.MediaInfoRecord record, ref string[] messageLines, System.IO.FileInfo file, ref bool failed)
		{
			failed = false;
			if (file.Extension.ToLower(System.Globalization.CultureInfo.InvariantCulture) == StringResources.ResourceStrings.ibDlAA8CF5(2588))
			{
				VideoHeight = TestEngine.GlobalsMod.MediaInfoServices.Height;
			}
			else
			{
				VideoHeight = TestEngine.GlobalsMod.VideoHeader.BmiHeader.Height;
			}
			// The probe is consulted when the header height is zero, the extension matches the
			// resource-selected type, or the height exceeds MaxHeight; a limit of -1 disables
			// the size check.
			if (VideoHeight == 0 | ((file.Extension.ToLower(System.Globalization.CultureInfo.InvariantCulture) == StringResources.ResourceStrings.ibDlAA8CF5(16412))) | (VideoHeight > MaxHeight & (MaxHeight != -1)))
			{
				// If MediaInfo is not open there is no second source, so a height that needed
				// checking fails outright.
				if (MediaInfoOpened)
				{
					VideoHeight = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(ReadMediaValue("Height", GlobalsMod.InfoKindSelector.MediaInfo));
					// The probe value must be nonzero and at most 2500. For example, 2160 is
					// accepted and 4320 fails.
					if ((VideoHeight == 0 | VideoHeight > 2500))
					{
						LastException = new System.Exception("Invalid audio or video streams for valid file");
						messageLines = MessageCatalog.Messages.InvalidStreamsMessage().Split('*');
						GlobalsMod.LastError = ErrorMessage.InvalidAudioVideoStreams;
						failed = true;
						return false;
					}
				}
				else
				{
					LastException = new System.Exception("Invalid audio or video streams for valid file");
					messageLines = MessageCatalog.Messages.InvalidStreamsMessage().Split('*');
					GlobalsMod.LastError = ErrorMessage.InvalidAudioVideoStreams;
					failed = true;
					return false;
				}
			}
			// The height is stored only on the success path, whether it came from the header or
			// from the probe.
			record.Height = VideoHeight;
			return false;
		}
		/// <summary>
		/// Sets record.Interlaced from the first video stream's ScanType, comparing without regard
		/// to case or surrounding spaces. Any value other than "interlaced", such as "Progressive"
		/// or "MBAFF", gives false.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ReadInterlaced(ref GlobalsMod.MediaInfoRecord record)
		{
			try
			{
				string scanType = string.Empty;
				scanType = GlobalsMod.MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.ScanType);
				if (!string.IsNullOrEmpty(scanType))
				{
					if (scanType.Trim().ToLower(System.Globalization.CultureInfo.InvariantCulture) == "interlaced")
					{
						record.Interlaced = true;
					}
					else
					{
						record.Interlaced = false;
					}
				}
			}
			catch (System.Exception ex)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				// When ScanType is empty, Interlaced keeps its earlier value.
				record.Interlaced = false;
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
		}
		/// <summary>
		/// The bitrate argument is only scratch space for TryParse, because it is passed by value
		/// and the caller's variable never changes. bitrateText is passed by reference, so the
		/// caller sees the raw probe text.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ReadVideoBitrate(ref GlobalsMod.MediaInfoRecord record, ref string bitrateText, int bitrate)
		{
			try
			{
				// The probe is consulted only when the header has no bitrate, and its bits per
				// second value is written back into the shared header. For example, 4,499,600
				// becomes 4500.
				if (TestEngine.GlobalsMod.VideoHeader.BitRate == 0)
				{
					bitrateText = string.Empty;
					bitrateText = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(ReadMediaValue("Bitrate", GlobalsMod.InfoKindSelector.MediaInfo));
					if (!string.IsNullOrEmpty(bitrateText) && int.TryParse(bitrateText, out bitrate))
					{
						TestEngine.GlobalsMod.VideoHeader.BitRate = Convert.ToInt32(Math.Round(bitrate / 1000.0));
					}
				}
			}
			catch (System.Exception ex)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
			// This runs after the try block, so the record gets the header's bitrate even when the
			// probe read failed.
			record.VideoBitrate = TestEngine.GlobalsMod.VideoHeader.BitRate;
		}
		/// <summary>
		/// The aspect ratio comes from MediaInfo through ReadMediaValue and is converted with VB
		/// decimal conversion rules. A value that cannot be converted throws here, because nothing
		/// in this method catches it.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ReadAspectRatio(ref GlobalsMod.MediaInfoRecord record)
		{
			decimal aspectRatio = Microsoft.VisualBasic.CompilerServices.Conversions.ToDecimal(ReadMediaValue("DISPLAY_ASPECT_RATIO", GlobalsMod.InfoKindSelector.MediaInfo));
			if (decimal.Compare(aspectRatio, decimal.Zero) == 0)
			{
				// Falls back to the DirectShow header when MediaInfo yields zero for the aspect
				// ratio.
				aspectRatio = Microsoft.VisualBasic.CompilerServices.Conversions.ToDecimal(ReadMediaValue("DISPLAY_ASPECT_RATIO", GlobalsMod.InfoKindSelector.DirectShow));
			}
			record.DisplayAspectRatio = aspectRatio;
		}
		/// <summary>
		/// Starts from the DirectShow channel count and asks MediaInfo only when the header reports
		/// 0 or 2 channels. The probe's count is adopted only when it is larger, so a header of 2
		/// with a probe of 6 gives 6.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static string ReadChannelLayout(ref GlobalsMod.MediaInfoRecord record)
		{
			ChannelCount = TestEngine.GlobalsMod.AudioFormat.nChannels;
			string layout;
			int probedChannels = default(int);
			if (ChannelCount == 2 | (ChannelCount == 0))
			{
				if (MediaInfoOpened)
				{
					probedChannels = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(ReadMediaValue("Channel(s)", GlobalsMod.InfoKindSelector.MediaInfo));
				}
				// A probe result of 0, or the probe not being run, keeps the header count.
				if ((probedChannels != 0) && (probedChannels > ChannelCount))
				{
					ChannelCount = probedChannels;
				}
			}
			// Only exactly one channel is labelled Mono. Zero, two or more channels are all
			// labelled Stereo, but record.Channels still holds the real count.
			if (ChannelCount == 1)
			{
				layout = "Mono";
			}
			else
			{
				layout = "Stereo";
			}
			record.Channels = ChannelCount;
			return layout;
		}
		/// <summary>
		/// Converts the header's samples per second to kilohertz with Math.Round, so 44100 gives 44
		/// and 48000 gives 48.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static int GetAudioSampleRateKhz()
		{
			int sampleRate = Convert.ToInt32(Math.Round(TestEngine.GlobalsMod.AudioFormat.nSamplesPerSec / 1000.0));
			if ((sampleRate == 0) && MediaInfoOpened)
			{
				// The probe value is returned exactly as ReadMediaValue gives it, without the
				// division by 1000 used on the header path.
				sampleRate = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(ReadMediaValue("SamplingRate", GlobalsMod.InfoKindSelector.MediaInfo));
			}
			return sampleRate;
		}
		/// <summary>
		/// Sets record.AudioBitrate in kilobits per second, preferring the MediaInfo value. For
		/// example, a header of 16000 bytes per second becomes 128000 bits and then 128.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ReadAudioBitrate(ref GlobalsMod.MediaInfoRecord record)
		{
			int bitrate = default(int);
			if (MediaInfoOpened)
			{
				bitrate = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(ReadMediaValue(StringResources.ResourceStrings.ibDlAA8CF5(22808), GlobalsMod.InfoKindSelector.MediaInfo));
			}
			if (bitrate == 0)
			{
				// The fallback is the header's average bytes per second, turned into bits so the
				// division below gives kilobits as on the probe's path.
				bitrate = TestEngine.GlobalsMod.AudioFormat.nAvgBytesPerSec * 8;
			}
			// Math.Round uses banker's rounding here, so exactly 127.5 becomes 128 and 126.5
			// becomes 126.
			record.AudioBitrate = Convert.ToInt32(Math.Round(bitrate / 1000.0));
		}
		/// <summary>
		/// Returns a codec name chosen by file extension, and passes the container-level codec back
		/// through generalCodec. It also sets HasCodec and record.CodecName and resets the
		/// playability and audio flags.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static string ReadContainerCodec(ref GlobalsMod.MediaInfoRecord record, System.IO.FileInfo file, ref string generalCodec)
		{
			string codec = string.Empty;
			IsPlayable = false;
			AudioPresent = false;
			try
			{
				generalCodec = MediaInfoHandle.Get(MediaInfoLib.StreamKind.General, 0, MediaInfoLib.Parameters.Codec);
				if (string.IsNullOrEmpty(generalCodec))
				{
					HasCodec = false;
				}
				else
				{
					HasCodec = true;
				}
				record.CodecName = generalCodec;
				// For the extension from the resource string, ".avi", and the four other resource
				// extensions, the first video stream's codec is used, then the first audio
				// stream's codec when the file has no video codec.
				if (String.Compare(file.Extension, StringResources.ResourceStrings.ibDlAA8CF5(16412), true, CultureInfo.InvariantCulture) == 0)
				{
					codec = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.Codec);
					if (string.IsNullOrEmpty(codec))
					{
						codec = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec);
					}
				}
				else if (String.Compare(file.Extension, ".avi", StringComparison.OrdinalIgnoreCase) == 0)
				{
					codec = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.Codec);
					if (string.IsNullOrEmpty(codec))
					{
						codec = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec);
					}
				}
				else if (String.Compare(file.Extension, StringResources.ResourceStrings.ibDlAA8CF5(20570), StringComparison.OrdinalIgnoreCase) == 0 | String.Compare(file.Extension, StringResources.ResourceStrings.ibDlAA8CF5(24350), StringComparison.OrdinalIgnoreCase) == 0 | String.Compare(file.Extension, StringResources.ResourceStrings.ibDlAA8CF5(24360), StringComparison.OrdinalIgnoreCase) == 0 | String.Compare(file.Extension, StringResources.ResourceStrings.ibDlAA8CF5(24370), StringComparison.OrdinalIgnoreCase) == 0)
				{
					codec = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.Codec);
					if (string.IsNullOrEmpty(codec))
					{
						codec = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec);
					}
				}
				else
				{
					// For every other extension the returned codec is the same general codec
					// already placed in generalCodec.
					codec = MediaInfoHandle.Get(MediaInfoLib.StreamKind.General, 0, MediaInfoLib.Parameters.Codec);
				}
				// HasWmaV2OrProAudio is only ever set to true here, never cleared, so an earlier
				// true value survives later files.
				if (String.Compare(generalCodec, "ASF", true, CultureInfo.InvariantCulture) == 0)
				{
					string audioCodec = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.Codec);
					if (String.Compare(audioCodec, "wmav2", StringComparison.OrdinalIgnoreCase) == 0 | String.Compare(audioCodec, "wmapro", true, CultureInfo.InvariantCulture) == 0)
					{
						HasWmaV2OrProAudio = true;
					}
				}
			}
			catch (System.Exception ex)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				// On an exception the message and stack trace are logged between separator
				// strings, and the method returns whatever codec value had been assigned before
				// the throw, possibly empty.
				string separator = StringResources.ResourceStrings.ibDlAA8CF5(3220);
				WriteIntoLog(separator + String.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.ibDlAA8CF5(24088), ex.Message, separator, separator, ex.StackTrace) + separator);
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
			return codec;
		}
		/// <summary>
		/// Checks stream indexes 0 to streamCount − 1 for video or audio counts above zero. A
		/// streamCount of zero or less runs no iterations and leaves every flag untouched.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ScanStreamPresence(int streamCount)
		{
			int first = 0;
			int index = first;
			int last = streamCount - 1;
			for (index = 0; index <= last; index++)
			{
				// Flags are only raised, never lowered, so one stream that has video is enough to
				// mark the file playable.
				if (MediaInfoHandle.CountGet(MediaInfoLib.StreamKind.Video, index) > 0)
				{
					IsPlayable = true;
					HasVideo = true;
				}
				if (MediaInfoHandle.CountGet(MediaInfoLib.StreamKind.Audio, index) > 0)
				{
					AudioPresent = true;
					AudioStreamFound = true;
				}
			}
		}
		/// <summary>
		/// Returns the first video stream's codec. If the MediaInfo call throws, it returns an
		/// empty string and sets HasCodec to false.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static string ReadVideoCodec()
		{
			string codec;
			try
			{
				codec = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.Codec);
				if (string.IsNullOrEmpty(GlobalsMod.CurrentRecord.VideoCodecName))
				{
					HasCodec = false;
				}
				else
				{
					HasCodec = true;
				}
			}
			catch (System.Exception ex)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				HasCodec = false;
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
				return string.Empty;
			}
			return codec;
		}
		/// <summary>
		/// Returns the video width as text and sets the shared VideoWidth field, or returns an
		/// empty string with failed set to true. failed is never reset to false, so the caller must
		/// clear it first.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static string ReadWidth(ref bool failed)
		{
			string widthText = string.Empty;
			widthText = GlobalsMod.MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.Width, MediaInfoLib.InfoKind.Text);
			// An empty MediaInfo width can be replaced only by the DirectShow value through
			// GetInfoValue, and that value must be positive.
			if (string.IsNullOrEmpty(widthText))
			{
				if ((AllowFallbackProbe) & (VideoHeader != null))
				{
					VideoWidth = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(GetInfoValue("Width", GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
					if (VideoWidth <= 0)
					{
						failed = true;
					}
					else
					{
						return Convert.ToString(VideoWidth);
					}
				}
				else
				{
					failed = true;
				}
			}
			else
			{
				// int.Parse throws on text that is not an integer, and the exception propagates
				// because this method has no catch.
				VideoWidth = int.Parse(widthText, System.Globalization.CultureInfo.InvariantCulture);
				// Widths below 10 count as unreliable, so a probe value of 8 is replaced by the
				// DirectShow width. A width of 8 with no fallback available sets failed.
				if (VideoWidth < 10)
				{
					if ((AllowFallbackProbe) & (VideoHeader != null))
					{
						VideoWidth = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(GetInfoValue("Width", GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
						if (VideoWidth <= 0)
						{
							failed = true;
						}
						else
						{
							return Convert.ToString(VideoWidth);
						}
					}
					else
					{
						failed = true;
					}
				}
				// This final check also covers a negative parsed width that passed the under-10
				// branch without a fallback.
				if (VideoWidth <= 0)
				{
					failed = true;
				}
				else
				{
					return Convert.ToString(VideoWidth);
				}
			}
			return string.Empty;
		}
		/// <summary>
		/// Follows the same steps as ReadWidth, but for height and the shared VideoHeight field.
		/// Here only zero counts as a failure, where ReadWidth fails on any value of zero or less.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static string ReadHeight(ref bool failed)
		{
			string heightText = string.Empty;
			heightText = GlobalsMod.MediaInfoHandle.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.Height, MediaInfoLib.InfoKind.Text);
			if (string.IsNullOrEmpty(heightText))
			{
				if (AllowFallbackProbe & (VideoHeader != null))
				{
					VideoHeight = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(GetInfoValue("Height", GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
					// A DirectShow fallback height of zero sets failed and falls through to return
					// an empty string.
					if (VideoHeight == 0)
					{
						failed = true;
					}
					else
					{
						return Convert.ToString(VideoHeight);
					}
				}
				else
				{
					failed = true;
				}
			}
			else
			{
				VideoHeight = int.Parse(heightText, System.Globalization.CultureInfo.InvariantCulture);
				if (VideoHeight < 10)
				{
					if ((AllowFallbackProbe) & (VideoHeader != null))
					{
						VideoHeight = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(GetInfoValue("Height", GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
						if (VideoHeight == 0)
						{
							failed = true;
						}
						else
						{
							return Convert.ToString(VideoHeight);
						}
					}
					else
					{
						failed = true;
					}
				}
				if (VideoHeight == 0)
				{
					failed = true;
				}
				else
				{
					return Convert.ToString(VideoHeight);
				}
			}
			return string.Empty;
		}
		/// <summary>
		/// Sets the shared FrameRate field as a whole number of frames per second. It uses the
		/// reported frame rate first, then frame count divided by Duration, then the DirectShow
		/// value.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ReadFrameCount()
		{
			{
				var withBlock = MediaInfoHandle;
				try
				{
					string frameRate = withBlock.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.FrameRate);
					string originalFrameRate = withBlock.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.FrameRateOriginalString);
					// When the original frame rate string is present it replaces FrameRate, after
					// the resource-named text is removed and trailing spaces are trimmed.
					if (!string.IsNullOrEmpty(originalFrameRate))
					{
						frameRate = originalFrameRate;
						frameRate = frameRate.Replace(StringResources.ResourceStrings.ibDlAA8CF5(22538), "");
						frameRate = frameRate.TrimEnd(' ');
					}
					if (string.IsNullOrEmpty(frameRate))
					{
						// With no frame rate text, the rate is derived from the frame count. For
						// example, 900 frames with a Duration of 30 gives 30.
						string frameCountText = withBlock.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.FrameCount);
						if (string.IsNullOrEmpty(frameCountText))
						{
							if ((AllowFallbackProbe) & (VideoHeader != null))
							{
								FrameRate = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.ibDlAA8CF5(22538), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
							}
						}
						else
						{
							try
							{
								int frameCount = int.Parse(frameCountText, System.Globalization.CultureInfo.InvariantCulture);
								// Any failure to parse or divide drops to the DirectShow value,
								// and FrameRate keeps its previous value when no fallback is
								// allowed.
								FrameRate = Convert.ToInt32(Math.Round(frameCount / Duration));
							}
							catch (System.Exception parseError)
							{
								Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(parseError);
								if ((AllowFallbackProbe) & (VideoHeader != null))
								{
									FrameRate = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.ibDlAA8CF5(22538), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
								}
								Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
							}
						}
					}
					else
					{
						// The frame rate is rounded to an integer, e.g. 29.97 becomes 30.
						FrameRate = System.Convert.ToInt32(decimal.Parse(frameRate, System.Globalization.CultureInfo.InvariantCulture));
					}
				}
				catch (System.Exception readError)
				{
					// Anything thrown in the main path, including a frame rate text that
					// decimal.Parse rejects, retries using the frame count. A failure there tries
					// DirectShow once more.
					Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(readError);
					try
					{
						string fallbackCountText = withBlock.Get(MediaInfoLib.StreamKind.Video, 0, MediaInfoLib.Parameters.FrameCount);
						if (string.IsNullOrEmpty(fallbackCountText))
						{
							if (AllowFallbackProbe & (VideoHeader != null))
							{
								FrameRate = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.ibDlAA8CF5(22538), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
							}
						}
						else
						{
							int fallbackCount = int.Parse(fallbackCountText, System.Globalization.CultureInfo.InvariantCulture);
							FrameRate = Convert.ToInt32(Math.Round(fallbackCount / Duration));
						}
					}
					catch (System.Exception fallbackError)
					{
						Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(fallbackError);
						if ((AllowFallbackProbe) & (VideoHeader != null))
						{
							FrameRate = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.ibDlAA8CF5(22538), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
						}
						Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
					}
					Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
				}
			}
		}
		/// <summary>
		/// Same as ReadVideoBitrate, but it can also create a header when VideoHeader is null. The
		/// bitrate argument is a by-value scratch variable.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ReadBitrateFromStream(ref GlobalsMod.MediaInfoRecord record, ref string bitrateText, int bitrate)
		{
			try
			{
				// Probe bits per second are divided by 1000 and rounded, so 1,200,000 becomes
				// 1200.
				if ((VideoHeader != null) && VideoHeader.BitRate == 0)
				{
					bitrateText = string.Empty;
					bitrateText = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(ReadMediaValue("Bitrate", GlobalsMod.InfoKindSelector.MediaInfo));
					if (!string.IsNullOrEmpty(bitrateText))
					{
						if (int.TryParse(bitrateText, out bitrate))
						{
							VideoHeader.BitRate = Convert.ToInt32(Math.Round(bitrate / 1000.0));
						}
					}
				}
				else if (VideoHeader == null)
				{
					// When there is no header, a new one is created for the probe's bitrate; a
					// header that already has a nonzero bitrate is kept as it is.
					VideoHeader = new DirectShowLib.VideoInfoHeader();
					bitrateText = string.Empty;
					bitrateText = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(ReadMediaValue("Bitrate", GlobalsMod.InfoKindSelector.MediaInfo));
					if (!string.IsNullOrEmpty(bitrateText) && int.TryParse(bitrateText, out bitrate))
					{
						VideoHeader.BitRate = Convert.ToInt32(Math.Round(bitrate / 1000.0));
					}
				}
			}
			catch (System.Exception ex)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
			// By this point VideoHeader is never null, so the record always receives the header's
			// bitrate, which is zero if the probe text was empty or not numeric.
			record.VideoBitrate = VideoHeader.BitRate;
		}
		/// <summary>
		/// Reports an unsupported codec when VideoCodecName contains "mpeg-1" in any case, for
		/// example "MPEG-1 Video". The return value is always false, and failure is signalled
		/// through failed, LastError and messageLines. VideoCodecName must not be null, because
		/// ToLower is called on it directly.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool CheckUnsupportedCodec(ref GlobalsMod.MediaInfoRecord record, ref string[] messageLines, ref bool failed)
		{
			failed = false;
			if (record.VideoCodecName.ToLower(System.Globalization.CultureInfo.InvariantCulture).Contains("mpeg-1"))
			{
				string profile = "2 or 2+";
				if ((record.VideoCodecName.ToLower(System.Globalization.CultureInfo.InvariantCulture).Contains("mpeg-1")))
				{
					profile = "1 or 1ss";
				}
				// The catalog message is formatted with the profile text and split at '*' into
				// display lines.
				messageLines = System.String.Format(System.Globalization.CultureInfo.InvariantCulture, MessageCatalog.Messages.MpegProfileNotSupportedMessage(), profile).Split('*');
				GlobalsMod.LastError = ErrorMessage.UnsupportedVideoCodec;
				failed = true;
				return false;
			}
			return false;
		}
		/// <summary>
		/// Sets bitrate in kilobits per second from the first audio stream's MediaInfo bitrate. It
		/// leaves bitrate unchanged when the text is empty, equals "DS_ERROR", or fails to parse.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ParseAudioBitrate(ref int bitrate)
		{
			try
			{
				string bitrateText = MediaInfoHandle.Get(MediaInfoLib.StreamKind.Audio, 0, MediaInfoLib.Parameters.Bitrate);
				try
				{
					int slashIndex;
					if (!string.IsNullOrEmpty(bitrateText))
					{
						slashIndex = bitrateText.IndexOf("/", StringComparison.OrdinalIgnoreCase);
						if (slashIndex != -1)
						{
							// Only the text after the first slash is kept, and " kbps" is removed,
							// so "a/128000" becomes "128000".
							bitrateText = bitrateText.Substring(slashIndex + 1).Replace(" kbps", "");
						}
					}
				}
				catch (System.Exception ex)
				{
					Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
					Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
				}
				if ((bitrateText != string.Empty) & (bitrateText != "DS_ERROR"))
				{
					// The probe text is read as bits per second, so "128000" gives 128. A parse
					// failure is caught by the outer handler and bitrate keeps its earlier value.
					bitrate = Convert.ToInt32(Math.Round(int.Parse(bitrateText, System.Globalization.CultureInfo.InvariantCulture) / 1000.0));
					return;
				}
			}
			catch (System.Exception ex)
			{
				Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
				Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
			}
		}
	}
}
