/*
 * Parses the text from GetRotation into a rounded integer angle stored on the record, defaulting
 * to zero for empty text.
 */
using System;
using System.Collections.Concurrent;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using WindowsMediaLib;


namespace TestEngine
{
	public sealed partial class GlobalsMod
	{
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void ReadRotationAngle(ref MediaInfoRecord record)
		{
			int angle = 0;
			string rotation = GetRotation();
			if (Operators.CompareString(rotation, string.Empty, false) != 0)
			{
				// Only parse values that could fit in an Int32
				if (int.MaxValue.ToString(CultureInfo.InvariantCulture).Length >= rotation.Length)
				{
					// Rounding is to even, so "90.5" gives 90; "9999999999" passes the
					// ten-character check but overflows the checked cast and throws.
					angle = checked((int)Math.Round(double.Parse(rotation, CultureInfo.InvariantCulture)));
				}
			}
			record.RotationAngle = angle;
		}
	}
}
