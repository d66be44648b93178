/*
 * Binds the native MediaInfo library through P/Invoke and supplies the field names used to query
 * it. NativeMethods maps each entry point. A handle from MediaInfoNew is the first argument to
 * every other call: a file is opened on it, values are read by stream kind and number, and the
 * handle is then closed and deleted. Parameters loads its name strings from the resource table
 * once, on first use, so they can be passed as the parameter argument of MediaInfoGet. Both
 * classes hold only static members behind private constructors.
 */
namespace TestEngine.MediaInfoLib
{
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	/// <summary>
	/// Has no fields or members besides an empty constructor, so creating one has no effect.
	/// </summary>
	internal class NamespaceDoc
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		public NamespaceDoc()
		{
		}
	}

	/// <summary>
	/// Every entry point is a static extern bound with ExactSpelling, so each EntryPoint must match
	/// an export of MediaInfo.dll exactly. A missing DLL surfaces as DllNotFoundException, and a
	/// missing export as EntryPointNotFoundException, on the first call to that method rather than
	/// at load. SetLastError lets a caller read the native error code through
	/// Marshal.GetLastWin32Error right after a call.
	/// </summary>
	public sealed class NativeMethods
	{
		/// <summary>
		/// Returns the handle that every other method here takes as its first argument and that
		/// MediaInfoDelete releases.
		/// </summary>
		[DllImport("MediaInfo.dll", EntryPoint="MediaInfo_New", CharSet=CharSet.Unicode, ExactSpelling=true, SetLastError=true)]
		internal static extern IntPtr MediaInfoNew();

		[DllImport("MediaInfo.dll", EntryPoint="MediaInfo_Delete", CharSet=CharSet.Unicode, ExactSpelling=true, SetLastError=true)]
		internal static extern void MediaInfoDelete(IntPtr handle);

		/// <summary>
		/// VBByRefStr passes fileName to native code as a buffer and copies any change back into
		/// the managed string after the call, which is why it must be a ref to a string variable.
		/// </summary>
		[DllImport("MediaInfo.dll", EntryPoint="MediaInfo_Open", CharSet=CharSet.Unicode, ExactSpelling=true, SetLastError=true)]
		internal static extern UIntPtr MediaInfoOpen(IntPtr handle, [MarshalAs(UnmanagedType.VBByRefStr)] ref string fileName);

		[DllImport("MediaInfo.dll", EntryPoint="MediaInfo_Close", CharSet=CharSet.Unicode, ExactSpelling=true, SetLastError=true)]
		internal static extern void MediaInfoClose(IntPtr handle);

		/// <summary>
		/// Returns a pointer to text produced by the library rather than a managed string. Nothing
		/// here converts or frees it.
		/// </summary>
		[DllImport("MediaInfo.dll", EntryPoint="MediaInfo_Inform", CharSet=CharSet.Unicode, ExactSpelling=true, SetLastError=true)]
		internal static extern IntPtr MediaInfoInform(IntPtr handle, UIntPtr reserved);

		/// <summary>
		/// Unlike MediaInfoGet, this selects the field by its numeric position in parameter, so no
		/// name string is involved. The counts and indexes are UIntPtr, which is 32 or 64 bits wide
		/// depending on the process.
		/// </summary>
		[DllImport("MediaInfo.dll", EntryPoint="MediaInfo_GetI", CharSet=CharSet.Unicode, ExactSpelling=true, SetLastError=true)]
		internal static extern IntPtr MediaInfoGetI(IntPtr handle, UIntPtr streamKind, UIntPtr streamNumber, UIntPtr parameter, UIntPtr kindOfInfo);

		/// <summary>
		/// The key in parameter is matched by name, which is why the Parameters strings must match
		/// what the library expects exactly.
		/// </summary>
		[DllImport("MediaInfo.dll", EntryPoint="MediaInfo_Get", CharSet=CharSet.Unicode, ExactSpelling=true, SetLastError=true)]
		internal static extern IntPtr MediaInfoGet(IntPtr handle, UIntPtr streamKind, UIntPtr streamNumber, [MarshalAs(UnmanagedType.VBByRefStr)] ref string parameter, UIntPtr kindOfInfo, UIntPtr kindOfSearch);

		/// <summary>
		/// Both option and value are passed as VBByRefStr, so each must be a ref to a string
		/// variable and may be rewritten when the call returns.
		/// </summary>
		[DllImport("MediaInfo.dll", EntryPoint="MediaInfo_Option", CharSet=CharSet.Unicode, ExactSpelling=true, SetLastError=true)]
		internal static extern IntPtr MediaInfoOption(IntPtr handle, [MarshalAs(UnmanagedType.VBByRefStr)] ref string option, [MarshalAs(UnmanagedType.VBByRefStr)] ref string value);

		[DllImport("MediaInfo.dll", EntryPoint="MediaInfo_State_Get", CharSet=CharSet.Unicode, ExactSpelling=true, SetLastError=true)]
		internal static extern UIntPtr MediaInfoStateGet(IntPtr handle);

		/// <summary>
		/// Passing IntPtr.Zero as streamNumber requests a count of streams of streamKind instead of
		/// a count of fields for one stream.
		/// </summary>
		[DllImport("MediaInfo.dll", EntryPoint="MediaInfo_Count_Get", CharSet=CharSet.Unicode, ExactSpelling=true, SetLastError=true)]
		internal static extern UIntPtr MediaInfoCountGet(IntPtr handle, UIntPtr streamKind, IntPtr streamNumber);

		/// <summary>
		/// The private constructor stops instances from being created outside the class, since
		/// every member is static.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private NativeMethods()
		{
		}
	}

	/// <summary>
	/// Holds the query field names as read-only statics. The static constructor sets them once, and
	/// they cannot be reassigned afterward.
	/// </summary>
	public sealed class Parameters
	{
		public readonly static string CodecId;

		public readonly static string Playtime;

		public readonly static string VideoCount;

		public readonly static string AudioCount;

		public readonly static string ImageCount;

		public readonly static string InfoVersion;

		public readonly static string FileExtension;

		public readonly static string TextCount;

		public readonly static string ChaptersCount;

		public readonly static string MenuCount;

		public readonly static string FrameRate;

		public readonly static string FrameCount;

		public readonly static string Width;

		public readonly static string Height;

		public readonly static string SamplingRate;

		public readonly static string SamplingCount;

		public readonly static string Bitrate;

		public readonly static string BitrateNominal;

		public readonly static string Channels;

		public readonly static string Codec;

		public readonly static string Format;

		public readonly static string CodecInfo;

		public readonly static string CodecIdInfo;

		public readonly static string FormatFamily;

		public readonly static string FormatInfo;

		public readonly static string VideoCodecList;

		public readonly static string CodecCC;

		public readonly static string ScanType;

		public readonly static string WMediaStationName;

		public readonly static string SampleRate;

		public readonly static string FrameRateOriginalString;

		public readonly static string DarString;

		public readonly static string Dar;

		public readonly static string DarOriginal;

		public readonly static string Rotation;

		public readonly static string RotationString;

		/// <summary>
		/// Runs once, before the first access to any Parameters field, and fetches each name from
		/// the resource table by numeric id, so the literal text does not appear in this source. If
		/// any GetString call throws, the runtime wraps the error in TypeInitializationException,
		/// and every later access to Parameters fails the same way for the rest of the run.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		static Parameters()
		{
			// The ids do not follow field order. Most rise in steps, but CodecId, Codec and
			// CodecInfo use ids outside that run, so a new field's id cannot be inferred from its
			// neighbours.
			Parameters.CodecId = StringResources.ResourceStrings.GetString(8464);
			Parameters.Playtime = StringResources.ResourceStrings.GetString(25206);
			Parameters.VideoCount = StringResources.ResourceStrings.GetString(25226);
			Parameters.AudioCount = StringResources.ResourceStrings.GetString(25250);
			Parameters.ImageCount = StringResources.ResourceStrings.GetString(25274);
			Parameters.InfoVersion = StringResources.ResourceStrings.GetString(25298);
			Parameters.FileExtension = StringResources.ResourceStrings.GetString(25326);
			Parameters.TextCount = StringResources.ResourceStrings.GetString(25356);
			Parameters.ChaptersCount = StringResources.ResourceStrings.GetString(25378);
			Parameters.MenuCount = StringResources.ResourceStrings.GetString(25408);
			Parameters.FrameRate = StringResources.ResourceStrings.GetString(25430);
			Parameters.FrameCount = StringResources.ResourceStrings.GetString(25452);
			Parameters.Width = StringResources.ResourceStrings.GetString(25476);
			Parameters.Height = StringResources.ResourceStrings.GetString(25490);
			Parameters.SamplingRate = StringResources.ResourceStrings.GetString(25506);
			Parameters.SamplingCount = StringResources.ResourceStrings.GetString(25534);
			Parameters.Bitrate = StringResources.ResourceStrings.GetString(25564);
			Parameters.BitrateNominal = StringResources.ResourceStrings.GetString(25582);
			Parameters.Channels = StringResources.ResourceStrings.GetString(25616);
			Parameters.Codec = StringResources.ResourceStrings.GetString(23058);
			Parameters.Format = StringResources.ResourceStrings.GetString(25640);
			Parameters.CodecInfo = StringResources.ResourceStrings.GetString(11540);
			Parameters.CodecIdInfo = StringResources.ResourceStrings.GetString(25656);
			Parameters.FormatFamily = StringResources.ResourceStrings.GetString(25684);
			Parameters.FormatInfo = StringResources.ResourceStrings.GetString(25714);
			Parameters.VideoCodecList = StringResources.ResourceStrings.GetString(25740);
			Parameters.CodecCC = StringResources.ResourceStrings.GetString(25776);
			Parameters.ScanType = StringResources.ResourceStrings.GetString(25796);
			Parameters.WMediaStationName = StringResources.ResourceStrings.GetString(25816);
			Parameters.SampleRate = StringResources.ResourceStrings.GetString(25858);
			Parameters.FrameRateOriginalString = StringResources.ResourceStrings.GetString(25882);
			Parameters.DarString = StringResources.ResourceStrings.GetString(25936);
			Parameters.Dar = StringResources.ResourceStrings.GetString(25990);
			Parameters.DarOriginal = StringResources.ResourceStrings.GetString(26030);
			Parameters.Rotation = StringResources.ResourceStrings.GetString(26084);
			Parameters.RotationString = StringResources.ResourceStrings.GetString(26104);
		}

		/// <summary>
		/// Blocks instantiation, because the class only carries static name fields.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private Parameters()
		{
		}
	}
}
