/*
 * Checks media files through MediaInfo and DirectShow and keeps the results in GlobalsMod's shared
 * static fields. CheckMpegFormat and IsFileTypeMpegable open a MediaInfo handle only when
 * MediaInfoOpened is false, then set that flag so later calls reuse the handle. Each of them tests
 * the lower-cased codec list from CheckFormatFromMediaInfo against fixed names. GetPin finds a
 * filter pin by direction and records each COM result in LastHResult. LoadFrameRate,
 * ResolveVideoWidth and ValidateDimensions fill or check FrameRate and VideoWidth, falling back to
 * MediaInfo values. Failures are reported through a ref flag, LastError and message lines split on
 * '*'.
 */
using System;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using DexterClassLib;
using DirectShowLib;
using Microsoft.VisualBasic.CompilerServices;
using TestEngine.MediaInfoLib;

namespace TestEngine
{
	public sealed partial class GlobalsMod
	{
		/// <summary>
		/// Sets isSupported to true for an AVC or HEVC family codec, or for HAP or VP90 whose
		/// fourcc check matches. It sets false only when an exception is caught; otherwise the
		/// caller's initial value stands.
		/// </summary>
		private static void CheckMpegFormat(string fileName, ref bool isSupported)
		{
			if (!MediaInfoOpened)
			{
				try
				{
					// The new handle replaces the shared one, and MediaInfoOpened is set after the
					// format is read, so later steps reuse this handle instead of reopening the
					// file.
					GlobalsMod.MediaInfoHandle = new MediaInfo();
					GlobalsMod.MediaInfoHandle.Open(fileName);
					string format = CheckFormatFromMediaInfo();
					format = format.ToLower(CultureInfo.InvariantCulture);
					MediaInfoOpened = true;
					// The non-short-circuit | evaluates every Contains. On first open, a match
					// also requires the general stream's video codec list to differ from "))".
					if ((format.Contains("avc") | format.Contains("h264") | format.Contains("x264") | format.Contains("h265") | format.Contains("hevc")) &&
						GlobalsMod.MediaInfoHandle.Get(StreamKind.General, 0, Parameters.VideoCodecList) != "))")
					{
						isSupported = true;
						return;
					}
					// HAP or VP90 counts only when the first video stream's codec fourcc, trimmed
					// and lower-cased, equals "avoc". For example, " AVOC " matches.
					if ((format.Contains("hap") | format.Contains("vp90"))
						&& (GlobalsMod.MediaInfoHandle.Get(StreamKind.Video, 0, Parameters.CodecCC).Trim().ToLower(CultureInfo.InvariantCulture) == "avoc"))
					{
						isSupported = true;
					}
				}
				catch (System.Exception ex)
				{
					// Any failure while opening or reading is logged with its message and stack
					// trace and sets isSupported to false. The ProjectData calls keep the Visual
					// Basic error state in step.
					ProjectData.SetProjectError(ex);
					GlobalsMod.WriteIntoLog("" + string.Format(CultureInfo.InvariantCulture, "Exception occured while verifying CanBeProssed method in Media info. : Message :{0} {1}{2} Source : {3}", new object[]
					{
						ex.Message,
						"",
						"",
						ex.StackTrace
					}) + "");
					isSupported = false;
					ProjectData.ClearProjectError();
				}
			}
			else
			{
				// With a handle already open, the AVC or HEVC match needs no general-stream codec
				// list test, unlike the first-open path.
				string format = CheckFormatFromMediaInfo().ToLower(CultureInfo.InvariantCulture);
				if (format.Contains("avc") | format.Contains("h264") | format.Contains("x264") | format.Contains("h265") | format.Contains("hevc"))
				{
					isSupported = true;
				}
				else if ((format.Contains("hap") | format.Contains("vp90"))
					&& (GlobalsMod.MediaInfoHandle.Get(StreamKind.Video, 0, Parameters.CodecCC).Trim().ToLower(CultureInfo.InvariantCulture) == "avoc"))
				{
					isSupported = true;
				}
			}
		}

		/// <summary>
		/// Opens MediaInfo on first use in the same way as CheckMpegFormat and logs the codec list.
		/// Returns true only when the whole lower-cased list equals one listed name; any exception
		/// returns false.
		/// </summary>
		[SecurityPermission(SecurityAction.LinkDemand)]
		[MethodImpl(MethodImplOptions.NoInlining)]
		public static bool IsFileTypeMpegable(string fileName)
		{
			bool result;
			if (!MediaInfoOpened)
			{
				try
				{
					GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "Retrieving file informaiton for the specified file {0}", new object[]
					{
						""
					}));
					GlobalsMod.MediaInfoHandle = new MediaInfo();
					GlobalsMod.MediaInfoHandle.Open(fileName);
					string formatFromMediaInfo = CheckFormatFromMediaInfo();
					GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "Input file Video codec List :: {0} ", new object[]
					{
						"",
						formatFromMediaInfo
					}));
					MediaInfoOpened = true;
					string lowerFormat = formatFromMediaInfo.ToLower(CultureInfo.InvariantCulture);
					// The comparisons are exact, whole-string matches. "MPEG Video" lower-cases to
					// "mpeg video" and matches, but a list such as "mpeg video / avc" does not.
					if (Operators.CompareString(lowerFormat, "mp2", false) == 0 || Operators.CompareString(lowerFormat, "mpeg video", false) == 0 || Operators.CompareString(lowerFormat, "mpv", false) == 0 || Operators.CompareString(lowerFormat, "mpa", false) == 0 || Operators.CompareString(lowerFormat, "mp2v", false) == 0 || Operators.CompareString(lowerFormat, "mpg2", false) == 0 || Operators.CompareString(lowerFormat, "m2v", false) == 0 || Operators.CompareString(lowerFormat, "m2p", false) == 0 || Operators.CompareString(lowerFormat, "drac", false) == 0 || Operators.CompareString(lowerFormat, "prores", false) == 0 || Operators.CompareString(lowerFormat, "ap4h", false) == 0 || Operators.CompareString(lowerFormat, "ap4x", false) == 0 || Operators.CompareString(lowerFormat, "apcn", false) == 0 || Operators.CompareString(lowerFormat, "apcs", false) == 0 || Operators.CompareString(lowerFormat, "apco", false) == 0 || Operators.CompareString(lowerFormat, "vp8", false) == 0 || Operators.CompareString(lowerFormat, "mjpg", false) == 0 || Operators.CompareString(lowerFormat, "mjpeg", false) == 0 || Operators.CompareString(lowerFormat, "dvvp", false) == 0 || Operators.CompareString(lowerFormat, "hdmv", false) == 0)
					{
						result = true;
					}
					else
					{
						result = false;
					}
				}
				catch (System.Exception ex)
				{
					ProjectData.SetProjectError(ex);
					GlobalsMod.WriteIntoLog("" + string.Format(CultureInfo.InvariantCulture, "Exception occured while verifying CanBeProssed method in Media info. : Message :{0} {1}{2} Source : {3}", new object[]
					{
						ex.Message,
						"",
						"",
						ex.StackTrace
					}) + "");
					result = false;
					ProjectData.ClearProjectError();
				}
			}
			else
			{
				string formatFromMediaInfo = CheckFormatFromMediaInfo();
				GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, "Input file Video codec List :: {0} ", new object[]
				{
					"",
					formatFromMediaInfo
				}));
				string lowerFormat = formatFromMediaInfo.ToLower(CultureInfo.InvariantCulture);
				// The same name list as on first open; both lists must be edited together or the
				// result will depend on whether a handle was already open.
				if (Operators.CompareString(lowerFormat, "mp2", false) == 0 || Operators.CompareString(lowerFormat, "mpeg video", false) == 0 || Operators.CompareString(lowerFormat, "mpv", false) == 0 || Operators.CompareString(lowerFormat, "mpa", false) == 0 || Operators.CompareString(lowerFormat, "mp2v", false) == 0 || Operators.CompareString(lowerFormat, "mpg2", false) == 0 || Operators.CompareString(lowerFormat, "m2v", false) == 0 || Operators.CompareString(lowerFormat, "m2p", false) == 0 || Operators.CompareString(lowerFormat, "drac", false) == 0 || Operators.CompareString(lowerFormat, "prores", false) == 0 || Operators.CompareString(lowerFormat, "ap4h", false) == 0 || Operators.CompareString(lowerFormat, "ap4x", false) == 0 || Operators.CompareString(lowerFormat, "apcn", false) == 0 || Operators.CompareString(lowerFormat, "apcs", false) == 0 || Operators.CompareString(lowerFormat, "apco", false) == 0 || Operators.CompareString(lowerFormat, "vp8", false) == 0 || Operators.CompareString(lowerFormat, "mjpg", false) == 0 || Operators.CompareString(lowerFormat, "mjpeg", false) == 0 || Operators.CompareString(lowerFormat, "dvvp", false) == 0 || Operators.CompareString(lowerFormat, "hdmv", false) == 0)
				{
					result = true;
				}
				else
				{
					result = false;
				}
			}
			return result;
		}

		/// <summary>
		/// Returns the first pin whose direction matches, or null when EnumPins or Next fails or no
		/// pin matches. At most 10 pins are fetched, so later pins are never checked. Every fetched
		/// pin except the returned one is released, and the caller must release the returned pin.
		/// </summary>
		public static IPin GetPin(IBaseFilter filter, PinDirection pinDirection)
		{
			if (filter == null)
			{
				throw new System.ArgumentNullException("filter");
			}
			GlobalsMod.LastHResult = filter.EnumPins(out IEnumPins enumPins);
			if (GlobalsMod.LastHResult < 0)
			{
				return null;
			}
			IPin[] pins = new IPin[11];
			GlobalsMod.LastHResult = enumPins.Next(10, pins, out int fetched);
			// The enumerator is released right after fetching because the pins are already held in
			// the array.
			System.Runtime.InteropServices.Marshal.ReleaseComObject(enumPins);
			if (GlobalsMod.LastHResult < 0)
			{
				return null;
			}
			bool found = false;
			int foundIndex = 0;
			checked
			{
				int last = fetched - 1;
				// A pin whose QueryDirection fails is skipped instead of ending the search.
				for (int i = 0; i <= last; i++)
				{
					GlobalsMod.LastHResult = pins[i].QueryDirection(out PinDirection direction);
					if (GlobalsMod.LastHResult >= 0 && pinDirection == direction)
					{
						found = true;
						foundIndex = i;
						break;
					}
				}
				for (int i = 0; i <= last; i++)
				{
					if (!(found && i == foundIndex))
					{
						System.Runtime.InteropServices.Marshal.ReleaseComObject(pins[i]);
					}
				}
				if (found)
				{
					return pins[foundIndex];
				}
				return null;
			}
		}

		/// <summary>
		/// Reads the frame rate from MediaInfoServices and falls back to the DirectShow source and
		/// MediaInfo. It then corrects large disagreements with MediaInfo. Every exception is
		/// logged or swallowed.
		/// </summary>
		private static void LoadFrameRate()
		{
			checked
			{
				try
				{
					GlobalsMod.FrameRate = GlobalsMod.MediaInfoServices.FrameRate;
				}
				catch (System.Exception ex)
				{
					ProjectData.SetProjectError(ex);
					GlobalsMod.WriteIntoLog("" + string.Format(CultureInfo.InvariantCulture, "Exception occuredwhile getting the Video frame rate from DirectShow: Message :{0} {1}{2} Source : {3}", new object[]
					{
						ex.Message,
						"",
						"",
						ex.StackTrace
					}) + "");
					// Setting LastHResult to -1 marks the read as failed, which lets the
					// DirectShow source fallback run when FatalFailure is also set.
					GlobalsMod.LastHResult = -1;
					ProjectData.ClearProjectError();
				}
				if (GlobalsMod.LastHResult < 0 && GlobalsMod.FatalFailure)
				{
					// Floor followed by Round truncates the rate, so 29.97 becomes 29.
					GlobalsMod.FrameRate = (int)System.Math.Round(System.Math.Floor(GlobalsMod.DirectShowSource.FrameRate));
					if (GlobalsMod.FrameRate == 0 && GlobalsMod.MediaInfoOpened)
					{
						GlobalsMod.FrameRate = Conversions.ToInteger(GlobalsMod.ReadMediaValue("FrameRate", GlobalsMod.InfoKindSelector.MediaInfo));
					}
				}
				try
				{
					// A frame rate that is still zero is taken from MediaInfo when the file is
					// open.
					if (GlobalsMod.FrameRate == 0 && GlobalsMod.MediaInfoOpened)
					{
						GlobalsMod.FrameRate = Conversions.ToInteger(GlobalsMod.ReadMediaValue("FrameRate", GlobalsMod.InfoKindSelector.MediaInfo));
					}
				}
				catch (System.Exception ex)
				{
					ProjectData.SetProjectError(ex);
					GlobalsMod.WriteIntoLog("" + string.Format(CultureInfo.InvariantCulture, "Exception occuredwhile getting the Video frame rate from DirectShow: Message :{0} {1}{2} Source : {3}", new object[]
					{
						ex.Message,
						"",
						"",
						ex.StackTrace
					}) + "");
					ProjectData.ClearProjectError();
				}
				try
				{
					// When MediaInfo's rate is nonzero and differs by more than 5 and at most 60
					// after rounding, its rounded value wins. For example, 0 against 25 becomes
					// 25, 29 against 29.97 stays 29, and 100 against 30 stays 100.
					double mediaInfoRate = Conversions.ToDouble(GlobalsMod.ReadMediaValue("FrameRate", GlobalsMod.InfoKindSelector.MediaInfo));
					if (mediaInfoRate != 0.0)
					{
						int difference = (int)System.Math.Round(System.Math.Abs((double)GlobalsMod.FrameRate - mediaInfoRate));
						if (difference > 5 && difference <= 60)
						{
							GlobalsMod.FrameRate = (int)System.Math.Round(mediaInfoRate);
						}
					}
				}
				catch (System.Exception ex)
				{
					// Conversion or read errors in this cross-check are dropped without logging.
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
				}
			}
		}

		/// <summary>
		/// Takes the width from MediaInfoServices for .yuv files and from the video header for
		/// other files, and stores it in record.Width when it is accepted. It always returns false,
		/// so callers must test failed.
		/// </summary>
		private static bool ResolveVideoWidth(ref GlobalsMod.MediaInfoRecord record, ref string[] errorLines, System.IO.FileInfo file, ref bool failed)
		{
			failed = false;
			if (Operators.CompareString(file.Extension.ToLower(CultureInfo.InvariantCulture), ".yuv", false) == 0)
			{
				GlobalsMod.VideoWidth = GlobalsMod.MediaInfoServices.Width;
			}
			else
			{
				GlobalsMod.VideoWidth = GlobalsMod.VideoHeader.BmiHeader.Width;
			}
			checked
			{
				// MediaInfo is consulted when the width is 0, when the file has the second listed
				// extension, or when a .yuv file reports exactly 704.
				if (GlobalsMod.VideoWidth == 0 || Operators.CompareString(file.Extension.ToLower(CultureInfo.InvariantCulture), "EXTENSION_PLACEHOLDER", false) == 0 || (GlobalsMod.VideoWidth == 704 & Operators.CompareString(file.Extension.ToLower(CultureInfo.InvariantCulture), ".yuv", false) == 0))
				{
					if (GlobalsMod.MediaInfoOpened)
					{
						int mediaInfoWidth = Conversions.ToInteger(GlobalsMod.ReadMediaValue("Width", GlobalsMod.InfoKindSelector.MediaInfo));
						// MediaInfo's width replaces the current width only when it is larger and
						// the current width is 704 or 0. For example, 0 with MediaInfo 1920
						// becomes 1920.
						if (mediaInfoWidth > GlobalsMod.VideoWidth & (GlobalsMod.VideoWidth == 704 | GlobalsMod.VideoWidth == 0))
						{
							GlobalsMod.VideoWidth = mediaInfoWidth;
						}
						// A width still zero after the fallback is treated as missing streams, and
						// the catalog message is split on '*' into errorLines.
						if (GlobalsMod.VideoWidth == 0)
						{
							GlobalsMod.LastException = new System.Exception("One of the Audio Stream or Video Stream not present (or) both the Audio and Video Streams are not present.");
							errorLines = MessageCatalog.Messages.InvalidStreamsMessage().Split(new char[]
							{
								'*'
							});
							GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidAudioVideoStreams;
							failed = true;
							return false;
						}
					}
					else
					{
						// Without an open MediaInfo handle there is no fallback, so the same
						// missing-streams error is raised.
						GlobalsMod.LastException = new System.Exception("One of the Audio Stream or Video Stream not present (or) both the Audio and Video Streams are not present.");
						errorLines = MessageCatalog.Messages.InvalidStreamsMessage().Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidAudioVideoStreams;
						failed = true;
						return false;
					}
				}
				record.Width = GlobalsMod.VideoWidth;
				return false;
			}
		}

		/// <summary>
		/// A limit of -1 disables that bound. It always returns false, and a rejection is signalled
		/// through failed, LastError and errorLines.
		/// </summary>
		private static bool ValidateDimensions(int width, int height, ref string[] errorLines, ref bool failed)
		{
			failed = false;
			checked
			{
				if (GlobalsMod.MaxWidth != -1 || GlobalsMod.MaxHeight != -1)
				{
					// Each maximum is tested only when it is set. With MaxWidth 1920 and MaxHeight
					// -1, a 3840x2160 input is rejected on its width alone.
					if ((GlobalsMod.MaxWidth != -1 && width > GlobalsMod.MaxWidth) || (GlobalsMod.MaxHeight != -1 && height > GlobalsMod.MaxHeight))
					{
						errorLines = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.DimensionAboveMaxMessage(), new object[]
						{
							width,
							height,
							"",
							GlobalsMod.MaxWidth,
							GlobalsMod.MaxHeight,
							GlobalsMod.ErrorArguments[0]
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.InputVideoDimensionExceededMaxLimit;
						failed = true;
						return false;
					}
				}
				if (GlobalsMod.MinWidth != -1 || GlobalsMod.MinHeight != -1)
				{
					// The minimums are compared without a -1 guard, so a -1 minimum rejects only
					// negative sizes.
					if (width < GlobalsMod.MinWidth || height < GlobalsMod.MinHeight)
					{
						errorLines = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.DimensionBelowMinMessage(), new object[]
						{
							width,
							height,
							"",
							GlobalsMod.MinWidth,
							GlobalsMod.MinHeight,
							GlobalsMod.ErrorArguments[0]
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.InputVideoDimensionBelowMinLimit;
						failed = true;
						return false;
					}
				}
				return false;
			}
		}
	}
}
