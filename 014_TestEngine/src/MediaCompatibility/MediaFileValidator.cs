/*
 * Checks whether one media file can be used and, when it can't, builds and shows an explanation
 * dialog. Each public check returns 1 when the file passes and 2 when it fails. On failure it
 * writes a reason code to GlobalsMod.LastError and the two parts of a message to
 * GlobalsMod.ErrorArguments[1] and [2], while slot 0 holds the title text chosen by the
 * constructor. ShowMoreInfo then reads those globals, lays out MoreInfoForm for the reason, shows
 * it unless the reason is suppressed, and turns the button pressed into a code. AnalyzeMediaFile
 * routes the detected format to private helpers that report through a shared handled flag, and
 * LoadMediaInfo fills DataInfo or MediaInfo.
 */
#pragma warning disable
using System;
using System.Globalization;
using System.IO;
using System.Management;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.ServiceProcess;
using System.Text;
using System.Windows.Forms;
using MessageCatalog;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;
using StringResources;
using TestEngine;
using MediaInfoLib = TestEngine.MediaInfoLib;

namespace MediaCompatibility
{
	/// <summary>
	/// Holds one file's path and the caller's mask of blocked formats, so one instance can run
	/// several checks on the same file. Every message text is split at '*': part 0 becomes the
	/// dialog note and part 1 the reason line. A text with no '*' yields a one-element array, and
	/// the [1] access then throws IndexOutOfRangeException. Reasons the user chose not to see again
	/// are kept in the shared list FileTestEngine.FileAddingReason.
	/// </summary>
	internal class MediaFileValidator
	{
		/// <summary>
		/// Backing field for MoreInfoDialog. Assign it only through the property, so the form's two
		/// events stay hooked to this instance.
		/// </summary>
		private MoreInfoForm _moreInfoDialog;

		/// <summary>
		/// Filled by GlobalsMod.ProbeMediaFile in LoadMediaInfo and then assigned to
		/// GlobalsMod.CurrentItem, on success and on failure alike.
		/// </summary>
		internal GlobalsMod.MediaInfoRecord MediaInfo;

		/// <summary>
		/// Filled only in data mode by LoadMediaInfo from the file's FileInfo. The shell icon and
		/// file type are added for every product except DAP.
		/// </summary>
		internal GlobalsMod.DataInfoRecord DataInfo;

		/// <summary>
		/// Set to true by ReadAttribute once it has read the boolean header attribute it looks for.
		/// IsDrmProtected needs both this and _isProtected to be true before it reports protection.
		/// </summary>
		private bool _protectionAttributeFound;

		/// <summary>
		/// Value of that boolean attribute as ReadAttribute last read it.
		/// </summary>
		private bool _isProtected;

		/// <summary>
		/// Path under test. Every check reads it, and nothing in the class changes it after the
		/// constructor.
		/// </summary>
		private string _filePath;

		/// <summary>
		/// Bit mask of the formats the caller blocks. A format is blocked when all of its bits are
		/// set in the mask, and None blocks nothing. IsFormatAllowed and CheckTivoFile read it, and
		/// AnalyzeMediaFile passes it on to ValidateMediaFile.
		/// </summary>
		private GlobalsMod.MediaFileFormats _unsupportedFormats;

		/// <summary>
		/// The one dialog that the checks and ShowMoreInfo share. The setter is synchronized on the
		/// instance, so two threads can't swap the form and rewire its events at the same time.
		/// </summary>
		private MoreInfoForm MoreInfoDialog
		{
			get
			{
				return _moreInfoDialog;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				// New delegate instances are enough for the -= below, because delegates compare
				// equal when their target and method match.
				EventHandler<EventArgs> showAppHelpHandler = new EventHandler<EventArgs>(OnShowAppHelp);
				EventHandler<DoNotShowCheckBoxEventArgs> doNotShowHandler = new EventHandler<DoNotShowCheckBoxEventArgs>(OnDoNotShowCheckedChanged);
				// The old form is unhooked before the swap, so its ShowAppHelp and
				// DoNotShowCheckedChanged events no longer reach this validator. Assigning null
				// only unhooks.
				if (_moreInfoDialog != null)
				{
					_moreInfoDialog.ShowAppHelp -= showAppHelpHandler;
					_moreInfoDialog.DoNotShowCheckedChanged -= doNotShowHandler;
				}
				_moreInfoDialog = value;
				// Only a non-null form gets the handlers, which route help requests and check-box
				// changes to OnShowAppHelp and OnDoNotShowCheckedChanged.
				if (_moreInfoDialog != null)
				{
					_moreInfoDialog.ShowAppHelp += showAppHelpHandler;
					_moreInfoDialog.DoNotShowCheckedChanged += doNotShowHandler;
				}
			}
		}

		/// <summary>
		/// Stores the path and the caller's unsupported-format mask, and puts a title-specific text
		/// into ErrorArguments[0]. Later messages use that slot as a format argument. Title ids
		/// other than the five products' leave slot 0 as it was.
		/// </summary>
		public MediaFileValidator(string filePath, int titleId, GlobalsMod.MediaFileFormats unsupportedFormats)
		{
			// Creating the form through the property hooks its events from the start. Checks may
			// set link text and panels on this form before ShowMoreInfo displays it.
			MoreInfoDialog = new MoreInfoForm();
			MediaInfo = default(GlobalsMod.MediaInfoRecord);
			// Both records start empty. LoadMediaInfo fills one or the other depending on the
			// media mode.
			DataInfo = default(GlobalsMod.DataInfoRecord);
			_filePath = filePath;
			_unsupportedFormats = unsupportedFormats;
			// The first matching title id writes slot 0 and returns. ConfigureMpeg2Dialog later
			// also uses this slot as the dialog's window caption.
			if (titleId == (int)ProductName.DMCP)
			{
				GlobalsMod.ErrorArguments[0] = ResourceStrings.ibDlAA8CF5(4842);
				return;
			}
			if (titleId == (int)ProductName.DAP)
			{
				GlobalsMod.ErrorArguments[0] = ResourceStrings.ibDlAA8CF5(4900);
				return;
			}
			if (titleId == (int)ProductName.TELVOZO)
			{
				GlobalsMod.ErrorArguments[0] = ResourceStrings.ibDlAA8CF5(4934);
				return;
			}
			if (titleId == (int)ProductName.DMC)
			{
				GlobalsMod.ErrorArguments[0] = ResourceStrings.ibDlAA8CF5(4982);
				return;
			}
			if (titleId == (int)ProductName.MSR)
			{
				GlobalsMod.ErrorArguments[0] = ResourceStrings.ibDlAA8CF5(5032);
			}
		}

		/// <summary>
		/// Reads seven bytes starting at byte offset 8 and compares them as ASCII text, ignoring
		/// case, with a stored signature. Only CheckFileLocation calls it, for DMCP files with one
		/// stored extension on an optical drive.
		/// </summary>
		private bool IsCddaTrack()
		{
			bool result;
			// The file is opened outside the try, so a failure to open goes to the caller.
			// CheckFileLocation's catch then returns 1 and no optical-drive message is given.
			using (FileStream fileStream = new FileStream(_filePath, FileMode.Open, FileAccess.Read, FileShare.Read))
			{
				try
				{
					byte[] header = new byte[7];
					fileStream.Seek(8L, SeekOrigin.Begin);
					// For a file shorter than 15 bytes, Read fills fewer than seven bytes and the
					// rest of the buffer stays zero.
					fileStream.Read(header, 0, header.Length);
					string signature = Encoding.ASCII.GetString(header);
					if (string.Compare(signature, ResourceStrings.ibDlAA8CF5(5072), StringComparison.OrdinalIgnoreCase) == 0)
					{
						result = true;
					}
					else
					{
						result = false;
					}
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(5090), new object[]
					{
						ex.Message,
						ResourceStrings.ibDlAA8CF5(3220),
						ResourceStrings.ibDlAA8CF5(3220),
						ex.StackTrace
					}) + ResourceStrings.ibDlAA8CF5(3220));
					// A seek, read or decode failure is logged with its message and stack trace
					// and counts as not a CD audio track.
					result = false;
					ProjectData.ClearProjectError();
				}
			}
			return result;
		}

		/// <summary>
		/// True only when the drive that holds _filePath is an optical drive, its file system name
		/// matches a stored name, and it reports ready.
		/// </summary>
		private bool IsDvdVideoDisc()
		{
			bool result;
			try
			{
				DriveInfo driveInfo = new DriveInfo(_filePath);
				// The three tests are joined with the non-short-circuit &, so DriveFormat is read
				// even for other drive types. DriveFormat throws IOException on a drive that isn't
				// ready, and the catch then returns false.
				if (driveInfo.DriveType == DriveType.CDRom & Operators.CompareString(driveInfo.DriveFormat, ResourceStrings.ibDlAA8CF5(5184), false) == 0 & driveInfo.IsReady)
				{
					result = true;
				}
				else
				{
					result = false;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(5194), new object[]
				{
					ex.Message,
					ResourceStrings.ibDlAA8CF5(3220),
					ex.StackTrace
				}));
				// Any failure, including a path that DriveInfo rejects, counts as not a DVD video
				// disc and is only logged.
				result = false;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		/// <summary>
		/// Widens the retry button's area when its caption is at least as wide as the button.
		/// Example: a caption of 90 px on a 75 px button grows the button panel by 15 and its first
		/// column by 90 + 11 - 75 = 26.
		/// </summary>
		private void AdjustRetryButtonWidth()
		{
			try
			{
				int textWidth = TextRenderer.MeasureText(MoreInfoDialog.btnRetry.Text, MoreInfoDialog.btnRetry.Font).Width;
				if (textWidth >= MoreInfoDialog.btnRetry.Width)
				{
					TableLayoutPanel buttonPanel = MoreInfoDialog.tblLayoutPnlForButtons;
					buttonPanel.Width = checked(buttonPanel.Width + (textWidth - MoreInfoDialog.btnRetry.Width));
					// ColumnStyle is a reference type, so changing this local changes the panel's
					// own first column.
					ColumnStyle firstColumn = MoreInfoDialog.tblLayoutPnlForButtons.ColumnStyles[0];
					firstColumn.Width += checked(textWidth + 11 - MoreInfoDialog.btnRetry.Width);
				}
			}
			catch (Exception ex)
			{
				// Layout failures are dropped, and the dialog keeps its default widths.
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Decides whether a reason is shown. It returns false when the global ShowMoreInfo setting
		/// is off or the suppression list is null, and true when the list is empty. Otherwise it
		/// returns true only if the reason isn't in the list. OnDoNotShowCheckedChanged fills that
		/// list.
		/// </summary>
		private static bool ShouldShowDialog(GlobalsMod.ErrorMessage reason)
		{
			// Starts as false, so an exception during the scan hides the dialog, unless
			// ShowMoreInfo forces it.
			bool result = false;
			bool notSuppressed = true;
			if (!GlobalsMod.ShowMoreInfo)
			{
				GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + ResourceStrings.ibDlAA8CF5(5286) + ResourceStrings.ibDlAA8CF5(3220));
				return false;
			}
			try
			{
				if (!Information.IsNothing(FileTestEngine.FileAddingReason))
				{
					if (FileTestEngine.FileAddingReason.Count > 0)
					{
						int lastIndex = checked(FileTestEngine.FileAddingReason.Count - 1);
						for (int i = 0; i <= lastIndex; i = checked(i + 1))
						{
							// VB object comparison between the stored item and the boxed reason.
							// The first match stops the scan and suppresses the dialog.
							if (Operators.ConditionalCompareObjectEqual(FileTestEngine.FileAddingReason[i], (object)reason, false))
							{
								notSuppressed = false;
								break;
							}
						}
						if (notSuppressed)
						{
							result = true;
						}
						else
						{
							result = false;
						}
					}
					else
					{
						result = true;
					}
				}
				else
				{
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + ResourceStrings.ibDlAA8CF5(5420) + ResourceStrings.ibDlAA8CF5(3220));
					result = false;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(5628), new object[]
				{
					ex.Message,
					ResourceStrings.ibDlAA8CF5(3220),
					ResourceStrings.ibDlAA8CF5(3220),
					ex.StackTrace
				}) + ResourceStrings.ibDlAA8CF5(3220));
				ProjectData.ClearProjectError();
			}
			return result;
		}

		/// <summary>
		/// Keeps the shared suppression list in step with the dialog's check box. When
		/// e.IsToShowDialog is false the reason is added, and when it is true the reason is
		/// removed. In both cases the flag is then passed to
		/// FileTestEngine.RaiseEnableWarningMessage. Errors are dropped, so a null list leaves the
		/// setting unchanged.
		/// </summary>
		private void OnDoNotShowCheckedChanged(object sender, DoNotShowCheckBoxEventArgs e)
		{
			try
			{
				if (!e.IsToShowDialog)
				{
					FileTestEngine.FileAddingReason.Add(e.Reason);
					FileTestEngine.RaiseEnableWarningMessage(e.IsToShowDialog);
				}
				else
				{
					FileTestEngine.FileAddingReason.Remove(e.Reason);
					FileTestEngine.RaiseEnableWarningMessage(e.IsToShowDialog);
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Forwards the dialog's help request to FileTestEngine. Any exception from it is dropped.
		/// </summary>
		private void OnShowAppHelp(object sender, EventArgs e)
		{
			try
			{
				FileTestEngine.RaiseShowHelper();
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Returns false and records FormatNotSupported when every bit of format is set in the
		/// caller's mask, and true otherwise. Example: with the mask QuickTime|FLV and the format
		/// QuickTime, the masked value equals QuickTime, so the file is blocked. A format that
		/// shares no bits with the mask passes, and so does any format when the mask is None.
		/// </summary>
		private bool IsFormatAllowed(GlobalsMod.MediaFileFormats format, string formatName)
		{
			bool result = false;
			try
			{
				if (_unsupportedFormats != GlobalsMod.MediaFileFormats.None)
				{
					if ((_unsupportedFormats & format) == format)
					{
						// The message receives the format name, the title text from slot 0 and a
						// separator, and is then split at '*'.
						string[] messages = string.Format(CultureInfo.InvariantCulture, Messages.FormatNotSupported(), formatName, RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0]), ResourceStrings.ibDlAA8CF5(3220)).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.FormatNotSupported;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						result = false;
					}
					else
					{
						result = true;
					}
				}
				else
				{
					result = true;
				}
			}
			catch (Exception ex)
			{
				// result is still false here, so a failure while building the message blocks the
				// format. If the text has no '*', LastError and slot 1 are already written when
				// messages[1] throws.
				ProjectData.SetProjectError(ex);
				GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(5756), new object[]
				{
					ex.Message,
					ResourceStrings.ibDlAA8CF5(3220),
					ex.StackTrace,
					ResourceStrings.ibDlAA8CF5(3220)
				}) + ResourceStrings.ibDlAA8CF5(3220));
				ProjectData.ClearProjectError();
			}
			return result;
		}

		/// <summary>
		/// Reads a version string from a local-machine registry value. Returns true when the string
		/// parses as a decimal of at least 5.1. Example: 6.0 passes, 5.0 fails, and 5.1.2 doesn't
		/// parse and is logged as unreadable.
		/// </summary>
		private static bool IsTvPackInstalled()
		{
			bool result;
			try
			{
				RegistryKey localMachine = Registry.LocalMachine;
				// OpenSubKey returns null for a missing key. The GetValue call below then throws,
				// and the catch leads to false.
				localMachine = localMachine.OpenSubKey(ResourceStrings.ibDlAA8CF5(5906), false);
				string versionText;
				using (localMachine)
				{
					// A missing value also throws here, because ToString is called on the null
					// result. Every missing-data case therefore ends in the catch rather than in
					// the empty-text branch.
					versionText = ((string)localMachine.GetValue(ResourceStrings.ibDlAA8CF5(6018))).ToString(CultureInfo.InvariantCulture);
				}
				if (!string.IsNullOrEmpty(versionText))
				{
					decimal version;
					// Only digits and one decimal point are accepted, read with the invariant
					// culture, so a comma never counts as the separator and signs or spaces fail.
					if (decimal.TryParse(versionText, NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out version))
					{
						GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(6032), new object[]
						{
							versionText
						}));
						// new decimal(51, 0, 0, false, 1) is 51 scaled by one decimal place, which
						// is 5.1.
						if (decimal.Compare(version, new decimal(51, 0, 0, false, 1)) >= 0)
						{
							GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(6148), new object[0]));
							result = true;
							return result;
						}
					}
					else
					{
						GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(6244), new object[0]));
					}
				}
				else
				{
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(6346), new object[0]));
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(6476), new object[]
				{
					ex.ToString()
				}));
				ProjectData.ClearProjectError();
			}
			// Every path that doesn't return true falls through to this log line and returns
			// false.
			GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(6574), new object[0]));
			result = false;
			return result;
		}

		/// <summary>
		/// Reads a dotted version from the registry. Accepts major 4 with minor 9 or more, or any
		/// major above 4. Example: 4.09.00.0904 gives major 4 and minor 9, so true. 4.08 gives
		/// false, and 5.0 gives true.
		/// </summary>
		private static bool IsDirectXVersionSupported()
		{
			bool result;
			try
			{
				object value = null;
				using (RegistryKey registryKey = Registry.LocalMachine.OpenSubKey(ResourceStrings.ibDlAA8CF5(4512), false))
				{
					value = RuntimeHelpers.GetObjectValue(registryKey.GetValue(ResourceStrings.ibDlAA8CF5(4572)));
				}
				value = Conversions.ToString(value);
				// Only the first two parts are parsed. A missing key or value, a text without a
				// dot, or a non-numeric part throws, and the catch returns false.
				string[] versionParts = Conversions.ToString(value).Split(new char[]
				{
					'.'
				});
				int major = int.Parse(versionParts[0], CultureInfo.InvariantCulture);
				int minor = int.Parse(versionParts[1], CultureInfo.InvariantCulture);
				if (major == 4 & minor >= 9)
				{
					result = true;
				}
				else if (major > 4)
				{
					result = true;
				}
				else
				{
					result = false;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				result = false;
				ProjectData.ClearProjectError();
			}
			return result;
		}

		/// <summary>
		/// Opens the file's header with the Windows Media metadata editor and walks the attributes
		/// of the given stream. It stops as soon as ReadAttribute has seen the protection flag set
		/// to true. Any failure on the way is logged and returns false.
		/// </summary>
		private bool IsDrmProtected(string path, ushort streamNumber)
		{
			WindowsMediaLib.IWMMetadataEditor editor = null;
			WindowsMediaLib.IWMHeaderInfo3 headerInfo = null;
			try
			{
				int hr = WindowsMediaLib.WMUtils.WMCreateEditor(out editor);
				// A failing HRESULT from creating the editor becomes an exception and goes to the
				// catch.
				DirectShowLib.DES.DESError.ThrowExceptionForHR(hr);
				editor.Open(path);
				// The header interface comes from the same COM object by casting, which performs a
				// QueryInterface.
				headerInfo = (WindowsMediaLib.IWMHeaderInfo3)(object)editor;
				ushort attributeCount;
				headerInfo.GetAttributeCount(streamNumber, out attributeCount);
				// Checked narrowing: an attribute count of 0 gives 0 - 1 = -1, the cast throws
				// OverflowException, and the method logs and returns false, as for an unprotected
				// file.
				ushort lastIndex = checked((ushort)(attributeCount - 1));
				for (ushort index = 0; index <= lastIndex; index = checked((ushort)(index + 1)))
				{
					string name = null;
					byte[] value = null;
					ushort nameLength = 0;
					ushort valueLength = 0;
					WindowsMediaLib.AttrDataType attrDataType;
					// The first call passes null buffers and only reports the name and value
					// lengths. The buffers are then sized and the call is repeated to fill them.
					headerInfo.GetAttributeByIndex(index, ref streamNumber, null, ref nameLength, out attrDataType, value, ref valueLength);
					// The buffer has one spare byte, so ReadAttribute can read value[1] whenever
					// the reported length is at least 1.
					value = new byte[checked(valueLength + 1)];
					name = new string('\0', (int)nameLength);
					headerInfo.GetAttributeByIndex(index, ref streamNumber, name, ref nameLength, out attrDataType, value, ref valueLength);
					ReadAttribute(name.ToString(), attrDataType, value, valueLength);
					if (_protectionAttributeFound && _isProtected)
					{
						return true;
					}
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(6672), new object[]
				{
					ex.Message,
					ResourceStrings.ibDlAA8CF5(3220),
					ex.StackTrace
				}));
				ProjectData.ClearProjectError();
				return false;
			}
			finally
			{
				// Both COM references are released in finally whatever the outcome, the editor
				// first.
				if (!Information.IsNothing(editor))
				{
					int refCount = Marshal.ReleaseComObject(editor);
					if (refCount < 0)
					{
						Marshal.ThrowExceptionForHR(refCount);
					}
					editor = null;
				}
				if (!Information.IsNothing(headerInfo))
				{
					Marshal.ReleaseComObject(headerInfo);
					headerInfo = null;
				}
			}
			if (_protectionAttributeFound && _isProtected)
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Turns an attribute's raw bytes into text by data type. Numbers are read from offset 0 in
		/// the machine's byte order. For STRING, the first two bytes are checked for a UTF-16
		/// byte-order mark.
		/// </summary>
		private void ReadAttribute(string name, WindowsMediaLib.AttrDataType type, byte[] value, uint length)
		{
			string text = string.Empty;
			switch (type)
			{
			case WindowsMediaLib.AttrDataType.DWORD:
				text = BitConverter.ToUInt32(value, 0).ToString(CultureInfo.InvariantCulture);
				break;
			case WindowsMediaLib.AttrDataType.STRING:
				// An empty string attribute gets a fixed text, and its bytes aren't read.
				if (0uL == (ulong)length)
				{
					text = ResourceStrings.ibDlAA8CF5(6886);
				}
				else if (254 != Convert.ToInt16(value[0]) || 255 != Convert.ToInt16(value[1]))
				{
					// Reached unless the first two bytes are FE FF. Bytes FF FE take this branch;
					// any other start is read as text without a mark.
					if (255 == Convert.ToInt16(value[0]) && 254 == Convert.ToInt16(value[1]))
					{
						text = ResourceStrings.ibDlAA8CF5(6898);
						if (4L <= (long)((ulong)length))
						{
							// Position starts at 0, so the mark itself is read as the first UTF-16
							// character. Pairs are read while position < buffer length - 2.
							// Example: a reported length of 6 gives a buffer of 7, so positions 0,
							// 2 and 4 are read.
							int position = 0;
							checked
							{
								while (position < value.Length - 2)
								{
									text += Convert.ToString(BitConverter.ToChar(value, position), CultureInfo.InvariantCulture);
									position += 2;
								}
								text += ResourceStrings.ibDlAA8CF5(6932);
							}
						}
						else
						{
							text += ResourceStrings.ibDlAA8CF5(6932);
						}
					}
					else
					{
						// Without a mark, the text is read in pairs from offset 0 when at least
						// two bytes were reported.
						text = ResourceStrings.ibDlAA8CF5(6932);
						if (2L <= (long)((ulong)length))
						{
							int position = 0;
							checked
							{
								while (position < value.Length - 2)
								{
									text += Convert.ToString(BitConverter.ToChar(value, position), CultureInfo.InvariantCulture);
									position += 2;
								}
							}
						}
						text += ResourceStrings.ibDlAA8CF5(6932);
					}
				}
				else
				{
					// Bytes FE FF: read in the same way, in pairs from offset 0, when at least
					// four bytes were reported.
					text = ResourceStrings.ibDlAA8CF5(6938);
					if (4L <= (long)((ulong)length))
					{
						int position = 0;
						checked
						{
							while (position < value.Length - 2)
							{
								text += Convert.ToString(BitConverter.ToChar(value, position), CultureInfo.InvariantCulture);
								position += 2;
							}
						}
					}
					text += ResourceStrings.ibDlAA8CF5(6932);
				}
				break;
			case WindowsMediaLib.AttrDataType.BOOL:
				// The name is compared with a stored name, ignoring case. BitConverter.ToBoolean
				// reads only the first byte, so any nonzero first byte counts as protected.
				if (string.Compare(name, ResourceStrings.ibDlAA8CF5(6786), true, CultureInfo.InvariantCulture) == 0)
				{
					if (BitConverter.ToBoolean(value, 0))
					{
						text = ResourceStrings.ibDlAA8CF5(6814);
						_isProtected = true;
					}
					else
					{
						text = ResourceStrings.ibDlAA8CF5(6826);
						_isProtected = false;
					}
					// Set only when the name matched, so other boolean attributes leave both
					// fields unchanged.
					_protectionAttributeFound = true;
				}
				break;
			case WindowsMediaLib.AttrDataType.QWORD:
				text = BitConverter.ToUInt64(value, 0).ToString(CultureInfo.InvariantCulture);
				break;
			}
		}

		/// <summary>
		/// Asks WMI for the state of a named service and returns its 1 or 2. Only a COMException
		/// from that query leads to the ServiceController fallback. There, a service that isn't
		/// running records the error and returns 2, and a running one returns 0, the initial value.
		/// </summary>
		public int CheckAudioServiceStatus()
		{
			int result = 0;
			try
			{
				result = QueryServiceState(Environment.MachineName, ResourceStrings.ibDlAA8CF5(6972));
			}
			catch (COMException ex)
			{
				ProjectData.SetProjectError(ex);
				GlobalsMod.WriteIntoLog(ex.ToString());
				// ServiceController.Status throws InvalidOperationException for an unknown service
				// name, and that exception goes to the caller.
				using (ServiceController serviceController = new ServiceController(ResourceStrings.ibDlAA8CF5(6972)))
				{
					if (serviceController.Status != ServiceControllerStatus.Running)
					{
						ShowAudioServiceError();
						result = 2;
						ProjectData.ClearProjectError();
						return result;
					}
				}
				ProjectData.ClearProjectError();
			}
			return result;
		}

		/// <summary>
		/// Builds a WMI object path from stored pieces, the machine name and the service name.
		/// Returns 1 when the first property differs from its stored value while the second equals
		/// its own, and also returns 1 when reading either property throws. Every other state
		/// records the audio-service error and returns 2.
		/// </summary>
		private int QueryServiceState(string machineName, string serviceName)
		{
			int result;
			using (ManagementObject managementObject = new ManagementObject(ResourceStrings.ibDlAA8CF5(6992) + machineName + ResourceStrings.ibDlAA8CF5(7000) + serviceName + ResourceStrings.ibDlAA8CF5(7068)))
			{
				try
				{
					// Non-short-circuit &: both properties are always read, so a failure on either
					// one goes to the catch.
					if (!(Operators.CompareString(managementObject[ResourceStrings.ibDlAA8CF5(7074)].ToString(), ResourceStrings.ibDlAA8CF5(7096), false) == 0) & Operators.CompareString(managementObject[ResourceStrings.ibDlAA8CF5(7116)].ToString(), ResourceStrings.ibDlAA8CF5(7130), false) == 0)
					{
						GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(7148), new object[0]));
						result = 1;
						return result;
					}
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					// A failure to read the service counts as a pass and shows no error.
					result = 1;
					ProjectData.ClearProjectError();
					return result;
				}
			}
			ShowAudioServiceError();
			return 2;
		}

		/// <summary>
		/// Records NoAudioServiceRunning with its two message parts and puts the start-service text
		/// into the solution link. ConfigureAudioServiceDialog later looks for exactly that text to
		/// keep the link panel visible.
		/// </summary>
		private void ShowAudioServiceError()
		{
			string[] messages = string.Format(CultureInfo.InvariantCulture, Messages.AudioServiceStoppedMessage(), ResourceStrings.ibDlAA8CF5(3220)).Split(new char[]
			{
				'*'
			});
			GlobalsMod.LastError = GlobalsMod.ErrorMessage.NoAudioServiceRunning;
			MoreInfoDialog.lnklblSolution.Text = Messages.StartServiceLinkText;
			MoreInfoDialog.pnlLinkContainer.Visible = true;
			GlobalsMod.ErrorArguments[1] = messages[0];
			GlobalsMod.ErrorArguments[2] = messages[1];
		}

		/// <summary>
		/// Returns 2 for a missing file, a file on a removable drive, and any file on an optical
		/// drive, and 1 otherwise. On optical drives, the extension and, for DMCP, the disc content
		/// choose the more specific message. Example: a DMCP file with the CD-audio extension whose
		/// header matches gets CDDALoadRedirect, and the same file with another header gets
		/// FileRedirectFromCDDVDRom.
		/// </summary>
		public int CheckFileLocation()
		{
			string[] messages;
			// The existence test runs outside the try, so this outcome is always reported.
			if (!File.Exists(_filePath))
			{
				messages = Messages.FileNotFoundMessage().Split(new char[]
				{
					'*'
				});
				GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidPath;
				GlobalsMod.ErrorArguments[1] = messages[0];
				GlobalsMod.ErrorArguments[2] = messages[1];
				return 2;
			}
			try
			{
				// Paths that contain this stored text skip the drive checks and pass. It is the
				// same stored text that starts the WMI object path in QueryServiceState.
				if (!_filePath.Contains(ResourceStrings.ibDlAA8CF5(6992)))
				{
					// The drive comes from the path root. A relative path gives an empty root,
					// DriveInfo throws, and the catch returns 1.
					DriveInfo driveInfo = new DriveInfo(Path.GetPathRoot(_filePath));
					if (driveInfo.DriveType == DriveType.Removable)
					{
						messages = Messages.RemovableDriveMessage().Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.UsbRedirect;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						return 2;
					}
					if (driveInfo.DriveType == DriveType.CDRom)
					{
						// Every file on an optical drive returns 2. The branches below only choose
						// between the CD audio, DVD video and general optical-drive messages.
						if (string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(7398), StringComparison.OrdinalIgnoreCase) == 0)
						{
							// Only DMCP looks inside the file. Other products get the general
							// optical-drive message.
							if (GlobalsMod.TestForApp == ProductName.DMCP)
							{
								if (IsCddaTrack())
								{
									messages = Messages.CddaLoadRedirectMessage().Split(new char[]
									{
										'*'
									});
									GlobalsMod.LastError = GlobalsMod.ErrorMessage.CDDALoadRedirect;
									GlobalsMod.ErrorArguments[1] = messages[0];
									GlobalsMod.ErrorArguments[2] = messages[1];
									return 2;
								}
								messages = Messages.OpticalDriveMessage().Split(new char[]
								{
									'*'
								});
								GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileRedirectFromCDDVDRom;
								GlobalsMod.ErrorArguments[1] = messages[0];
								GlobalsMod.ErrorArguments[2] = messages[1];
								return 2;
							}
							else
							{
								messages = Messages.OpticalDriveMessage().Split(new char[]
								{
									'*'
								});
								GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileRedirectFromCDDVDRom;
								GlobalsMod.ErrorArguments[1] = messages[0];
								GlobalsMod.ErrorArguments[2] = messages[1];
								return 2;
							}
						}
						else if (string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(7410), true, CultureInfo.InvariantCulture) == 0 || string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(7422), true, CultureInfo.InvariantCulture) == 0 || string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(7434), true, CultureInfo.InvariantCulture) == 0)
						{
							// For DMCP the disc holding the file is checked, so any of these three
							// extensions on a DVD video disc gets DvdVideoRedirect.
							if (GlobalsMod.TestForApp == ProductName.DMCP)
							{
								if (IsDvdVideoDisc())
								{
									messages = Messages.DvdVideoRedirectMessage().Split(new char[]
									{
										'*'
									});
									GlobalsMod.LastError = GlobalsMod.ErrorMessage.DvdVideoRedirect;
									GlobalsMod.ErrorArguments[1] = messages[0];
									GlobalsMod.ErrorArguments[2] = messages[1];
									return 2;
								}
								messages = Messages.OpticalDriveMessage().Split(new char[]
								{
									'*'
								});
								GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileRedirectFromCDDVDRom;
								GlobalsMod.ErrorArguments[1] = messages[0];
								GlobalsMod.ErrorArguments[2] = messages[1];
								return 2;
							}
							else
							{
								messages = Messages.OpticalDriveMessage().Split(new char[]
								{
									'*'
								});
								GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileRedirectFromCDDVDRom;
								GlobalsMod.ErrorArguments[1] = messages[0];
								GlobalsMod.ErrorArguments[2] = messages[1];
								return 2;
							}
						}
						else
						{
							messages = Messages.OpticalDriveMessage().Split(new char[]
							{
								'*'
							});
							GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileRedirectFromCDDVDRom;
							GlobalsMod.ErrorArguments[1] = messages[0];
							GlobalsMod.ErrorArguments[2] = messages[1];
							return 2;
						}
					}
				}
			}
			catch (Exception ex)
			{
				// Failures in the drive checks, including IsCddaTrack failing to open the file,
				// are dropped and the file passes.
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
			return 1;
		}

		/// <summary>
		/// Measures only the file name, not the folder. DAP in data mode allows up to 107
		/// characters. Everywhere else the limit is 260, and data mode skips it. Example: a
		/// 120-character name fails for DAP in data mode but passes for DAP in media mode, and a
		/// 300-character name passes in data mode for other products.
		/// </summary>
		public int CheckFileNameLength()
		{
			if (GlobalsMod.TestForApp == ProductName.DAP && GlobalsMod.TestMode == FileTestMode.Data)
			{
				if (Path.GetFileName(_filePath).Length > 107)
				{
					string[] messages = Messages.NameLengthDapMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidNameLengthDAP;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					return 2;
				}
				return 1;
			}
			else
			{
				if (Path.GetFileName(_filePath).Length <= 260)
				{
					return 1;
				}
				if (GlobalsMod.TestMode == FileTestMode.Data)
				{
					return 1;
				}
				string[] messages = Messages.NameLengthMessage().Split(new char[]
				{
					'*'
				});
				GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidNameLength;
				GlobalsMod.ErrorArguments[1] = messages[0];
				GlobalsMod.ErrorArguments[2] = messages[1];
				return 2;
			}
		}

		/// <summary>
		/// A zero-length file fails, except in data mode, where it passes. FileInfo.Length throws
		/// FileNotFoundException for a missing file, and that exception goes to the caller.
		/// </summary>
		public int CheckFileNotEmpty()
		{
			if (new FileInfo(_filePath).Length != 0L)
			{
				return 1;
			}
			if (GlobalsMod.TestMode == FileTestMode.Data)
			{
				return 1;
			}
			string[] messages = Messages.EmptyFileMessage().Split(new char[]
			{
				'*'
			});
			GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidFileSize;
			GlobalsMod.ErrorArguments[1] = messages[0];
			GlobalsMod.ErrorArguments[2] = messages[1];
			return 2;
		}

		/// <summary>
		/// Opens the file for reading and closes it at once, and any failure to open records
		/// AccessDenied and returns 2. Example: a file that another process holds open for writing
		/// throws IOException, which takes the second branch and is also logged.
		/// </summary>
		public int CheckFileAccessible()
		{
			int result;
			try
			{
				FileInfo fileInfo = new FileInfo(_filePath);
				using (fileInfo.OpenRead())
				{
				}
			}
			catch (UnauthorizedAccessException ex)
			{
				// A permission failure gets the same message as any other failure but isn't
				// logged.
				ProjectData.SetProjectError(ex);
				string[] messages = Messages.AccessDeniedMessage().Split(new char[]
				{
					'*'
				});
				GlobalsMod.LastError = GlobalsMod.ErrorMessage.AccessDenied;
				GlobalsMod.ErrorArguments[1] = messages[0];
				GlobalsMod.ErrorArguments[2] = messages[1];
				result = 2;
				ProjectData.ClearProjectError();
				return result;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				string[] messages = Messages.AccessDeniedMessage().Split(new char[]
				{
					'*'
				});
				GlobalsMod.LastError = GlobalsMod.ErrorMessage.AccessDenied;
				GlobalsMod.ErrorArguments[1] = messages[0];
				GlobalsMod.ErrorArguments[2] = messages[1];
				GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(7446), new object[]
				{
					ex.Message,
					ResourceStrings.ibDlAA8CF5(3220),
					ResourceStrings.ibDlAA8CF5(3220),
					ex.StackTrace
				}) + ResourceStrings.ibDlAA8CF5(3220));
				result = 2;
				ProjectData.ClearProjectError();
				return result;
			}
			return 1;
		}

		/// <summary>
		/// Lays out the dialog for the reason in LastError, shows it unless that reason is
		/// suppressed and not forced, and returns a code from the user's choice. It returns 1 by
		/// default and after Retry, and 2 after Cancel or when the dialog never opened. It returns
		/// 3 after Continue or Ignore, except Ignore on SonyFormatFoundWithError, which gives 1,
		/// and 4 for the audio-service continue caption.
		/// </summary>
		public int ShowMoreInfo()
		{
			bool continueAllowed = false;
			string osName = string.Empty;
			GlobalsMod.IsOsSupportedForDirectShow(ref osName);
			((RichTextBox)MoreInfoDialog.rtbxMoreInfoNote).Text = Conversions.ToString(GlobalsMod.ErrorArguments[1]);
			// Slot 1 fills the note box on the line above and slot 2 the reason label. Both come
			// from the check that failed.
			MoreInfoDialog.lblReasonToShow.Text = Conversions.ToString(GlobalsMod.ErrorArguments[2]);
			MoreInfoDialog.lblPathValue.Text = Path.GetDirectoryName(_filePath);
			MoreInfoDialog.lblFileNameValue.Text = Path.GetFileName(_filePath);
			// Defaults for reasons whose layout method doesn't change them: check box shown,
			// dialog not forced, and Continue not allowed, as set above.
			bool showCheckbox = true;
			bool forceDialog = false;
			// checked: an overflow in the height arithmetic below throws instead of wrapping.
			checked
			{
				// ConfigureMpeg2Dialog may turn Mpeg2Found into Mpeg2PartialRendering and rewrite
				// the texts already placed on the form above.
				if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.Mpeg2Found | GlobalsMod.LastError == GlobalsMod.ErrorMessage.Mpeg2PartialRendering)
				{
					ConfigureMpeg2Dialog(ref continueAllowed, ref forceDialog, ref showCheckbox);
				}
				else if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.Mpeg43GPNotFound | GlobalsMod.LastError == GlobalsMod.ErrorMessage.Mpeg43GPFoundWithError | GlobalsMod.LastError == GlobalsMod.ErrorMessage.Mpeg3GPFoundWithUnicodeFileError)
				{
					// For the MP4/3GP reasons the link panel and retry button are shown. Only the
					// found-with-error case captions the retry button as check again.
					MoreInfoForm moreInfoForm = MoreInfoDialog;
					moreInfoForm.pnlLinkContainer.Visible = true;
					moreInfoForm.btnRetry.Visible = true;
					if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.Mpeg43GPFoundWithError)
					{
						moreInfoForm.btnRetry.Text = Messages.CheckAgainCaption();
					}
					else
					{
						moreInfoForm.btnRetry.Text = Messages.Retry;
					}
					// Runs after the caption is set, because the width is measured from the
					// caption text.
					AdjustRetryButtonWidth();
					// Continue is offered only when the file renders with a non-negative result
					// and the decoders are present. Otherwise the dialog is forced even if the
					// user suppressed this reason.
					if (GlobalsMod.IsFileRenders(_filePath) >= 0 & (GlobalsMod.HasMpegableDecoder | GlobalsMod.HasAmrDecoder & GlobalsMod.HasMpeg4AudioDecoder & GlobalsMod.HasMpeg4VideoDecoder))
					{
						// & binds tighter than |, so the decoder test above is HasMpegableDecoder
						// | (AMR & MPEG-4 audio & MPEG-4 video). Mpeg4DecoderFailed is set by
						// CheckMpeg4File when it records Mpeg43GPFoundWithError, and it turns
						// Continue into OK.
						if (GlobalsMod.Mpeg4DecoderFailed)
						{
							moreInfoForm.btnContinue.Text = Messages.OkCaption();
							continueAllowed = false;
						}
						else
						{
							moreInfoForm.btnContinue.Text = Messages.Continue;
							continueAllowed = true;
						}
						forceDialog = false;
					}
					else
					{
						moreInfoForm.btnContinue.Text = Messages.OkCaption();
						continueAllowed = false;
						forceDialog = true;
					}
					// The check box is hidden for TELVOZO and for the "found with error" case. Its
					// height is removed from the form so no gap remains.
					if (!(GlobalsMod.TestForApp == ProductName.TELVOZO) & !(GlobalsMod.LastError == GlobalsMod.ErrorMessage.Mpeg43GPFoundWithError))
					{
						moreInfoForm.pnlCheckbox.Visible = true;
						showCheckbox = true;
					}
					else
					{
						moreInfoForm.pnlCheckbox.Visible = false;
						showCheckbox = false;
						moreInfoForm.Height -= moreInfoForm.pnlCheckbox.Height;
					}
					// The link text is a download template filled with a stored argument. Each
					// reason family passes its own argument.
					moreInfoForm.lnklblSolution.Text = string.Format(CultureInfo.InvariantCulture, Messages.DwnldAppLinkText1, new object[]
					{
						ResourceStrings.ibDlAA8CF5(7588)
					});
				}
				else if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.RealMediaFound | GlobalsMod.LastError == GlobalsMod.ErrorMessage.RealMediaFoundWithError)
				{
					// RealMedia reasons use the same render and decoder test as MP4, but
					// forceDialog stays false either way. A suppressed RealMedia reason is
					// therefore not shown.
					MoreInfoForm moreInfoForm = MoreInfoDialog;
					moreInfoForm.pnlLinkContainer.Visible = true;
					moreInfoForm.btnRetry.Visible = true;
					// & binds tighter than |: HasMpegableDecoder alone is enough, and otherwise
					// all three other decoders are needed.
					if (GlobalsMod.IsFileRenders(_filePath) >= 0 & (GlobalsMod.HasMpegableDecoder | GlobalsMod.HasAmrDecoder & GlobalsMod.HasMpeg4AudioDecoder & GlobalsMod.HasMpeg4VideoDecoder))
					{
						moreInfoForm.btnContinue.Text = Messages.Continue;
						continueAllowed = true;
						forceDialog = false;
					}
					else
					{
						moreInfoForm.btnContinue.Text = Messages.OkCaption();
						continueAllowed = false;
						forceDialog = false;
					}
					// Every product except TELVOZO gets the check box. TELVOZO loses the check box
					// and its height.
					if (GlobalsMod.TestForApp != ProductName.TELVOZO)
					{
						moreInfoForm.pnlCheckbox.Visible = true;
						showCheckbox = true;
					}
					else
					{
						moreInfoForm.pnlCheckbox.Visible = false;
						showCheckbox = false;
						moreInfoForm.Height -= moreInfoForm.pnlCheckbox.Height;
					}
					moreInfoForm.lnklblSolution.Text = string.Format(CultureInfo.InvariantCulture, Messages.DwnldAppLinkText1, new object[]
					{
						ResourceStrings.ibDlAA8CF5(7628)
					});
				}
				else if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.SonyFormatFound | GlobalsMod.LastError == GlobalsMod.ErrorMessage.SonyFormatFoundWithError)
				{
					// Sony camcorder reasons: retry is always offered, and a render result below
					// zero forces the dialog and adds the download link.
					MoreInfoForm moreInfoForm = MoreInfoDialog;
					moreInfoForm.pnlLinkContainer.Visible = true;
					moreInfoForm.btnRetry.Visible = true;
					if (GlobalsMod.IsFileRenders(_filePath) >= 0)
					{
						if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.SonyFormatFoundWithError)
						{
							moreInfoForm.btnRetry.Text = Messages.CheckAgainCaption();
							moreInfoForm.btnContinue.Text = Messages.OkCaption();
							continueAllowed = false;
						}
						else
						{
							moreInfoForm.btnRetry.Text = Messages.Retry;
							moreInfoForm.btnContinue.Text = Messages.Continue;
							continueAllowed = true;
						}
						AdjustRetryButtonWidth();
						forceDialog = false;
					}
					else
					{
						// On this branch continueAllowed always ends as false, because of the
						// assignment after the link text, whatever the inner branch set.
						moreInfoForm.btnContinue.Text = Messages.OkCaption();
						if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.SonyFormatFoundWithError)
						{
							moreInfoForm.btnRetry.Text = Messages.CheckAgainCaption();
							moreInfoForm.btnContinue.Text = Messages.OkCaption();
							continueAllowed = false;
						}
						else
						{
							moreInfoForm.btnRetry.Text = Messages.Retry;
							moreInfoForm.btnContinue.Text = Messages.OkCaption();
							continueAllowed = true;
						}
						moreInfoForm.lnklblSolution.Text = string.Format(CultureInfo.InvariantCulture, Messages.DwnldAppLinkText1, new object[]
						{
							ResourceStrings.ibDlAA8CF5(7664)
						});
						continueAllowed = false;
						AdjustRetryButtonWidth();
						forceDialog = true;
					}
					// The check box is hidden for Sony reasons on every product.
					moreInfoForm.pnlCheckbox.Visible = false;
					showCheckbox = false;
					// Removes the check-box height plus one pixel scaled by DpiScaleY, rounded.
					// Example: a height of 400, a panel of 30 and DpiScaleY of 1.25 give 400 -
					// 31.25 = 368.75, which rounds to 369.
					moreInfoForm.Height = (int)Math.Round(moreInfoForm.Height - (moreInfoForm.pnlCheckbox.Height + 1.0 * GlobalsMod.DpiScaleY));
				}
				else if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.NoAudioServiceRunning)
				{
					// Audio-service layout. It keeps the link panel only when the link holds the
					// start-service text that ShowAudioServiceError puts there.
					ConfigureAudioServiceDialog(ref forceDialog, ref showCheckbox);
				}
				else
				{
					// Every other reason, including the location, name, size and access failures,
					// uses the default layout.
					ConfigureDefaultDialog(ref forceDialog, ref showCheckbox);
				}
			}
			// 1 is returned when the dialog isn't shown or fails to show.
			int result = 1;
			GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + ResourceStrings.ibDlAA8CF5(7690) + ResourceStrings.ibDlAA8CF5(3220));
			// Non-short-circuit |: ShouldShowDialog runs, and may log, even when the layout forces
			// the dialog.
			if (ShouldShowDialog(GlobalsMod.LastError) | forceDialog)
			{
				try
				{
					ShowDialogAndGetResult(continueAllowed, ref result);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(7836), new object[]
					{
						ex.Message,
						ResourceStrings.ibDlAA8CF5(3220),
						ResourceStrings.ibDlAA8CF5(3220),
						ex.StackTrace
					}) + ResourceStrings.ibDlAA8CF5(3220));
					// A failure while showing falls back to 1.
					result = 1;
					ProjectData.ClearProjectError();
				}
				// After the dialog closes, one property of the solution link, named by a stored
				// text, is reset through the form's thread-safe setter. This method can run off
				// the UI thread, as the InvokeRequired test shows.
				MoreInfoDialog.ThreadSafeSetter.SetCtrlProperty<string>(MoreInfoDialog.lnklblSolution, ResourceStrings.ibDlAA8CF5(7976), string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(3220), new object[0]));
			}
			else if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.Mpeg2Found)
			{
				result = 3;
			}
			// The used form is disposed and replaced. Setting null unhooks its events, and the new
			// form is hooked through the property. Link and panel settings made by the checks
			// therefore apply to one dialog only.
			MoreInfoDialog.Dispose();
			MoreInfoDialog = null;
			MoreInfoDialog = new MoreInfoForm();
			return result;
		}

		/// <summary>
		/// Shows the form modally over ParentControl, through Invoke when called from another
		/// thread, and then maps DialogResult to a code. Nothing is shown once the parent is
		/// disposed or the test is aborted. The form's DialogResult is then still None, and the
		/// result is 2.
		/// </summary>
		private void ShowDialogAndGetResult(bool continueAllowed, ref int result)
		{
			if (!GlobalsMod.ParentControl.IsDisposed & !GlobalsMod.IsTestAborted)
			{
				if (GlobalsMod.ParentControl.InvokeRequired)
				{
					GlobalsMod.ParentControl.Invoke(new MethodInvoker(ShowMoreInfoForm));
				}
				else
				{
					MoreInfoDialog.ShowDialog(GlobalsMod.ParentControl);
				}
			}
			DialogResult dialogResult = MoreInfoDialog.DialogResult;
			// OK gives 3 when Continue was allowed or the button still reads Continue, ignoring
			// case. It gives 4 for the audio-service reason when the button reads ContinueText,
			// and 1 otherwise.
			if (dialogResult == DialogResult.OK)
			{
				if (continueAllowed | string.Compare(MoreInfoDialog.btnContinue.Text, Messages.Continue, true, CultureInfo.InvariantCulture) == 0)
				{
					result = 3;
				}
				else if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.NoAudioServiceRunning && string.Compare(MoreInfoDialog.btnContinue.Text, Messages.ContinueText, true, CultureInfo.InvariantCulture) == 0)
				{
					result = 4;
				}
				else
				{
					result = 1;
				}
			}
			else if (dialogResult == DialogResult.Ignore)
			{
				// Ignore counts as continue (3), except for SonyFormatFoundWithError, which gives
				// 1.
				if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.SonyFormatFoundWithError)
				{
					result = 1;
				}
				else
				{
					result = 3;
				}
			}
			else if (dialogResult != DialogResult.Retry)
			{
				// Retry, and any result not named here such as Abort, leave result as the caller
				// set it, which is 1 from ShowMoreInfo.
				if (dialogResult == DialogResult.Cancel)
				{
					result = 2;
				}
				else if (dialogResult == DialogResult.None)
				{
					result = 2;
				}
			}
		}

		/// <summary>
		/// Lays out the audio-service dialog with an OK button and no retry button, and never
		/// forces it. The link panel's height is taken off first. When the link holds the
		/// start-service text, the panel is shown again and the height added back.
		/// </summary>
		private void ConfigureAudioServiceDialog(ref bool forceDialog, ref bool showCheckbox)
		{
			MoreInfoForm moreInfoForm = MoreInfoDialog;
			moreInfoForm.btnContinue.Text = Messages.OkCaption();
			moreInfoForm.pnlLinkContainer.Visible = false;
			moreInfoForm.Height = checked(moreInfoForm.Height - moreInfoForm.pnlLinkContainer.Height);
			moreInfoForm.btnRetry.Visible = false;
			if (MoreInfoDialog.lnklblSolution.Text.Contains(Messages.StartServiceLinkText))
			{
				moreInfoForm.pnlLinkContainer.Visible = true;
				// The net change is zero. Example: a height of 300 and a panel of 40 give 300 - 40
				// = 260, then 260 + 40 = 300 again.
				moreInfoForm.Height = checked(moreInfoForm.Height + moreInfoForm.pnlLinkContainer.Height);
			}
			if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.CDDALoadRedirect | GlobalsMod.LastError == GlobalsMod.ErrorMessage.DvdVideoRedirect | GlobalsMod.LastError == GlobalsMod.ErrorMessage.UnsupportedAudioCodec | GlobalsMod.LastError == GlobalsMod.ErrorMessage.UnsupportedVideoCodec | GlobalsMod.LastError == GlobalsMod.ErrorMessage.UsbRedirect | GlobalsMod.LastError == GlobalsMod.ErrorMessage.Mpeg3GPFoundWithUnicodeFileError | GlobalsMod.LastError == GlobalsMod.ErrorMessage.ProtectedWithDRMASF)
			{
				GlobalsMod.LastError = GlobalsMod.ErrorMessage.None;
				moreInfoForm.pnlCheckbox.Visible = false;
				showCheckbox = false;
				moreInfoForm.Height = checked(moreInfoForm.Height - moreInfoForm.pnlCheckbox.Height);
			}
			else if (GlobalsMod.TestForApp != ProductName.TELVOZO)
			{
				moreInfoForm.pnlCheckbox.Visible = true;
				showCheckbox = true;
			}
			else
			{
				moreInfoForm.pnlCheckbox.Visible = false;
				showCheckbox = false;
				moreInfoForm.Height = checked(moreInfoForm.Height - moreInfoForm.pnlCheckbox.Height);
			}
			forceDialog = false;
		}

		/// <summary>
		/// Lays out the MPEG-2 dialog from a fresh IsFileRenders result and always forces it. A
		/// result of 0, or any nonzero value other than 262722, gives OK with no continue. The
		/// value 262722 switches the reason to Mpeg2PartialRendering, rewrites the note, reason and
		/// window caption, and offers Continue.
		/// </summary>
		private void ConfigureMpeg2Dialog(ref bool continueAllowed, ref bool forceDialog, ref bool showCheckbox)
		{
			MoreInfoForm moreInfoForm = MoreInfoDialog;
			moreInfoForm.pnlLinkContainer.Visible = true;
			moreInfoForm.btnRetry.Visible = true;
			int renderResult = GlobalsMod.IsFileRenders(_filePath);
			checked
			{
				if (renderResult != 0)
				{
					if (renderResult != 262722)
					{
						moreInfoForm.btnContinue.Text = Messages.OkCaption();
						continueAllowed = false;
						// Hidden here, but the TELVOZO block below shows the check box again for
						// other products.
						moreInfoForm.pnlCheckbox.Visible = false;
						showCheckbox = false;
						forceDialog = true;
					}
					else
					{
						// The partial-rendering text gets the title text from slot 0 and is split
						// into note and reason like the others.
						string[] messages = string.Format(CultureInfo.InvariantCulture, Messages.PartialRenderingMessage(), new object[]
						{
							RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0])
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.Mpeg2PartialRendering;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						((RichTextBox)MoreInfoDialog.rtbxMoreInfoNote).Text = Conversions.ToString(GlobalsMod.ErrorArguments[1]);
						// The window caption is set from slot 0, the title text the constructor
						// chose.
						MoreInfoDialog.Text = Conversions.ToString(GlobalsMod.ErrorArguments[0]);
						MoreInfoDialog.lblReasonToShow.Text = Conversions.ToString(GlobalsMod.ErrorArguments[2]);
						moreInfoForm.btnContinue.Text = Messages.Continue;
						continueAllowed = true;
						forceDialog = true;
					}
				}
				else
				{
					moreInfoForm.btnContinue.Text = Messages.OkCaption();
					continueAllowed = false;
					forceDialog = true;
				}
				if (GlobalsMod.TestForApp != ProductName.TELVOZO)
				{
					moreInfoForm.pnlCheckbox.Visible = true;
					showCheckbox = true;
				}
				else
				{
					moreInfoForm.pnlCheckbox.Visible = false;
					showCheckbox = false;
					moreInfoForm.Height -= moreInfoForm.pnlCheckbox.Height;
				}
				// The download link uses its own stored argument for MPEG-2.
				moreInfoForm.lnklblSolution.Text = string.Format(CultureInfo.InvariantCulture, Messages.DwnldAppLinkText1, new object[]
				{
					ResourceStrings.ibDlAA8CF5(7988)
				});
			}
		}

		/// <summary>
		/// Default layout: OK only, no retry, never forced. The link panel stays visible only when
		/// the link already holds Messages.DownloadDmcpLinkText, set by a check or by the first
		/// test here. Otherwise the panel is hidden and its height removed.
		/// </summary>
		private void ConfigureDefaultDialog(ref bool forceDialog, ref bool showCheckbox)
		{
			// When the product title differs from a stored title and the note contains a stored
			// text, the DMCP download link is added here.
			if (Operators.CompareString(GlobalsMod.ProductTitle, ResourceStrings.ibDlAA8CF5(8020), false) != 0 && ((RichTextBox)MoreInfoDialog.rtbxMoreInfoNote).Text.Contains(ResourceStrings.ibDlAA8CF5(8032)))
			{
				MoreInfoDialog.lnklblSolution.Text = Messages.DownloadDmcpLinkText();
			}
			MoreInfoForm moreInfoForm = MoreInfoDialog;
			moreInfoForm.btnContinue.Text = Messages.OkCaption();
			moreInfoForm.btnRetry.Visible = false;
			// The comparison ignores case. A link that a check set to any other text, such as the
			// start-service text, is hidden here.
			if (string.Compare(MoreInfoDialog.lnklblSolution.Text, Messages.DownloadDmcpLinkText(), StringComparison.OrdinalIgnoreCase) == 0)
			{
				moreInfoForm.pnlLinkContainer.Visible = true;
				moreInfoForm.lnklblSolution.Visible = true;
			}
			else
			{
				moreInfoForm.pnlLinkContainer.Visible = false;
				moreInfoForm.lnklblSolution.Visible = false;
				moreInfoForm.Height = checked(moreInfoForm.Height - moreInfoForm.pnlLinkContainer.Height);
			}
			// These reasons are reset to None like in the audio layout. The check box is hidden
			// and its height is taken off the form.
			if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.CDDALoadRedirect | GlobalsMod.LastError == GlobalsMod.ErrorMessage.DvdVideoRedirect | GlobalsMod.LastError == GlobalsMod.ErrorMessage.UnsupportedAudioCodec | GlobalsMod.LastError == GlobalsMod.ErrorMessage.UnsupportedVideoCodec | GlobalsMod.LastError == GlobalsMod.ErrorMessage.UsbRedirect | GlobalsMod.LastError == GlobalsMod.ErrorMessage.Mpeg3GPFoundWithUnicodeFileError | GlobalsMod.LastError == GlobalsMod.ErrorMessage.ProtectedWithDRMASF)
			{
				GlobalsMod.LastError = GlobalsMod.ErrorMessage.None;
				moreInfoForm.pnlCheckbox.Visible = false;
				showCheckbox = false;
				moreInfoForm.Height = checked(moreInfoForm.Height - moreInfoForm.pnlCheckbox.Height);
			}
			else if (GlobalsMod.TestForApp != ProductName.TELVOZO)
			{
				moreInfoForm.pnlCheckbox.Visible = true;
				showCheckbox = true;
			}
			else
			{
				moreInfoForm.pnlCheckbox.Visible = false;
				showCheckbox = false;
				moreInfoForm.Height = checked(moreInfoForm.Height - moreInfoForm.pnlCheckbox.Height);
			}
			forceDialog = false;
		}

		/// <summary>
		/// Invoke target that shows the form on the parent's thread. After the form closes it
		/// clears Mpeg4DecoderFailed. Any exception is dropped.
		/// </summary>
		public void ShowMoreInfoForm()
		{
			try
			{
				MoreInfoDialog.ShowDialog(GlobalsMod.ParentControl);
				GlobalsMod.Mpeg4DecoderFailed = false;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				ProjectData.ClearProjectError();
			}
		}

		/// <summary>
		/// Fails files whose duration rounds down to 0, which means values from 0 up to but not
		/// including 1, unless the extension is one of four exempt ones. It returns 0 with handled
		/// false when the duration is fine or the extension is exempt, so the caller carries on.
		/// Example: 0.4 fails, 1.0 passes, and a negative value floors to -1 and passes.
		/// </summary>
		private int CheckDurationTooShort(ref string[] messages, double duration, ref bool handled)
		{
			handled = false;
			if (Math.Floor(duration) == 0.0)
			{
				GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(8076) + duration.ToString(CultureInfo.InvariantCulture));
				// The extensions are compared ignoring case. The third exempt extension is also
				// the first of the DVD extensions in CheckFileLocation.
				if (string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(8136), StringComparison.OrdinalIgnoreCase) != 0 && string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(8148), StringComparison.OrdinalIgnoreCase) != 0 && string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(7410), StringComparison.OrdinalIgnoreCase) != 0 && string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(2734), StringComparison.OrdinalIgnoreCase) != 0)
				{
					messages = string.Format(CultureInfo.InvariantCulture, Messages.ShorterThanOneSecondMessage(), RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0])).Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidDurationLessThanOneSecond;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					handled = true;
					return 2;
				}
			}
			return 0;
		}

		/// <summary>
		/// Applies to one extension only. It asks for the OS name, starting from a stored default,
		/// and fails when the OS equals one stored name and the TV pack is missing, or when the OS
		/// matches neither of two stored names. A supported OS with the pack, or an OS that
		/// IsOsSupportedForDirectShow rejects, leaves handled false.
		/// </summary>
		private int CheckWtvSupport(ref string[] messages, ref bool handled)
		{
			handled = false;
			if (string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(2588), StringComparison.OrdinalIgnoreCase) == 0)
			{
				string osName = ResourceStrings.ibDlAA8CF5(8160);
				if (GlobalsMod.IsOsSupportedForDirectShow(ref osName))
				{
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(8168), new object[]
					{
						osName
					}));
					// Non-short-circuit &: IsTvPackInstalled runs, and logs, even when the OS name
					// doesn't match.
					if (string.Compare(osName, ResourceStrings.ibDlAA8CF5(1088), StringComparison.OrdinalIgnoreCase) == 0 & !IsTvPackInstalled())
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.WtvTvPackMissingMessage(), new object[]
						{
							osName
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.WtvOnVistaWithoutTVPack2008;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						handled = true;
						return 2;
					}
					// Names other than the two stored ones fail. The first stored name gets here
					// only when the TV pack is installed.
					if (string.Compare(osName, ResourceStrings.ibDlAA8CF5(8212), StringComparison.OrdinalIgnoreCase) != 0 & string.Compare(osName, ResourceStrings.ibDlAA8CF5(1088), StringComparison.OrdinalIgnoreCase) != 0)
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.WtvOsMessage(), new object[]
						{
							osName
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidWTVOS;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						handled = true;
						return 2;
					}
				}
			}
			return 0;
		}

		/// <summary>
		/// Fails a file with the stored extension when the caller's mask blocks TIVO. Every other
		/// file returns 0 with handled false.
		/// </summary>
		private int CheckTivoFile(ref string[] messages, ref bool handled)
		{
			handled = false;
			if (string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(8234), StringComparison.OrdinalIgnoreCase) == 0 && _unsupportedFormats != GlobalsMod.MediaFileFormats.None && (_unsupportedFormats & GlobalsMod.MediaFileFormats.TIVO) == GlobalsMod.MediaFileFormats.TIVO)
			{
				messages = Messages.FileNotSupportedMessage().Split(new char[]
				{
					'*'
				});
				GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileNotSupported;
				GlobalsMod.ErrorArguments[1] = messages[0];
				GlobalsMod.ErrorArguments[2] = messages[1];
				handled = true;
				return 2;
			}
			return 0;
		}

		/// <summary>
		/// Checks MP4-family files against the decoders that DetectMediaDecoders finds and the
		/// stream details MediaInfo reports. Every return sets handled, so the caller returns this
		/// result directly. It can record ProtectedWithDRMMP4, Mpeg43GPFoundWithError,
		/// NoAudioHardware and Mpeg43GPNotFound.
		/// </summary>
		private int CheckMpeg4File(ref string[] messages, ref bool handled)
		{
			handled = false;
			FileTestEngine.DetectMediaDecoders();
			string videoCodec = GlobalsMod.CheckVideoCodecFormatFromMediaInfo();
			string generalFormat = GlobalsMod.CheckGeneralFormatFromMediaInfo();
			// The codec and general format are lower-cased and trimmed before they are compared
			// with stored names. If the codec, any of five general formats or the extension
			// matches, the file passes without decoder checks.
			if (!(Operators.CompareString(videoCodec.ToLower(CultureInfo.InvariantCulture).Trim(), ResourceStrings.ibDlAA8CF5(8248), false) == 0) & !(Operators.CompareString(generalFormat.ToLower(CultureInfo.InvariantCulture).Trim(), ResourceStrings.ibDlAA8CF5(8258), false) == 0) & !(Operators.CompareString(generalFormat.ToLower(CultureInfo.InvariantCulture).Trim(), ResourceStrings.ibDlAA8CF5(8280), false) == 0) & !(Operators.CompareString(generalFormat.ToLower(CultureInfo.InvariantCulture).Trim(), ResourceStrings.ibDlAA8CF5(8292), false) == 0) & !(Operators.CompareString(generalFormat.ToLower(CultureInfo.InvariantCulture).Trim(), ResourceStrings.ibDlAA8CF5(8300), false) == 0) & !(Operators.CompareString(generalFormat.ToLower(CultureInfo.InvariantCulture).Trim(), ResourceStrings.ibDlAA8CF5(8312), false) == 0) & !(Operators.CompareString(Path.GetExtension(_filePath).ToLower(CultureInfo.InvariantCulture), ResourceStrings.ibDlAA8CF5(8324), false) == 0))
			{
				// & binds tighter than |: HasMpegableDecoder alone is enough, and otherwise the
				// MPEG-4 video, MPEG-4 audio and AMR decoders are all required. Without them the
				// file gets Mpeg43GPNotFound.
				if (GlobalsMod.HasMpegableDecoder | GlobalsMod.HasMpeg4VideoDecoder & GlobalsMod.HasMpeg4AudioDecoder & GlobalsMod.HasAmrDecoder)
				{
					string generalInfo = GlobalsMod.GetInfoFromMediaInfo(MediaInfoLib.StreamKind.General, ResourceStrings.ibDlAA8CF5(8336));
					string audioProtection = GlobalsMod.GetInfoFromMediaInfo(MediaInfoLib.StreamKind.Audio, ResourceStrings.ibDlAA8CF5(8356));
					string generalDetails = GlobalsMod.GetInfoFromMediaInfo(MediaInfoLib.StreamKind.General, ResourceStrings.ibDlAA8CF5(8380));
					// hasExtraInfo is set when the first general field is non-empty or the second
					// contains a stored text. It skips the decoder-failure test below.
					bool hasExtraInfo = false;
					if (!string.IsNullOrEmpty(generalDetails) && generalDetails.ToLower(CultureInfo.InvariantCulture).Contains(ResourceStrings.ibDlAA8CF5(8412)))
					{
						hasExtraInfo = true;
					}
					if (!string.IsNullOrEmpty(generalInfo))
					{
						hasExtraInfo = true;
					}
					// Any non-empty value in this audio field marks the file as DRM-protected MP4,
					// and the link panel is shown with it.
					if (!string.IsNullOrEmpty(audioProtection))
					{
						messages = Messages.ProtectedMp4Message().Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.ProtectedWithDRMMP4;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						MoreInfoDialog.pnlLinkContainer.Visible = true;
						handled = true;
						return 2;
					}
					// Unicode file names pass unless fallback probing is allowed.
					if (GlobalsMod.IsUnicodeFileName(_filePath) && !GlobalsMod.AllowFallbackProbe)
					{
						handled = true;
						return 1;
					}
					// The decoder-failure test runs only with fallback probing off, a non-matching
					// extension, not the one codec and format pair, no extra info and no decoder
					// failure. Here the codec and format are compared as MediaInfo returned them,
					// without lower-casing.
					if (!GlobalsMod.AllowFallbackProbe & !(Operators.CompareString(Path.GetExtension(_filePath).ToLower(CultureInfo.InvariantCulture), ResourceStrings.ibDlAA8CF5(8428), false) == 0) & !(Operators.CompareString(videoCodec, ResourceStrings.ibDlAA8CF5(8440), false) == 0 & Operators.CompareString(generalFormat, ResourceStrings.ibDlAA8CF5(8452), false) == 0) & !hasExtraInfo & !GlobalsMod.DecoderFailed)
					{
						string audioInfo = GlobalsMod.GetInfoFromMediaInfo(MediaInfoLib.StreamKind.Audio, ResourceStrings.ibDlAA8CF5(8464));
						string audioFormat = GlobalsMod.CheckAudioFormatNameMediaInfo();
						// Precedence groups this as (audio info contains a text & general format
						// equals a text) | (audio format equals a text & general format contains a
						// text). Either pair lets the file pass.
						if (audioInfo.ToUpperInvariant().Trim().Contains(ResourceStrings.ibDlAA8CF5(8482)) & Operators.CompareString(generalFormat, ResourceStrings.ibDlAA8CF5(8452), false) == 0 | (Operators.CompareString(audioFormat.ToUpperInvariant(), ResourceStrings.ibDlAA8CF5(8492), false) == 0 & generalFormat.Contains(ResourceStrings.ibDlAA8CF5(8502))))
						{
							handled = true;
							return 1;
						}
						// The flag makes ShowMoreInfo show OK instead of Continue for this reason.
						GlobalsMod.Mpeg4DecoderFailed = true;
						messages = string.Format(CultureInfo.InvariantCulture, Messages.Mpeg4DecoderFailedMessage(), new object[]
						{
							RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0])
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.Mpeg43GPFoundWithError;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						handled = true;
						return 2;
					}
					// Reached only when the test above was skipped. A decoder failure then reports
					// missing audio hardware with the DMCP download link.
					if (GlobalsMod.DecoderFailed)
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.NoAudioHardwareMessage(), new object[]
						{
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.NoAudioHardware;
						MoreInfoDialog.lnklblSolution.Text = Messages.DownloadDmcpLinkText();
						MoreInfoDialog.pnlLinkContainer.Visible = true;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						handled = true;
						return 2;
					}
					handled = true;
					return 1;
				}
				else
				{
					messages = string.Format(CultureInfo.InvariantCulture, Messages.Mpeg4DecoderMissingMessage(), new object[]
					{
						RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0])
					}).Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.Mpeg43GPNotFound;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					handled = true;
					return 2;
				}
			}
			else
			{
				handled = true;
				return 1;
			}
		}

		/// <summary>
		/// Handles the MPEG-2 and ASF family, and every return sets handled. Files with one stored
		/// extension go through the OS, DirectX and MPEG-1/2 decoder tests. All other files are
		/// only checked for DRM on stream 0, and only when fallback probing is off.
		/// </summary>
		private int CheckMpeg2OrAsfFile(ref string[] messages, ref bool handled)
		{
			handled = false;
			// The leading dot is stripped; a file with no extension gives an empty string.
			if (string.Compare(Path.GetExtension(_filePath).TrimStart('.'), ResourceStrings.ibDlAA8CF5(8512), StringComparison.OrdinalIgnoreCase) == 0)
			{
				string osName = string.Empty;
				// An OS that IsOsSupportedForDirectShow rejects gives InvalidDvrmsOS, with the
				// name it reported.
				if (GlobalsMod.IsOsSupportedForDirectShow(ref osName))
				{
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(8528));
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(8566), new object[]
					{
						osName.ToLower(CultureInfo.InvariantCulture)
					}) + ResourceStrings.ibDlAA8CF5(3220));
					// When IsDirectXVersionSupported says no, because the version is older or
					// unreadable, InvalidDirectX is recorded before any decoder is looked at.
					if (IsDirectXVersionSupported())
					{
						FileTestEngine.DetectMediaDecoders();
						// An MPEG-1/2 decoder makes the file pass at once.
						if (GlobalsMod.HasMpeg12Decoder)
						{
							GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(8664), new object[]
							{
								ResourceStrings.ibDlAA8CF5(3220)
							}));
							handled = true;
							return 1;
						}
						if (!string.IsNullOrEmpty(osName))
						{
							int osMatches;
							// osMatches is 1 when the lower-cased OS name contains either of two
							// stored texts.
							if (!osName.ToLower(CultureInfo.InvariantCulture).Contains(ResourceStrings.ibDlAA8CF5(8786)) && !osName.ToLower(CultureInfo.InvariantCulture).Contains(ResourceStrings.ibDlAA8CF5(8800)))
							{
								osMatches = 0;
							}
							else
							{
								osMatches = 1;
							}
							// Bitwise & of two 0/1 values is nonzero only when the OS matches and
							// fallback probing is allowed. The file then passes without a decoder.
							if ((osMatches & (GlobalsMod.AllowFallbackProbe ? 1 : 0)) != 0)
							{
								GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(8806), new object[]
								{
									osName.ToLower(CultureInfo.InvariantCulture),
									ResourceStrings.ibDlAA8CF5(6814)
								}));
								handled = true;
								return 1;
							}
							GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(8964), new object[]
							{
								osName.ToLower(CultureInfo.InvariantCulture),
								ResourceStrings.ibDlAA8CF5(6814)
							}));
						}
						// Every other case without a decoder, including an empty OS name, ends
						// with Mpeg2Found.
						messages = string.Format(CultureInfo.InvariantCulture, Messages.Mpeg2DecoderMissingMessage(), new object[0]).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.Mpeg2Found;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(9114), new object[]
						{
							ResourceStrings.ibDlAA8CF5(3220)
						}));
						handled = true;
						return 2;
					}
					messages = Messages.DirectXMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidDirectX;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					handled = true;
					return 2;
				}
				else
				{
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(9218));
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(8566), new object[]
					{
						osName.ToLower(CultureInfo.InvariantCulture)
					}) + ResourceStrings.ibDlAA8CF5(3220));
					messages = string.Format(CultureInfo.InvariantCulture, Messages.DvrmsOsMessage(), new object[]
					{
						osName
					}).Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidDvrmsOS;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					handled = true;
					return 2;
				}
			}
			else
			{
				// && skips the DRM probe when fallback probing is allowed. A probe that fails
				// returns false, and the file passes.
				if (!GlobalsMod.AllowFallbackProbe && IsDrmProtected(_filePath, 0))
				{
					messages = Messages.ProtectedAsfMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.ProtectedWithDRMASF;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					MoreInfoDialog.lnklblSolution.Text = Messages.DownloadDmcpLinkText();
					MoreInfoDialog.pnlLinkContainer.Visible = true;
					handled = true;
					return 2;
				}
				handled = true;
				return 1;
			}
		}

		/// <summary>
		/// Turns a failed ValidateMediaFile result into a message. With an error object, its
		/// Message chooses the reason through stored substrings or exact texts, tested in order.
		/// Without one, the extension chooses: WTV OS and TV-pack tests, camcorder filter tests, or
		/// a final invalid-streams message. Every return sets handled to true.
		/// </summary>
		private int HandleValidationError(Exception error, ref string[] messages, ref bool handled)
		{
			handled = false;
			if (!Information.IsNothing(error))
			{
				// The first match wins. The Contains tests match anywhere in the message, while
				// the CompareString tests need the whole message to match.
				if (error.Message.Contains(ResourceStrings.ibDlAA8CF5(9260)))
				{
					// The reason is DvrmsWithNoMpeg2, with the MPEG-2 decoder text formatted with
					// slot 0.
					messages = string.Format(CultureInfo.InvariantCulture, Messages.Mpeg2DecoderMissingMessage(), new object[]
					{
						RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0])
					}).Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.DvrmsWithNoMpeg2;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					handled = true;
					return 2;
				}
				if (Operators.CompareString(error.Message, ResourceStrings.ibDlAA8CF5(9300), false) == 0)
				{
					// Here the same template is split without formatting, so any placeholder in it
					// stays in the text as written.
					messages = Messages.Mpeg2DecoderMissingMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.Mpeg2Found;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					handled = true;
					return 2;
				}
				if (Operators.CompareString(error.Message, ResourceStrings.ibDlAA8CF5(9348), false) == 0)
				{
					messages = string.Format(CultureInfo.InvariantCulture, Messages.Mpeg4DecoderMissingMessage(), new object[]
					{
						RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0])
					}).Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.Mpeg43GPNotFound;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					handled = true;
					return 2;
				}
				// Products other than DMCP also get the DMCP download link. The note gains a
				// separator and the install-decoder hint.
				if (error.Message.Contains(ResourceStrings.ibDlAA8CF5(9400)))
				{
					if (GlobalsMod.TestForApp != ProductName.DMCP)
					{
						MoreInfoDialog.lnklblSolution.Text = Messages.DownloadDmcpLinkText();
						MoreInfoDialog.pnlLinkContainer.Visible = true;
					}
					if (GlobalsMod.IsFormatAccepted)
					{
						messages = Messages.UnsupportedFileFormatMessage().Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileNotSupported;
					}
					else
					{
						messages = Messages.DamagedFileMessage().Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileNotSupported;
					}
					GlobalsMod.ErrorArguments[1] = messages[0] + ResourceStrings.ibDlAA8CF5(9450) + Messages.InstallDecoderHint();
					GlobalsMod.ErrorArguments[2] = string.Empty + messages[1];
					handled = true;
					return 2;
				}
				if (error.Message.Contains(ResourceStrings.ibDlAA8CF5(2980)))
				{
					MoreInfoDialog.lnklblSolution.Text = Messages.DownloadDmcpLinkText();
					MoreInfoDialog.pnlLinkContainer.Visible = true;
					messages = string.Format(CultureInfo.InvariantCulture, Messages.NoAudioHardwareMessage(), new object[]
					{
						ResourceStrings.ibDlAA8CF5(3220)
					}).Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.NoAudioHardware;
					GlobalsMod.ErrorArguments[1] = string.Empty + messages[0] + ResourceStrings.ibDlAA8CF5(9450) + string.Empty;
					GlobalsMod.ErrorArguments[2] = string.Empty + messages[1];
					handled = true;
					return 2;
				}
				// The exception message carries its own '*'-separated note and reason, and
				// LastError is left as it was.
				if (error.Message.Contains(ResourceStrings.ibDlAA8CF5(9456)))
				{
					messages = error.Message.Split(new char[]
					{
						'*'
					});
				}
				else if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.VideoNotRendered)
				{
					// LastError keeps its VideoNotRendered value. The message names the format and
					// the codec when both are known, either one alone when only one is known, or
					// neither.
					string videoCodec = GlobalsMod.CheckVideoCodecInfoMediaInfo();
					string videoFormat = GlobalsMod.CheckVideoFormatNameMediaInfo();
					if (!string.IsNullOrEmpty(videoCodec) && !string.IsNullOrEmpty(videoFormat))
					{
						// When both are known they are joined by a stored pattern, format first,
						// and passed as the template's first argument.
						messages = string.Format(CultureInfo.InvariantCulture, Messages.VideoFormatNotRenderedMessage(), new object[]
						{
							string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(9462), new object[]
							{
								videoFormat,
								videoCodec
							}),
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
					}
					else if (!string.IsNullOrEmpty(videoCodec) & string.IsNullOrEmpty(videoFormat))
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.VideoFormatNotRenderedMessage(), new object[]
						{
							videoCodec,
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
					}
					else if (string.IsNullOrEmpty(videoCodec) & !string.IsNullOrEmpty(videoFormat))
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.VideoFormatNotRenderedMessage(), new object[]
						{
							videoFormat,
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
					}
					else
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.VideoNotRenderedMessage(), new object[]
						{
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
					}
					MoreInfoDialog.lnklblSolution.Text = Messages.DownloadDmcpLinkText();
					MoreInfoDialog.pnlLinkContainer.Visible = true;
				}
				else if (GlobalsMod.LastError == GlobalsMod.ErrorMessage.AudioNotRendered)
				{
					string audioCodec = GlobalsMod.CheckAudioCodecNameMediaInfo();
					string audioFormat = GlobalsMod.CheckAudioFormatNameMediaInfo();
					if (!string.IsNullOrEmpty(audioCodec) && !string.IsNullOrEmpty(audioFormat))
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.AudioFormatNotRenderedMessage(), new object[]
						{
							string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(9462), new object[]
							{
								audioFormat,
								audioCodec
							}),
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
					}
					else if (!string.IsNullOrEmpty(audioCodec) & string.IsNullOrEmpty(audioFormat))
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.AudioFormatNotRenderedMessage(), new object[]
						{
							audioCodec,
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
					}
					else if (string.IsNullOrEmpty(audioCodec) & !string.IsNullOrEmpty(audioFormat))
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.AudioFormatNotRenderedMessage(), new object[]
						{
							audioFormat,
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
					}
					else
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.AudioNotRenderedMessage(), new object[]
						{
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
					}
					MoreInfoDialog.lnklblSolution.Text = Messages.DownloadDmcpLinkText();
					MoreInfoDialog.pnlLinkContainer.Visible = true;
				}
				else if (GlobalsMod.IsFormatAccepted)
				{
					messages = Messages.UnsupportedFileFormatMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileNotSupported;
				}
				else
				{
					messages = Messages.DamagedFileMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileNotSupported;
				}
				// The slots are written once here for the substring, rendering and fallback
				// branches above.
				GlobalsMod.ErrorArguments[1] = string.Empty + messages[0];
				GlobalsMod.ErrorArguments[2] = string.Empty + messages[1];
				handled = true;
				return 2;
			}
			// With no error object, WTV files repeat the OS and TV-pack tests of CheckWtvSupport.
			// DMCP gets the specific messages, and other products get FormatNotSupported.
			if (string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(2588), StringComparison.OrdinalIgnoreCase) == 0)
			{
				string osName = ResourceStrings.ibDlAA8CF5(8160);
				if (GlobalsMod.IsOsSupportedForDirectShow(ref osName))
				{
					if (string.Compare(osName, ResourceStrings.ibDlAA8CF5(1088), StringComparison.OrdinalIgnoreCase) == 0 & !IsTvPackInstalled())
					{
						if (GlobalsMod.TestForApp == ProductName.DMCP)
						{
							messages = string.Format(CultureInfo.InvariantCulture, Messages.WtvTvPackMissingMessage(), new object[]
							{
								osName
							}).Split(new char[]
							{
								'*'
							});
							GlobalsMod.LastError = GlobalsMod.ErrorMessage.WtvOnVistaWithoutTVPack2008;
							GlobalsMod.ErrorArguments[1] = messages[0];
							GlobalsMod.ErrorArguments[2] = messages[1];
							handled = true;
							return 2;
						}
						messages = string.Format(CultureInfo.InvariantCulture, Messages.FormatNotSupported(), new object[]
						{
							ResourceStrings.ibDlAA8CF5(9482),
							RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0]),
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.FormatNotSupported;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						handled = true;
						return 2;
					}
					if (!(string.Compare(osName, ResourceStrings.ibDlAA8CF5(8212), StringComparison.OrdinalIgnoreCase) == 0) & !(string.Compare(osName, ResourceStrings.ibDlAA8CF5(1088), StringComparison.OrdinalIgnoreCase) == 0))
					{
						if (GlobalsMod.TestForApp == ProductName.DMCP)
						{
							messages = string.Format(CultureInfo.InvariantCulture, Messages.WtvOsMessage(), new object[]
							{
								osName
							}).Split(new char[]
							{
								'*'
							});
							GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidWTVOS;
							GlobalsMod.ErrorArguments[1] = messages[0];
							GlobalsMod.ErrorArguments[2] = messages[1];
						}
						else
						{
							messages = string.Format(CultureInfo.InvariantCulture, Messages.FormatNotSupported(), new object[]
							{
								ResourceStrings.ibDlAA8CF5(9482),
								RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0]),
								ResourceStrings.ibDlAA8CF5(3220)
							}).Split(new char[]
							{
								'*'
							});
							GlobalsMod.LastError = GlobalsMod.ErrorMessage.FormatNotSupported;
							GlobalsMod.ErrorArguments[1] = messages[0];
							GlobalsMod.ErrorArguments[2] = messages[1];
						}
						handled = true;
						return 2;
					}
					// The OS and the pack are fine here. Other products still get
					// FormatNotSupported, while DMCP leaves this block and reaches the
					// invalid-streams message at the end.
					if (GlobalsMod.TestForApp != ProductName.DMCP)
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.FormatNotSupported(), new object[]
						{
							ResourceStrings.ibDlAA8CF5(9482),
							RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0]),
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.FormatNotSupported;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						handled = true;
						return 2;
					}
				}
				else
				{
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(9218));
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(8566), new object[]
					{
						osName.ToUpperInvariant(),
						ResourceStrings.ibDlAA8CF5(3220)
					}));
					messages = string.Format(CultureInfo.InvariantCulture, Messages.WtvOsMessage(), new object[]
					{
						osName
					}).Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidWTVOS;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					handled = true;
					return 2;
				}
			}
			else if (string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(9516), StringComparison.OrdinalIgnoreCase) == 0 || string.Compare(Path.GetExtension(_filePath), ResourceStrings.ibDlAA8CF5(9528), StringComparison.OrdinalIgnoreCase) == 0)
			{
				// Two stored CLSIDs are used: the first is instantiated twice and the second once.
				// Any failure, or a null instance, counts as a missing filter.
				Guid firstFilterId = new Guid(ResourceStrings.ibDlAA8CF5(9540));
				Guid secondFilterId = new Guid(ResourceStrings.ibDlAA8CF5(9692));
				object firstFilter = null;
				object secondFilter = null;
				object thirdFilter = null;
				bool created = true;
				bool allCreated = false;
				try
				{
					firstFilter = RuntimeHelpers.GetObjectValue(Activator.CreateInstance(Type.GetTypeFromCLSID(firstFilterId)));
					secondFilter = RuntimeHelpers.GetObjectValue(Activator.CreateInstance(Type.GetTypeFromCLSID(secondFilterId)));
					thirdFilter = RuntimeHelpers.GetObjectValue(Activator.CreateInstance(Type.GetTypeFromCLSID(firstFilterId)));
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					created = false;
					ProjectData.ClearProjectError();
				}
				if (created)
				{
					allCreated = (!Information.IsNothing(RuntimeHelpers.GetObjectValue(firstFilter)) & !Information.IsNothing(RuntimeHelpers.GetObjectValue(secondFilter)) & !Information.IsNothing(RuntimeHelpers.GetObjectValue(thirdFilter)));
				}
				// With all filters present the reason is SonyFormatFoundWithError, for which
				// ShowMoreInfo offers check again and Ignore returns 1. Otherwise SonyFormatFound
				// reports the missing decoder.
				if (created & allCreated)
				{
					messages = Messages.CamcorderNotPlayableMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.SonyFormatFoundWithError;
				}
				else
				{
					messages = Messages.CamcorderDecoderMissingMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.SonyFormatFound;
				}
				GlobalsMod.ErrorArguments[1] = messages[0];
				GlobalsMod.ErrorArguments[2] = string.Empty + messages[1];
				handled = true;
				return 2;
			}
			// Any other extension, and DMCP WTV files that passed the tests above, get
			// InvalidAudioVideoStreams.
			messages = Messages.InvalidStreamsMessage().Split(new char[]
			{
				'*'
			});
			GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidAudioVideoStreams;
			GlobalsMod.ErrorArguments[1] = messages[0];
			GlobalsMod.ErrorArguments[2] = string.Empty + messages[1];
			handled = true;
			return 2;
		}

		/// <summary>
		/// Only DMC rejects this format, with a stored format name in the message. Every product
		/// returns with handled set.
		/// </summary>
		private int RejectUnsupportedDmcFormat(ref string[] messages, ref bool handled)
		{
			handled = false;
			if (GlobalsMod.TestForApp == ProductName.DMC)
			{
				messages = string.Format(CultureInfo.InvariantCulture, Messages.FormatNotSupported(), new object[]
				{
					ResourceStrings.ibDlAA8CF5(9768),
					RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0]),
					ResourceStrings.ibDlAA8CF5(3220)
				}).Split(new char[]
				{
					'*'
				});
				GlobalsMod.LastError = GlobalsMod.ErrorMessage.FormatNotSupported;
				GlobalsMod.ErrorArguments[1] = messages[0];
				GlobalsMod.ErrorArguments[2] = messages[1];
				handled = true;
				return 2;
			}
			handled = true;
			return 1;
		}

		/// <summary>
		/// Same as RejectUnsupportedDmcFormat, with a different stored format name.
		/// </summary>
		private int RejectUnsupportedDmcFormat2(ref string[] messages, ref bool handled)
		{
			handled = false;
			if (GlobalsMod.TestForApp == ProductName.DMC)
			{
				messages = string.Format(CultureInfo.InvariantCulture, Messages.FormatNotSupported(), new object[]
				{
					ResourceStrings.ibDlAA8CF5(9780),
					RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0]),
					ResourceStrings.ibDlAA8CF5(3220)
				}).Split(new char[]
				{
					'*'
				});
				GlobalsMod.LastError = GlobalsMod.ErrorMessage.FormatNotSupported;
				GlobalsMod.ErrorArguments[1] = messages[0];
				GlobalsMod.ErrorArguments[2] = messages[1];
				handled = true;
				return 2;
			}
			handled = true;
			return 1;
		}

		/// <summary>
		/// Passes when an MPEG-1/2 decoder is present; otherwise reports Mpeg2Found.
		/// </summary>
		private int CheckMpeg2Decoder(ref string[] messages, ref bool handled)
		{
			// HasMpeg12Decoder is read right after DetectMediaDecoders, in the same order the
			// other decoder checks use.
			handled = false;
			FileTestEngine.DetectMediaDecoders();
			if (GlobalsMod.HasMpeg12Decoder)
			{
				handled = true;
				return 1;
			}
			messages = string.Format(CultureInfo.InvariantCulture, Messages.Mpeg2DecoderMissingMessage(), new object[]
			{
				RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0])
			}).Split(new char[]
			{
				'*'
			});
			GlobalsMod.LastError = GlobalsMod.ErrorMessage.Mpeg2Found;
			GlobalsMod.ErrorArguments[1] = messages[0];
			GlobalsMod.ErrorArguments[2] = messages[1];
			handled = true;
			return 2;
		}

		/// <summary>
		/// Runs the format analysis: validation, duration, and then a dispatch on the detected
		/// format name to the per-format checks. A helper that has an answer sets handled, and
		/// otherwise its branch returns 1. Failures return 2 with LastError and the slots set,
		/// except the not-accepted case, which returns 2 without writing them here.
		/// </summary>
		public int AnalyzeMediaFile()
		{
			bool handled = false;
			Exception validationError = null;
			string[] messages = null;
			int checkResult;
			try
			{
				GlobalsMod.WriteIntoLog(string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(9792), new object[]
				{
					ResourceStrings.ibDlAA8CF5(3220)
				}));
				// ValidateMediaFile receives the caller's mask and can hand back an error object
				// for HandleValidationError.
				if (GlobalsMod.ValidateMediaFile(_filePath, ref validationError, _unsupportedFormats))
				{
					GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(9910));
					string format = string.Empty;
					double duration = 0.0;
					// TryGetDuration fills both the duration and the format name. If it fails, the
					// file gets InvalidDuration below.
					if (GlobalsMod.TryGetDuration(ref duration, _filePath, ref format))
					{
						// The short-duration test runs before any format dispatch.
						checkResult = CheckDurationTooShort(ref messages, duration, ref handled);
						if (handled)
						{
							return checkResult;
						}
						GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(9952));
						GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(10000), new object[]
						{
							_filePath,
							format
						}));
						// When no format is reported, the extension without its dot is used; an
						// extensionless file gives an empty format.
						if (string.IsNullOrEmpty(format))
						{
							FileInfo fileInfo = new FileInfo(_filePath);
							format = fileInfo.Extension.TrimStart('.');
						}
						// The WTV and TiVo tests look only at the extension, so they run whatever
						// format was reported.
						checkResult = CheckWtvSupport(ref messages, ref handled);
						if (handled)
						{
							return checkResult;
						}
						checkResult = CheckTivoFile(ref messages, ref handled);
						if (handled)
						{
							return checkResult;
						}
						// The comparisons that follow are case-sensitive binary compares, so after
						// this line they match only lower-case stored names. Example: a file with
						// no reported format and the extension .MP4 ends up with the format mp4.
						format = format.ToLower(CultureInfo.InvariantCulture).Trim();
						// Twelve names route to CheckMpegFile, which sets handled on every return.
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10056), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10066), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10078), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10098), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10118), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10138), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10156), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10176), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10196), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10214), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10232), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10244), false) == 0)
						{
							checkResult = CheckMpegFile(format, ref messages, ref handled);
							if (handled)
							{
								return checkResult;
							}
							return 1;
						}
						// Sixteen names route to CheckMpeg4File.
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10268), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(8502), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10280), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10290), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10300), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10310), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(8452), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10330), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10342), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10354), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10366), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10378), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10390), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10402), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10414), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10426), false) == 0)
						{
							checkResult = CheckMpeg4File(ref messages, ref handled);
							if (handled)
							{
								return checkResult;
							}
							return 1;
						}
						// Two names route to CheckRealMediaFile. When fallback probing is allowed
						// it returns 0 with handled false, and the file passes here.
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10442), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10462), false) == 0)
						{
							checkResult = CheckRealMediaFile(format, ref messages, ref handled);
							if (handled)
							{
								return checkResult;
							}
							return 1;
						}
						// This name always fails as an unknown MPEG.
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10484), false) == 0)
						{
							messages = Messages.UnknownMpegMessage().Split(new char[]
							{
								'*'
							});
							GlobalsMod.LastError = GlobalsMod.ErrorMessage.UnknownMpeg;
							GlobalsMod.ErrorArguments[1] = messages[0];
							GlobalsMod.ErrorArguments[2] = messages[1];
							return 2;
						}
						// This name always passes.
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10512), false) == 0)
						{
							return 1;
						}
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10526), false) == 0)
						{
							checkResult = CheckMpeg2Decoder(ref messages, ref handled);
							if (handled)
							{
								return checkResult;
							}
							return 1;
						}
						// Six names route to CheckMpeg2OrAsfFile, including the one it treats as
						// the OS- and DirectX-dependent extension.
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10540), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(8512), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10548), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10558), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10568), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10578), false) == 0)
						{
							checkResult = CheckMpeg2OrAsfFile(ref messages, ref handled);
							if (handled)
							{
								return checkResult;
							}
							return 1;
						}
						// These two names, and the two in the next test, pass without further
						// checks.
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10608), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10630), false) == 0)
						{
							return 1;
						}
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(8280), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10640), false) == 0)
						{
							return 1;
						}
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10650), false) == 0)
						{
							checkResult = RejectUnsupportedDmcFormat(ref messages, ref handled);
							if (handled)
							{
								return checkResult;
							}
							return 1;
						}
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10662), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10674), false) == 0)
						{
							checkResult = RejectUnsupportedDmcFormat2(ref messages, ref handled);
							if (handled)
							{
								return checkResult;
							}
							return 1;
						}
						// QuickTime names, the same stored names that make CheckMpeg4File pass
						// without decoder checks, are subject only to the caller's mask.
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(8258), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(8292), false) == 0)
						{
							if (!IsFormatAllowed(GlobalsMod.MediaFileFormats.QuickTime, ResourceStrings.ibDlAA8CF5(10684)))
							{
								GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(10706), new object[0]));
								return 2;
							}
							return 1;
						}
						// FLV names get the same mask test with their own format bit.
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10842), false) == 0 || Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(10868), false) == 0)
						{
							if (!IsFormatAllowed(GlobalsMod.MediaFileFormats.FLV, ResourceStrings.ibDlAA8CF5(10878)))
							{
								GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(10904), new object[0]));
								return 2;
							}
							return 1;
						}
						// AVI gets the same mask test with its own format bit.
						if (Operators.CompareString(format, ResourceStrings.ibDlAA8CF5(11044), false) == 0)
						{
							if (!IsFormatAllowed(GlobalsMod.MediaFileFormats.AVI, ResourceStrings.ibDlAA8CF5(11054)))
							{
								GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(11064), new object[0]));
								return 2;
							}
							return 1;
						}
						// Any other format name passes.
						return 1;
					}
					// No duration could be read, so the file fails with InvalidDuration.
					messages = Messages.DurationUnreadableMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.InvalidDuration;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					return 2;
				}
				// A format that isn't accepted returns 2 at once, without writing LastError or the
				// slots here.
				if (!GlobalsMod.IsFormatAccepted)
				{
					return 2;
				}
				// HandleValidationError sets handled on every path, so this return is always
				// taken.
				checkResult = HandleValidationError(validationError, ref messages, ref handled);
				if (handled)
				{
					return checkResult;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(11188), new object[]
				{
					ex.Message,
					ResourceStrings.ibDlAA8CF5(3220),
					ResourceStrings.ibDlAA8CF5(3220),
					ex.StackTrace
				}) + ResourceStrings.ibDlAA8CF5(3220));
				// Any exception in the analysis ends as FileNotSupported, with the unsupported
				// text when the format was accepted and the damaged-file text otherwise.
				if (GlobalsMod.IsFormatAccepted)
				{
					messages = Messages.UnsupportedFileFormatMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileNotSupported;
				}
				else
				{
					messages = Messages.DamagedFileMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.FileNotSupported;
				}
				GlobalsMod.ErrorArguments[1] = messages[0];
				GlobalsMod.ErrorArguments[2] = string.Empty + messages[1];
				ProjectData.ClearProjectError();
				return 2;
			}
			return 1;
		}

		/// <summary>
		/// RealMedia check, skipped completely when fallback probing is allowed (it returns 0 with
		/// handled false). The video codec and one audio field choose a display name and decide
		/// whether the file counts as RealMedia, and DMC rejects one format name. Filter creation
		/// then decides between passing, RealMediaFoundWithError and RealMediaFound.
		/// </summary>
		private static int CheckRealMediaFile(string format, ref string[] messages, ref bool handled)
		{
			handled = false;
			if (!GlobalsMod.AllowFallbackProbe)
			{
				string videoCodec = GlobalsMod.CheckVideoCodecFormatFromMediaInfo();
				string audioInfo = GlobalsMod.GetInfoFromMediaInfo(MediaInfoLib.StreamKind.Audio, ResourceStrings.ibDlAA8CF5(8464));
				bool isRealMedia = false;
				// Each codec test also needs the audio field to equal one stored text. The first
				// matching branch replaces videoCodec with a display name for the message.
				if (videoCodec.ToLower(CultureInfo.InvariantCulture).Contains(ResourceStrings.ibDlAA8CF5(11330)) & Operators.CompareString(audioInfo, ResourceStrings.ibDlAA8CF5(11342), false) == 0)
				{
					videoCodec = ResourceStrings.ibDlAA8CF5(11354);
					isRealMedia = true;
				}
				else if (videoCodec.ToLower(CultureInfo.InvariantCulture).Contains(ResourceStrings.ibDlAA8CF5(11392)) & Operators.CompareString(audioInfo, ResourceStrings.ibDlAA8CF5(11342), false) == 0)
				{
					videoCodec = ResourceStrings.ibDlAA8CF5(11404);
					isRealMedia = true;
				}
				else if (videoCodec.ToLower(CultureInfo.InvariantCulture).Contains(ResourceStrings.ibDlAA8CF5(11442)) & Operators.CompareString(audioInfo, ResourceStrings.ibDlAA8CF5(11342), false) == 0)
				{
					videoCodec = ResourceStrings.ibDlAA8CF5(11454);
					isRealMedia = true;
				}
				else if (videoCodec.ToLower(CultureInfo.InvariantCulture).Contains(ResourceStrings.ibDlAA8CF5(11492)) & Operators.CompareString(audioInfo, ResourceStrings.ibDlAA8CF5(11342), false) == 0)
				{
					// For DMC with this format name, the file is rejected before any filter test.
					if (GlobalsMod.TestForApp == ProductName.DMC && Operators.CompareString(format.ToLower(CultureInfo.InvariantCulture), ResourceStrings.ibDlAA8CF5(10462), false) == 0)
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.FormatNotSupported(), new object[]
						{
							ResourceStrings.ibDlAA8CF5(11504),
							RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0]),
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.FormatNotSupported;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						handled = true;
						return 2;
					}
					// The display name now comes from another audio field: two stored substrings
					// pick two names, and anything else gets a third.
					videoCodec = GlobalsMod.GetInfoFromMediaInfo(MediaInfoLib.StreamKind.Audio, ResourceStrings.ibDlAA8CF5(11540));
					if (videoCodec.Contains(ResourceStrings.ibDlAA8CF5(11564)))
					{
						videoCodec = ResourceStrings.ibDlAA8CF5(11578);
					}
					else if (videoCodec.Contains(ResourceStrings.ibDlAA8CF5(11620)))
					{
						videoCodec = ResourceStrings.ibDlAA8CF5(11646);
					}
					else
					{
						videoCodec = ResourceStrings.ibDlAA8CF5(11684);
					}
					isRealMedia = true;
				}
				else if (videoCodec.ToLower(CultureInfo.InvariantCulture).Contains(ResourceStrings.ibDlAA8CF5(11492)))
				{
					// The same codec without the audio match: only the DMC rejection applies.
					// Otherwise isRealMedia stays false and the file passes.
					if (GlobalsMod.TestForApp == ProductName.DMC && Operators.CompareString(format.ToLower(CultureInfo.InvariantCulture), ResourceStrings.ibDlAA8CF5(10462), false) == 0)
					{
						messages = string.Format(CultureInfo.InvariantCulture, Messages.FormatNotSupported(), new object[]
						{
							ResourceStrings.ibDlAA8CF5(11504),
							RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0]),
							ResourceStrings.ibDlAA8CF5(3220)
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.FormatNotSupported;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
						handled = true;
						return 2;
					}
				}
				else
				{
					isRealMedia = false;
				}
				if (isRealMedia)
				{
					bool decoderMissing = true;
					try
					{
						object decoder = null;
						Guid decoderId = new Guid(ResourceStrings.ibDlAA8CF5(11722));
						Guid splitterId = new Guid(ResourceStrings.ibDlAA8CF5(11798));
						Guid rendererId = new Guid(ResourceStrings.ibDlAA8CF5(11874));
						try
						{
							decoder = RuntimeHelpers.GetObjectValue(Activator.CreateInstance(Type.GetTypeFromCLSID(decoderId)));
							Activator.CreateInstance(Type.GetTypeFromCLSID(splitterId));
							Activator.CreateInstance(Type.GetTypeFromCLSID(rendererId));
							// decoderMissing is false only when all three creations succeeded and
							// the decoder instance isn't null. A throw from any of them sets it to
							// true.
							decoderMissing = !(!Information.IsNothing(RuntimeHelpers.GetObjectValue(decoder)) & !Information.IsNothing(splitterId) & !Information.IsNothing(rendererId));
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							decoderMissing = true;
							ProjectData.ClearProjectError();
						}
					}
					catch (Exception ex)
					{
						ProjectData.SetProjectError(ex);
						decoderMissing = true;
						ProjectData.ClearProjectError();
					}
					// Fallback probing is off here, so the test reads: decoders missing, or the
					// format isn't one stored name. Example: with the decoders present and that
					// name, the code skips to the pass at the end.
					if (decoderMissing | (!decoderMissing & !GlobalsMod.AllowFallbackProbe & !(Operators.CompareString(format.ToLower(CultureInfo.InvariantCulture).Trim(), ResourceStrings.ibDlAA8CF5(10442), false) == 0)))
					{
						// Every branch that set isRealMedia required the audio field to equal this
						// text, so the outcome here depends on videoCodec. Only the first name
						// taken from the second audio field goes on to a failure.
						if (Operators.CompareString(audioInfo, ResourceStrings.ibDlAA8CF5(11342), false) == 0 & Operators.CompareString(videoCodec, ResourceStrings.ibDlAA8CF5(11578), false) != 0)
						{
							handled = true;
							return 1;
						}
						if (!decoderMissing & !GlobalsMod.AllowFallbackProbe)
						{
							messages = string.Format(CultureInfo.InvariantCulture, Messages.RealMediaDecoderFailedMessage(), new object[]
							{
								RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0])
							}).Split(new char[]
							{
								'*'
							});
							GlobalsMod.LastError = GlobalsMod.ErrorMessage.RealMediaFoundWithError;
							GlobalsMod.ErrorArguments[1] = messages[0];
							GlobalsMod.ErrorArguments[2] = messages[1];
						}
						else
						{
							// string.Format runs twice: the codec goes into {0} first, and the
							// result is then formatted with slot 0. A title placeholder survives
							// the first pass only if the template writes it as {{0}}.
							string messageFormat = string.Format(CultureInfo.InvariantCulture, Messages.RealMediaDecoderMissingMessage(), new object[]
							{
								videoCodec
							});
							messages = string.Format(CultureInfo.InvariantCulture, messageFormat, new object[]
							{
								RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0])
							}).Split(new char[]
							{
								'*'
							});
							GlobalsMod.LastError = GlobalsMod.ErrorMessage.RealMediaFound;
							GlobalsMod.ErrorArguments[1] = messages[0];
							GlobalsMod.ErrorArguments[2] = messages[1];
						}
						handled = true;
						return 2;
					}
					handled = true;
					return 1;
				}
				else
				{
					handled = true;
					return 1;
				}
			}
			return 0;
		}

		/// <summary>
		/// MPEG family check. Files that can't be rendered and aren't one of several named formats
		/// pass. So do files whose codec or format equals one stored name, and any file while a
		/// decoder failure is flagged. Otherwise a missing MPEG-1/2 decoder gives Mpeg2Found unless
		/// fallback probing is allowed on a supported OS. A present decoder can still be blocked by
		/// the caller's MPEG2 mask bit.
		/// </summary>
		private int CheckMpegFile(string format, ref string[] messages, ref bool handled)
		{
			handled = false;
			if (GlobalsMod.CanRenderFile(_filePath) | string.Compare(format, ResourceStrings.ibDlAA8CF5(10098), true, CultureInfo.InvariantCulture) == 0 | string.Compare(format, ResourceStrings.ibDlAA8CF5(10156), true, CultureInfo.InvariantCulture) == 0 | string.Compare(format, ResourceStrings.ibDlAA8CF5(10214), true, CultureInfo.InvariantCulture) == 0 | string.Compare(format, ResourceStrings.ibDlAA8CF5(10196), true, CultureInfo.InvariantCulture) == 0 | string.Compare(format, ResourceStrings.ibDlAA8CF5(10098), true, CultureInfo.InvariantCulture) == 0 | string.Compare(format, ResourceStrings.ibDlAA8CF5(10138), true, CultureInfo.InvariantCulture) == 0)
			{
				FileTestEngine.DetectMediaDecoders();
				string videoCodec = GlobalsMod.CheckVideoCodecFormatFromMediaInfo();
				// The equality tests are negated as a group, so either match, or DecoderFailed,
				// sends the file to the pass branch below.
				if (!(Operators.CompareString(videoCodec.ToLowerInvariant(), ResourceStrings.ibDlAA8CF5(11950), false) == 0 | Operators.CompareString(format.ToLowerInvariant(), ResourceStrings.ibDlAA8CF5(10078), false) == 0) & !GlobalsMod.DecoderFailed)
				{
					if (!GlobalsMod.HasMpeg12Decoder)
					{
						string osName = string.Empty;
						// & is evaluated before &&, so IsOsSupportedForDirectShow always runs and
						// fills osName, which both log lines use.
						if (GlobalsMod.IsOsSupportedForDirectShow(ref osName) & GlobalsMod.AllowFallbackProbe && !string.IsNullOrEmpty(osName))
						{
							GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(11968), new object[]
							{
								osName.ToLower(CultureInfo.InvariantCulture),
								ResourceStrings.ibDlAA8CF5(6814)
							}));
							handled = true;
							return 1;
						}
						GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(11968), new object[]
						{
							osName.ToLower(CultureInfo.InvariantCulture),
							ResourceStrings.ibDlAA8CF5(6814)
						}));
						messages = string.Format(CultureInfo.InvariantCulture, Messages.Mpeg2DecoderMissingMessage(), new object[]
						{
							RuntimeHelpers.GetObjectValue(GlobalsMod.ErrorArguments[0])
						}).Split(new char[]
						{
							'*'
						});
						GlobalsMod.LastError = GlobalsMod.ErrorMessage.Mpeg2Found;
						GlobalsMod.ErrorArguments[1] = messages[0];
						GlobalsMod.ErrorArguments[2] = messages[1];
					}
					else
					{
						if (GlobalsMod.DecoderFailed)
						{
							messages = string.Format(CultureInfo.InvariantCulture, Messages.NoAudioHardwareMessage(), new object[]
							{
								ResourceStrings.ibDlAA8CF5(3220)
							}).Split(new char[]
							{
								'*'
							});
							GlobalsMod.LastError = GlobalsMod.ErrorMessage.NoAudioHardware;
							MoreInfoDialog.lnklblSolution.Text = Messages.DownloadDmcpLinkText();
							MoreInfoDialog.pnlLinkContainer.Visible = true;
							GlobalsMod.ErrorArguments[1] = messages[0];
							GlobalsMod.ErrorArguments[2] = messages[1];
							handled = true;
							return 2;
						}
						// A stored format substring together with a stored codec substring marks
						// MPEG-2 content. IsFormatAllowed then applies the MPEG2 mask bit and
						// records FormatNotSupported when the format is blocked.
						if (format.ToLower(CultureInfo.InvariantCulture).Contains(ResourceStrings.ibDlAA8CF5(10214)) && videoCodec.ToLower(CultureInfo.InvariantCulture).Contains(ResourceStrings.ibDlAA8CF5(10138)) && !IsFormatAllowed(GlobalsMod.MediaFileFormats.MPEG2, ResourceStrings.ibDlAA8CF5(12046)))
						{
							GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(3220) + string.Format(CultureInfo.InvariantCulture, ResourceStrings.ibDlAA8CF5(12062), new object[0]));
							handled = true;
							return 2;
						}
						handled = true;
						return 1;
					}
				}
				else
				{
					handled = true;
					return 1;
				}
			}
			else
			{
				handled = true;
				return 1;
			}
			// The missing-decoder branch falls through to here with Mpeg2Found recorded.
			handled = true;
			return 2;
		}

		/// <summary>
		/// Fills the record for the file and publishes it as GlobalsMod.CurrentItem. In data mode
		/// only file-system details are read, and CurrentItem keeps its cleared value on success.
		/// In media mode ProbeMediaFile fills MediaInfo and the message parts.
		/// </summary>
		public int LoadMediaInfo()
		{
			string[] messages = null;
			// Cleared first, so a failure never leaves the previous file's record in CurrentItem.
			GlobalsMod.CurrentItem = default(GlobalsMod.MediaInfoRecord);
			if (GlobalsMod.MediaMode == MediaTestMode.Data)
			{
				int result;
				try
				{
					FileInfo fileInfo = new FileInfo(_filePath);
					// fID is always 0 here. FileInfo.Length throws FileNotFoundException for a
					// missing file, and that exception goes to the outer catch.
					DataInfo.fID = 0;
					DataInfo.fName = fileInfo.Name;
					DataInfo.fPath = fileInfo.FullName;
					DataInfo.fSize = fileInfo.Length;
					DataInfo.fModifiedDate = fileInfo.LastWriteTime;
					DataInfo.fCreatedDate = fileInfo.CreationTime;
					DataInfo.fAccessedDate = fileInfo.LastAccessTime;
					// Icon extraction is skipped for DAP, and its failures are dropped for the
					// other products, so a missing icon never fails the file.
					if (GlobalsMod.TestForApp != ProductName.DAP)
					{
						try
						{
							GlobalsMod.ExtractIcon(_filePath, ref DataInfo.fShellIcon, ref DataInfo.fFileType);
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							ProjectData.ClearProjectError();
						}
					}
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					messages = Messages.DetailsUnreadableMessage().Split(new char[]
					{
						'*'
					});
					GlobalsMod.LastError = GlobalsMod.ErrorMessage.UnknownFileFormat;
					GlobalsMod.ErrorArguments[1] = messages[0];
					GlobalsMod.ErrorArguments[2] = messages[1];
					// On failure CurrentItem gets MediaInfo, which data mode never fills.
					GlobalsMod.CurrentItem = MediaInfo;
					result = 2;
					ProjectData.ClearProjectError();
					return result;
				}
				return 1;
			}
			// On failure, parts 0 and 1 of the messages from ProbeMediaFile are read. Part 1 is
			// logged, both parts become the dialog slots, and LastError is left as ProbeMediaFile
			// set it.
			if (!GlobalsMod.ProbeMediaFile(_filePath, ref MediaInfo, ref messages))
			{
				GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(12192) + messages[1]);
				GlobalsMod.ErrorArguments[1] = messages[0];
				GlobalsMod.ErrorArguments[2] = messages[1];
				GlobalsMod.CurrentItem = MediaInfo;
				return 2;
			}
			GlobalsMod.WriteIntoLog(ResourceStrings.ibDlAA8CF5(12258));
			GlobalsMod.CurrentItem = MediaInfo;
			return 1;
		}
	}
}
