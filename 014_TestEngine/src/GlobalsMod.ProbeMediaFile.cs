/*
 * Probes one media file and fills a MediaInfoRecord with codec names, dimensions, frame rate,
 * audio rate and channels, stream type and duration. It returns true on success, and false when no
 * usable stream is found, when a helper sets the shared abort flag, or when any exception escapes.
 * It first chooses between a DirectShow-style branch and a MediaInfo branch, using the detected
 * file type, a sorted extension table and the AllowFallbackProbe and FatalFailure flags. Both
 * branches read and write shared static state such as HasVideo, AudioStreamFound, AudioPresent,
 * IsPlayable, FrameRate and Duration, and they expect MediaInfoHandle to be open already. The
 * finally block disposes, closes or drops the probe handles on every exit, so they must be
 * reopened before the next call.
 */
#pragma warning disable
namespace TestEngine
{
	using System;
	using System.Globalization;
	using System.IO;
	using System.Runtime.CompilerServices;
	using Microsoft.VisualBasic.CompilerServices;
	using Microsoft.VisualBasic;

	public sealed partial class GlobalsMod
	{
		/// <summary>
		/// On a false return the record may be partly filled; messages is replaced with catalog
		/// text on the no-stream paths, and a helper that aborts may also have written to it.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		[System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)]
		internal static bool ProbeMediaFile(string filePath, ref MediaInfoRecord record, ref string[] messages)
		{
			// Helpers receive this by ref and set it to stop the probe; the method then returns
			// that helper's result at once.
			bool abort = default;
			int streamIndex = default;
			int audioCount = default;
			int streamCount = default;
			int videoCount = default;
			bool readFailed = default;
			int audioBitrate = default;
			// Zero means sampleRate holds Hz; -1 means it holds kHz and is multiplied by 1000 when
			// stored.
			int sampleRateScale = default;
			string fileType = default;
			string audioSummary = default;
			// Both summaries start empty, and stay empty when their stream is not read; that
			// emptiness later triggers the placeholder texts and the no-stream error.
			string videoSummary = String.Empty;
			audioSummary = String.Empty;
			string bitrateText = String.Empty;
			string channelLayout = default;
			string[] extensions = new string[]{
				StringResources.ResourceStrings.GetString(19820),
				StringResources.ResourceStrings.GetString(24460),
				StringResources.ResourceStrings.GetString(24472),
				StringResources.ResourceStrings.GetString(24484),
				StringResources.ResourceStrings.GetString(2588),
				StringResources.ResourceStrings.GetString(16412),
				StringResources.ResourceStrings.GetString(24496),
				StringResources.ResourceStrings.GetString(24508),
				StringResources.ResourceStrings.GetString(24522),
				StringResources.ResourceStrings.GetString(24532),
				StringResources.ResourceStrings.GetString(24544),
				StringResources.ResourceStrings.GetString(24556),
				StringResources.ResourceStrings.GetString(16908)
			};
			// Array.BinarySearch needs a sorted array; without this sort, listed extensions could
			// be missed. The lookup compares against FileInfo.Extension lowercased with its
			// leading dot kept, so only entries in exactly that form can match.
			Array.Sort(extensions);
			// FileInfo and Path.GetDirectoryName run outside the try, so an exception from either
			// reaches the caller instead of becoming false.
			FileInfo fileInfo = new FileInfo(filePath);

			fileType = String.Empty;
			// DetectFileType fills fileType by ref, and the branch choice below depends on it.
			DetectFileType(filePath, ref fileType);
			// Set before probing starts, so it is kept even when the probe later fails.
			record.DestinationPath = Path.GetDirectoryName(filePath);
			try
			{
				bool probeDirectShow = false;
				bool probeMediaInfo = false;
				// Because & binds tighter than |, this reads as fileType matching OR (either flag
				// set AND the extension is listed). For example, with AllowFallbackProbe false,
				// FatalFailure true, a listed extension and a different fileType, the test passes
				// and the DirectShow branch is chosen.
				if ((fileType == StringResources.ResourceStrings.GetString(20954) | (AllowFallbackProbe | FatalFailure) & Array.BinarySearch(extensions, fileInfo.Extension.ToLower(CultureInfo.InvariantCulture)) >= 0))
				{
					if (!AllowFallbackProbe & fileType == StringResources.ResourceStrings.GetString(20954))
					{
						probeMediaInfo = true;
					}
					else
					{
						probeDirectShow = true;
					}
				}
				else
				{
					// When neither test applies and MediaInfo is not open, both flags stay false,
					// both branches are skipped, and only the summary and duration code runs.
					probeMediaInfo = MediaInfoOpened;
				}
				if (probeMediaInfo)
				{
					try
					{
						string countText = String.Empty;
						// An empty count text leaves the count at zero; non-numeric text makes
						// int.Parse throw, which is logged below while probeMediaInfo stays true.
						countText = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.General, 0, TestEngine.MediaInfoLib.Parameters.VideoCount, TestEngine.MediaInfoLib.InfoKind.Text, TestEngine.MediaInfoLib.InfoKind.Name);
						if (!String.IsNullOrEmpty(countText))
						{
							videoCount = int.Parse(countText, CultureInfo.InvariantCulture);
						}
						countText = String.Empty;
						countText = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.General, 0, TestEngine.MediaInfoLib.Parameters.AudioCount, TestEngine.MediaInfoLib.InfoKind.Text, TestEngine.MediaInfoLib.InfoKind.Name);
						if (!String.IsNullOrEmpty(countText))
						{
							audioCount = int.Parse(countText, CultureInfo.InvariantCulture);
						}
						// The checked sum throws on overflow, and that exception lands in the
						// logging catch.
						streamCount = checked(videoCount + audioCount);
						// When the value read through GetInfoValue in DirectShow mode is larger
						// than the MediaInfo total, the probe switches branch. For example, 1
						// video plus 1 audio gives 2, so a reported 3 switches to DirectShow.
						if (Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.GetString(22662), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat)) > streamCount)
						{
							probeMediaInfo = false;
							probeDirectShow = true;
						}
					}
					catch(Exception ex)
					{
						ProjectData.SetProjectError(ex);
						// The exception is only logged, with its message and stack trace; probing
						// continues with whatever counts were read.
						WriteIntoLog(StringResources.ResourceStrings.GetString(3220) + String.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(24088), ex.Message, StringResources.ResourceStrings.GetString(3220), StringResources.ResourceStrings.GetString(3220), ex.StackTrace) + StringResources.ResourceStrings.GetString(3220));
						ProjectData.ClearProjectError();
					}
				}
				// Set only by the special audio-codec case; when true it skips the codec lookup,
				// the no-stream checks and the stream-type logic below.
				bool summarySkipped = false;
				if (probeDirectShow)
				{
					// Flags and codec names are reset so that stale shared values cannot mark
					// streams this branch never finds. IsMediaLibSucceeded is set true before
					// anything is read.
					HasVideo = false;
					AudioStreamFound = false;
					record.CodecName = string.Empty;
					record.AudioCodecName = string.Empty;
					record.VideoCodecName = String.Empty;
					record.IsMediaLibSucceeded = true;
					string stationName = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.General, 0, TestEngine.MediaInfoLib.Parameters.WMediaStationName);
					string lowerStationName = stationName.ToLower(CultureInfo.InvariantCulture);
					bool useStationCodec = false;
					// The station-name check runs only for the one extension with this resource
					// key, which also appears in the extension table.
					if (fileInfo.Extension.ToLower(CultureInfo.InvariantCulture) == StringResources.ResourceStrings.GetString(16412))
					{
						FrameRate = Conversions.ToInteger(ReadMediaValue(StringResources.ResourceStrings.GetString(22538), GlobalsMod.InfoKindSelector.MediaInfo));
						if (!string.IsNullOrEmpty(stationName))
						{
							// useStationCodec becomes true when either of the first two texts
							// appears, or when FrameRate is below 5, or when the third text
							// appears without the fourth. For example, FrameRate 3 gives true, and
							// FrameRate 30 with none of the texts gives false.
							if (lowerStationName.Contains(StringResources.ResourceStrings.GetString(24570)) || lowerStationName.Contains(StringResources.ResourceStrings.GetString(24584)))
							{
								useStationCodec = true;
							}
							else if (!(FrameRate >= 5 && !(lowerStationName.Contains(StringResources.ResourceStrings.GetString(24598)) & !lowerStationName.Contains(StringResources.ResourceStrings.GetString(24612)))))
							{
								useStationCodec = true;
							}
						}
					}
					if (useStationCodec)
					{
						// With the fixed codec name, no dimensions are read, so HasVideo stays
						// false and the video summary stays empty.
						record.VideoCodecName = StringResources.ResourceStrings.GetString(21116);
					}
					else
					{
						lowerStationName = null;
						if (HasCodec)
						{
							// Inside checked, any integer overflow in these steps throws and ends
							// in the outer catch, which returns false.
							checked
							{
								LoadFrameRate();
								// Width, height and the dimension check run in this order.
								// ValidateDimensions uses the record.Width and record.Height left
								// by the two helpers before it.
								bool result = ResolveVideoWidth(ref record, ref messages, fileInfo, ref abort);
								if (abort)
								{
									return result;
								}
								result = ValidateHeight(ref record, ref messages, fileInfo, ref abort);
								if (abort)
								{
									return result;
								}
								result = ValidateDimensions(record.Width, record.Height, ref messages, ref abort);
								if (abort)
								{
									return result;
								}
								if (MediaInfoOpened)
								{
									record.VideoCodecName = Conversions.ToString(ReadMediaValue(StringResources.ResourceStrings.GetString(17810), GlobalsMod.InfoKindSelector.MediaInfo));
								}
								ReadInterlaced(ref record);
								ReadVideoBitrate(ref record, ref bitrateText, streamIndex);
								ReadAspectRatio(ref record);
								ReadRotationAngle(ref record);
								// MediaFps on the next lines takes the same frame rate.
								videoSummary = String.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(24628), VideoWidth, VideoHeight, FrameRate);
								record.Video = videoSummary;
								record.MediaFps = FrameRate;
								record.VideoMediaInfo = VideoHeader;
								// HasVideo and IsPlayable feed the IsAudioVideo and StreamType
								// decisions after the branches.
								HasVideo = true;
								IsPlayable = true;
								record.VideoCodecName = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Video, 0, TestEngine.MediaInfoLib.Parameters.Codec);
							}
						}
					}
					if (HasAudioStream)
					{
						channelLayout = ReadChannelLayout(ref record);
						// The rate in kHz from GetAudioSampleRateKhz goes into the audio summary
						// together with the channel layout text.
						int sampleRateKhz = GetAudioSampleRateKhz();
						ReadAudioBitrate(ref record);
						if (MediaInfoOpened)
						{
							record.AudioCodecName = Conversions.ToString(ReadMediaValue(StringResources.ResourceStrings.GetString(17244), GlobalsMod.InfoKindSelector.MediaInfo));
						}
						audioSummary = String.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(24670), sampleRateKhz, channelLayout);
						record.Audio = audioSummary;
						record.AudioMediaInfo = AudioFormat;
						AudioPresent = true;
						AudioStreamFound = true;
					}
				}
				else if (probeMediaInfo)
				{
					string generalCodec = String.Empty;
					// Also fills generalCodec, which nothing here reads. The returned format string is
					// stored as MediaFormatType only once the checks below pass.
					string formatName = ReadContainerCodec(ref record, fileInfo, ref generalCodec);
					// streamCount is the video plus audio total from above, and it stays zero if
					// reading the counts failed.
					ScanStreamPresence(streamCount);
					// A null codec name becomes empty, so code after this always sees a string.
					if (string.IsNullOrEmpty(record.VideoCodecName))
					{
						record.VideoCodecName = string.Empty;
					}
					// Nothing in this method sets IsPlayable on this path, so its value comes from
					// shared state or the calls just above.
					if (IsPlayable)
					{
						record.VideoCodecName = ReadVideoCodec();
						checked
						{
							bool dimensionsRead = true;
							try
							{
								// ReadWidth reports failure through readFailed. If it throws
								// instead, the DirectShow header width is tried, but only when
								// fallback is allowed and a VideoHeader exists.
								record.Width = Conversions.ToInteger(ReadWidth(ref readFailed));
								if (readFailed)
								{
									dimensionsRead = false;
								}
							}
							catch(Exception ex)
							{
								ProjectData.SetProjectError(ex);
								// == binds tighter than &, so this means fallback allowed AND
								// VideoHeader present.
								if (AllowFallbackProbe & Information.IsNothing(VideoHeader) == false)
								{
									VideoWidth = Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.GetString(22548), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
									// A width of zero or less counts as not read.
									if (VideoWidth <= 0)
									{
										dimensionsRead = false;
									}
									else
									{
										record.Width = VideoWidth;
									}
								}
								else
								{
									dimensionsRead = false;
								}
								ProjectData.ClearProjectError();
							}
							// Height is read only when the width succeeded, with the same fallback
							// rules as width.
							if (dimensionsRead)
							{
								try
								{
									record.Height = Conversions.ToInteger(ReadHeight(ref readFailed));
									if (readFailed)
									{
										dimensionsRead = false;
									}
								}
								catch(Exception ex)
								{
									ProjectData.SetProjectError(ex);
									if (AllowFallbackProbe & Information.IsNothing(VideoHeader) == false)
									{
										VideoHeight = Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.GetString(22562), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
										if (VideoHeight <= 0)
										{
											dimensionsRead = false;
										}
										else
										{
											record.Height = VideoHeight;
										}
									}
									else
									{
										dimensionsRead = false;
									}
									ProjectData.ClearProjectError();
								}
							}
							// When either dimension failed, no video details are recorded and
							// HasVideo stays false.
							if (dimensionsRead)
							{
								bool result = ValidateDimensions(record.Width, record.Height, ref messages, ref abort);
								if (abort)
								{
									return result;
								}
								ReadFrameCount();
								ReadInterlaced(ref record);
								ReadBitrateFromStream(ref record, ref bitrateText, streamIndex);
								ReadAspectRatio(ref record);
								ReadRotationAngle(ref record);
								HasVideo = true;
								videoSummary = String.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(24628), VideoWidth, VideoHeight, FrameRate);
								record.Video = videoSummary;
								record.MediaFps = FrameRate;
								// The Codec parameter is tried first, and CodecId is used when it
								// is empty.
								record.VideoCodecName = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Video, 0, TestEngine.MediaInfoLib.Parameters.Codec);
								if (string.IsNullOrEmpty(record.VideoCodecName))
								{
									record.VideoCodecName = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Video, 0, TestEngine.MediaInfoLib.Parameters.CodecId);
								}
								// CheckUnsupportedCodec can set abort; that returns its result
								// before VideoMediaInfo is set.
								result = CheckUnsupportedCodec(ref record, ref messages, ref abort);
								if (abort)
								{
									return result;
								}
								// The raw video header is kept on the record only when fallback
								// probing is allowed.
								if (AllowFallbackProbe)
								{
									record.VideoMediaInfo = VideoHeader;
								}
								else
								{
									record.VideoMediaInfo = null;
								}
							}
						}
					}
					if (string.IsNullOrEmpty(record.AudioCodecName))
					{
						record.AudioCodecName = string.Empty;
					}
					// Any failed audio read clears this. It stays true when AudioPresent is false,
					// so the audio codec lookup after this block still runs.
					bool audioRead = true;
					if (AudioPresent)
					{
						// When the container codec name contains this text, the audio is fixed at
						// 8000 and one channel with the one-channel label, the video text becomes
						// the no-video placeholder, and the no-stream checks are skipped.
						if (record.CodecName.ToLower(CultureInfo.InvariantCulture).Contains(StringResources.ResourceStrings.GetString(23452)))
						{
							record.AudioCodecName = StringResources.ResourceStrings.GetString(23452);
							record.Channels = 1;
							audioSummary = String.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(24700), 8000, StringResources.ResourceStrings.GetString(22620));
							record.Audio = audioSummary;
							record.Video = StringResources.ResourceStrings.GetString(24730);
							record.StreamType = MediaFormatType.AudioOnly;
							AudioStreamFound = true;
							summarySkipped = true;
						}
						else
						{
							string audioSample = String.Empty;
							int sampleRate = default;
							checked
							{
								try
								{
									// The rate is tried in this order: the SamplingRate text, then
									// the SampleRate text, then sample count divided by Duration,
									// then the DirectShow audio header. Each later source is used
									// only when the earlier ones are empty or fail.
									string sampleRateText = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Audio, 0, TestEngine.MediaInfoLib.Parameters.SamplingRate);
									try
									{
										if (String.IsNullOrEmpty(sampleRateText) == false)
										{
											// When the separator is found, only the text after it
											// is kept and the second resource text is removed from
											// it.
											int separatorIndex = sampleRateText.IndexOf(StringResources.ResourceStrings.GetString(24454), StringComparison.OrdinalIgnoreCase);
											if (separatorIndex != -1)
											{
												sampleRateText = sampleRateText.Substring(separatorIndex + 1).Replace(StringResources.ResourceStrings.GetString(9450), "");
											}
										}
									}
									catch (Exception ex)
									{
										// A failure while trimming is ignored, and the untrimmed
										// text goes on to the checks below.
										ProjectData.SetProjectError(ex);
										ProjectData.ClearProjectError();
									}
									if (string.IsNullOrEmpty(sampleRateText))
									{
										sampleRateText = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Audio, 0, TestEngine.MediaInfoLib.Parameters.SampleRate);
										if (!string.IsNullOrEmpty(sampleRateText) && !sampleRateText.Equals(StringResources.ResourceStrings.GetString(22298)))
										{
											// Rounds Hz to kHz, for example 44100 gives 44; the -1
											// scale rebuilds AudioFrequency as kHz times 1000.
											sampleRate = (int)Math.Round(int.Parse(sampleRateText, CultureInfo.InvariantCulture) / 1000.0);
											sampleRateScale = -1;
										}
										else
										{
											// The sample-count path gives Hz and leaves the scale
											// at 0. For example, 441000 samples over 10 seconds
											// gives 44100.
											string sampleCountText = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Audio, 0, TestEngine.MediaInfoLib.Parameters.SamplingCount);
											if (string.IsNullOrEmpty(sampleCountText))
											{
												if (AllowFallbackProbe & Information.IsNothing(AudioFormat) == false)
												{
													sampleRate = Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.GetString(22578), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
													sampleRateScale = -1;
													if (sampleRate <= 0)
													{
														AudioPresent = false;
														audioRead = false;
													}
												}
												else
												{
													AudioPresent = false;
													AudioStreamFound = false;
													audioRead = false;
												}
											}
											else
											{
												int sampleCount = int.Parse(sampleCountText, CultureInfo.InvariantCulture);
												// A zero Duration makes the division or the checked
												// cast throw, which lands in the outer catch; that
												// catch retries this path and then falls back to the
												// header.
												sampleRate = (int)Math.Round(sampleCount / Duration);
												// A count so small that it rounds to 0 Hz is treated
												// as missing and falls back to the header value.
												if (sampleRate == 0)
												{
													if (AllowFallbackProbe & Information.IsNothing(AudioFormat) == false)
													{
														sampleRate = Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.GetString(22578), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
														sampleRateScale = -1;
														if (sampleRate <= 0)
														{
															AudioPresent = false;
															audioRead = false;
														}
													}
													else
													{
														AudioPresent = false;
														audioRead = false;
													}
												}
											}
										}
									}
									else
									{
										// Non-empty SamplingRate text is read as Hz and rounded to
										// kHz; 48000 gives 48.
										sampleRate = int.Parse(sampleRateText, CultureInfo.InvariantCulture);
										sampleRate = (int)Math.Round(sampleRate / 1000.0);
										sampleRateScale = -1;
									}
								}
								catch(Exception ex)
								{
									// Any parse or lookup failure above retries with the sample
									// count, then with the header. Audio is dropped only when all
									// of these fail.
									ProjectData.SetProjectError(ex);
									try
									{
										string sampleCountText = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Audio, 0, TestEngine.MediaInfoLib.Parameters.SamplingCount);
										if (string.IsNullOrEmpty(sampleCountText))
										{
											if (AllowFallbackProbe & Information.IsNothing(AudioFormat) == false)
											{
												sampleRate = Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.GetString(22578), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
												sampleRateScale = -1;
												if (sampleRate <= 0)
												{
													AudioPresent = false;
													audioRead = false;
												}
											}
											else
											{
												AudioPresent = false;
												audioRead = false;
											}
										}
										else
										{
											int sampleCount = int.Parse(sampleCountText, CultureInfo.InvariantCulture);
											sampleRate = (int)Math.Round(sampleCount / Duration);
											if (sampleRate == 0)
											{
												if (AllowFallbackProbe & Information.IsNothing(AudioFormat) == false)
												{
													sampleRate = Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.GetString(22578), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
													sampleRateScale = -1;
													if (sampleRate <= 0)
													{
														AudioPresent = false;
														audioRead = false;
													}
												}
												else
												{
													AudioPresent = false;
													audioRead = false;
												}
											}
										}
									}
									catch (Exception sampleCountEx)
									{
										ProjectData.SetProjectError(sampleCountEx);
										if (AllowFallbackProbe & Information.IsNothing(AudioFormat) == false)
										{
											sampleRate = Conversions.ToInteger(GetInfoValue(StringResources.ResourceStrings.GetString(22578), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
											sampleRateScale = -1;
											if (sampleRate <= 0)
											{
												AudioPresent = false;
												audioRead = false;
											}
										}
										else
										{
											AudioPresent = false;
											audioRead = false;
										}
										ProjectData.ClearProjectError();
									}
									ProjectData.ClearProjectError();
								}
								if (audioRead)
								{
									// The paths that give kHz (a parsed rate or the stream header)
									// set a non-zero scale; the sample count path gives Hz.
									if (sampleRateScale != 0)
									{
										record.AudioFrequency = sampleRate * 1000;
									}
									else
									{
										record.AudioFrequency = sampleRate;
									}
									// The parsed bitrate is multiplied by 1000 before it is
									// stored; 128 becomes 128000.
									ParseAudioBitrate(ref audioBitrate);
									record.AudioBitrate = audioBitrate * 1000;
									try
									{
										// The channel text gets the same separator trim as the
										// sample rate.
										string channelText = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Audio, 0, TestEngine.MediaInfoLib.Parameters.Channels);
										try
										{
											if (String.IsNullOrEmpty(channelText) == false)
											{
												int separatorIndex = channelText.IndexOf(StringResources.ResourceStrings.GetString(24454), StringComparison.OrdinalIgnoreCase);
												if (separatorIndex != -1)
												{
													channelText = channelText.Substring(separatorIndex + 1).Replace(StringResources.ResourceStrings.GetString(9450), "");
												}
											}
										}
										catch (Exception ex)
										{
											ProjectData.SetProjectError(ex);
											ProjectData.ClearProjectError();
										}
										if (string.IsNullOrEmpty(channelText) == false)
										{
											// A count of 1 gets the one-channel label, and any
											// other count, including 0, gets the other label.
											ChannelCount = int.Parse(channelText, CultureInfo.InvariantCulture);
											if (ChannelCount == 1)
											{
												audioSample = StringResources.ResourceStrings.GetString(22620);
											}
											else
											{
												audioSample = StringResources.ResourceStrings.GetString(22632);
											}
										}
										else
										{
											// Without channel text, the label comes from the
											// DirectShow header instead, and record.Channels is
											// left unchanged.
											if (AllowFallbackProbe & Information.IsNothing(AudioFormat) == false)
											{
												audioSample = Conversions.ToString(GetInfoValue(StringResources.ResourceStrings.GetString(22602), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
												if (string.IsNullOrEmpty(audioSample))
												{
													AudioPresent = false;
													audioRead = false;
												}
											}
											else
											{
												AudioPresent = false;
												audioRead = false;
											}
										}
										if (audioRead & string.IsNullOrEmpty(channelText) == false)
										{
											record.Channels = ChannelCount;
										}
									}
									catch (Exception ex)
									{
										ProjectData.SetProjectError(ex);
										if (AllowFallbackProbe & Information.IsNothing(AudioFormat) == false)
										{
											audioSample = Conversions.ToString(GetInfoValue(StringResources.ResourceStrings.GetString(22602), GlobalsMod.InfoKindSelector.DirectShow, VideoHeader, AudioFormat));
											if (string.IsNullOrEmpty(audioSample))
											{
												AudioPresent = false;
												audioRead = false;
											}
										}
										else
										{
											AudioPresent = false;
											audioRead = false;
										}
										ProjectData.ClearProjectError();
									}
									if (audioRead)
									{
										// CompareString with false compares exactly, without
										// ignoring case; a matching label is replaced by the
										// multi-channel label.
										if (Operators.CompareString(audioSample, StringResources.ResourceStrings.GetString(22648), false) == 0)
										{
											audioSample = StringResources.ResourceStrings.GetString(22632);
										}
										audioSummary = String.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(24700), sampleRate, audioSample);
										AudioStreamFound = true;
										record.Audio = audioSummary;
										// The raw audio format is kept on the record only when
										// fallback probing is allowed.
										if (AllowFallbackProbe)
										{
											record.AudioMediaInfo = AudioFormat;
										}
										else
										{
											record.AudioMediaInfo = null;
										}
									}
								}
							}
						}
					}
					if (!summarySkipped)
					{
						if (audioRead)
						{
							record.AudioCodecName = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Audio, 0, TestEngine.MediaInfoLib.Parameters.Codec);
							if (string.IsNullOrEmpty(record.AudioCodecName))
							{
								record.AudioCodecName = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Audio, 0, TestEngine.MediaInfoLib.Parameters.CodecId);
							}
						}
						// When neither a video nor an audio stream was read, an existing
						// LastException is kept; its message is appended to the first catalog line
						// and the method returns false.
						if (!HasVideo & !AudioStreamFound)
						{
							if (Information.IsNothing(LastException))
							{
								LastException = new Exception(StringResources.ResourceStrings.GetString(24220));
							}
							messages = MessageCatalog.Messages.GetMediaErrorText().Split('*');
							LastError = GlobalsMod.ErrorMessage.InvalidAudioVideoStreams;
							messages[0] = messages[0] + (StringResources.ResourceStrings.GetString(9450) + LastException.Message);
							return false;
						}
						// The container format from ReadContainerCodec is stored only after the
						// stream check passes.
						record.MediaFormatType = formatName;
						record.IsMediaLibSucceeded = true;
					}
				}
				if (!summarySkipped)
				{
					// IsAudioVideo depends only on IsPlayable; audio presence does not change it.
					if (IsPlayable & AudioPresent)
					{
						record.IsAudioVideo = true;
					}
					else if (IsPlayable)
					{
						record.IsAudioVideo = true;
					}
					else
					{
						record.IsAudioVideo = false;
					}
					// When neither stream was found, StreamType keeps whatever value the record
					// already had.
					if (!(AudioStreamFound & HasVideo))
					{
						if (AudioStreamFound & !HasVideo)
						{
							record.StreamType = MediaFormatType.AudioOnly;
						}
						else if (!AudioStreamFound & HasVideo)
						{
							record.StreamType = MediaFormatType.VideoOnly;
						}
					}
					else
					{
						record.StreamType = MediaFormatType.AudioVideo;
					}
					// Empty summaries get placeholder texts, and the comparison below relies on
					// them. For the DirectShow branch this is the only no-stream check; unlike the
					// MediaInfo check, it does not append LastException to messages.
					if (String.IsNullOrEmpty(videoSummary))
					{
						record.Video = StringResources.ResourceStrings.GetString(24730);
					}
					if (String.IsNullOrEmpty(audioSummary))
					{
						record.Audio = StringResources.ResourceStrings.GetString(24774);
					}
					if (record.Video == StringResources.ResourceStrings.GetString(24730) & record.Audio == StringResources.ResourceStrings.GetString(24774))
					{
						if (Information.IsNothing(LastException))
						{
							LastException = new Exception(StringResources.ResourceStrings.GetString(24818));
						}
						messages = MessageCatalog.Messages.GetMediaErrorText().Split('*');
						LastError = GlobalsMod.ErrorMessage.InvalidAudioVideoStreams;
						return false;
					}
				}
				// This overwrites any codec name set earlier, including in the special audio-codec
				// case.
				record.CodecName = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.General, 0, TestEngine.MediaInfoLib.Parameters.Format);
				if (string.IsNullOrEmpty(record.CodecName))
				{
					// The extension without its dot is used as the format; empty if the file has
					// no extension.
					record.CodecName = Path.GetExtension(fileInfo.FullName).TrimStart('.');
				}
				// The seconds are rounded with Math.Round's default to-even rule, so 2.5 gives 2.
				// A result of 0 selects the fixed zero-duration text, and the checked cast throws
				// on overflow.
				record.DurationInSecond = checked((int)Math.Round(TimeSpan.FromSeconds(Duration).TotalSeconds));
				if (record.DurationInSecond == 0)
				{
					record.Duration = StringResources.ResourceStrings.GetString(24982);
				}
				else
				{
					// Hours, minutes and seconds are taken with Floor; 3725 seconds gives 1, 2 and
					// 5.
					record.Duration = String.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(25002), Math.Floor(Duration / 3600.0), Math.Floor(Duration / 60.0 % 60.0), Math.Floor(Duration % 60.0));
				}
				record.VideoCount = VideoStreamCount;
				record.AudioCount = AudioStreamCount;
				record.Name = fileInfo.Name;
				record.Path = fileInfo.FullName;
				// The extension is stored upper-cased without its dot, so .mp4 becomes MP4.
				record.MediaType = fileInfo.Extension.TrimStart('.').ToUpperInvariant();
				record.Status = StringResources.ResourceStrings.GetString(25046);
				record.Range = StringResources.ResourceStrings.GetString(25064);
				record.StartTimeInLong = default;
				// The stop time is in 100-nanosecond units, 10,000,000 per second, the same as
				// TimeSpan ticks; 2.5 seconds gives 25,000,000.
				record.StopTimeInLong = checked((long)Math.Round(Duration * 10000000.0));
				return true;
			}
			catch (Exception ex)
			{
				// Any exception not handled above becomes false without logging, and messages is
				// left as it was.
				ProjectData.SetProjectError(ex);
				bool result = false;
				ProjectData.ClearProjectError();
				return result;
			}
			finally
			{
				// This runs on every exit, early returns included. MediaInfoServices is disposed,
				// the header references are dropped, and the media type is freed with
				// DsUtils.FreeAMMediaType. Exceptions from freeing the media type or closing
				// MediaInfoHandle are swallowed.
				if (!Information.IsNothing(MediaInfoServices))
				{
					MediaInfoServices.Dispose();
					MediaInfoServices = null;
				}
				if (!Information.IsNothing(VideoHeader))
				{
					VideoHeader = null;
				}
				if (!Information.IsNothing(AudioFormat))
				{
					AudioFormat = null;
				}
				if (!Information.IsNothing(DirectShowSource))
				{
					// DirectShowSource is closed but not set to null, unlike the other handles.
					DirectShowSource.Close();
				}
				if (!Information.IsNothing(CurrentMediaType))
				{
					try
					{
						DirectShowLib.DsUtils.FreeAMMediaType(CurrentMediaType);
						CurrentMediaType = null;
					}
					catch(Exception ex)
					{
						ProjectData.SetProjectError(ex);
						ProjectData.ClearProjectError();
					}
				}
				if (!Information.IsNothing(MediaInfoHandle))
				{
					try
					{
						MediaInfoHandle.Close();
						MediaInfoHandle = null;
					}
					catch(Exception ex)
					{
						ProjectData.SetProjectError(ex);
						ProjectData.ClearProjectError();
					}
				}
			}
		}

	}

}
