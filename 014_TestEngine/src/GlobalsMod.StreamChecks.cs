/*
 * Checks a media file before a test run in several stages, sharing their results through static
 * fields of GlobalsMod such as LastError, ErrorArguments, IsFormatAccepted, AllowFallbackProbe and
 * the codec and header fields. ProbeStreams opens the file with DirectShow Editing Services, reads
 * the video header and wave-audio hints from each output stream, and then takes the final stream,
 * audio and video values from MediaInfoServices. If that probe fails, it clears
 * AllowFallbackProbe, which later steers ValidateFileFormat, DetectCodecs and
 * ValidateStreamsForMode. Most checks report through ref arguments: ex carries the error, while
 * isMediaTestRequired, retVal or returnType tells the caller that the result is settled and the
 * returned bool should be passed on.
 */
using System;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using DirectShowLib;
using DirectShowLib.DES;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace TestEngine
{
	public sealed partial class GlobalsMod
	{
		/// <summary>
		/// Every return path yields false, so callers must read isMediaTestRequired, ex and the
		/// shared fields rather than the return value. The outer catch handles failures in the code
		/// after the DirectShow probe, because errors inside the probe are logged and swallowed.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool ProbeStreams(string fileToTest, ref Exception ex, ref bool isMediaTestRequired)
		{
			int lastStreamIndex;
			bool result;
			try
			{
				// Reset first, so the caller sees false unless an error path below routes the
				// result.
				isMediaTestRequired = false;
				bool isSpdifAudio = false;
				bool hasWaveAudio = false;
				IMediaDet mediaDet = null;
				try
				{
					mediaDet = (IMediaDet)new MediaDet();
					LastHResult = mediaDet.put_Filename(fileToTest);
					// StreamCount is a shared field; this DirectShow count is later replaced by
					// the MediaInfo count.
					LastHResult = mediaDet.get_OutputStreams(out StreamCount);
					DESError.ThrowExceptionForHR(LastHResult);
					int firstStreamIndex = 0;
					// Stream indexes run from 0 to StreamCount - 1; for example, three streams
					// give 0, 1 and 2. A count of zero gives -1, so the loop does not run.
					lastStreamIndex = checked(StreamCount - 1);
					CurrentStreamIndex = firstStreamIndex;
					while (CurrentStreamIndex <= lastStreamIndex)
					{
						LastHResult = mediaDet.put_CurrentStream(CurrentStreamIndex);
						DESError.ThrowExceptionForHR(LastHResult);
						// A fresh media type is allocated for each stream and freed at the end of
						// that iteration; the finally block frees the one left over if an
						// exception breaks the loop.
						CurrentMediaType = new AMMediaType();
						LastHResult = mediaDet.get_StreamMediaType(CurrentMediaType);
						DESError.ThrowExceptionForHR(LastHResult);
						if (CurrentMediaType.formatType == FormatType.VideoInfo)
						{
							// The header has to be copied out of formatPtr before FreeAMMediaType
							// releases that format block.
							VideoHeader = (VideoInfoHeader)Marshal.PtrToStructure(CurrentMediaType.formatPtr, typeof(VideoInfoHeader));
						}
						else if (CurrentMediaType.formatType == FormatType.VideoInfo2)
						{
							// VideoInfoHeader2 cannot be stored in the VideoInfoHeader field
							// directly, so only the fields the two structures share are copied;
							// the extra VideoInfoHeader2 fields are not kept.
							VideoInfoHeader2 videoInfoHeader = (VideoInfoHeader2)Marshal.PtrToStructure(CurrentMediaType.formatPtr, typeof(VideoInfoHeader2));
							VideoHeader.AvgTimePerFrame = videoInfoHeader.AvgTimePerFrame;
							VideoHeader.BitErrorRate = videoInfoHeader.BitErrorRate;
							VideoHeader.BitRate = videoInfoHeader.BitRate;
							VideoHeader.BmiHeader = videoInfoHeader.BmiHeader;
							VideoHeader.SrcRect = videoInfoHeader.SrcRect;
							VideoHeader.TargetRect = videoInfoHeader.TargetRect;
						}
						else if (CurrentMediaType.formatType == FormatType.WaveEx && !Information.IsNothing(MediaInfoServices.AudioAMMediaType))
						{
							// The stream subtype GUID is lower-cased and compared with resource
							// 16204. A match marks isSpdifAudio, but any WaveEx stream still marks
							// hasWaveAudio. Both flags are set only when MediaInfoServices has an
							// AudioAMMediaType.
							if (Operators.CompareString(CurrentMediaType.subType.ToString().ToLower(CultureInfo.InvariantCulture), StringResources.ResourceStrings.GetString(16204), false) == 0)
							{
								isSpdifAudio = true;
							}
							hasWaveAudio = true;
						}
						try
						{
							if (!Information.IsNothing(CurrentMediaType))
							{
								try
								{
									// Nulling the field after freeing it keeps the finally block
									// from freeing the same media type a second time.
									DsUtils.FreeAMMediaType(CurrentMediaType);
									CurrentMediaType = null;
								}
								catch (Exception freeEx)
								{
									// An error while freeing is swallowed, so the loop moves on to
									// the next stream.
									ProjectData.SetProjectError(freeEx);
									ProjectData.ClearProjectError();
								}
							}
						}
						catch (Exception checkEx)
						{
							ProjectData.SetProjectError(checkEx);
							ProjectData.ClearProjectError();
						}
						CurrentStreamIndex = checked(CurrentStreamIndex + 1);
					}
				}
				catch (Exception probeEx)
				{
					// Any probe failure is logged with its message and stack trace and then
					// swallowed, so the MediaInfo values below are still applied.
					ProjectData.SetProjectError(probeEx);
					WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(16280), new object[]
					{
						probeEx.Message,
						StringResources.ResourceStrings.GetString(3220),
						StringResources.ResourceStrings.GetString(3220),
						probeEx.StackTrace
					}) + StringResources.ResourceStrings.GetString(3220));
					ProjectData.ClearProjectError();
				}
				finally
				{
					try
					{
						if (!Information.IsNothing(CurrentMediaType))
						{
							try
							{
								DsUtils.FreeAMMediaType(CurrentMediaType);
								CurrentMediaType = null;
							}
							catch (Exception freeEx)
							{
								ProjectData.SetProjectError(freeEx);
								ProjectData.ClearProjectError();
							}
						}
					}
					catch (Exception checkEx)
					{
						ProjectData.SetProjectError(checkEx);
						ProjectData.ClearProjectError();
					}
					if (!Information.IsNothing(mediaDet))
					{
						// FinalReleaseComObject drops every runtime-callable-wrapper reference to
						// the MediaDet, so the file is not held open by it.
						Marshal.FinalReleaseComObject(mediaDet);
						mediaDet = null;
					}
				}
				// From here on, MediaInfoServices is the main source; the DirectShow results only
				// add to HasAudioStream and may keep VideoHeader.
				HasCodec = MediaInfoServices.HasVideo;
				// The wave hints can only turn audio on. For example, if MediaInfo reports no
				// audio but a WaveEx stream was seen, HasAudioStream becomes true.
				if ((isSpdifAudio || hasWaveAudio) && !MediaInfoServices.HasAudio)
				{
					HasAudioStream = true;
				}
				else
				{
					HasAudioStream = MediaInfoServices.HasAudio;
				}
				StreamCount = MediaInfoServices.StreamCount;
				if (!Information.IsNothing(MediaInfoServices.VideoInfoHeader.BmiHeader))
				{
					VideoHeader = MediaInfoServices.VideoInfoHeader;
				}
				AudioFormat = MediaInfoServices.AudioInfoHeader;
			}
			catch (Exception outerEx)
			{
				// When the test run was aborted, the method returns at once and leaves
				// AllowFallbackProbe and FatalFailure untouched.
				ProjectData.SetProjectError(outerEx);
				if (TestAborted)
				{
					isMediaTestRequired = true;
					ProjectData.ClearProjectError();
					result = false;
					return result;
				}
				// Any failure other than an abort disables the fallback probe for the later checks
				// that read AllowFallbackProbe.
				AllowFallbackProbe = false;
				// With FatalFailure set, the method reports that the result is settled and
				// returns. The catch below runs only if those statements throw; it then logs,
				// clears FatalFailure and checks the extension against resource 16412 and
				// HasMpeg12Decoder.
				if (FatalFailure)
				{
					try
					{
						isMediaTestRequired = true;
						result = false;
						ProjectData.ClearProjectError();
						return result;
					}
					catch (Exception retryEx)
					{
						ProjectData.SetProjectError(retryEx);
						WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(16280), new object[]
						{
							outerEx.Message,
							StringResources.ResourceStrings.GetString(3220),
							StringResources.ResourceStrings.GetString(3220),
							outerEx.StackTrace
						}) + StringResources.ResourceStrings.GetString(3220));
						FatalFailure = false;
						if (string.Compare(Path.GetExtension(fileToTest), StringResources.ResourceStrings.GetString(16412), true, CultureInfo.InvariantCulture) == 0 && !HasMpeg12Decoder)
						{
							ex = new Exception(StringResources.ResourceStrings.GetString(16430));
							isMediaTestRequired = true;
							result = false;
							ProjectData.ClearProjectError();
							return result;
						}
						ProjectData.ClearProjectError();
					}
				}
				else
				{
					// In the non-fatal case FatalFailure is reset. The result is routed, with
					// message 16430, only when the extension differs from resource 16412 and
					// HasMpeg12Decoder is false. Otherwise control falls through with
					// isMediaTestRequired still false.
					FatalFailure = false;
					if (string.Compare(Path.GetExtension(fileToTest), StringResources.ResourceStrings.GetString(16412), true, CultureInfo.InvariantCulture) != 0 && string.Compare(Path.GetExtension(fileToTest), StringResources.ResourceStrings.GetString(16412), true, CultureInfo.InvariantCulture) != 0)
					{
						if (!HasMpeg12Decoder)
						{
							ex = new Exception(StringResources.ResourceStrings.GetString(16430));
							isMediaTestRequired = true;
							result = false;
							ProjectData.ClearProjectError();
							return result;
						}
					}
				}
				ProjectData.ClearProjectError();
			}
			// Reached after a successful probe or an unrouted failure; isMediaTestRequired stays
			// false, so the caller goes on to the next check.
			return false;
		}
		/// <summary>
		/// Returns false with isMediaTestRequired set when the file is rejected. It returns true
		/// with isMediaTestRequired set when no file type is detected but CheckFormat gives a
		/// category, and returns plain true when the file passes.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool ValidateFileFormat(string fileToTest, ref Exception ex, ref bool isMediaTestRequired)
		{
			isMediaTestRequired = false;
			string fileType;
			// This match records the FormatNotSupportedInDMCP error and clears IsFormatAccepted,
			// but it does not return, so the checks below still run. ErrorArguments[0] must
			// already be set, and the formatted text must contain a '*', or parts[1] throws.
			if (string.Compare(Path.GetExtension(fileToTest), StringResources.ResourceStrings.GetString(16482), StringComparison.OrdinalIgnoreCase) == 0)
			{
				string[] parts = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.FormatNotSupportedInDmcp(), new object[]
				{
					StringResources.ResourceStrings.GetString(16494),
					ErrorArguments[0]
				}).Split(new char[]
				{
					'*'
				});
				LastError = GlobalsMod.ErrorMessage.FormatNotSupportedInDMCP;
				ErrorArguments[1] = parts[0];
				ErrorArguments[2] = parts[1];
				IsFormatAccepted = false;
				WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(16504), new object[]
				{
					StringResources.ResourceStrings.GetString(3220)
				}));
			}
			// This extension is rejected outright with a fixed message.
			if (string.Compare(Path.GetExtension(fileToTest), StringResources.ResourceStrings.GetString(16658), StringComparison.OrdinalIgnoreCase) == 0)
			{
				ex = new Exception("Video format not supported for Push & Win");
				isMediaTestRequired = true;
				return false;
			}
			// The non-short-circuit & evaluates both operands. The deeper type checks run only
			// when the fallback probe is off and MediaInfo is open.
			if (!AllowFallbackProbe & MediaInfoOpened)
			{
				fileType = string.Empty;
				// A CheckFormat result equal to resource 8512, compared case-insensitively, is
				// logged and rejected.
				if (string.Compare(CheckFormat(fileToTest), StringResources.ResourceStrings.GetString(8512), true, CultureInfo.InvariantCulture) == 0)
				{
					WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(16670), new object[0]) + StringResources.ResourceStrings.GetString(3220));
					isMediaTestRequired = true;
					return false;
				}
				// DetectFileType fills fileType through its ref argument. An empty result leaves
				// the decision to whether CheckFormat returns a category.
				DetectFileType(fileToTest, ref fileType);
				if (string.IsNullOrEmpty(fileType))
				{
					if (!string.IsNullOrEmpty(CheckFormat(fileToTest)))
					{
						isMediaTestRequired = true;
						return true;
					}
					isMediaTestRequired = true;
					return false;
				}
				else if (Operators.CompareString(Path.GetExtension(fileToTest), StringResources.ResourceStrings.GetString(16908), true) == 0)
				{
					// For the extension in resource 16908, the detected type must equal resource
					// 16920, compared case-insensitively, or the file is rejected.
					if (string.Compare(fileType, StringResources.ResourceStrings.GetString(16920), true, CultureInfo.InvariantCulture) != 0)
					{
						isMediaTestRequired = true;
						return false;
					}
				}
			}
			return true;
		}
		/// <summary>
		/// Applies only in MediaInfoAndDirectshow mode. AudioOnly fails when
		/// HasRequiredVideo(Audio) is false, and VideoOnly fails when HasVideoStreams(Audio) is
		/// false. For DAP, a failure sets a product-specific message and LastError; other products
		/// get resource 16950 and LastError is left unchanged.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool ValidateTestMode(ref Exception ex, ref bool isMediaTestRequired)
		{
			isMediaTestRequired = false;
			if (MediaMode == MediaTestMode.MediaInfoAndDirectshow)
			{
				if (TestMode == FileTestMode.AudioOnly)
				{
					if (!HasRequiredVideo(GlobalsMod.InfoKindSelector.Audio))
					{
						if (CurrentProduct == ProductName.DAP)
						{
							ex = new Exception(MessageCatalog.Messages.DapInvalidForAudioCompilation());
							LastError = GlobalsMod.ErrorMessage.DAPInvalidForAudioCompilation;
						}
						else
						{
							ex = new Exception(StringResources.ResourceStrings.GetString(16950));
						}
						isMediaTestRequired = true;
						return false;
					}
				}
				else if (TestMode == FileTestMode.VideoOnly && !HasVideoStreams(GlobalsMod.InfoKindSelector.Audio))
				{
					if (CurrentProduct == ProductName.DAP)
					{
						ex = new Exception(MessageCatalog.Messages.DapInvalidForVideoCompilation());
						LastError = GlobalsMod.ErrorMessage.DAPInvalidForVideoCompilation;
					}
					else
					{
						ex = new Exception(StringResources.ResourceStrings.GetString(16950));
					}
					isMediaTestRequired = true;
					return false;
				}
			}
			return true;
		}
		/// <summary>
		/// Maps the IsFileRenders code to an error in ex and always returns false. retVal becomes
		/// true only for code 262722 when video encoding is requested. For example, 262722 without
		/// video encoding falls through to the generic message 17048, 262743 sets VideoNotRendered
		/// whatever the flags, and 262744 needs shouldEncodeAudioStream.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool CheckRenderedStreams(string fileToTest, ref Exception ex, bool shouldEncodeVideoStream, bool shouldEncodeAudioStream, ref bool retVal)
		{
			retVal = false;
			int renderResult = IsFileRenders(fileToTest);
			if (renderResult >= 0)
			{
				if (shouldEncodeVideoStream && renderResult == 262722)
				{
					ex = new Exception(MessageCatalog.Messages.PartialRenderingStreams());
					LastError = GlobalsMod.ErrorMessage.PartialRenderingStreams;
					retVal = true;
					return false;
				}
				if (renderResult == 262743)
				{
					ex = new Exception(StringResources.ResourceStrings.GetString(16996));
					LastError = GlobalsMod.ErrorMessage.VideoNotRendered;
				}
				else if (shouldEncodeAudioStream && renderResult == 262744)
				{
					ex = new Exception(StringResources.ResourceStrings.GetString(16996));
					LastError = GlobalsMod.ErrorMessage.AudioNotRendered;
				}
				else
				{
					ex = new Exception(StringResources.ResourceStrings.GetString(17048));
				}
			}
			else
			{
				// A negative render result gets the generic message 17048.
				ex = new Exception(StringResources.ResourceStrings.GetString(17048));
			}
			return false;
		}
		/// <summary>
		/// Always returns false; only isMediaTestRequired tells the caller that a failure was
		/// reported.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool ValidateAudioOnly(ref Exception ex, ref bool isMediaTestRequired)
		{
			isMediaTestRequired = false;
			WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(17100), new object[]
			{
				StringResources.ResourceStrings.GetString(3220)
			}));
			// A failure is reported only when the required video check for Audio fails. The message
			// then depends on whether a video stream is found for Video and whether a MediaInfo
			// handle exists.
			if (!HasRequiredVideo(GlobalsMod.InfoKindSelector.Audio))
			{
				if (!HasVideoStreams(GlobalsMod.InfoKindSelector.Video))
				{
					if (CurrentProduct == ProductName.DAP)
					{
						ex = new Exception(MessageCatalog.Messages.DapInvalidForAudioCompilation());
						LastError = GlobalsMod.ErrorMessage.DAPInvalidForAudioCompilation;
					}
					else
					{
						ex = new Exception(StringResources.ResourceStrings.GetString(16950));
					}
				}
				else if (MediaInfoHandle != null)
				{
					// The MediaInfo value keyed by resource 17244 is put into the
					// VideoFormatNotSupported message; an empty value falls back to the generic
					// message.
					object audioCodec = ReadMediaValue(StringResources.ResourceStrings.GetString(17244), GlobalsMod.InfoKindSelector.MediaInfo);
					string audioCodecName = Conversions.ToString(audioCodec);
					if (string.IsNullOrEmpty(audioCodecName))
					{
						ex = new Exception(StringResources.ResourceStrings.GetString(17048));
					}
					else
					{
						ex = new Exception(string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.VideoFormatNotSupported(), new object[]
						{
							audioCodecName
						}));
					}
				}
				else
				{
					ex = new Exception(StringResources.ResourceStrings.GetString(17048));
				}
				isMediaTestRequired = true;
				return false;
			}
			return false;
		}
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void DetectCodecs(string fileToTest)
		{
			// The codecs are re-read from MediaInfo whenever the fallback probe is allowed.
			// Otherwise they are read only if either one is still empty.
			if (!Information.IsNothing(MediaInfoServices) & AllowFallbackProbe)
			{
				if (MediaInfoServices.HasVideo & MediaInfoOpened)
				{
					VideoCodec = CheckVideoCodecFormatFromMediaInfo();
				}
				if (MediaInfoServices.HasAudio & MediaInfoOpened)
				{
					AudioCodec = CheckAudioCodecNameMediaInfo();
				}
			}
			else if (string.IsNullOrEmpty(VideoCodec) || string.IsNullOrEmpty(AudioCodec))
			{
				if (MediaInfoOpened)
				{
					VideoCodec = CheckVideoCodecFormatFromMediaInfo();
					AudioCodec = CheckAudioCodecNameMediaInfo();
				}
			}
			// Category and ContainerFormat are recomputed on every call, whichever branch above
			// ran.
			Category = CheckFormat(fileToTest);
			ContainerFormat = CheckGeneralFormatFromMediaInfo();
		}
		/// <summary>
		/// returnType true means the caller should return this method's result; false means
		/// validation goes on. isMediaTestRequired is passed by value, so the assignments made to
		/// it here stay local.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool ValidateStreamsForMode(string fileToTest, ref Exception ex, bool shouldEncodeVideoStream, bool isMediaTestRequired, ref bool operationSuccessFullyAborted, ref bool returnType)
		{
			returnType = false;
			WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(17260), new object[]
			{
				StringResources.ResourceStrings.GetString(3220)
			}));
			// With the fallback probe on, a file that MediaInfoServices does not report as
			// seekable forward is rejected as VideoNotSeekable.
			if (!Information.IsNothing(MediaInfoServices) & AllowFallbackProbe && !MediaInfoServices.IsSeekingForward)
			{
				ex = new Exception(MessageCatalog.Messages.VideoNotSeekable());
				LastError = GlobalsMod.ErrorMessage.VideoNotSeekable;
				returnType = true;
				return false;
			}
			// For DAP video-only tests, where the secondary mode is VideoOnly or AudioVideo, and
			// MediaInfo finds fewer streams than ExpectedStreamCount, the MPEG4, MOV and QuickTime
			// formats return true with returnType false.
			if (AllowFallbackProbe & MediaInfoOpened & CurrentProduct == ProductName.DAP && MediaInfoServices.StreamCount < ExpectedStreamCount && TestMode == FileTestMode.VideoOnly & (SecondaryTestMode == FileTestMode.VideoOnly | SecondaryTestMode == FileTestMode.AudioVideo))
			{
				MediaFileFormats detectedFormat = DetectFormat();
				if (detectedFormat == GlobalsMod.MediaFileFormats.MPEG4_MOV | detectedFormat == GlobalsMod.MediaFileFormats.QuickTime | detectedFormat == GlobalsMod.MediaFileFormats.MPEG4)
				{
					returnType = false;
					return true;
				}
			}
			// With the fallback probe off, DAP MPEG4-family files are passed through as above, and
			// every other path below returns with returnType true.
			if (!AllowFallbackProbe)
			{
				if (CurrentProduct == ProductName.DAP)
				{
					MediaFileFormats fallbackFormat = DetectFormat();
					if (fallbackFormat == GlobalsMod.MediaFileFormats.MPEG4_MOV | fallbackFormat == GlobalsMod.MediaFileFormats.QuickTime | fallbackFormat == GlobalsMod.MediaFileFormats.MPEG4)
					{
						returnType = false;
						return true;
					}
				}
				// CheckRenderedStreams always returns false, so operationSuccessFullyAborted
				// becomes false. Its current value is passed as the audio flag, and the local
				// isMediaTestRequired receives retVal.
				operationSuccessFullyAborted = CheckRenderedStreams(fileToTest, ref ex, shouldEncodeVideoStream, operationSuccessFullyAborted, ref isMediaTestRequired);
				// This is true only for the partial-render case, which then returns false with
				// returnType true.
				if (isMediaTestRequired)
				{
					returnType = true;
					return operationSuccessFullyAborted;
				}
				// Every other render outcome logs ex and settles the result as false.
				WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(17392), new object[]
				{
					StringResources.ResourceStrings.GetString(3220),
					ex
				}));
				returnType = true;
				return false;
			}
			else
			{
				if (TestMode == FileTestMode.AudioOnly)
				{
					// ValidateAudioOnly always returns false, so a failure here makes this method
					// return false with returnType true.
					operationSuccessFullyAborted = ValidateAudioOnly(ref ex, ref isMediaTestRequired);
					if (isMediaTestRequired)
					{
						returnType = true;
						return operationSuccessFullyAborted;
					}
				}
				else if (TestMode == FileTestMode.VideoOnly)
				{
					WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(17512), new object[]
					{
						StringResources.ResourceStrings.GetString(3220)
					}));
					// In this branch AllowFallbackProbe is already true, so only the null check on
					// MediaInfoServices decides the condition.
					if (!Information.IsNothing(MediaInfoServices) & AllowFallbackProbe)
					{
						if (MediaInfoServices.HasVideo)
						{
							// When video exists but HasVideoStreams(Audio) fails, the message
							// depends on HasVideoStreams(Video). If that also fails, a product
							// message is used; otherwise BuildVideoErrorMessage names the encoder.
							if (!HasVideoStreams(GlobalsMod.InfoKindSelector.Audio))
							{
								if (!HasVideoStreams(GlobalsMod.InfoKindSelector.Video))
								{
									if (CurrentProduct == ProductName.DAP)
									{
										ex = new Exception(MessageCatalog.Messages.DapInvalidForVideoCompilation());
										LastError = GlobalsMod.ErrorMessage.DAPInvalidForVideoCompilation;
									}
									else
									{
										ex = new Exception(StringResources.ResourceStrings.GetString(16950));
									}
								}
								else
								{
									ex = new Exception(BuildVideoErrorMessage());
								}
								returnType = true;
								return false;
							}
						}
						else
						{
							// When MediaInfo reports no video, the DapInvalidForVideoCompilation
							// text is split on '*' into ErrorArguments[1] and [2], and
							// IsFormatAccepted is cleared; ex and LastError are left as they were.
							string[] parts = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.DapInvalidForVideoCompilation(), new object[]
							{
								ErrorArguments[0],
								StringResources.ResourceStrings.GetString(3220)
							}).Split(new char[]
							{
								'*'
							});
							ErrorArguments[1] = parts[0];
							ErrorArguments[2] = parts[1];
							IsFormatAccepted = false;
							returnType = true;
							return false;
						}
					}
				}
				else if (TestMode == FileTestMode.AudioVideo)
				{
					WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(17656), new object[]
					{
						StringResources.ResourceStrings.GetString(3220)
					}));
					// For DAP with the fallback probe on, AudioVideo mode needs both an audio and
					// a video stream.
					if (!Information.IsNothing(MediaInfoServices) & AllowFallbackProbe && CurrentProduct == ProductName.DAP)
					{
						if (!MediaInfoServices.HasAudio || !MediaInfoServices.HasVideo)
						{
							ex = new Exception(MessageCatalog.Messages.DapInvalidForAudioVideoCompilation());
							LastError = GlobalsMod.ErrorMessage.DAPInvalidForAudioVideoCompilation;
							returnType = true;
							return false;
						}
					}
				}
				// Reaching here leaves returnType false, so the caller continues.
				return false;
			}
		}
		/// <summary>
		/// Builds the video rejection text from the MediaInfo value keyed by resource 17810. An
		/// empty value gives the generic message 17048. A value containing resource 17838's trigger
		/// text 17826 is reported as 17838; any other value is reported as it is. Because the value
		/// is upper-cased before Contains runs, resource 17826 matches only if it is itself in
		/// upper case.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static string BuildVideoErrorMessage()
		{
			string result = string.Empty;
			if (!Information.IsNothing(MediaInfoHandle))
			{
				string encodedLibrary = string.Empty;
				encodedLibrary = Conversions.ToString(ReadMediaValue(StringResources.ResourceStrings.GetString(17810), GlobalsMod.InfoKindSelector.MediaInfo));
				if (string.IsNullOrEmpty(encodedLibrary))
				{
					result = StringResources.ResourceStrings.GetString(17048);
				}
				else if (encodedLibrary.ToUpperInvariant().Trim().Contains(StringResources.ResourceStrings.GetString(17826)))
				{
					result = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.VideoFormatNotSupported(), new object[]
					{
						StringResources.ResourceStrings.GetString(17838)
					});
				}
				else
				{
					result = string.Format(CultureInfo.InvariantCulture, MessageCatalog.Messages.VideoFormatNotSupported(), new object[]
					{
						encodedLibrary
					});
				}
			}
			else
			{
				result = StringResources.ResourceStrings.GetString(17048);
			}
			return result;
		}
		/// <summary>
		/// Refreshes the codec, category and container fields through DetectCodecs, then leaves the
		/// decision to IsSupportedFile. IsFormatAccepted mirrors the result, and
		/// isMediaTestRequired is set only on rejection.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static bool TryValidateFile(string fileToTest, GlobalsMod.MediaFileFormats unsupportedFormats, ref bool isMediaTestRequired)
		{
			isMediaTestRequired = false;
			DetectCodecs(fileToTest);
			if (!IsSupportedFile(unsupportedFormats, fileToTest))
			{
				IsFormatAccepted = false;
				isMediaTestRequired = true;
				return false;
			}
			IsFormatAccepted = true;
			return true;
		}
	}
}
