namespace TestEngine.MediaInfoLib
{
	using System;
	using System.Runtime.InteropServices;
	using System.Text;

	/// <summary>
	/// What Get returns about a field; the order matches MediaInfo's numeric info kinds.
	/// </summary>
	public enum InfoKind
	{
		Name,
		Text,
		Measure,
		Options,
		NameText,
		MeasureText,
		Info,
		HowTo
	}

	/// <summary>
	/// One MediaInfo handle over the native library (MediaInfo.dll; on Linux Debian's
	/// libmediainfo.so.0 through the assembly's dllmap). Strings go through the library's UTF-8
	/// entry points, which the constructor selects with Option("CharSet", "UTF-8").
	/// </summary>
	public class MediaInfo
	{
		private IntPtr handle;

		public MediaInfo()
		{
			handle = NativeMethods.MediaInfoNew();
			Option("CharSet", "UTF-8");
		}

		~MediaInfo()
		{
			if (handle != IntPtr.Zero)
			{
				NativeMethods.MediaInfoDelete(handle);
			}
		}

		/// <summary>
		/// Opens a file for reading; 1 means success, 0 that the file could not be read.
		/// </summary>
		public int Open(string fileName)
		{
			return (int)MediaInfoA_Open(handle, ToUtf8(fileName));
		}

		public void Close()
		{
			NativeMethods.MediaInfoClose(handle);
		}

		public string Option(string option, string value = "")
		{
			return FromUtf8(MediaInfoA_Option(handle, ToUtf8(option), ToUtf8(value)));
		}

		/// <summary>
		/// Reads one field of stream streamNumber of the given kind; an unknown field gives "".
		/// </summary>
		public string Get(StreamKind streamKind, int streamNumber, string parameter, InfoKind kindOfInfo = InfoKind.Text, InfoKind kindOfSearch = InfoKind.Name)
		{
			return FromUtf8(MediaInfoA_Get(handle, (IntPtr)streamKind, (IntPtr)streamNumber, ToUtf8(parameter), (IntPtr)kindOfInfo, (IntPtr)kindOfSearch));
		}

		/// <summary>
		/// With streamNumber -1 the number of streams of the kind, else the number of fields of
		/// that stream.
		/// </summary>
		public int CountGet(StreamKind streamKind, int streamNumber = -1)
		{
			return (int)NativeMethods.MediaInfoCountGet(handle, (UIntPtr)(uint)streamKind, (IntPtr)streamNumber);
		}

		private static byte[] ToUtf8(string text)
		{
			return Encoding.UTF8.GetBytes((text ?? string.Empty) + "\0");
		}

		private static string FromUtf8(IntPtr text)
		{
			if (text == IntPtr.Zero)
			{
				return string.Empty;
			}
			int length = 0;
			while (Marshal.ReadByte(text, length) != 0)
			{
				length++;
			}
			byte[] bytes = new byte[length];
			Marshal.Copy(text, bytes, 0, length);
			return Encoding.UTF8.GetString(bytes);
		}

		[DllImport("MediaInfo.dll", EntryPoint = "MediaInfoA_Open")]
		private static extern UIntPtr MediaInfoA_Open(IntPtr handle, byte[] fileName);

		[DllImport("MediaInfo.dll", EntryPoint = "MediaInfoA_Get")]
		private static extern IntPtr MediaInfoA_Get(IntPtr handle, IntPtr streamKind, IntPtr streamNumber, byte[] parameter, IntPtr kindOfInfo, IntPtr kindOfSearch);

		[DllImport("MediaInfo.dll", EntryPoint = "MediaInfoA_Option")]
		private static extern IntPtr MediaInfoA_Option(IntPtr handle, byte[] option, byte[] value);
	}
}
