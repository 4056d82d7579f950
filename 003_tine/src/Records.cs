/*
 * Declares the fixed-layout records that carry the multi-field formats between managed arrays and
 * the native layer. Pack = 1 places each field right after the previous one, so a struct's size is
 * the sum of its fields and matches the per-element size Formats.GetSizeInBytes gives for its
 * format: NAME16FI is 16 + 4 + 4 = 24, and NAME64DBLDBLDBL is 64 + 3 × 8 = 88. Names are byte
 * buffers held inside the struct, so an array of records is one contiguous block. Only NAME64 has
 * helpers for moving text in and out.
 */
using System.Runtime.InteropServices;
using System.Text;

namespace tine
{
	// The record formats TDataType lists, laid out without padding as the native layer holds them:
	// names are one byte a character, then 4 bytes per int or float and 8 per double.

	/// <summary>A 64 character name.</summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1)]
	public unsafe struct NAME64
	{
		/// <summary>
		/// An inline 64-byte buffer, not a reference to an array, which keeps the struct at exactly
		/// 64 bytes.
		/// </summary>
		public fixed byte name[64];

		/// <summary>Stores the text, cut to 64 characters and NUL padded.</summary>
		public void SetName(string text)
		{
			// ASCII turns each character outside 0–127 into '?', so every character takes exactly
			// one byte.
			byte[] b = Encoding.ASCII.GetBytes(text);
			// All 64 bytes are written, which also clears what a longer earlier name left behind.
			// For example, "CTXA" fills bytes 0–3 and zeros bytes 4–63, while a 70-character text
			// keeps only its first 64 characters and has no NUL.
			fixed (byte* p = name)
				for (int i = 0; i < 64; i++)
					p[i] = i < b.Length ? b[i] : (byte)0;
		}

		/// <summary>The text up to the first NUL.</summary>
		public string GetName()
		{
			fixed (byte* p = name)
			{
				// The n < 64 bound stops the scan for a name that fills the whole buffer, so that
				// name comes back in full.
				int n = 0;
				while (n < 64 && p[n] != 0)
					n++;
				// Decodes exactly n bytes, so nothing after the first NUL reaches the result.
				return new string((sbyte*)p, 0, n, Encoding.ASCII);
			}
		}
	}

	/// <summary>
	/// No terminator is reserved, so a name may use every byte of its buffer.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME8 { public fixed byte name[8]; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME16 { public fixed byte name[16]; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME32 { public fixed byte name[32]; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME48 { public fixed byte name[48]; }
	/// <summary>
	/// A name followed by a 4-byte int gives 12, 20, 36, 52 and 68 bytes.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME8I { public fixed byte name[8]; public int ival; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME16I { public fixed byte name[16]; public int ival; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME32I { public fixed byte name[32]; public int ival; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME48I { public fixed byte name[48]; public int ival; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME64I { public fixed byte name[64]; public int ival; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME16FI { public fixed byte name[16]; public float fval; public int ival; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME16II { public fixed byte name[16]; public int i1val; public int i2val; }
	/// <summary>
	/// Doubles follow the name with no gap: 64 + 8 = 72 here, 16 + 16 = 32 and 32 + 16 = 48 below.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME64DBL { public fixed byte name[64]; public double dval; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME16DBLDBL { public fixed byte name[16]; public double d1val; public double d2val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME32DBLDBL { public fixed byte name[32]; public double d1val; public double d2val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME64DBLDBL { public fixed byte name[64]; public double d1val; public double d2val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct NAME64DBLDBLDBL { public fixed byte name[64]; public double d1val; public double d2val; public double d3val; }
	/// <summary>
	/// Ints and floats take 4 bytes each and doubles 8, so these records are 8, 12, 16 or 24 bytes.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct FLTINT { public float fval; public int ival; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct INTINT { public int i1val; public int i2val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct FLTFLT { public float f1val; public float f2val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct DBLDBL { public double d1val; public double d2val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct INTFLTINT { public int i1val; public float fval; public int i2val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct FLTFLTINT { public float f1val; public float f2val; public int ival; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct FLTINTINT { public float fval; public int i1val; public int i2val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct INTINTINT { public int i1val; public int i2val; public int i3val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct DBLDBLDBL { public double d1val; public double d2val; public double d3val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct INTINTINTINT { public int i1val; public int i2val; public int i3val; public int i4val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct INTINTFLTFLT { public int i1val; public int i2val; public float f1val; public float f2val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct INTFLTFLTFLT { public int ival; public float f1val; public float f2val; public float f3val; }
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct FLTINTFLTINT { public float f1val; public int i1val; public float f2val; public int i2val; }
	/// <summary>A display window: its x and y ranges.</summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public struct DWINDOW { public float xmin; public float xmax; public float ymin; public float ymax; }
	/// <summary>An int, a float and a double with an 80 character text: 96 bytes.</summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1)] public unsafe struct DUSTRING { public int ival; public float fval; public double dval; public fixed byte str[80]; }
}
