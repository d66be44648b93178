/*
 * Turns a stored GlobalsMod.ErrorMessage code into text for the user. A caller sets Reason and
 * then calls ToString. The parameterless constructor leaves Reason at the enum's default, the
 * value 0. ToString maps each code that has a catalog entry to the matching
 * MessageCatalog.Messages method. Codes whose case only breaks, and any value the switch does not
 * name, drop out of the switch and yield an empty string.
 */
namespace TestEngine
{
    #region "FailureReasons"

    public class FailureReasons
    {

        #region "Private members"

        private GlobalsMod.ErrorMessage m_Reason;

        #endregion

        public FailureReasons()
        { }

        #region "Public Properties"

        /// <summary>
        /// A plain get and set with no validation; whatever value is set alone decides what
        /// ToString returns.
        /// </summary>
        public GlobalsMod.ErrorMessage Reason
        {
            get
            {
                return m_Reason;
            }
            set
            {
                m_Reason = value;
            }
        }

        #endregion

        #region "Public Method"

        /// <summary>
        /// Because this overrides ToString, any code that formats the object as text, such as
        /// string concatenation, gets the catalog message instead of the type name.
        /// </summary>
        public override string ToString()
        {
            // Each case matches one exact enum value. The text is fetched from MessageCatalog on
            // every call rather than being cached here.
            switch (m_Reason)
            {
                case GlobalsMod.ErrorMessage.AccessDenied:
                    return MessageCatalog.Messages.AccessDenied();
                case GlobalsMod.ErrorMessage.AudioNotRendered:
                    return MessageCatalog.Messages.AudioNotRendered();
                case GlobalsMod.ErrorMessage.ExceptionFound:
                    return MessageCatalog.Messages.ExceptionFound();
                case GlobalsMod.ErrorMessage.FileNotSupported:
                    return MessageCatalog.Messages.FileNotSupported();
                case GlobalsMod.ErrorMessage.InvalidAudioVideoStreams:
                    return MessageCatalog.Messages.InvalidAudioVideoStreams();
                case GlobalsMod.ErrorMessage.InvalidDirectX:
                    return MessageCatalog.Messages.InvalidDirectX();
                // DvrmsWithNoMpeg2 has no message of its own: break leaves the switch, so Reason =
                // DvrmsWithNoMpeg2 gives "".
                case GlobalsMod.ErrorMessage.DvrmsWithNoMpeg2:
                    break;
                case GlobalsMod.ErrorMessage.InvalidDuration:
                    return MessageCatalog.Messages.InvalidDuration();
                case GlobalsMod.ErrorMessage.InvalidDurationLessThanOneSecond:
                    return MessageCatalog.Messages.InvalidDurationLessThanOneSecond();
                case GlobalsMod.ErrorMessage.InvalidDvrmsOS:
                    return MessageCatalog.Messages.InvalidDvrmsOS();
                case GlobalsMod.ErrorMessage.InvalidFileSize:
                    return MessageCatalog.Messages.InvalidFileSize();
                case GlobalsMod.ErrorMessage.InvalidNameLength:
                    return MessageCatalog.Messages.InvalidNameLength();
                // Unlike InvalidNameLength above, which has catalog text, InvalidNameLengthDAP
                // breaks out and gives an empty string.
                case GlobalsMod.ErrorMessage.InvalidNameLengthDAP:
                    break;
                case GlobalsMod.ErrorMessage.InvalidPath:
                    return MessageCatalog.Messages.InvalidPath();
                case GlobalsMod.ErrorMessage.InvalidWTVOS:
                    return MessageCatalog.Messages.InvalidWTVOS();
                case GlobalsMod.ErrorMessage.Mpeg2Found:
                    return MessageCatalog.Messages.Mpeg2Found();
                case GlobalsMod.ErrorMessage.Mpeg43GPFoundWithError:
                    return MessageCatalog.Messages.Mpeg43GPFoundWithError();
                case GlobalsMod.ErrorMessage.NoAudioHardware:
                    return MessageCatalog.Messages.NoAudioHardware();
                case GlobalsMod.ErrorMessage.NoAudioServiceRunning:
                    return MessageCatalog.Messages.NoAudioServiceRunning();
                // ProtectedWmf gives an empty string, while the two DRM cases just below return
                // catalog messages.
                case GlobalsMod.ErrorMessage.ProtectedWmf:
                    break;
                case GlobalsMod.ErrorMessage.ProtectedWithDRMASF:
                    return MessageCatalog.Messages.ProtectedWithDRMASF();
                case GlobalsMod.ErrorMessage.ProtectedWithDRMMP4:
                    return MessageCatalog.Messages.ProtectedWithDRMMP4();
                case GlobalsMod.ErrorMessage.RealMediaFound:
                    return MessageCatalog.Messages.RealMediaFound();
                case GlobalsMod.ErrorMessage.RealMediaFoundWithError:
                    return MessageCatalog.Messages.RealMediaFoundWithError();
                // InvalidWmf also breaks out to the empty-string return.
                case GlobalsMod.ErrorMessage.InvalidWmf:
                    break;
                case GlobalsMod.ErrorMessage.UnknownFileFormat:
                    return MessageCatalog.Messages.UnknownFileFormat();
                case GlobalsMod.ErrorMessage.UnknownMpeg:
                    return MessageCatalog.Messages.UnknownMpeg();
                case GlobalsMod.ErrorMessage.VideoNotRendered:
                    return MessageCatalog.Messages.VideoNotRendered();
                // From this case to the end of the switch, every listed code breaks out, so each
                // one produces an empty string.
                case GlobalsMod.ErrorMessage.DAPInvalidForAudioCompilation:
                    break;
                case GlobalsMod.ErrorMessage.CDDALoadRedirect:
                    break;
                case GlobalsMod.ErrorMessage.Mpeg2PartialRendering:
                    break;
                case GlobalsMod.ErrorMessage.UnsupportedVideoCodec:
                    break;
                case GlobalsMod.ErrorMessage.DvdVideoRedirect:
                    break;
                case GlobalsMod.ErrorMessage.UsbRedirect:
                    break;
                case GlobalsMod.ErrorMessage.FileRedirectFromCDDVDRom:
                    break;
                case GlobalsMod.ErrorMessage.RestartAfterInstall:
                    break;
                case GlobalsMod.ErrorMessage.Mpeg43GPNotFound:
                    break;
                case GlobalsMod.ErrorMessage.Mpeg3GPFoundWithUnicodeFileError:
                    break;
                case GlobalsMod.ErrorMessage.WtvOnVistaWithoutTVPack2008:
                    break;
                case GlobalsMod.ErrorMessage.FormatNotSupported:
                    break;
                case GlobalsMod.ErrorMessage.PartialRenderingStreams:
                    break;
                case GlobalsMod.ErrorMessage.InputVideoWidthExceededMinLimit:
                    break;
                case GlobalsMod.ErrorMessage.InputVideoHeightExceededMinLimit:
                    break;
                case GlobalsMod.ErrorMessage.InputVideoWidthExceededMaxLimit:
                    break;
                case GlobalsMod.ErrorMessage.InputVideoHeightExceededMaxLimit:
                    break;
                case GlobalsMod.ErrorMessage.InputVideoDimensionExceededMaxLimit:
                    break;
                case GlobalsMod.ErrorMessage.DAPInvalidForAudioVideoCompilation:
                    break;
                case GlobalsMod.ErrorMessage.InputVideoDimensionBelowMinLimit:
                    break;
            }

            // Reached by every break case and by any enum value with no case, such as an integer
            // cast into the enum that matches no member; callers get "" for all of them.
            return string.Empty;
        }
        #endregion

    }
    #endregion
}
