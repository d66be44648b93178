/*
 * Represents a bitmap info header as a value type whose eleven numeric fields are laid out in
 * declaration order, so it can be marshalled to and from native memory. Equality compares every
 * field, and the hash code combines them all.
 */
using System;
using System.Runtime.InteropServices;


namespace TestEngine
{
	/// <summary>
	/// Pack = 1 adds no padding after the two short fields, so the nine int and two short fields
	/// take 9*4 + 2*2 = 40 bytes.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1)]
	public struct BitmapInfoHeader
	{
		public int Size {   
			get;
			set;
		}
		public int Width {   
			get;
			set;
		}
		public int Height {   
			get;
			set;
		}
		public short Planes {   
			get;
			set;
		}
		public short BitCount {   
			get;
			set;
		}
		public int Compression {   
			get;
			set;
		}
		public int SizeImage {   
			get;
			set;
		}
		public int XPelsPerMeter {   
			get;
			set;
		}
		public int YPelsPerMeter {   
			get;
			set;
		}
		public int ClrUsed {   
			get;
			set;
		}
		public int ClrImportant {   
			get;
			set;
		}
		#region Comparison Operators

		/// <summary>
		/// True only when all eleven fields match, field by field.
		/// </summary>
		public static bool operator == (BitmapInfoHeader left, BitmapInfoHeader right)
		{
			if(left.Size == right.Size && left.Width == right.Width && left.Height == right.Height && left.Planes == right.Planes && left.BitCount == right.BitCount && left.Compression == right.Compression && left.SizeImage == right.SizeImage && left.XPelsPerMeter == right.XPelsPerMeter && left.YPelsPerMeter == right.YPelsPerMeter && left.ClrUsed == right.ClrUsed && left.ClrImportant == right.ClrImportant)
			{return true;} else {return false;}
		}
		
		/// <summary>
		/// The exact negation of ==, true as soon as any one field differs.
		/// </summary>
		public static bool operator != (BitmapInfoHeader left, BitmapInfoHeader right)
		{
			if(left.Size != right.Size || left.Width != right.Width || left.Height != right.Height || left.Planes != right.Planes || left.BitCount != right.BitCount || left.Compression != right.Compression || left.SizeImage != right.SizeImage || left.XPelsPerMeter != right.XPelsPerMeter || left.YPelsPerMeter != right.YPelsPerMeter || left.ClrUsed != right.ClrUsed || left.ClrImportant != right.ClrImportant)
			{return true;} else {return false;}
		}

		public override bool Equals(object obj)
		{
			// Null, or a boxed value of any other type, falls through to false.
			if(obj is BitmapInfoHeader)
			{
				BitmapInfoHeader other = ReferenceEquals(obj, null) ? default(BitmapInfoHeader) : (BitmapInfoHeader)obj;
				if(Size == other.Size && Width == other.Width && Height == other.Height && Planes == other.Planes && BitCount == other.BitCount && Compression == other.Compression && SizeImage == other.SizeImage && XPelsPerMeter == other.XPelsPerMeter && YPelsPerMeter == other.YPelsPerMeter && ClrUsed == other.ClrUsed && ClrImportant == other.ClrImportant)
				{return true;}
			}

			return false;
		}

		/// <summary>
		/// Returns the hash code of this object.
		/// </summary>
		/// <returns>The hash code of this header.</returns>
		public override int GetHashCode()
		{
			// The two short fields widen to int before the XOR, so equal headers always hash
			// alike. Equal values cancel out, though: Width 4 and Height 4 contribute 4 ^ 4 = 0.
			return Size ^ Width ^ Height ^ Planes ^ BitCount ^ Compression ^ SizeImage ^ XPelsPerMeter ^ YPelsPerMeter ^ ClrUsed ^ ClrImportant;
		}
		#endregion
	}
}
