/*
 * Stand-in for MCore, the project's DirectShow media-info wrapper (DSMediaInfoServices,
 * DSMediaException), which is not in the repository. It has the members that TestEngine calls,
 * written from those calls. DirectShow is absent on this machine, so it finds no decoder, has
 * nothing to reset, and probing a file ends in DSMediaException; the engine then takes its
 * MediaInfo branches.
 */
using System;
using DirectShowLib;

namespace MCore
{
    public class DSMediaException : Exception
    {
        public DSMediaException(string message) : base(message)
        {
        }
    }

    public class DSMediaInfoServices : IDisposable
    {
        private const string NotProbed = "DirectShow is not available: no information was extracted from the file.";

        public DSMediaInfoServices()
        {
        }

        /// <summary>
        /// The decoder checks for one product (DMCP, DAP, ...).
        /// </summary>
        public DSMediaInfoServices(string productKey, bool detectDecoders)
        {
        }

        public bool IsMPEG12DecoderPresent => false;

        public bool IsMPEGableDecoderPresent => false;

        public void ResetAllExceptRecommendedDecoder()
        {
        }

        public void DisableAllExceptRecommendedDecoder()
        {
        }

        public void ExtractInformation(string fileName)
        {
            throw new DSMediaException("DirectShow is not available: " + fileName + " cannot be probed.");
        }

        public AMMediaType AudioAMMediaType { get; } = new AMMediaType();

        public AMMediaType VideoAMMediaType { get; } = new AMMediaType();

        public VideoInfoHeader VideoInfoHeader => null;

        public WaveFormatEx AudioInfoHeader => null;

        public bool HasVideo => false;

        public bool HasAudio => false;

        public int StreamCount => 0;

        public bool IsSeekingForward => false;

        public double Duration => throw new DSMediaException(NotProbed);

        public int FrameRate => throw new DSMediaException(NotProbed);

        public int Width => throw new DSMediaException(NotProbed);

        public int Height => throw new DSMediaException(NotProbed);

        public void Dispose()
        {
        }
    }
}
