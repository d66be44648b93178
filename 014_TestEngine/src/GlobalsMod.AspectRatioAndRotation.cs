/*
 * Reads the display aspect ratio and the rotation of the first video stream through the shared
 * MediaInfoHandle. Each method tries a primary parameter first and falls back to a string
 * parameter when that comes back empty. Only the aspect-ratio fallback is then normalized against
 * a fixed table of resource strings, so that several spellings collapse to one form.
 */
using System;
using Microsoft.VisualBasic;
using System.Security;
using ErrorReporter;

namespace TestEngine
{
	public sealed partial class GlobalsMod
	{

        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		static private string GetAspectRatio()
		{

			// Stream index 0 means only the first video stream is consulted, and any other video
			// streams are ignored.
			string result = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Video, 0, TestEngine.MediaInfoLib.Parameters.Dar, TestEngine.MediaInfoLib.InfoKind.Text, TestEngine.MediaInfoLib.InfoKind.Name);
			// Strings.Len yields 0 for both null and empty, so either case falls through to the
			// string parameter.
			if (Strings.Len(result) == 0)
			{
				result = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Video, 0, TestEngine.MediaInfoLib.Parameters.DarString, TestEngine.MediaInfoLib.InfoKind.Text, TestEngine.MediaInfoLib.InfoKind.Name);
				// Each branch compares ordinally and case-insensitively and swaps the raw value
				// for a canonical resource string. The first matching branch wins, and an
				// unmatched value is returned unchanged.
				if (string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22314), StringComparison.OrdinalIgnoreCase) == 0)
				{
					result = StringResources.ResourceStrings.ibDlAA8CF5(22326);
				}
				else if (string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22338), StringComparison.OrdinalIgnoreCase) == 0)
				{
					result = StringResources.ResourceStrings.ibDlAA8CF5(22348);
				}
				else if (string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22360), StringComparison.OrdinalIgnoreCase) == 0)
				{
					result = StringResources.ResourceStrings.ibDlAA8CF5(22370);
				}
				else if (string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22382), StringComparison.OrdinalIgnoreCase) == 0 | string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22398), StringComparison.OrdinalIgnoreCase) == 0)
				{
					// In the paired branches either of two spellings maps to the second one, so a
					// value already in canonical form stays as it is.
					result = StringResources.ResourceStrings.ibDlAA8CF5(22398);
				}
				else if (string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22410), StringComparison.OrdinalIgnoreCase) == 0 | string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22426), StringComparison.OrdinalIgnoreCase) == 0)
				{
					result = StringResources.ResourceStrings.ibDlAA8CF5(22426);
				}
				else if (string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22438), StringComparison.OrdinalIgnoreCase) == 0 | string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22454), StringComparison.OrdinalIgnoreCase) == 0)
				{
					result = StringResources.ResourceStrings.ibDlAA8CF5(22454);
				}
				else if (string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22466), StringComparison.OrdinalIgnoreCase) == 0 | string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22482), StringComparison.OrdinalIgnoreCase) == 0)
				{
					result = StringResources.ResourceStrings.ibDlAA8CF5(22482);
				}
				else if (string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22494), StringComparison.OrdinalIgnoreCase) == 0 | string.Compare(result, StringResources.ResourceStrings.ibDlAA8CF5(22510), StringComparison.OrdinalIgnoreCase) == 0)
				{
					result = StringResources.ResourceStrings.ibDlAA8CF5(22510);
				}
			}
			// A non-empty primary value skips normalization entirely, and if the fallback is also
			// empty the result is empty.
			return result;
		}

		[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
		static private string GetRotation()
		{

			string result = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Video, 0, TestEngine.MediaInfoLib.Parameters.Rotation, TestEngine.MediaInfoLib.InfoKind.Text, TestEngine.MediaInfoLib.InfoKind.Name);
			// Same null-or-empty test as in GetAspectRatio, but here the fallback rotation string
			// is returned as read, with no normalization.
			if (Strings.Len(result) == 0)
			{
				result = MediaInfoHandle.Get(TestEngine.MediaInfoLib.StreamKind.Video, 0, TestEngine.MediaInfoLib.Parameters.RotationString, TestEngine.MediaInfoLib.InfoKind.Text, TestEngine.MediaInfoLib.InfoKind.Name);
			}
			return result;
		}

	}
}
