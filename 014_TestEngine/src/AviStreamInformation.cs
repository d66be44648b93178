/*
 * Lays out the stream header that AVIStreamInfo fills. With sequential layout the fields follow in
 * declared order, so their order and sizes must match the native structure.
 */
using System.Runtime.InteropServices;

namespace TestEngine
{
	/// <summary>
	/// The video file library's stream header (AVISTREAMINFO), filled by AVIStreamInfo.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
	public struct AviStreamInformation
	{
		public int Type;
		public int Handler;
		public int Flags;
		public int Caps;
		/// <summary>
		/// The two shorts together fill one 4-byte slot between Caps and Scale.
		/// </summary>
		public short Priority;
		public short Language;
		public int Scale;
		public int Rate;
		public int Start;
		public int Length;
		public int InitialFrames;
		public int SuggestedBufferSize;
		public int Quality;
		public int SampleSize;
		public int FrameLeft;
		public int FrameTop;
		public int FrameRight;
		public int FrameBottom;
		public int EditCount;
		public int FormatChangeCount;
		/// <summary>
		/// Marshalled as an inline buffer of 64 Unicode chars; a longer Name is cut to fit.
		/// </summary>
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
		public string Name;
	}
}
