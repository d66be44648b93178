using System;
using System.Runtime.InteropServices;


namespace TestEngine
{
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

		public static bool operator == (BitmapInfoHeader obj1, BitmapInfoHeader obj2)
		{
			if(obj1.Size == obj2.Size && obj1.Width == obj2.Width && obj1.Height == obj2.Height && obj1.Planes == obj2.Planes && obj1.BitCount == obj2.BitCount && obj1.Compression == obj2.Compression && obj1.SizeImage == obj2.SizeImage && obj1.XPelsPerMeter == obj2.XPelsPerMeter && obj1.YPelsPerMeter == obj2.YPelsPerMeter && obj1.ClrUsed == obj2.ClrUsed && obj1.ClrImportant == obj2.ClrImportant)
			{return true;} else {return false;}
		}
		
		public static bool operator != (BitmapInfoHeader obj1, BitmapInfoHeader obj2)
		{
			if(obj1.Size != obj2.Size || obj1.Width != obj2.Width || obj1.Height != obj2.Height || obj1.Planes != obj2.Planes || obj1.BitCount != obj2.BitCount || obj1.Compression != obj2.Compression || obj1.SizeImage != obj2.SizeImage || obj1.XPelsPerMeter != obj2.XPelsPerMeter || obj1.YPelsPerMeter != obj2.YPelsPerMeter || obj1.ClrUsed != obj2.ClrUsed || obj1.ClrImportant != obj2.ClrImportant)
			{return true;} else {return false;}
		}

		public override bool Equals(object obj)
		{
			BitmapInfoHeader transformVarToTemp;
			if(obj is BitmapInfoHeader)
			{
				BitmapInfoHeader temp = ReferenceEquals(obj, null) ? default(BitmapInfoHeader) : (BitmapInfoHeader)obj;
				transformVarToTemp = temp;
				if(Size == transformVarToTemp.Size && Width == transformVarToTemp.Width && Height == transformVarToTemp.Height && Planes == transformVarToTemp.Planes && BitCount == transformVarToTemp.BitCount && Compression == transformVarToTemp.Compression && SizeImage == transformVarToTemp.SizeImage && XPelsPerMeter == transformVarToTemp.XPelsPerMeter && YPelsPerMeter == transformVarToTemp.YPelsPerMeter && ClrUsed == transformVarToTemp.ClrUsed && ClrImportant == transformVarToTemp.ClrImportant)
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
			return Size ^ Width ^ Height ^ Planes ^ BitCount ^ Compression ^ SizeImage ^ XPelsPerMeter ^ YPelsPerMeter ^ ClrUsed ^ ClrImportant;
		}
		#endregion
	}
}
