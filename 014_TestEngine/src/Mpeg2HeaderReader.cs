/*
 * Wraps one static Mpeg2Header so callers can read MPEG-2 video properties without holding an
 * instance. Parse builds and parses a header for a file name and stores it in a shared static
 * field, and each property getter reads its value from that header's VideoInfo. Until Parse has
 * been called, every getter returns 0, so Parse must run first.
 */
namespace TestEngine
{
    using System;
    using System.Runtime.CompilerServices;
    using StringResources;

    /// <summary>
    /// Reads header information from MPEG-2 files
    /// </summary>
    public sealed class Mpeg2HeaderReader
    {
        /// <summary>
        /// Last header created by Parse; each call replaces it, and every getter reads from it.
        /// </summary>
        private static Mpeg2Header mgh = null;

        /// <summary>
        /// Parse headers from file
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool Parse(string mpegFileName)
        {
            if (string.IsNullOrEmpty(mpegFileName))
            {
                // Message and parameter name come from the resource table, so a null or empty name
                // fails before anything is stored.
                throw new ArgumentException(ResourceStrings.GetString(31834), ResourceStrings.GetString(31912));
            }
            // The field is set before parsing, so if Parse throws, it still points at this new
            // header.
            mgh = new Mpeg2Header(mpegFileName);
            mgh.Parse();
            // Always true once it gets here; a failure comes out as an exception, never as false.
            return true;
        }

        /// <summary>
        /// Access the duration in secs.
        /// </summary>
        public static double MpegDuration
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get 
            {
                // Zero stands for "not parsed yet" and cannot be told apart from a real zero
                // duration.
                if (mgh == null)
                {
                    return 0;
                }
                return mgh.VideoInfo.Duration;
            }
        }

        /// <summary>
        /// Access the bitrate in KBPS.
        /// </summary>
        public static int MpegBitrate
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                if (mgh == null)
                {
                    return 0;
                }
                // Same zero-before-Parse rule as the duration getter.
                return mgh.VideoInfo.Bitrate;
            }
        }

        /// <summary>
        /// Access the fps.
        /// </summary>
        public static double MpegFrameRate
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                if (mgh == null)
                {
                    return 0;
                }
                return mgh.VideoInfo.FrameRate;
            }
        }

        /// <summary>
        /// Access the image width.
        /// </summary>
        public static int MpegWidth
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                if (mgh == null)
                {
                    return 0;
                }
                return mgh.VideoInfo.Width;
            }
        }

        /// <summary>
        /// Access the image height.
        /// </summary>
        public static int MpegHeight
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                if (mgh == null)
                {
                    return 0;
                }
                return mgh.VideoInfo.Height;
            }
        }

        /// <summary>
        /// Access the number of frames.
        /// </summary>
        public static int MpegFrames
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                if (mgh == null)
                {
                    return 0;
                }
                return mgh.VideoInfo.Frames;
            }
        }

        /// <summary>
        /// Private so the class cannot be instantiated; all of its state and members are static.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private Mpeg2HeaderReader()
        {
        }
    }
}
