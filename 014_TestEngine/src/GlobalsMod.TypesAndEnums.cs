/*
 * Declares the data shapes shared under GlobalsMod: size accessors on MediaInfoRecord, a read-only
 * file description record, a list of error outcomes, a struct laid out for native marshaling, a
 * 64-bit flag set of media formats, and a two-value result. None of these types hold logic beyond
 * field access, so their behavior depends on the code that fills and reads them.
 */
namespace TestEngine
{
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	public sealed partial class GlobalsMod
	{
		public partial struct MediaInfoRecord
		{
			/// <summary>
			/// Width and Height read and write their backing fields directly with no range check,
			/// so zero or negative values pass through unchanged. NoInlining keeps each accessor a
			/// real call instead of letting the JIT fold it into the caller.
			/// </summary>
			public int Width
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.videoWidth;
				}

				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					this.videoWidth = value;
				}
			}

			public int Height
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.videoHeight;
				}

				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					this.videoHeight = value;
				}
			}
		}

		/// <summary>
		/// Only getters are public and the fields are internal, so only code in this assembly can
		/// fill a record. A default instance has null strings, zero Id and Size, DateTime.MinValue
		/// for all three dates, and a null Icon. Copying the struct copies the Icon reference, so
		/// the copies share one Icon object.
		/// </summary>
		[Serializable]
		public struct DataInfoRecord
		{
			internal int fID;

			internal string fName;

			internal string fPath;

			internal long fSize;

			internal System.DateTime fModifiedDate;

			internal System.DateTime fCreatedDate;

			internal System.DateTime fAccessedDate;

			internal System.Drawing.Icon fShellIcon;

			internal string fFileType;

			public string FileType
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.fFileType;
				}
			}

			public int Id
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.fID;
				}
			}

			public string Name
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.fName;
				}
			}

			public string Path
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.fPath;
				}
			}

			public long Size
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.fSize;
				}
			}

			public System.DateTime ModifiedDate
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.fModifiedDate;
				}
			}

			public System.DateTime CreatedDate
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.fCreatedDate;
				}
			}

			public System.DateTime AccessedDate
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.fAccessedDate;
				}
			}

			public System.Drawing.Icon Icon
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return this.fShellIcon;
				}
			}
		}

		/// <summary>
		/// Members take implicit values from their position, with None at 0 and each later member
		/// one higher. Inserting or reordering a member renumbers every member after it, which
		/// changes how any stored or serialized value is read back.
		/// </summary>
		[Serializable]
		public enum ErrorMessage
		{
			None,
			UnknownMpeg,
			UnknownFileFormat,
			ProtectedWmf,
			Mpeg2Found,
			InvalidWmf,
			InvalidPath,
			InvalidNameLength,
			InvalidNameLengthDAP,
			InvalidFileSize,
			InvalidDvrmsOS,
			InvalidDurationLessThanOneSecond,
			InvalidDuration,
			InvalidDirectX,
			InvalidAudioVideoStreams,
			FileNotSupported,
			ExceptionFound,
			DvrmsWithNoMpeg2,
			DAPInvalidForVideoCompilation,
			DAPInvalidForAudioCompilation,
			CDDALoadRedirect,
			AccessDenied,
			Mpeg2PartialRendering,
			UnsupportedAudioCodec,
			UnsupportedVideoCodec,
			DvdVideoRedirect,
			UsbRedirect,
			FileRedirectFromCDDVDRom,
			RealMediaFound,
			RealMediaFoundWithError,
			Mpeg43GPFoundWithError,
			RestartAfterInstall,
			NoAudioHardware,
			Mpeg43GPNotFound,
			Mpeg3GPFoundWithUnicodeFileError,
			ProtectedWithDRMASF,
			AudioNotRendered,
			VideoNotRendered,
			ProtectedWithDRMMP4,
			InvalidWTVOS,
			WtvOnVistaWithoutTVPack2008,
			VideoNotSeekable,
			FormatNotSupported,
			PartialRenderingStreams,
			InputVideoWidthExceededMinLimit,
			InputVideoHeightExceededMinLimit,
			InputVideoWidthExceededMaxLimit,
			InputVideoHeightExceededMaxLimit,
			InputVideoDimensionExceededMaxLimit,
			DAPInvalidForAudioVideoCompilation,
			InputVideoDimensionBelowMinLimit,
			NoAudioServiceRunning,
			FormatNotSupportedInDMCP,
			SonyFormatFound,
			SonyFormatFoundWithError,
			WTVH264Found,
			SwfInteractiveContentNoCodec,
			SwfCompressedHeaders
		}

		/// <summary>
		/// Sequential layout keeps the fields in declared order when marshaled. ByValTStr makes
		/// DisplayName and TypeName fixed inline buffers of 260 and 80 characters, so longer text
		/// is truncated. CharSet.Auto picks the character width at run time.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, CharSet=CharSet.Auto)]
		internal struct ShellFileInfo
		{
			public int IconHandle;

			public int IconIndex;

			public int Attributes;

			[MarshalAs(UnmanagedType.ByValTStr, SizeConst=260)]
			public string DisplayName;

			[MarshalAs(UnmanagedType.ByValTStr, SizeConst=80)]
			public string TypeName;
		}

		/// <summary>
		/// Each member is a distinct power of two, so values combine with bitwise OR and are tested
		/// with AND or HasFlag. For example, AVI | MKV is 2 + 16 = 18. The underlying type is long
		/// because RM is 2^31 = 2147483648, one above int.MaxValue, and G2M3 is 2^32. Neither value
		/// fits in an int.
		/// </summary>
		[Flags]
		public enum MediaFileFormats : long
		{
			None = (long)0,
			AVI = (long)2,
			ThirdGen3GP = (long)4,
			ThirdGen3G2 = (long)8,
			MKV = (long)16,
			ASF_Audio = (long)32,
			QuickTime = (long)128,
			FLV = (long)512,
			SWF = (long)1024,
			DVAVI = (long)2048,
			MPEG1 = (long)4096,
			MPEG2 = (long)8192,
			MPEG2_TS = (long)16384,
			MPEG2_AVCHD = (long)32768,
			MPEG2_VOB = (long)65536,
			ASF_VIDEO = (long)131072,
			MP3 = (long)262144,
			AAC = (long)524288,
			AC3 = (long)1048576,
			WTV = (long)4194304,
			TIVO = (long)8388608,
			RealMedia = (long)16777216,
			RealMedia_RMVB = (long)33554432,
			FLAC = (long)67108864,
			MIDI = (long)134217728,
			MPEG4 = (long)268435456,
			MPEG4_MOV = (long)536870912,
			DVRMS = (long)1073741824,
			RM = (long)2147483648,
			G2M3 = (long)4294967296
		}

		/// <summary>
		/// Accept is 0, so it is also the value of any uninitialized Result.
		/// </summary>
		public enum Result
		{
			Accept,
			Canceled
		}
	}
}
