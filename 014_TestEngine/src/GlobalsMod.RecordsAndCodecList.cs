/*
 * Defines two value-type records and two static helpers built on native Windows and DirectShow
 * calls. UpdateItem holds an update entry: four private fields reached through string accessors,
 * which its equality operators compare, and public fields used to build a download address.
 * MediaInfoRecord is a serializable bag of per-file media properties, where most string getters
 * turn null into an empty string. GetCodecList walks the registered DirectShow filters that take
 * video, audio or stream input and collects their friendly names. ExtractIcon asks the shell for a
 * file's type name and icon, and fills fallback values on failure.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Security.Permissions;
using DirectShowLib;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace TestEngine
{
	public sealed partial class GlobalsMod
	{
		/// <summary>
		/// Value type whose equality covers only number, key, label and path, always compared as
		/// text; downloadedFileName, Extension and installDir take no part in ==, != or Equals.
		/// </summary>
		internal struct UpdateItem
		{
			/// <summary>
			/// Stored as an int but read and written as text: SetNumber("12") stores 12 and
			/// GetNumber then returns "12"; text that Conversions.ToInteger cannot convert makes
			/// SetNumber throw.
			/// </summary>
			private int number;

			private string key;

			private string label;

			private string path;

			// What MoreInfoForm's download asks for: the file to fetch, and where the setup goes.
			public string downloadedFileName;

			public string Extension;

			public string installDir;

			[MethodImpl(MethodImplOptions.NoInlining)]
			public string UpdateFileName()
			{
				// DownloadURL builds on this value, so a null downloadedFileName simply
				// contributes nothing to the address.
				return downloadedFileName;
			}

			/// <summary>
			/// The file's address under the download address of the settings.
			/// </summary>
			[MethodImpl(MethodImplOptions.NoInlining)]
			public string DownloadURL()
			{
				// Plain concatenation with no separator added, so DownloadAddress must already end
				// with one: "base/" plus "setup.exe" gives "base/setup.exe", while "base" gives
				// "basesetup.exe".
				return My.MySettings.Default.DownloadAddress + UpdateFileName();
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public string GetNumber()
			{
				return Conversions.ToString(number);
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public void SetNumber(string value)
			{
				number = Conversions.ToInteger(value);
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public string GetKey()
			{
				return key;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public void SetKey(string value)
			{
				key = value;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public string GetLabel()
			{
				return label;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public void SetLabel(string value)
			{
				label = value;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public string GetPath()
			{
				return path;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public void SetPath(string value)
			{
				path = value;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public static bool operator ==(UpdateItem left, UpdateItem right)
			{
				// Non-short-circuit & evaluates all four comparisons. CompareString with a binary
				// (case-sensitive) compare treats null and "" as equal, so an item with a null key
				// equals one with an empty key, while "A" and "a" differ.
				if ((Operators.CompareString(left.GetNumber(), right.GetNumber(), false) == 0) & (Operators.CompareString(left.GetKey(), right.GetKey(), false) == 0) & (Operators.CompareString(left.GetLabel(), right.GetLabel(), false) == 0) & (Operators.CompareString(left.GetPath(), right.GetPath(), false) == 0))
					return true;
				return false;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public static bool operator !=(UpdateItem left, UpdateItem right)
			{
				// Both operands are struct values, so IsNothing is false for each and the field
				// comparison below decides; the result is then the negation of ==.
				if (!Information.IsNothing(left) & !Information.IsNothing(right))
				{
					// Unlike ==, && stops at the first field that differs.
					if (Operators.CompareString(left.GetNumber(), right.GetNumber(), false) == 0 && Operators.CompareString(left.GetKey(), right.GetKey(), false) == 0 && Operators.CompareString(left.GetLabel(), right.GetLabel(), false) == 0 && Operators.CompareString(left.GetPath(), right.GetPath(), false) == 0)
						return false;
					return true;
				}
				return false;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public override bool Equals(object obj)
			{
				// Only a boxed UpdateItem can be equal; null or any other type gives false.
				if (obj != null && obj is UpdateItem)
				{
					UpdateItem other = (UpdateItem)obj;
					// The other item's number is read back through its text form and widened to
					// double, so 5 becomes "5" and then 5.0, which matches an own number of 5
					// exactly.
					if ((number == Conversions.ToDouble(other.GetNumber())) & (Operators.CompareString(key, other.GetKey(), false) == 0) & (Operators.CompareString(label, other.GetLabel(), false) == 0) & (Operators.CompareString(path, other.GetPath(), false) == 0))
						return true;
				}
				return false;
			}

			[MethodImpl(MethodImplOptions.NoInlining)]
			public override int GetHashCode()
			{
				return base.GetHashCode();
			}
		}

		[Serializable]
		public partial struct MediaInfoRecord
		{
			/// <summary>
			/// Backing fields for the properties below; all but the two DirectShow header structs
			/// take part in serialization.
			/// </summary>
			private int fID;

			private string fName;

			private string fPath;

			private string fmediaType;

			private string fduration;

			private string fselectedRange;

			private string fdestinationFileName;

			private string fdestinationFilePath;

			private string fstatus;

			private string fvideoProperty;

			private string faudioProperty;

			private int videoWidth;

			private int videoHeight;

			private bool isAV;

			/// <summary>
			/// Marked NonSerialized, so after a serialize and deserialize round trip VideoMediaInfo
			/// and AudioMediaInfo come back as default structs, while every other property keeps
			/// its value.
			/// </summary>
			[NonSerialized]
			private VideoInfoHeader videoInfo;

			[NonSerialized]
			private WaveFormatEx audioInfo;

			private int durationInSecondsOfFile;

			/// <summary>
			/// Held as a decimal but exposed through the int MediaFps; when read, Convert.ToInt32
			/// rounds half to even, so a stored 24.5 would read as 24 and 25.5 as 26.
			/// </summary>
			private decimal _mediaFPSecs;

			private bool _isMediaSplitted;

			private string startTime;

			private string stopTime;

			private long start_TimeLong;

			private long stop_TimeLong;

			private decimal recording_Time;

			private string _codecName;

			private string vcodecName;

			private string acodecName;

			private string formatTypeFromMediaLib;

			private bool _isMediaLibSucceeded;

			private bool _isFileRipped;

			private MediaFormatType inputMediaType;

			private bool isInterlaced;

			private int noOfChannels;

			private int audioBRate;

			private int audioFrqcy;

			private int videoBRate;

			private decimal dar;

			private int _rotationAngle;

			private ConversionStatusType _convStatus;

			private int _videoCount;

			private int _audioCount;

			public int AudioCount
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return _audioCount;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					_audioCount = value;
				}
			}

			public ConversionStatusType ConversionStatus
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return _convStatus;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					_convStatus = value;
				}
			}

			public int VideoBitrate
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return videoBRate;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					videoBRate = value;
				}
			}

			public decimal DisplayAspectRatio
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return dar;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					dar = value;
				}
			}

			public int RotationAngle
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return _rotationAngle;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					_rotationAngle = value;
				}
			}

			public int AudioBitrate
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return audioBRate;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					audioBRate = value;
				}
			}

			public int AudioFrequency
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return audioFrqcy;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					audioFrqcy = value;
				}
			}

			public int Channels
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return noOfChannels;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					noOfChannels = value;
				}
			}

			public string DestinationPath
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return fdestinationFilePath;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					fdestinationFilePath = value;
				}
			}

			public bool Interlaced
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return isInterlaced;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					isInterlaced = value;
				}
			}

			public bool IsFileRipped
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return _isFileRipped;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					_isFileRipped = value;
				}
			}

			public int Id
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return fID;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					fID = value;
				}
			}

			public string Name
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					// The getter writes "" back into the field on first read, so Name never
					// returns null. Because this is a struct, the write lands only in the copy
					// being read. The same pattern applies to the other string getters that test
					// against null.
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fName, null, false) == 0)
						fName = string.Empty;
					return fName;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					fName = value;
				}
			}

			public string Path
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fPath, null, false) == 0)
						fPath = string.Empty;
					return fPath;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					fPath = value;
				}
			}

			public string MediaType
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fmediaType, null, false) == 0)
						fmediaType = string.Empty;
					return fmediaType;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					fmediaType = value;
				}
			}

			public string Duration
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fduration, null, false) == 0)
						fduration = string.Empty;
					return fduration;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					fduration = value;
				}
			}

			public string Range
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fselectedRange, null, false) == 0)
						fselectedRange = string.Empty;
					return fselectedRange;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					fselectedRange = value;
				}
			}

			public string DestinationName
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fdestinationFileName, null, false) == 0)
						fdestinationFileName = string.Empty;
					return fdestinationFileName;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					fdestinationFileName = value;
				}
			}

			public string DestinationFullName
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					// A CompareString against null is true for both null and "", so a combined
					// path is returned only when both parts are non-empty: "C:\out" and "a.mp4"
					// give "C:\out\a.mp4", while a missing name gives "".
					if ((Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fdestinationFilePath, null, false) != 0) & (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fdestinationFileName, null, false) != 0))
						return System.IO.Path.Combine(fdestinationFilePath, fdestinationFileName);
					return string.Empty;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					// Null or empty input changes nothing. Each part is replaced only when Path
					// yields a non-empty piece: "a.mp4" sets only the name because its directory
					// is "", and "C:\out\" sets only the path because its file name is "".
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(value, null, false) != 0)
					{
						if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(System.IO.Path.GetDirectoryName(value), null, false) != 0)
							fdestinationFilePath = System.IO.Path.GetDirectoryName(value);
						if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(System.IO.Path.GetFileName(value), null, false) != 0)
							fdestinationFileName = System.IO.Path.GetFileName(value);
					}
				}
			}

			public string Status
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fstatus, null, false) == 0)
						fstatus = string.Empty;
					return fstatus;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					fstatus = value;
				}
			}

			public string Video
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fvideoProperty, null, false) == 0)
						fvideoProperty = string.Empty;
					return fvideoProperty;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					fvideoProperty = value;
				}
			}

			public string Audio
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(faudioProperty, null, false) == 0)
						faudioProperty = string.Empty;
					return faudioProperty;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					faudioProperty = value;
				}
			}

			public bool IsAudioVideo
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return isAV;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					isAV = value;
				}
			}

			public int VideoCount
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return _videoCount;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					_videoCount = value;
				}
			}

			public VideoInfoHeader VideoMediaInfo
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return videoInfo;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					videoInfo = value;
				}
			}

			public WaveFormatEx AudioMediaInfo
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return audioInfo;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					audioInfo = value;
				}
			}

			public int DurationInSecond
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return durationInSecondsOfFile;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					durationInSecondsOfFile = value;
				}
			}

			/// <summary>
			/// Only whole numbers reach the decimal field through this setter, so a value set here
			/// reads back unchanged.
			/// </summary>
			public int MediaFps
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return System.Convert.ToInt32(_mediaFPSecs);
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					_mediaFPSecs = value;
				}
			}

			/// <summary>
			/// Unlike the null-guarded getters, SplitStart and SplitStop can return null. Nothing
			/// here keeps them in step with StartTimeInLong and StopTimeInLong.
			/// </summary>
			public string SplitStart
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return startTime;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					startTime = value;
				}
			}

			public string SplitStop
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return stopTime;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					stopTime = value;
				}
			}

			public decimal RecordingTime
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return recording_Time;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					recording_Time = value;
				}
			}

			public bool IsMediaSplit
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return _isMediaSplitted;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					_isMediaSplitted = value;
				}
			}

			public string MediaFormatType
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(formatTypeFromMediaLib, null, false) == 0)
						formatTypeFromMediaLib = string.Empty;
					return formatTypeFromMediaLib;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					formatTypeFromMediaLib = value;
				}
			}

			public string CodecName
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(_codecName, null, false) == 0)
						_codecName = string.Empty;
					return _codecName;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					_codecName = value;
				}
			}

			public string VideoCodecName
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(vcodecName, null, false) == 0)
						vcodecName = string.Empty;
					return vcodecName;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					vcodecName = value;
				}
			}

			public string AudioCodecName
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(acodecName, null, false) == 0)
						acodecName = string.Empty;
					return acodecName;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					acodecName = value;
				}
			}

			public bool IsMediaLibSucceeded
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return _isMediaLibSucceeded;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					_isMediaLibSucceeded = value;
				}
			}

			public long StartTimeInLong
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return start_TimeLong;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					start_TimeLong = value;
				}
			}

			public long StopTimeInLong
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return stop_TimeLong;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					stop_TimeLong = value;
				}
			}

			public MediaFormatType StreamType
			{
				[MethodImpl(MethodImplOptions.NoInlining)]
				get
				{
					return inputMediaType;
				}
				[MethodImpl(MethodImplOptions.NoInlining)]
				set
				{
					inputMediaType = value;
				}
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
		public static ArrayList GetCodecList()
		{
			// Filled with one friendly-name string per matching filter; any exception makes the
			// method return null instead, so callers must allow for both an empty list and null.
			ArrayList codecList = new ArrayList();
			IEnumMoniker enumMoniker = null;
			IFilterMapper2 filterMapper = null;
			// A one-element array, because Next is asked for one moniker at a time and writes it
			// into slot 0.
			IMoniker[] monikers = new IMoniker[1];
			IPropertyBag propertyBag = null;
			try
			{
				try
				{
					filterMapper = (IFilterMapper2)new FilterMapper2();
					// Three major-type and subtype pairs, where Guid.Empty as subtype accepts any
					// subtype; the count of 3 passed below must match the number of pairs.
					Guid[] inputTypes = new Guid[]
					{
						MediaType.Video,
						Guid.Empty,
						MediaType.Audio,
						Guid.Empty,
						MediaType.Stream,
						Guid.Empty
					};
					// Asks for filters with merit of at least DoNotUse and no exact-match
					// requirement, having an input pin that accepts one of the three pairs and at
					// least one output pin of any type.
					int result = filterMapper.EnumMatchingFilters(out enumMoniker, 0, false, Merit.DoNotUse,
						true, 3, inputTypes, null, Guid.Empty, false, true, 0, null, null, Guid.Empty);
					// Only S_OK carries on; any other code returns the list still empty.
					if (result == 0)
					{
						// The interface id handed to BindToStorage, so that the object returned
						// can be cast to IPropertyBag below.
						Guid propertyBagId = new Guid("55272A00-42CB-11CE-8135-00AA004BB851");
						// Next returns 0 while it fetched a moniker; the loop ends on any other
						// code, such as when the enumeration is exhausted.
						while (enumMoniker.Next(1, monikers, IntPtr.Zero) == 0)
						{
							object value;
							monikers[0].BindToStorage(null, null, ref propertyBagId, out value);
							propertyBag = (IPropertyBag)value;
							string friendlyName = string.Empty;
							result = propertyBag.Read("FriendlyName", out value, null);
							friendlyName = Conversions.ToString(value);
							// A filter is listed only when both FriendlyName and FilterData read
							// without error. Names are not de-duplicated, so two filters sharing a
							// name appear twice.
							if (result >= 0)
							{
								// The filter data is a binary blob: only whether it can be read
								// counts, and the friendly name is what is listed.
								result = propertyBag.Read("FilterData", out value, null);
								if (result >= 0)
								{
									codecList.Add(friendlyName);
								}
							}
							// Each moniker and property bag is released before the next Next call
							// so COM references do not pile up; the finally block only releases
							// whatever an exception left behind.
							if (!Information.IsNothing(monikers[0]))
							{
								Marshal.ReleaseComObject(monikers[0]);
								monikers[0] = null;
							}
							if (!Information.IsNothing(propertyBag))
							{
								Marshal.ReleaseComObject(propertyBag);
								propertyBag = null;
							}
						}
					}
					return codecList;
				}
				catch (Exception ex)
				{
					// The error is recorded in the VB Err state and cleared straight away, so the
					// caller sees nothing but the null return.
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
					return null;
				}
			}
			finally
			{
				// Runs after the normal return as well, and is the only place the enumerator and
				// the filter mapper are released, in reverse order of creation.
				if (!Information.IsNothing(monikers[0]))
				{
					Marshal.ReleaseComObject(monikers[0]);
					monikers[0] = null;
				}
				if (!Information.IsNothing(propertyBag))
				{
					Marshal.ReleaseComObject(propertyBag);
					propertyBag = null;
				}
				if (!Information.IsNothing(enumMoniker))
				{
					Marshal.ReleaseComObject(enumMoniker);
					enumMoniker = null;
				}
				if (!Information.IsNothing(filterMapper))
				{
					Marshal.ReleaseComObject(filterMapper);
					filterMapper = null;
				}
			}
		}

		[MethodImpl(MethodImplOptions.NoInlining)]
		[SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
		internal static void ExtractIcon(string fileName, ref Icon icon, ref string displayName)
		{
			try
			{
				ShellFileInfo fileInfo = default(ShellFileInfo);
				// The call is expected to fill both TypeName and IconHandle in fileInfo; its
				// return value is not checked, so a failed lookup surfaces only when the handle is
				// used below.
				NativeMethods.SHGetFileInfo(ref fileName, 128, ref fileInfo, Marshal.SizeOf(fileInfo), 1409);
				displayName = fileInfo.TypeName;
				// Icon.FromHandle does not own the native handle, so the icon is cloned into an
				// independent object before the handle is destroyed below; without the clone the
				// returned icon would refer to a destroyed handle.
				icon = (Icon)Icon.FromHandle((IntPtr)fileInfo.IconHandle).Clone();
				try
				{
					// A negative result is turned into an exception, which the inner catch
					// swallows, so a failed cleanup never discards the icon and name already
					// extracted.
					int result = NativeMethods.DestroyIcon((IntPtr)fileInfo.IconHandle);
					if (result < 0)
						Marshal.ThrowExceptionForHR(result);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
				}
			}
			catch (Exception ex)
			{
				// Reached when the lookup, the icon creation or the clone throws; both ref outputs
				// are overwritten, so any values the caller passed in are lost.
				ProjectData.SetProjectError(ex);
				displayName = "Failed to execute";
				icon = null;
				ProjectData.ClearProjectError();
			}
		}
	}
}
