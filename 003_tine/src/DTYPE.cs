using System;
using System.Runtime.InteropServices;

namespace tine
{
	/// <summary>
	/// The data descriptor handed by reference to the native layer: format (dataBase plus the
	/// format code), number of elements, a 16 character tag, a pointer to the data and the stamps.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	public struct DTYPE
	{
		public uint dArrayLength;
		public short dFormat;
		public int dStamp;
		public int sysStamp;
		public double dTimeStamp;
		[MarshalAs(UnmanagedType.ByValArray, SizeConst = 16)]
		public char[] dTag;
		public IntPtr data;
	}

	/// <summary>
	/// The unmanaged buffer of a managed object's native size (umRef), freed with its entry.
	/// </summary>
	public class MemMgr
	{
		public IntPtr umRef;

		public MemMgr(object data, int size)
		{
			umRef = Marshal.AllocHGlobal(size);
			Marshal.Copy(new byte[size], 0, umRef, size);
		}

		~MemMgr()
		{
			Marshal.FreeHGlobal(umRef);
		}
	}

	/// <summary>
	/// Registers a structure type (the element type of an array) with the native layer under its
	/// name and marshalled size, so that its arrays travel tagged.
	/// </summary>
	public class TTaggedStruct
	{
		public TTaggedStruct(object tstruct)
		{
			Type t = tstruct is Array ? tstruct.GetType().GetElementType() : tstruct.GetType();
			native.RegisterStruct(t.Name, Marshal.SizeOf(t));
		}
	}
}
