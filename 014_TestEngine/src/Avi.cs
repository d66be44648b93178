/*
 * Holds file-open flag values and a packed AVI header layout for native interop; the class only
 * groups them, since its private constructor stops it being created.
 */
namespace TestEngine
{
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	public sealed class Avi
	{
		public const int OfSharedDenyWrite = 32;

		public const int OfWrite = 1;

		public const int OfReadWrite = 2;

		public const int OfCreate = 4096;

		[MethodImpl(MethodImplOptions.NoInlining)]
		private Avi()
		{
		}

		/// <summary>
		/// Pack=1 lays the eleven ints and the fixed 64-element title back to back, with no padding
		/// between fields.
		/// </summary>
		[StructLayout(LayoutKind.Sequential, Pack=1)]
		internal struct AviMainHeader
		{
			public int MicrosecondsPerFrame;

			public int MaxBytesPerSecond;

			public int PaddingGranularity;

			public int HeaderFlags;

			public int TotalFrames;

			public int InitialFrames;

			public int StreamCount;

			public int SuggestedBufferSize;

			public int Width;

			public int Height;

			public int Scale;

			[MarshalAs(UnmanagedType.ByValArray, SizeConst=64)]
			public char[] Title;
		}
	}
}
