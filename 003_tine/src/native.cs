/*
 * Declares the native library's entry points, which TLink, TTaggedStruct and TQuery call through
 * P/Invoke. Each DTYPE goes by ref, so it is copied into the call and back out, and changes the
 * native side makes to it, such as a new dArrayLength, are seen afterwards.
 */
using System;
using System.Runtime.InteropServices;
using w4.tango;

namespace tine
{
	/// <summary>
	/// The native layer's calls. Result arrays are marshalled in and out so that values come back.
	/// </summary>
	internal static class native
	{
		/// <summary>
		/// No prefix or extension is given, so the runtime's usual probing (tine.dll, libtine.so)
		/// locates the library.
		/// </summary>
		const string lib = "tine";

		[DllImport(lib, CharSet = CharSet.Ansi)] public static extern int RegisterStruct(string name, int size);
		[DllImport(lib, CharSet = CharSet.Ansi)] public static extern int GetStructSize(string name);

		/// <summary>
		/// These calls convert from d's format into the array's element type, as the int-to-double
		/// and int-to-short tests show; num is how many elements to fill.
		/// </summary>
		[DllImport(lib)] public static extern int GetValuesAsShort(ref DTYPE d, [In, Out] short[] data, int num);
		[DllImport(lib)] public static extern int GetValuesAsLong(ref DTYPE d, [In, Out] int[] data, int num);
		[DllImport(lib)] public static extern int GetValuesAsFloat(ref DTYPE d, [In, Out] float[] data, int num);
		[DllImport(lib)] public static extern int GetValuesAsDouble(ref DTYPE d, [In, Out] double[] data, int num);
		[DllImport(lib)] public static extern int GetValuesAsByte(ref DTYPE d, [In, Out] byte[] data, int num);
		/// <summary>
		/// With CharSet.Ansi each char crosses as one byte.
		/// </summary>
		[DllImport(lib, CharSet = CharSet.Ansi)] public static extern int GetValuesAsStringEx(ref DTYPE d, [In, Out] char[] data, short fmt, int num, int offset);
		/// <summary>
		/// Takes a raw unmanaged pointer, with format and element size, for data the typed calls
		/// cannot hold.
		/// </summary>
		[DllImport(lib)] public static extern int GetValuesAsAny(ref DTYPE d, IntPtr data, short fmt, int siz, int num, int offset);

		/// <summary>
		/// Without [In, Out], an array parameter is marshalled in only, so nothing is copied back.
		/// </summary>
		[DllImport(lib)] public static extern int PutValuesFromByteEx(ref DTYPE d, byte[] data, int num, int offset);
		[DllImport(lib, CharSet = CharSet.Ansi)] public static extern int PutValuesFromString(ref DTYPE d, string data, short fmt, int num, int offset);
		[DllImport(lib)] public static extern int PutValuesFromShortEx(ref DTYPE d, short[] data, int num, int offset);
		[DllImport(lib)] public static extern int PutValuesFromUnsignedShortEx(ref DTYPE d, ushort[] data, int num, int offset);
		[DllImport(lib)] public static extern int PutValuesFromLongEx(ref DTYPE d, int[] data, int num, int offset);
		[DllImport(lib)] public static extern int PutValuesFromUnsignedLongEx(ref DTYPE d, uint[] data, int num, int offset);
		[DllImport(lib)] public static extern int PutValuesFromFloatEx(ref DTYPE d, float[] data, int num, int offset);
		[DllImport(lib)] public static extern int PutValuesFromDoubleEx(ref DTYPE d, double[] data, int num, int offset);
		[DllImport(lib)] public static extern int PutValuesFromAny(ref DTYPE d, IntPtr data, short fmt, int dims, int siz, int num, int offset);

		[DllImport(lib, CharSet = CharSet.Ansi)] public static extern int ExecLink(string devName, string devProperty, ref DTYPE dout, ref DTYPE din, short mode, int timeout);
		[DllImport(lib, CharSet = CharSet.Ansi)] public static extern int GetPropertyInformation(string srvName, string devProperty, [In, Out] PrpQueryStruct[] prpList, ref int count);
	}
}
