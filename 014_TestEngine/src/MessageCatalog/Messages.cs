/*
 * Supplies every text as a static member that returns a literal or a concatenation, computed anew
 * on each call, with no resources, culture lookup or shared state. Short skip reasons form one
 * group, and most note*reason texts append one of them after the '*', so the reason part of a note
 * and the plain reason read the same. Format slots are left open for string.Format; a text with
 * more slots than arguments makes it throw FormatException. No text holds more than one '*', so a
 * split gives at most two parts.
 */
namespace MessageCatalog
{
	/// <summary>
	/// The engine's message texts. A text that callers split on '*' holds the note (shown in the
	/// dialog's note box) before the '*' and the short reason after it; {n} are the callers' format
	/// arguments. Members that callers compare with each other (button and link captions) return
	/// the same text.
	/// </summary>
	public static class Messages
	{
		// Product names and the dialog's captions and links.
		public static string DMCP => "DMCP";
		/// <summary>
		/// The product names are plain constants; DMCP is the one that DownloadDmcpLinkText passes
		/// into DwnldAppLinkText1.
		/// </summary>
		public static string DAP => "DAP";
		public static string TELVOZO => "TELVOZO";
		public static string DMC => "DMC";
		public static string MSR => "MSR";
		public static string Continue => "Continue";
		public static string ContinueText => "Continue with the service started";
		public static string Retry => "Retry";
		public static string ShowHelp => "Show help";
		/// <summary>
		/// Holds one slot, which DownloadDmcpLinkText below fills with DMCP.
		/// </summary>
		public static string DwnldAppLinkText1 => "Download and install {0}";
		public static string PlayInPlayerLinkText => "Play the file in a media player";
		public static string StartServiceLinkText => "Start the audio service";
		public static string AppNotInstalled => "No media player is installed.";
		public static string FeatureInfo => "Feature information";
		/// <summary>
		/// Takes one format argument; the text has no '*', so a split yields the whole text as one
		/// part.
		/// </summary>
		public static string GeneralStartSrvcErr => "The audio service could not be started. Restart {0} and try again.";
		/// <summary>
		/// Needs three arguments; {2} sits between the two sentences with no space around it, so
		/// that argument alone separates them, and {1} is followed directly by the period.
		/// </summary>
		public static string DownloadSuccess => "The {0} setup was saved as {1}.{2}Run it to install the missing components.";
		public static string FileCopyError => "{0} could not be copied or run.";
		public static string DmcpDependencyQuestionToDld => "The components that play this file come with DMCP. Do you want to download them?";
		/// <summary>
		/// These two captions are methods rather than properties, but like the properties they
		/// return fixed literals, so repeated calls give equal strings.
		/// </summary>
		public static string OkCaption() => "OK";
		public static string CheckAgainCaption() => "Check again";
		/// <summary>
		/// Formats with the invariant culture: DwnldAppLinkText1 with DMCP gives "Download and
		/// install DMCP", the same under any thread culture.
		/// </summary>
		public static string DownloadDmcpLinkText() => string.Format(System.Globalization.CultureInfo.InvariantCulture, DwnldAppLinkText1, DMCP);

		// Skip reasons (FailureReasons).
		public static string AccessDenied() => "The file cannot be read.";
		/// <summary>
		/// Each short reason here reappears after the '*' of one or more note texts below, which
		/// append it by calling the method, so editing a reason changes both places at once.
		/// </summary>
		public static string AudioNotRendered() => "The audio stream cannot be played.";
		public static string ExceptionFound() => "An error occurred while the file was checked.";
		/// <summary>
		/// Three note texts end with this reason (FileNotSupportedMessage,
		/// UnsupportedFileFormatMessage and DamagedFileMessage), so after a split they differ only
		/// in their note.
		/// </summary>
		public static string FileNotSupported() => "The file is not supported.";
		public static string InvalidAudioVideoStreams() => "The file has no audio or video stream that can be read.";
		public static string InvalidDirectX() => "DirectX 9 or later is needed for this file.";
		public static string InvalidDuration() => "The file's duration cannot be read.";
		public static string InvalidDurationLessThanOneSecond() => "The file is shorter than one second.";
		public static string InvalidDvrmsOS() => "Recorded TV files are not supported on this operating system.";
		public static string InvalidFileSize() => "The file is empty.";
		public static string InvalidNameLength() => "The file name is too long.";
		public static string InvalidPath() => "The file does not exist.";
		public static string InvalidWTVOS() => "WTV files are not supported on this operating system.";
		public static string Mpeg2Found() => "No MPEG-2 decoder is installed.";
		public static string Mpeg43GPFoundWithError() => "The MPEG-4 or 3GP file cannot be played.";
		public static string NoAudioHardware() => "No audio device is available.";
		public static string NoAudioServiceRunning() => "The audio service is not running.";
		public static string ProtectedWithDRMASF() => "The Windows Media file is copy protected.";
		public static string ProtectedWithDRMMP4() => "The MPEG-4 file is copy protected.";
		public static string RealMediaFound() => "No RealMedia decoder is installed.";
		public static string RealMediaFoundWithError() => "The RealMedia file cannot be played.";
		public static string UnknownFileFormat() => "The file format is unknown.";
		public static string UnknownMpeg() => "The MPEG file type is unknown.";
		public static string VideoNotRendered() => "The video stream cannot be played.";

		// Note*reason texts of the checks.
		public static string FileNotFoundMessage() => "The file could not be found. It may have been moved, renamed or deleted.*" + InvalidPath();
		/// <summary>
		/// This text and the three below write their reason inline instead of calling a short
		/// reason, so no member of the reason group equals the part after the '*'.
		/// </summary>
		public static string RemovableDriveMessage() => "Files on removable drives cannot be added. Copy the file to a local drive and add it from there.*The file is on a removable drive.";
		public static string CddaLoadRedirectMessage() => "Audio CD tracks cannot be added as files. Use the CD import instead.*The file is an audio CD track.";
		public static string OpticalDriveMessage() => "Files on CD or DVD drives cannot be added. Copy the file to a local drive and add it from there.*The file is on a CD or DVD drive.";
		public static string DvdVideoRedirectMessage() => "DVD video titles cannot be added as files. Use the DVD import instead.*The file is part of a DVD video.";
		/// <summary>
		/// Both name-length texts end with InvalidNameLength and differ only in the limit their
		/// note states: 107 characters here, 260 in NameLengthMessage.
		/// </summary>
		public static string NameLengthDapMessage() => "File names longer than 107 characters cannot be added. Rename the file and add it again.*" + InvalidNameLength();
		public static string NameLengthMessage() => "File names longer than 260 characters cannot be added. Rename the file and add it again.*" + InvalidNameLength();
		public static string EmptyFileMessage() => "The file holds no data.*" + InvalidFileSize();
		public static string AccessDeniedMessage() => "The file is locked by another program or you are not allowed to read it.*" + AccessDenied();
		/// <summary>
		/// {0} joins the two sentences with no space, so the argument is all that separates them;
		/// NoAudioHardwareMessage below has the same shape.
		/// </summary>
		public static string AudioServiceStoppedMessage() => "The audio service of this computer is stopped.{0}Start it to hear the file.*" + NoAudioServiceRunning();
		public static string NoAudioHardwareMessage() => "No audio device was found.{0}Connect or enable an audio device and try again.*" + NoAudioHardware();
		/// <summary>
		/// The slot lies before the '*', so formatting first and splitting after gives the whole
		/// note only while the argument holds no '*'; an argument "A*B" would cut the note at A.
		/// </summary>
		public static string PartialRenderingMessage() => "Only part of the file's streams can be played. {0} can add the file without them.*Some streams of the file cannot be played.";
		public static string Mpeg4DecoderFailedMessage() => "The MPEG-4 decoder failed on this file. {0} cannot add it.*" + Mpeg43GPFoundWithError();
		public static string Mpeg4DecoderMissingMessage() => "No MPEG-4 decoder is installed. {0} needs one to add this file.*No MPEG-4 decoder is installed.";
		public static string ProtectedMp4Message() => "Copy protected files cannot be added.*" + ProtectedWithDRMMP4();
		public static string ProtectedAsfMessage() => "Copy protected files cannot be added.*" + ProtectedWithDRMASF();
		/// <summary>
		/// Opens with its slot: formatting with "X" gives the note "X cannot add files shorter than
		/// one second." before the '*'.
		/// </summary>
		public static string ShorterThanOneSecondMessage() => "{0} cannot add files shorter than one second.*" + InvalidDurationLessThanOneSecond();
		public static string WtvTvPackMissingMessage() => "WTV files need the TV pack on {0}.*The TV pack is not installed.";
		public static string WtvOsMessage() => "WTV files cannot be played on {0}.*" + InvalidWTVOS();
		public static string DvrmsOsMessage() => "Recorded TV files cannot be played on {0}.*" + InvalidDvrmsOS();
		public static string FileNotSupportedMessage() => "This file type cannot be added.*" + FileNotSupported();
		public static string Mpeg2DecoderMissingMessage() => "The file needs an MPEG-2 decoder, which is not installed.*" + Mpeg2Found();
		public static string DirectXMessage() => "This file needs a newer DirectX version.*" + InvalidDirectX();
		public static string UnsupportedFileFormatMessage() => "The file's format is not supported.*" + FileNotSupported();
		public static string DamagedFileMessage() => "The file cannot be opened; it may be damaged.*" + FileNotSupported();
		public static string InstallDecoderHint() => "Installing a decoder for the file's format may help.";
		/// <summary>
		/// Two arguments: {0} goes after "video format" and {1}, placed right before the '*', ends
		/// the note; with an empty {1} the note ends at the period.
		/// </summary>
		public static string VideoFormatNotRenderedMessage() => "No decoder plays the video format {0}.{1}*" + VideoNotRendered();
		public static string VideoNotRenderedMessage() => "No decoder plays the file's video.{0}*" + VideoNotRendered();
		public static string AudioFormatNotRenderedMessage() => "No decoder plays the audio format {0}.{1}*" + AudioNotRendered();
		public static string AudioNotRenderedMessage() => "No decoder plays the file's audio.{0}*" + AudioNotRendered();
		public static string CamcorderNotPlayableMessage() => "The camcorder file cannot be played with the installed decoders.*The camcorder file cannot be played.";
		public static string CamcorderDecoderMissingMessage() => "Camcorder files need their maker's decoder, which is not installed.*No decoder for camcorder files is installed.";
		/// <summary>
		/// GetMediaErrorText below shares this reason, InvalidAudioVideoStreams, with a different
		/// note.
		/// </summary>
		public static string InvalidStreamsMessage() => "The file has no audio or video stream that can be read, or no decoder for its streams is installed.*" + InvalidAudioVideoStreams();
		public static string RealMediaDecoderFailedMessage() => "The RealMedia decoder failed on this file. {0} cannot add it.*" + RealMediaFoundWithError();
		/// <summary>
		/// {{0}} is an escaped brace: formatting with "X" gives "The file uses the X codec; {0}
		/// needs ...", leaving a slot for a second string.Format, which throws FormatException if
		/// given no argument.
		/// </summary>
		public static string RealMediaDecoderMissingMessage() => "The file uses the {0} codec; {{0}} needs a RealMedia decoder to add it.*" + RealMediaFound();
		public static string UnknownMpegMessage() => "The MPEG file could not be identified.*" + UnknownMpeg();
		public static string DurationUnreadableMessage() => "The file's duration could not be read; the file may be damaged.*" + InvalidDuration();
		public static string DetailsUnreadableMessage() => "The file's details could not be read.*" + UnknownFileFormat();
		public static string MpegProfileNotSupportedMessage() => "Video of MPEG profile {0} is not supported.*The video codec is not supported.";
		/// <summary>
		/// Takes two arguments, {0} in the first clause and {1} after "added to". The three members
		/// below return exactly this text, so any of them compares equal with the others.
		/// </summary>
		public static string FormatNotSupported() => "Files in the {0} format cannot be added to {1}.*The file format is not supported.";
		public static string FormatNotSupportedMessage() => FormatNotSupported();
		public static string FormatNotSupportedInDmcp() => FormatNotSupported();
		public static string DlnaMpeg2LocationFormat() => FormatNotSupported();
		public static string GetMediaErrorText() => "No audio or video stream of the file could be read.*" + InvalidAudioVideoStreams();
		/// <summary>
		/// Uses slots {0} to {5}, so six arguments are needed, read in the order 0, 1, 2, 5, 3, 4;
		/// {2} follows the size with no space of its own.
		/// </summary>
		public static string DimensionAboveMaxMessage() => "The video is {0}x{1}{2}; {5} takes videos up to {3}x{4}.*The video is too large.";
		/// <summary>
		/// Same six slots and order as DimensionAboveMaxMessage; only the wording and the reason
		/// differ.
		/// </summary>
		public static string DimensionBelowMinMessage() => "The video is {0}x{1}{2}; {5} takes videos from {3}x{4}.*The video is too small.";

		// Exception messages of the validation.
		public static string GetInvalidStreamsText() => "The file holds only images.";
		/// <summary>
		/// Unlike the rest of this group, the three compilation texts hold a '*' and split into
		/// note and reason like the texts above.
		/// </summary>
		public static string DapInvalidForAudioCompilation() => "Files with video cannot be added to an audio compilation.*The file is not an audio file.";
		public static string DapInvalidForVideoCompilation() => "Files without video cannot be added to a video compilation.*The file is not a video file.";
		public static string DapInvalidForAudioVideoCompilation() => "Files without audio and video cannot be added to this compilation.*The file lacks audio or video.";
		public static string VideoFormatNotSupported() => "The video format {0} is not supported.";
		public static string PartialRenderingStreams() => "Only part of the file's streams can be played.";
		public static string VideoNotSeekable() => "The video cannot be searched.";
		public static string SwfInteractiveContent() => "Interactive Flash content is not supported.";
		public static string WtvH264NotSupported() => "WTV files with H.264 video are not supported.";
		public static string WtvFormatName() => "Windows TV (WTV)";

		// Download progress.
		public static string PercentCompleteFormat() => "{0}% complete";
		/// <summary>
		/// Starts with a space so it appends straight to a number: "512" + BytesSuffix() gives "512
		/// bytes".
		/// </summary>
		public static string BytesSuffix() => " bytes";
		/// <summary>
		/// Two slots: formatting with 10 and 20 gives "10 of 20 copied".
		/// </summary>
		public static string CopiedOfTotalFormat() => "{0} of {1} copied";
	}
}
