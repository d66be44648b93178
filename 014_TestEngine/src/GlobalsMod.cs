/*
 * Holds process-wide static state for a media test run, plus the helpers that fill and read it.
 * WriteIntoLog queues text on LogWriter under LogSource and discards any failure, and the other
 * helpers use it on their error and progress paths. ProcessFile rebuilds MediaInfoServices for
 * each file and, depending on the extension and the MPEG probes, may restrict decoders before
 * extraction; on the program-stream path it consults IsOsSupportedForDirectShow. ReadStreamCounts
 * needs MediaInfoHandle set beforehand and turns its video, audio and image counts into
 * ExpectedStreamCount and SecondaryTestMode. IsFileRenders and IsUnicodeFileName are standalone
 * file checks, and ShowReport forwards errors to ShowErrorReport subscribers.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Security.Permissions;
using System.Text;
using System.Text.RegularExpressions;
using MCore;

namespace TestEngine
{
    [StandardModule]
    public sealed partial class GlobalsMod
    {
        /// <summary>
        /// Backing field for TestForApp; the property reads and writes it directly with no
        /// validation.
        /// </summary>
        private static ProductName CurrentProduct;
        public static ProductName TestForApp
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return CurrentProduct;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                CurrentProduct = value;
            }
        }

        /// <summary>
        /// Backing field for IsTestAborted; nothing in this code sets it, so it stays false until a
        /// caller assigns the property.
        /// </summary>
        private static bool TestAborted;
        /// <summary>
        /// Whether the test run was aborted.
        /// </summary>
        public static bool IsTestAborted
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return TestAborted;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                TestAborted = value;
            }
        }

        /// <summary>
        /// Backing field for CurrentItem; being internal, code in this assembly can also assign it
        /// without going through the property.
        /// </summary>
        internal static GlobalsMod.MediaInfoRecord CurrentMediaInfo;
        public static GlobalsMod.MediaInfoRecord CurrentItem
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return CurrentMediaInfo;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                CurrentMediaInfo = value;
            }
        }

        /// <summary>
        /// Set by ReadStreamCounts to video count plus audio count, e.g. 1 video and 2 audio
        /// streams give 3; zero sends it down the image-count check.
        /// </summary>
        private static int ExpectedStreamCount;

        /// <summary>
        /// Written only when the video count text is non-empty, so an empty reading leaves the
        /// previous file's value in place.
        /// </summary>
        private static int VideoStreamCount;

        /// <summary>
        /// Like VideoStreamCount, written only when the audio count text is non-empty.
        /// </summary>
        private static int AudioStreamCount;

        /// <summary>
        /// Chosen by ReadStreamCounts from the two counts; when both are zero it is not assigned
        /// and keeps its earlier value.
        /// </summary>
        private static FileTestMode SecondaryTestMode;

        /// <summary>
        /// Delegate list behind ShowErrorReport; ShowReport reads it directly rather than through
        /// the event.
        /// </summary>
        private static System.EventHandler<ShowErrorReportEventArgs> showErrorReportHandler;
        public static event System.EventHandler<ShowErrorReportEventArgs> ShowErrorReport
        {
            // Synchronized on a static accessor locks on the type, so concurrent subscribe and
            // unsubscribe calls cannot lose each other's delegate during the += or -=.
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            add
            {
                showErrorReportHandler += value;
            }
            [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.Synchronized)]
            remove
            {
                showErrorReportHandler -= value;
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ApplyCurrentCulture(string cultureInfo)
        {
            // Only the calling thread changes; other threads keep their cultures. An unknown
            // culture name makes the CultureInfo constructor throw before either assignment
            // happens.
            System.Threading.Thread.CurrentThread.CurrentCulture = new CultureInfo(cultureInfo);
            // A second CultureInfo is built from the same name so that resource lookups for the UI
            // also follow it.
            System.Threading.Thread.CurrentThread.CurrentUICulture = new CultureInfo(cultureInfo);
        }

        /// <summary>
        /// Adds logRecord to the log writer's data queue.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void WriteIntoLog(string logRecord)
        {
            // Any exception, including one from a null LogWriter, is caught and dropped, so
            // logging can never abort the caller.
            try
            {
                LogWriter.EnQueueData(LogSource, logRecord);
            }
            catch (Exception ex)
            {
                // The VB Err object is set and cleared immediately, leaving no error state behind
                // for later code.
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Returns the integer the resource-held pattern matches in the service pack text, or 0
        /// when nothing matches or the match does not parse as an int, because int.Parse throws and
        /// the catch maps that to 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static int ParseServicePackLevel(string servicePack)
        {
            int result;
            try
            {
                // Case-insensitive and culture-invariant matching; the pattern string comes from
                // the resource table, not from this code.
                Regex regex = new Regex(StringResources.ResourceStrings.GetString(15136), RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.CultureInvariant);
                Match match = regex.Match(servicePack);
                if (match.Success)
                {
                    // The whole match, not a capture group, is parsed, so the pattern must match
                    // digits only for the parse to succeed.
                    int level = int.Parse(match.Value, CultureInfo.InvariantCulture);
                    result = level;
                }
                else
                {
                    result = 0;
                }
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                result = 0;
                ProjectData.ClearProjectError();
            }
            return result;
        }

        /// <summary>
        /// Returns whether the running OS passes the DirectShow check and writes a display name to
        /// osName. osName starts from a default resource string and is only replaced for recognised
        /// versions, so callers always get a value.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static bool IsOsSupportedForDirectShow(ref string osName)
        {
            bool result;
            OperatingSystem oSVersion = Environment.OSVersion;
            osName = StringResources.ResourceStrings.GetString(15146);
            // Win32Windows only picks a name by minor version (0, 10, 90) and then breaks to the
            // final false, so that platform never passes.
            switch (oSVersion.Platform)
            {
                case PlatformID.Win32Windows:
                    {
                        int minor = oSVersion.Version.Minor;
                        if (minor == 0)
                        {
                            osName = StringResources.ResourceStrings.GetString(15164);
                        }
                        else
                        {
                            if (minor == 10)
                            {
                                osName = StringResources.ResourceStrings.GetString(15188);
                            }
                            else
                            {
                                if (minor == 90)
                                {
                                    osName = StringResources.ResourceStrings.GetString(15212);
                                }
                            }
                        }
                        break;
                    }
                case PlatformID.Win32NT:
                    {
                        int major = oSVersion.Version.Major;
                        // The switch keys on major + 1, so case 4 is major 3, case 5 is major 4,
                        // case 6 is major 5 and case 7 is major 6. Any other major version, higher
                        // ones included, reaches the default and returns false.
                        switch (major + 1)
                        {
                            // Majors 3 and 4 only set a name and fall through to false.
                            case 4:
                                osName = StringResources.ResourceStrings.GetString(15236);
                                break;
                            case 5:
                                osName = StringResources.ResourceStrings.GetString(15270);
                                break;
                            case 6:
                                {
                                    int minor = oSVersion.Version.Minor;
                                    // Major 5, minor 0 is rejected outright.
                                    if (minor == 0)
                                    {
                                        osName = StringResources.ResourceStrings.GetString(15302);
                                        result = false;
                                        return result;
                                    }
                                    // Major 5, minor 1 passes only when a service pack string is
                                    // present and its parsed level is at least 2; for example a
                                    // level of 1 or an empty ServicePack returns false.
                                    if (minor == 1)
                                    {
                                        osName = StringResources.ResourceStrings.GetString(15330);
                                        if (!string.IsNullOrEmpty(oSVersion.ServicePack))
                                        {
                                            int level = ParseServicePackLevel(oSVersion.ServicePack);
                                            if (level >= 2)
                                            {
                                                result = true;
                                                return result;
                                            }
                                        }
                                        result = false;
                                        return result;
                                    }
                                    // Major 5 with a minor above 2 breaks out of the switch and
                                    // returns false.
                                    if (minor != 2)
                                    {
                                        break;
                                    }
                                    // For minor 2, an OSFullName containing the resource-held
                                    // marker text is rejected before the service pack is checked.
                                    if (SystemInfoHost.Computer.Info.OSFullName.Contains(StringResources.ResourceStrings.GetString(15354)))
                                    {
                                        osName = StringResources.ResourceStrings.GetString(15370);
                                        result = false;
                                        return result;
                                    }
                                    // Otherwise minor 2 takes the same display name as minor 1 but
                                    // needs only service pack level 1 or higher.
                                    osName = StringResources.ResourceStrings.GetString(15330);
                                    if (!string.IsNullOrEmpty(oSVersion.ServicePack))
                                    {
                                        int level = ParseServicePackLevel(oSVersion.ServicePack);
                                        if (level >= 1)
                                        {
                                            result = true;
                                            return result;
                                        }
                                    }
                                    result = false;
                                    return result;
                                }
                            case 7:
                                {
                                    // Major 6 passes unless OSFullName contains the same marker
                                    // text used for major 5, minor 2.
                                    osName = StringResources.ResourceStrings.GetString(1088);
                                    try
                                    {
                                        // Reading OSFullName may throw; the catch restores the
                                        // default major-6 name and carries on to the true result,
                                        // so a failed lookup does not reject the system.
                                        if (SystemInfoHost.Computer.Info.OSFullName.Contains(StringResources.ResourceStrings.GetString(15354)))
                                        {
                                            osName = StringResources.ResourceStrings.GetString(15412);
                                            result = false;
                                            return result;
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        ProjectData.SetProjectError(ex);
                                        osName = StringResources.ResourceStrings.GetString(1088);
                                        ProjectData.ClearProjectError();
                                    }
                                    int minor = oSVersion.Version.Minor;
                                    // Minor 1 and above only changes the display name; the result
                                    // stays true.
                                    if (minor >= 1)
                                    {
                                        osName = StringResources.ResourceStrings.GetString(8212);
                                    }
                                    result = true;
                                    return result;
                                }
                            default:
                                break;
                        }
                        break;
                    }
            }
            result = false;
            return result;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ShowReport(string formName, Exception ex)
        {
            // Copying the delegate first means a concurrent unsubscribe between the null test and
            // the call cannot leave a null to invoke.
            System.EventHandler<ShowErrorReportEventArgs> showErrorReportEvent = GlobalsMod.showErrorReportHandler;
            if (showErrorReportEvent != null)
            {
                // Sender is null because the event is static; handlers get the form name and
                // exception from the event args.
                showErrorReportEvent(null, new ShowErrorReportEventArgs(formName, ex));
            }
        }

        internal static GlobalsMod.UpdateItem DownloadItem;

        internal static int MaxWidth;

        internal static int MaxHeight;

        internal static int MinWidth;

        internal static int MinHeight;

        internal static CultureInfo Culture;

        internal static string ContainerFormat;

        internal static string VideoCodec;

        internal static string AudioCodec;

        internal static string Category;

        internal static bool IsFormatAccepted;

        internal static object[] ErrorArguments = new object[3];

        internal static bool IsErrorRaised;

        internal static ErrorMessage LastError;

        internal static bool HasMpeg12Decoder;

        internal static bool HasMpeg4AudioDecoder;

        internal static bool HasMpeg4VideoDecoder;

        internal static bool HasMpegableDecoder;

        internal static bool HasAmrDecoder;

        internal static bool ShowMoreInfo;

        /// <summary>
        /// True while VerifyFile waits for the adding thread; "File abort" and the last file clear it.
        /// </summary>
        internal static bool m_StayInLoop;

        /// <summary>
        /// Set while an MPEG-4 file's decoder probe failed; ShowMoreInfo then offers no continue.
        /// </summary>
        internal static bool Mpeg4DecoderFailed;

        internal static System.Windows.Forms.Control ParentControl;

        internal static FileTestMode TestMode;

        internal static MediaTestMode MediaMode;

        internal static string ProductTitle;

        internal static ErrorReporter.BugReporter LogWriter;

        internal static int LogSource;

        internal static DSMediaInfoServices MediaInfoServices;

        private static DexterClassLib.Qedit DirectShowSource;

        internal static TestEngine.MediaInfoLib.MediaInfo MediaInfoHandle;

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool IsUnicodeFileName(string fileName)
        {
            bool result;
            try
            {
                // ASCII encoding replaces each non-ASCII character with '?', so the round trip
                // changes any name with such characters: "é.avi" comes back as "?.avi", the
                // compare fails, and the method returns true.
                ASCIIEncoding asciiEncoding = new ASCIIEncoding();
                string asciiName = Encoding.ASCII.GetString(asciiEncoding.GetBytes(fileName));
                // The comparison ignores case, so only characters lost in the round trip count as
                // a difference, not changes in letter case.
                bool isUnicode = string.Compare(asciiName, fileName, true, CultureInfo.InvariantCulture) != 0;
                if (isUnicode)
                {
                    result = true;
                    return result;
                }
            }
            catch (Exception ex)
            {
                // A null fileName makes GetBytes throw; the catch turns that into a false result.
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
            result = false;
            return result;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
        public static int IsFileRenders(string fileName)
        {
            // Returns the HRESULT from building a DirectShow graph for the file, so callers follow
            // COM convention: zero or positive means success, negative means failure. -1 marks an
            // exception raised here, which is also logged.
            DirectShowLib.IGraphBuilder iGraphBuilder = null;
            int result;
            try
            {
                iGraphBuilder = (DirectShowLib.IGraphBuilder)new DirectShowLib.FilterGraph();
                // RenderFile builds the whole playback graph for the file with the filters
                // DirectShow selects.
                int hr = iGraphBuilder.RenderFile(fileName, null);
                result = hr;
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                // The same resource-held separator is placed before and after the formatted
                // message, and twice inside it around the stack trace.
                string separator = StringResources.ResourceStrings.GetString(3220);
                string format = StringResources.ResourceStrings.GetString(15454);
                object[] args = new object[]
                {
                    ex.Message,
                    separator,
                    separator,
                    ex.StackTrace
                };
                GlobalsMod.WriteIntoLog(string.Concat(separator, string.Format(CultureInfo.InvariantCulture, format, args), separator));
                ProjectData.ClearProjectError();
                result = -1;
            }
            finally
            {
                if (iGraphBuilder != null)
                {
                    // ReleaseComObject returns the remaining count of the runtime wrapper, so
                    // looping until it reaches zero drops every reference this wrapper holds to
                    // the graph, whether or not the graph was used.
                    while (System.Runtime.InteropServices.Marshal.ReleaseComObject(iGraphBuilder) > 0)
                    {
                    }
                    iGraphBuilder = null;
                }
            }
            return result;
        }

        internal static double DpiScaleX;

        internal static double DpiScaleY;

        private static int StreamCount;

        private static double Duration;

        private static int LastHResult;

        private static int CurrentStreamIndex;

        private static DirectShowLib.AMMediaType CurrentMediaType;

        private static DirectShowLib.VideoInfoHeader VideoHeader;

        private static DirectShowLib.WaveFormatEx AudioFormat;

        private static bool MediaInfoOpened;

        internal static bool HasCodec;

        internal static bool AllowFallbackProbe;

        internal static bool DecoderFailed;

        private static bool FatalFailure;

        private static bool HasVideo;

        private static bool AudioStreamFound;

        private static System.Guid formatGuid;

        internal static bool IsLoaded;

        internal static bool HasAudioStream;

        private static bool IsStreamProbed;

        private static bool VideoStreamFound;

        private static bool OverflowRetryEnabled;

        /// <summary>
        /// Set for an ASF file whose audio is WMA v2 or WMA Pro.
        /// </summary>
        private static bool HasWmaV2OrProAudio;

        private static int FrameRate;

        private static int VideoWidth;

        private static int VideoHeight;

        private static string VideoCodecName;

        internal static string FilePath;

        private static int ChannelCount;

        private static bool AudioPresent;

        private static bool IsPlayable;

        internal static bool IsLogEnabled;

        private static Exception LastException;

        private static GlobalsMod.MediaInfoRecord CurrentRecord;

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool ProcessFile(string fileName, ref Exception error, ref bool isProgramStream, ref bool isFatal)
        {
            isFatal = false;
            // Any services object left from the previous file is disposed before a new one is
            // built, so decoder settings do not carry over between files.
            bool hasServices = GlobalsMod.MediaInfoServices != null;
            if (hasServices)
            {
                GlobalsMod.MediaInfoServices.Dispose();
                GlobalsMod.MediaInfoServices = null;
            }
            GlobalsMod.MediaInfoServices = new DSMediaInfoServices();
            GlobalsMod.MediaInfoServices.ResetAllExceptRecommendedDecoder();
            // Files whose lower-cased extension equals the resource-held extension skip both MPEG
            // probes and go straight to extraction.
            bool isMpegProgramStream = string.CompareOrdinal(System.IO.Path.GetExtension(fileName).ToLower(CultureInfo.InvariantCulture), StringResources.ResourceStrings.GetString(2588)) != 0 && GlobalsMod.InspectGraphPins(fileName, GlobalsMod.InfoKindSelector.DirectShowLib_AM_MPEGSTREAMTYPE_PS);
            if (isMpegProgramStream)
            {
                isProgramStream = true;
                bool isMPEG12DecoderPresent = GlobalsMod.MediaInfoServices.IsMPEG12DecoderPresent;
                if (isMPEG12DecoderPresent)
                {
                    GlobalsMod.MediaInfoServices.DisableAllExceptRecommendedDecoder();
                }
                else
                {
                    string format = StringResources.ResourceStrings.GetString(8160);
                    // format is passed only as the osName out value, and its contents are not used
                    // afterwards. The OS check matters only in DirectShow mode; in other modes a
                    // missing decoder is not fatal here.
                    bool isUnsupported = GlobalsMod.MediaMode == MediaTestMode.Directshow && !GlobalsMod.IsOsSupportedForDirectShow(ref format);
                    if (isUnsupported)
                    {
                        // Fatal because a program stream cannot be handled without the decoder on
                        // this OS; the method returns before ExtractInformation.
                        error = new Exception(StringResources.ResourceStrings.GetString(15580));
                        GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(15628), new object[]
                        {
                            StringResources.ResourceStrings.GetString(3220)
                        }));
                        isFatal = true;
                        return false;
                    }
                }
                GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(15756), new object[]
				{
					StringResources.ResourceStrings.GetString(3220)
				}));
            }
            else
            {
                // Reached only when the program-stream probe failed, so a file is checked for the
                // mpegable type only if it is not already treated as a program stream.
                bool isMpegable = string.CompareOrdinal(System.IO.Path.GetExtension(fileName).ToLower(CultureInfo.InvariantCulture), StringResources.ResourceStrings.GetString(2588)) != 0 && GlobalsMod.IsFileTypeMpegable(fileName);
                if (isMpegable)
                {
                    bool isMPEGableDecoderPresent = GlobalsMod.MediaInfoServices.IsMPEGableDecoderPresent;
                    if (isMPEGableDecoderPresent)
                    {
                        GlobalsMod.MediaInfoServices.DisableAllExceptRecommendedDecoder();
                    }
                    else
                    {
                        bool isDirectShow = GlobalsMod.MediaMode == MediaTestMode.Directshow;
                        if (isDirectShow)
                        {
                            // In DirectShow mode a missing mpegable decoder stops the file; in
                            // other modes the code only logs and continues.
                            error = new Exception(StringResources.ResourceStrings.GetString(15880));
                            isFatal = true;
                            return false;
                        }
                    }
                    GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(15932), new object[]
                    {
                        StringResources.ResourceStrings.GetString(3220)
                    }));
                }
            }
            // The disable call, when made, comes before extraction, so extraction runs with that
            // decoder setting in force. ExtractInformation is not wrapped in a try, so its
            // exceptions reach the caller and skip the reset below.
            GlobalsMod.MediaInfoServices.ExtractInformation(fileName);
            GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, StringResources.ResourceStrings.GetString(16062), new object[]
            {
                StringResources.ResourceStrings.GetString(3220)
            }));
            try
            {
                // A failed reset is ignored so that AllowFallbackProbe is still set.
                GlobalsMod.MediaInfoServices.ResetAllExceptRecommendedDecoder();
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
            GlobalsMod.AllowFallbackProbe = true;
            return false;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool ReadStreamCounts(ref Exception error, ref bool isFatal)
        {
            isFatal = false;
            int audioCount = 0;
            string countText = string.Empty;
            // Empty text counts as zero streams; text that is not a number makes int.Parse throw,
            // and this method does not catch that.
            countText = GlobalsMod.MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.General, 0, TestEngine.MediaInfoLib.Parameters.VideoCount, TestEngine.MediaInfoLib.InfoKind.Text, TestEngine.MediaInfoLib.InfoKind.Name);
            int videoCount = 0;
            bool hasVideoCount = !string.IsNullOrEmpty(countText);
            if (hasVideoCount)
            {
                videoCount = int.Parse(countText, CultureInfo.InvariantCulture);
                GlobalsMod.VideoStreamCount = videoCount;
            }
            countText = string.Empty;
            countText = GlobalsMod.MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.General, 0, TestEngine.MediaInfoLib.Parameters.AudioCount, TestEngine.MediaInfoLib.InfoKind.Text, TestEngine.MediaInfoLib.InfoKind.Name);
            bool hasAudioCount = !string.IsNullOrEmpty(countText);
            if (hasAudioCount)
            {
                audioCount = int.Parse(countText, CultureInfo.InvariantCulture);
                GlobalsMod.AudioStreamCount = audioCount;
            }
            // Checked arithmetic, so an overflow in the sum throws OverflowException rather than
            // wrapping.
            GlobalsMod.ExpectedStreamCount = checked(videoCount + audioCount);
            // Non-short-circuit & is used, but both sides are plain comparisons, so the result is
            // the same as with &&.
            bool isAudioVideo = videoCount > 0 & audioCount > 0;
            if (isAudioVideo)
            {
                GlobalsMod.SecondaryTestMode = FileTestMode.AudioVideo;
            }
            else
            {
                // Reached when the audio-video test failed, so a positive video count with zero
                // audio lands here as video-only.
                bool isVideoOnly = videoCount > 0 & (audioCount == 0 | audioCount > 0);
                if (isVideoOnly)
                {
                    GlobalsMod.SecondaryTestMode = FileTestMode.VideoOnly;
                }
                else
                {
                    // With video zero and audio positive the mode is audio-only; with both zero
                    // none of the three branches assigns SecondaryTestMode.
                    bool isAudioOnly = videoCount == 0 & audioCount > 0;
                    if (isAudioOnly)
                    {
                        GlobalsMod.SecondaryTestMode = FileTestMode.AudioOnly;
                    }
                }
            }
            bool hasStreams = GlobalsMod.ExpectedStreamCount != 0;
            bool result;
            if (hasStreams)
            {
                result = true;
            }
            else
            {
                // The image count is read only when no audio or video stream was found, to tell a
                // still-image file apart from an unreadable one.
                int imageCount = 0;
                countText = GlobalsMod.MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.General, 0, TestEngine.MediaInfoLib.Parameters.ImageCount, TestEngine.MediaInfoLib.InfoKind.Text, TestEngine.MediaInfoLib.InfoKind.Name);
                bool hasImageCount = !string.IsNullOrEmpty(countText);
                if (hasImageCount)
                {
                    imageCount = int.Parse(countText, CultureInfo.InvariantCulture);
                }
                bool hasImages = imageCount > 0;
                if (hasImages)
                {
                    // A file with images but no audio or video streams is rejected as fatal, and
                    // LastError records the reason for later reporting.
                    error = new Exception(MessageCatalog.Messages.GetInvalidStreamsText());
                    GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidAudioVideoStreams;
                    isFatal = true;
                    result = false;
                }
                else
                {
                    // No streams and no images: not fatal, but MediaInfoOpened is cleared so later
                    // code does not treat the handle as usable for this file.
                    GlobalsMod.MediaInfoOpened = false;
                    result = false;
                }
            }
            return result;
        }

        /// <summary>
        /// Which reader GetInfoValue uses: 0 reads the DirectShow headers, 1 MediaInfo. The stream
        /// checks take 0 for audio and 1 for video; PS asks InspectGraphPins for the MPEG format
        /// probe instead of the graph.
        /// </summary>
        internal enum InfoKindSelector
        {
            /// <summary>
            /// Audio and Video are aliases of these two values, so switching on the enum cannot
            /// tell Audio from DirectShow or Video from MediaInfo.
            /// </summary>
            DirectShow = 0,
            MediaInfo = 1,
            /// <summary>
            /// Selects the MPEG program-stream probe; ProcessFile passes it to InspectGraphPins.
            /// </summary>
            DirectShowLib_AM_MPEGSTREAMTYPE_PS = 2,
            Audio = DirectShow,
            Video = MediaInfo
        }
    }
}
