using System;
using System.Runtime.InteropServices;
using w4.tango;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace tine
{
	public class TDataType
	{
		//format codes as used by the native layer
		internal const byte fmtDOUBLE = 0;
		internal const byte fmtINT16 = 1;
		internal const byte fmtBYTE = 2;
		internal const byte fmtINT32 = 3;
		internal const byte fmtCHAR = 4;
		internal const byte fmtFLOAT = 5;
		internal const byte fmtINT64 = 6;
		internal const byte fmtTAGGED = 7;
		internal const byte fmtNAME8 = 8;
		internal const byte fmtNAME16 = 9;
		internal const byte fmtNAME16FI = 10;
		internal const byte fmtNAME32 = 13;
		internal const byte fmtFLTINT = 14;
		internal const byte fmtINTINT = 15;
		internal const byte fmtINTFLTINT = 18;
		internal const byte fmtNAME48 = 19;
		internal const byte fmtNAME8I = 20;
		internal const byte fmtNAME16I = 21;
		internal const byte fmtNAME32I = 22;
		internal const byte fmtNAME48I = 23;
		internal const byte fmtDUSTRING = 24;
		internal const byte fmtFLTFLTINT = 25;
		internal const byte fmtFLTINTINT = 26;
		internal const byte fmtINTFLTFLTFLT = 27;
		internal const byte fmtINTINTINTINT = 29;
		internal const byte fmtDWINDOW = 30;
		internal const byte fmtFLTFLT = 31;
		internal const byte fmtBOOL = 33;
		internal const byte fmtINTINTFLTFLT = 34;
		internal const byte fmtFLTINTFLTINT = 35;
		internal const byte fmtNAME64 = 36;
		internal const byte fmtNAME64I = 37;
		internal const byte fmtDBLDBL = 40;
		internal const byte fmtNAME16DBLDBL = 41;
		internal const byte fmtNAME16II = 42;
		internal const byte fmtINTINTINT = 43;
		internal const byte fmtNAME32DBLDBL = 44;
		internal const byte fmtNAME64DBLDBL = 45;
		internal const byte fmtDBLDBLDBL = 48;
		internal const byte fmtNAME64DBLDBLDBL = 49;
		internal const byte fmtNAME64DBL = 54;
		internal const byte fmtSTRING = 57;
		internal const byte fmtINVALID = 255;

		//base offset added to a format code in the data type struct
		const int dataBase = 512;
		const int tagLength = 16;

		//error codes returned by the data access methods
		const int errInvalidFormat = 2;
		const int errNotByRef = 20;
		const int errInvalidArgument = 23;
		const int errDimensionMismatch = 38;
		const int errTagMismatch = 62;

		private object data;

/// <summary>
/// Memory management class to keep track of the allocated object data; an entry lives as long
/// as its data object.
/// </summary>	
		static ConditionalWeakTable<object, MemMgr> memLst = new ConditionalWeakTable<object, MemMgr>();
		/// <summary>
		/// Get the IntPtr from the data object if it has already been allocated,
		/// otherwise, first allocate a fixed block of memory and return the IntPtr
		/// </summary>
		/// <param name="data"></param>
		/// <param name="dataSize"></param>
		/// <returns>
		/// IntPtr to the object data
		/// </returns>
		private static IntPtr GetIntPtrFromManagedDataObject(object data, int dataSize)
		{
			MemMgr mm;
			
			// Lookup is by reference identity, so one managed object is only ever given a single
			// MemMgr entry, and its size is fixed by the first call; later calls with a different
			// dataSize reuse the earlier block.
			if (!memLst.TryGetValue(data, out mm))
			{
				mm = new MemMgr(data, dataSize);
				memLst.Add(data, mm);
			}
			return mm.umRef;
		}
		
/// <summary>
/// Get the Tine format from the data object
/// </summary>
/// <param name="data"></param>
/// <returns></returns>
		public static byte GetTineFormat(object data)
		{
			return GetTineType(data);
		}
		
/// <summary>
/// Get the Tine format code from a Type
/// </summary>
/// <param name="type"></param>
/// <returns></returns>
		public static byte GetTineFormat(Type type)
		{
			TypeCode tcode = Type.GetTypeCode(type);
			switch (tcode)
			{
				case TypeCode.Boolean:
					return fmtBOOL;
				case TypeCode.Byte:
					return fmtBYTE;
				case TypeCode.Char:
					return fmtCHAR;
				case TypeCode.DBNull:
					break;
				case TypeCode.Decimal:
					break;
				case TypeCode.Double:
					return fmtDOUBLE;
				case TypeCode.Empty:
					return fmtINVALID;
				case TypeCode.Int16:
					return fmtINT16;
				case TypeCode.Int32:
					return fmtINT32;
				case TypeCode.Int64:
					return fmtINT64;
				case TypeCode.Object:
					break;
				case TypeCode.SByte:
					break;
				case TypeCode.Single:
					return fmtFLOAT;
				case TypeCode.String:
					return fmtSTRING;
				case TypeCode.UInt16:
					return fmtINT16;
				case TypeCode.UInt32:
					return fmtINT32;
				case TypeCode.UInt64:
					return fmtINT64;
				default:
					break;
			}
			return fmtINVALID;
		}

//tango structures supported in the Tine .Net API
		static bool isSystemStruct(string cname)
		{
			if (cname.CompareTo("PrpQueryStruct") == 0)
				return true;
			else
				return false;
		}	
//returns the given struct name if supported by the API, otherwise returns null
		static string getSystemStructName(string cname)
		{
			// A name known to the native struct registry is returned unchanged; PrpQueryStruct is
			// mapped to its own tag, and every other name yields null.
			if (native.GetStructSize(cname) > 0)
				return cname;
			
			else if (cname.CompareTo("PrpQueryStruct") == 0)
				return PrpQueryStruct.getStructTag();
			else
				return null;
		}

//asserts if the object is a supported Tine structure
//returns the name of the structure if supported, otherwise returns null
/// <summary>
/// checks data object if it is a supported Tine structure. Returns structure name if so,
/// otherwise null.
/// </summary>
/// <param name="data"></param>
/// <returns></returns>
		static string getStructName(object data)
		{
			if (data == null)
				return null;
			
			string cname = data.GetType().Name;

			// For arrays the struct lookup uses the element type name, so a NAME16[] and a NAME16
			// resolve the same way.
			if (data is Array)//check if the data object is an ary
				cname = ((Array)data).GetType().GetElementType().Name;

			return getSystemStructName(cname);
		}

		//data needs to be an array or a reference type
/// <summary>
/// returns the Tine Format from the given data object, where data is a primitiv
/// data type, an array or a reference to a struct type
/// </summary>
/// <param name="data"></param>
/// <returns></returns>
		static byte GetTineType(object data)
		{
			if (data == null)//is treated as a special case
				return fmtINVALID;
			else if (getStructName(data) != null)//either ref or array
			{
				return fmtTAGGED;
			}
			
			Type dataType;
			if (data is Array)
				dataType = data.GetType().GetElementType();//determine the element type of the array
			else
				dataType = data.GetType();//get the boxing type if its a primitive type
		
			TypeCode tcode = Type.GetTypeCode(dataType);
			
			switch (tcode)
			{
				case TypeCode.Boolean:
					return fmtBOOL;
				case TypeCode.Byte:
					return fmtBYTE;
				case TypeCode.Char:
					return fmtCHAR;
				case TypeCode.DBNull:
					break;
				case TypeCode.Decimal:
					break;
				case TypeCode.Double:
					return fmtDOUBLE;
				case TypeCode.Empty:
					return fmtINVALID;
				case TypeCode.Int16:
					return fmtINT16;
				case TypeCode.Int32:
					return fmtINT32;
				case TypeCode.Int64:
					return fmtINT64;
				case TypeCode.Object:
					if (data is IntPtr)
					{
						return fmtINVALID;//not supported in management layer
					}
					
					// Each known record type is accepted both as a single value and as a 1-D array
					// of it; checks run in order and the first match wins, so later repeats of the
					// same type are never reached.
					if (data is NAME8[] 
					    || data is NAME8)
						return fmtNAME8;
					if (data is NAME16[] || data is NAME16)
						return fmtNAME16;
					if (data is NAME32[] || data is NAME32)
						return fmtNAME32;
					if (data is NAME48[] || data is NAME48)
						return fmtNAME48;
					if (data is NAME64[] || data is NAME64)
						return fmtNAME64;
					if (data is NAME8I[] || data is NAME8I)
						return fmtNAME8I;
					if (data is NAME16[] || data is NAME16)//yes, NAME16 is really 16 byte long
						return fmtNAME16;
					if (data is NAME32[] || data is NAME32)
						return fmtNAME32;
					if (data is NAME48[] || data is NAME48)
						return fmtNAME48;
					if (data is NAME64[] || data is NAME64)
						return fmtNAME64;
					if (data is FLTINT[] || data is FLTINT)
						return fmtFLTINT;
					if (data is INTINT[] || data is INTINT)
						return fmtINTINT;
					if (data is FLTFLT[] || data is FLTFLT)
						return fmtFLTFLT;
					if (data is DBLDBL[] || data is DBLDBL)
						return fmtDBLDBL;
					if (data is NAME8I[] || data is NAME8I)
						return fmtNAME8I;
					if (data is NAME16I[] || data is NAME16I)
						return fmtNAME16I;
					if (data is NAME32I[] || data is NAME32I)
						return fmtNAME32I;
					if (data is NAME48I[] || data is NAME48I)
						return fmtNAME48I;
					if (data is NAME64I[] || data is NAME64I)
						return fmtNAME64I;
					if (data is NAME64DBL[] || data is NAME64DBL)
						return fmtNAME64DBL;
					if (data is NAME16FI[] || data is NAME16FI)
						return fmtNAME16FI;
					if (data is NAME16II[] || data is NAME16II)
						return fmtNAME16II;
					if (data is NAME16DBLDBL[] || data is NAME16DBLDBL)
						return fmtNAME16DBLDBL;
					if (data is NAME32DBLDBL[] || data is NAME32DBLDBL)
						return fmtNAME32DBLDBL;
					if (data is NAME64DBLDBL[] || data is NAME64DBLDBL)
						return fmtNAME64DBLDBL;
					if (data is INTFLTINT[] || data is INTFLTINT)
						return fmtINTFLTINT;
					if (data is FLTFLTINT[] || data is FLTFLTINT)
						return fmtFLTFLTINT;
					if (data is FLTINTINT[] || data is FLTINTINT)
						return fmtFLTINTINT;
					if (data is INTINTINT[] || data is INTINTINT)
						return fmtINTINTINT;
					if (data is DBLDBLDBL[] || data is DBLDBLDBL)
						return fmtDBLDBLDBL;
					if (data is INTINTINTINT[] || data is INTINTINTINT)
						return fmtINTINTINTINT;
					if (data is INTINTFLTFLT[] || data is INTINTFLTFLT)
						return fmtINTINTFLTFLT;
					if (data is INTFLTFLTFLT[] || data is INTFLTFLTFLT)
						return fmtINTFLTFLTFLT;
					if (data is FLTINTFLTINT[] || data is FLTINTFLTINT)
						return fmtFLTINTFLTINT;
					if (data is DWINDOW[] || data is DWINDOW)
						return fmtDWINDOW;
					if (data is NAME64DBLDBLDBL[] || data is NAME64DBLDBLDBL)
						return fmtNAME64DBLDBLDBL;
					if (data is DUSTRING[] || data is DUSTRING)
						return fmtDUSTRING;
					// A TTaggedStruct only reaches this test when getStructName returned null for
					// it.
					if (data is TTaggedStruct)//here we deal only with explicitly given tagged structures
						return fmtTAGGED;
		
					break;
				case TypeCode.SByte:
					break;
				case TypeCode.Single:
					return fmtFLOAT;
				case TypeCode.String:
					return fmtSTRING;
				case TypeCode.UInt16:
					return fmtINT16;
				case TypeCode.UInt32:
					return fmtINT32;
				case TypeCode.UInt64:
					return fmtINT64;
				default:
					break;
			}
			
			return fmtINVALID;
		}

//returns the pinned tagged data pointer based on the given structure that has been boxed to the given data object
/// <summary>
/// returns the pinned structure object pointer based on the given structure 
/// </summary>
/// <param name="data">The data object </param>
/// <returns>Memory pointer to the object data
/// </returns>
		public static IntPtr GetDataPtr(object data)
		{
			return GetTineDataPtr(data, null);
		}
/// <summary>
/// returns the pinned structure object pointer based on the given structure 
/// </summary>
/// <param name="data">The data object </param>
/// <param name="tag">the tag name to identify the structure in Tine if not already 
/// specified by the structure itself</param>
/// <returns> Memory pointer to the object data
/// </returns>
		public static IntPtr GetDataPtr(object data, String tag)
		{
			return GetTineDataPtr(data, tag);
		}
		
		static IntPtr GetTineDataPtr(object data)
		{
			return GetTineDataPtr(data, null);
		}
		/// <summary>
		/// Returns IntPtr.Zero for null and for element types with no case below; a non-array value
		/// is looked up by its own type.
		/// </summary>
		unsafe static IntPtr GetTineDataPtr(object data, String cname)
		{
			if (data == null)
				return IntPtr.Zero;
			
			bool isArr = data is Array;
			// Only 1-D arrays are accepted; multi-dimensional arrays throw here rather than
			// returning a pointer.
			if (isArr && ((Array)data).Rank != 1)
			{
				throw new Exception("object is NOT a 1 dimensional array !");
			}
			Type eType = isArr ? data.GetType().GetElementType() : data.GetType();
		
			TypeCode tcode = Type.GetTypeCode(eType);

			switch (tcode)
			{
				case TypeCode.Boolean:
					break;
				case TypeCode.Byte:
					// The fixed block ends on return, so this address is only stable while the
					// array stays pinned elsewhere, as the constructors do with gchData.
					fixed (byte* addr = (byte[])data)
						return new IntPtr(addr);
				case TypeCode.Char:
					fixed (char* addr = (char[])data)
						return new IntPtr(addr);
				case TypeCode.DBNull:
					break;
				case TypeCode.Decimal:
					break;
				case TypeCode.Double:
					fixed (double* addr = (double[])data)
						return new IntPtr(addr);
				case TypeCode.Empty:
					if(data != null && isArr == false)
					{
						throw new Exception("data object argument is NOT an array and is not passed by reference !");
					}
					return IntPtr.Zero;
				case TypeCode.Int16:
					fixed (short* addr = (short[])data)
						return new IntPtr(addr);
				case TypeCode.Int32:
					fixed (int* addr = (int[])data)
						return new IntPtr(addr);
				case TypeCode.Int64:
					fixed (Int64* addr = (Int64[])data)
						return new IntPtr(addr);
				case TypeCode.Object:
					if (data is NAME8[])
						fixed (NAME8* addr = &((NAME8[])data)[0])
							return new IntPtr(addr);
					if (data is NAME16[])
						fixed (NAME16* addr = &((NAME16[])data)[0])
							return new IntPtr(addr);
					if (data is NAME32[])
						fixed (NAME32* addr = &((NAME32[])data)[0])
							return new IntPtr(addr);
					if (data is NAME48[])
						fixed (NAME48* addr = &((NAME48[])data)[0])
							return new IntPtr(addr);
					if (data is NAME64[])
						fixed (NAME64* addr = &((NAME64[])data)[0])
							return new IntPtr(addr);
					if (data is FLTINT[])
						fixed (FLTINT* addr = &((FLTINT[])data)[0])
							return new IntPtr(addr);
					if (data is INTINT[])
						fixed (INTINT* addr = &((INTINT[])data)[0])
							return new IntPtr(addr);
					if (data is FLTFLT[])
						fixed (FLTFLT* addr = &((FLTFLT[])data)[0])
							return new IntPtr(addr);
					if (data is DBLDBL[])
						fixed (DBLDBL* addr = &((DBLDBL[])data)[0])
							return new IntPtr(addr);
					if (data is NAME8I[])
						fixed (NAME8I* addr = &((NAME8I[])data)[0])
							return new IntPtr(addr);
					if (data is NAME16I[])
						fixed (NAME16I* addr = &((NAME16I[])data)[0])
							return new IntPtr(addr);
					if (data is NAME32I[])
						fixed (NAME32I* addr = &((NAME32I[])data)[0])
							return new IntPtr(addr);
					if (data is NAME48I[])
						fixed (NAME48I* addr = &((NAME48I[])data)[0])
							return new IntPtr(addr);
					if (data is NAME64I[])
						fixed (NAME64I* addr = &((NAME64I[])data)[0])
							return new IntPtr(addr);
					if (data is NAME64DBL[])
						fixed (NAME64DBL* addr = &((NAME64DBL[])data)[0])
							return new IntPtr(addr);
					if (data is NAME16FI[])
						fixed (NAME16FI* addr = &((NAME16FI[])data)[0])
							return new IntPtr(addr);
					if (data is NAME16II[])
						fixed (NAME16II* addr = &((NAME16II[])data)[0])
							return new IntPtr(addr);
					if (data is NAME16DBLDBL[])
						fixed (NAME16DBLDBL* addr = &((NAME16DBLDBL[])data)[0])
							return new IntPtr(addr);
					if (data is NAME32DBLDBL[])
						fixed (NAME32DBLDBL* addr = &((NAME32DBLDBL[])data)[0])
							return new IntPtr(addr);
					if (data is NAME64DBLDBL[])
						fixed (NAME64DBLDBL* addr = &((NAME64DBLDBL[])data)[0])
							return new IntPtr(addr);
					if (data is INTFLTINT[])
						fixed (INTFLTINT* addr = &((INTFLTINT[])data)[0])
							return new IntPtr(addr);
					if (data is FLTFLTINT[])
						fixed (FLTFLTINT* addr = &((FLTFLTINT[])data)[0])
							return new IntPtr(addr);
					if (data is FLTINTINT[])
						fixed (FLTINTINT* addr = &((FLTINTINT[])data)[0])
							return new IntPtr(addr);
					if (data is INTINTINT[])
						fixed (INTINTINT* addr = &((INTINTINT[])data)[0])
							return new IntPtr(addr);
					if (data is DBLDBLDBL[])
						fixed (DBLDBLDBL* addr = &((DBLDBLDBL[])data)[0])
							return new IntPtr(addr);
					if (data is INTINTINTINT[])
						fixed (INTINTINTINT* addr = &((INTINTINTINT[])data)[0])
							return new IntPtr(addr);
					if (data is INTFLTFLTFLT[])
						fixed (INTFLTFLTFLT* addr = &((INTFLTFLTFLT[])data)[0])
							return new IntPtr(addr);
					if (data is INTINTFLTFLT[])
						fixed (INTINTFLTFLT* addr = &((INTINTFLTFLT[])data)[0])
							return new IntPtr(addr);
					if (data is FLTINTFLTINT[])
						fixed (FLTINTFLTINT* addr = &((FLTINTFLTINT[])data)[0])
							return new IntPtr(addr);
					if (data is DWINDOW[])
						fixed (DWINDOW* addr = &((DWINDOW[])data)[0])
							return new IntPtr(addr);
					if (data is NAME64DBLDBLDBL[])
						fixed (NAME64DBLDBLDBL* addr = &((NAME64DBLDBLDBL[])data)[0])
							return new IntPtr(addr);
					if (data is DUSTRING[])
						fixed (DUSTRING* addr = &((DUSTRING[])data)[0])
							return new IntPtr(addr);
					break;
				case TypeCode.SByte:
					break;
				case TypeCode.Single:
					fixed (float* addr = (float[])data)
						return new IntPtr(addr);
				case TypeCode.String:
					break;
				case TypeCode.UInt16:
					fixed (UInt16* addr = (UInt16[])data)
						return new IntPtr(addr);
				case TypeCode.UInt32:
					fixed (UInt32* addr = (UInt32[])data)
						return new IntPtr(addr);
				case TypeCode.UInt64:
					fixed (UInt64* addr = (UInt64[])data)
						return new IntPtr(addr);
				default:
					break;
			}

			// Fallback for value-type structs not listed above: the native struct size decides the
			// buffer size, so a name unknown to the native side returns IntPtr.Zero.
			if (eType.IsValueType && tcode == TypeCode.Object)
			{
				if (cname == null)
					cname = eType.IsArray?eType.GetElementType().Name: eType.Name;
				int len = native.GetStructSize(cname);
				if (len > 0)
				{
					if (isArr)
					{
						// Buffer size is per-element size times element count, e.g. a 24-byte
						// struct in a 10-element array needs 240 bytes.
						return GetIntPtrFromManagedDataObject(data, len*((Array)data).Length);
					}
					return GetIntPtrFromManagedDataObject(data, len);
				}
			}

			return IntPtr.Zero;
		}


		/// <summary>
		/// Multiplies all dimension lengths, e.g. a 3x4 array gives 12; non-arrays count as 1 and
		/// null as 0.
		/// </summary>
		uint GetTineArrayLength(object data)
		{
			if (data == null)
				return 0;
			if (data is Array)
			{
				Array arr = (Array) data;
				int rank = arr.Rank;
				int len = 1;
				// Pre-decrement walks rank-1 down to 0, covering every dimension exactly once.
				while((--rank)>=0)
					len *= arr.GetLength(rank);	

				return (uint)len;				
			}
			else
				return 1;
		}
		
		/// <summary>
		/// Retrieves the data object boxed by this TDataType class and 
		/// previously specified by the constructor
		/// </summary>
		/// <returns>
		/// Copy of the data object
		/// </returns>
		public object GetDataObject()
		{
			return data;
		}
		/// <summary>
		/// retrieves the copy of data type struct
		/// </summary>
		/// <returns>
		/// The DTYPE struct managed by this TDataType class
		/// </returns>
		public DTYPE GetDTYPE()
		{
			return tdts;
		}
		private DTYPE tdts = new DTYPE();
		
		private unsafe IntPtr GetTineDataPtr(ref double data)
		{
			fixed (double *addr = &data)
				return new IntPtr(addr);
		}
		private unsafe IntPtr GetTineDataPtr(ref float data)
		{
			fixed (float *addr = &data)
				return new IntPtr(addr);
		}
		private unsafe IntPtr GetTineDataPtr(ref byte data)
		{
			fixed (byte *addr = &data)
				return new IntPtr(addr);
		}
		private unsafe IntPtr GetTineDataPtr(ref short data)
		{
			fixed (short *addr = &data)
				return new IntPtr(addr);
		}
		private unsafe IntPtr GetTineDataPtr(ref ushort data)
		{
			fixed (ushort *addr = &data)
				return new IntPtr(addr);
		}
		private unsafe IntPtr GetTineDataPtr(ref int data)
		{
			fixed (int *addr = &data)
				return new IntPtr(addr);
		}
		private unsafe IntPtr GetTineDataPtr(ref uint data)
		{
			fixed (uint *addr = &data)
				return new IntPtr(addr);
		}
		private unsafe IntPtr GetTineDataPtr(ref long data)
		{
			fixed (long *addr = &data)
				return new IntPtr(addr);
		}
		private unsafe IntPtr GetTineDataPtr(ref ulong data)
		{
			fixed (ulong *addr = &data)
				return new IntPtr(addr);
		}
		
		private object gchRef = null;

		//pins down the memory for primitive data types
		public TDataType(ref double data)
		{
			// GCHandle.Alloc is given a boxed copy of the value; that pinned copy is what tdts.data
			// points at, so the pointer stays valid after the caller's variable is gone.
			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			this.data = data;
			// The native layer expects the format as dataBase plus the wire code, e.g. 512 +
			// fmtDOUBLE (0) = 512.
			tdts.dFormat = (short)(dataBase + fmtDOUBLE);
			tdts.dArrayLength = 1;
			tdts.data = gchData.AddrOfPinnedObject();
			tdts.dTag = new char[tagLength];
		}
		
		//pins down the memory for primitive data types
		public TDataType(ref float data)
		{
			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			this.data = data;
			tdts.dFormat = (short)(dataBase + fmtFLOAT);
			tdts.dArrayLength = 1;
			tdts.data = gchData.AddrOfPinnedObject();
			tdts.dTag = new char[tagLength];
		}
		//pins down the memory for primitive data types
		public TDataType(ref UInt16 data)
		{
			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			this.data = data;
			tdts.dFormat = (short)(dataBase + fmtINT16);
			tdts.dArrayLength = 1;
			tdts.data = gchData.AddrOfPinnedObject();
			tdts.dTag = new char[tagLength];
		}
		//pins down the memory for primitive data types
		public TDataType(ref Int16 data)
		{
			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			this.data = data;
			tdts.dFormat = (short)(dataBase + fmtINT16);
			tdts.dArrayLength = 1;
			tdts.data = gchData.AddrOfPinnedObject();
			tdts.dTag = new char[tagLength];
		}
		//pins down the memory for primitive data types
		public TDataType(ref UInt32 data)
		{
			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			this.data = data;
			tdts.dFormat = (short)(dataBase + fmtINT32);
			tdts.dArrayLength = 1;
			tdts.data = gchData.AddrOfPinnedObject();
			tdts.dTag = new char[tagLength];
		}
		//pins down the memory for primitive data types
		public TDataType(ref Int32 data)
		{
			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			this.data = data;
			tdts.dFormat = (short)(dataBase + fmtINT32);
			tdts.dArrayLength = 1;
			tdts.data = gchData.AddrOfPinnedObject();
			tdts.dTag = new char[tagLength];
		}
		//pins down the memory for primitive data types
		public TDataType(ref ulong data)
		{
			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			this.data = data;
			tdts.dFormat = (short)(dataBase + fmtINT64);
			tdts.dArrayLength = 1;
			tdts.data = gchData.AddrOfPinnedObject();
			tdts.dTag = new char[tagLength];
		}
		//pins down the memory for primitive data types
		public TDataType(ref Int64 data)
		{
			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			this.data = data;
			tdts.dFormat = (short)(dataBase + fmtINT64);
			tdts.dArrayLength = 1;
			tdts.data = gchData.AddrOfPinnedObject();
			tdts.dTag = new char[tagLength];
		}

		private void AssignCompoundDataType(object data, byte fmt, int siz)
		{
			// The struct is boxed by the call, so the pin and the MemMgr buffer both belong to
			// that box, not the caller's variable.
			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			this.data = data;
			tdts.dFormat = (short)(dataBase + fmt);
			tdts.dArrayLength = 1;
			tdts.data = GetIntPtrFromManagedDataObject(data, siz);
			tdts.dTag = new char[tagLength];
		}
		
		/// <summary>
		/// The size arguments are byte counts for each record: name length plus 4 per int or float
		/// and 8 per double, e.g. NAME64DBLDBL is 64 + 2*8 = 80.
		/// </summary>
		public TDataType(ref NAME64 data){AssignCompoundDataType(data, fmtNAME64, 64);}
		public TDataType(ref NAME32 data){AssignCompoundDataType(data, fmtNAME32, 32);}
		public TDataType(ref NAME16 data){AssignCompoundDataType(data, fmtNAME16, 16);}
		public TDataType(ref NAME8 data){AssignCompoundDataType(data, fmtNAME8, 8);}
		public TDataType(ref FLTINT data){AssignCompoundDataType(data, fmtFLTINT, 4 + 4);}
		public TDataType(ref INTINT data){AssignCompoundDataType(data, fmtINTINT, 4 + 4);}
		public TDataType(ref FLTFLT data){AssignCompoundDataType(data, fmtFLTFLT, 4 + 4);}
		public TDataType(ref DBLDBL data){AssignCompoundDataType(data, fmtDBLDBL, 8 + 8);}
		public TDataType(ref NAME64I data){AssignCompoundDataType(data, fmtNAME64I, 64+4);}
		public TDataType(ref NAME64DBL data){AssignCompoundDataType(data, fmtNAME64DBL, 64+8);}
		public TDataType(ref NAME32I data){AssignCompoundDataType(data, fmtNAME32I, 32+4);}
		public TDataType(ref NAME16I data){AssignCompoundDataType(data, fmtNAME16I, 16+4);}
		public TDataType(ref NAME16FI data){AssignCompoundDataType(data, fmtNAME16FI, 16+8);}
		public TDataType(ref NAME64DBLDBL data){AssignCompoundDataType(data, fmtNAME64DBLDBL, 64+(2*8));}
		public TDataType(ref NAME32DBLDBL data){AssignCompoundDataType(data, fmtNAME32DBLDBL, 32+16);}
		public TDataType(ref INTFLTINT data){AssignCompoundDataType(data, fmtINTFLTINT, (2*4)+4);}
		public TDataType(ref FLTFLTINT data){AssignCompoundDataType(data, fmtFLTFLTINT, (2*4)+4);}
		public TDataType(ref FLTINTINT data){AssignCompoundDataType(data, fmtFLTINTINT, (2*4)+4);}
		public TDataType(ref DUSTRING data){AssignCompoundDataType(data, fmtDUSTRING, 96);}

		
/// <summary>
/// returns the referenced data object if it was boxed with the void pointer, 
/// otherwise returns null
/// </summary>
/// <returns>
/// Referenced data object
/// </returns>
		public object GetReferencedDataObject()
		{
			return gchRef;
		}

		private void SetAsNullType()
		{
			tdts.dFormat = (short)(dataBase + fmtINVALID);
			tdts.dArrayLength = 0;
			tdts.data = IntPtr.Zero;
		}
		
		/// <summary>
		/// A shared instance with the invalid format, zero length and a null data pointer; empty()
		/// hands out this same object every time.
		/// </summary>
		static TDataType dtNull = new TDataType((Array)null);
		
		public static TDataType empty()
		{
			return dtNull;
		}
		
		/// <summary>
		/// 
		/// </summary>
		/// <param name="data"></param>
		/// <period>
		/// null if its a null array
		/// </period>	
		public TDataType(object data)
		{
			if (data == null)
			{
				SetAsNullType();
				return;
			}
			
			int tFormat = GetTineType(data);
			if (tFormat == fmtINVALID)
			{
				SetAsNullType();
				return;
			}
			tdts.dFormat = (short)(dataBase + tFormat);
			tdts.dArrayLength = GetTineArrayLength(data);
			// Arrays and untagged values are pinned directly and passed by address; registered
			// value types go through GetTineDataPtr.
			if (data is Array || tFormat != fmtTAGGED)
			{
				gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
				tdts.data = gchData.AddrOfPinnedObject();
			}
			else
				tdts.data = GetTineDataPtr(data);

			tdts.dTag = new char[tagLength];
//special treatment of structures
			if (tFormat == fmtTAGGED)
			{
				Type t = data.GetType();
				String sname = getStructName(data);
				
				if (sname == null)
					return;
				
				char[] tagname = sname.ToCharArray();
				// The tag is copied into a fixed 16-char field; longer struct names are cut to
				// their first 16 characters, and shorter ones leave the rest as '\0'.
				for (int i = 0; i < tagname.Length && i < tagLength; i++)
					tdts.dTag[i] = tagname[i];
				
				// Holding the original object lets PutData() with no arguments marshal it into the
				// native buffer later.
				gchRef = data;//need to keep the original reference object on the heap !!
			}
			else
			if (! gchData.IsAllocated)
				gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			
			this.data = data;
		}

		/// <summary>
		/// allocate a compund array type TDataType
		/// </summary>
		/// <param name="data"></param>
		/// <period>
		/// null if its a null array
		/// </period>
		public TDataType(Array data)
		{
			if (data == null)
			{
				SetAsNullType();
				return;
			}
			
			int tFormat = GetTineType(data);
			if (tFormat == fmtINVALID)
			{
				SetAsNullType();
				return;
			}
			tdts.dFormat = (short)(dataBase + tFormat);
			tdts.dArrayLength = GetTineArrayLength(data);
			// Tagged struct arrays use the MemMgr buffer of struct size times count, not a pin on
			// the managed array, since their managed layout need not match the native one.
			if (tFormat == fmtTAGGED)
				tdts.data = GetTineDataPtr(data);
			else
			{
				gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
				tdts.data = gchData.AddrOfPinnedObject();
			}
			
			tdts.dTag = new char[tagLength];
//special treatment of structures
			if (tFormat == fmtTAGGED)
			{
				Type t = data.GetType();
				String sname = getStructName(data);
				
				if (sname == null)
					return;
				
				char[] tagname = sname.ToCharArray();
				for (int i = 0; i < tagname.Length && i < tagLength; i++)
					tdts.dTag[i] = tagname[i];
				
				gchRef = data;//need to keep the original reference object on the heap !!
			}
			this.data = data;
		}
		
		/// <summary>
		/// 
		/// </summary>
		/// <param name="data"></param>
		/// <period>
		/// null if its a null array
		/// </period>	
		TDataType(Array data, int row, int offset, int length)
		{
			if (data == null)
			{
				SetAsNullType();
				return;
			}
			
			int tFormat = GetTineType(data);
			if (tFormat == fmtINVALID)
			{
				SetAsNullType();
				return;
			}
			
			if (!Formats.IsPrimitive(tFormat))
			{
				if (row != 0 || offset != 0)
				{
					throw new Exception("Cannot parse a non-primitive data type !");
				}
			}

			if (data.Rank > 2)
			{
				throw new Exception("arrays with more than 2 dimensions not supported!");
			}
			
			// GetLength is called with row as a dimension index before row is clamped, so a row at
			// or beyond Rank throws here.
			int rowlen = data.GetLength(row);
			if (!(row < data.Rank))
				row = data.Rank - 1;
			
			if (length > rowlen)
				length = rowlen;
			
			if (! (offset < length) )
			{
				throw new Exception("offset is larger than the row length !");
			}
				
			tdts.dFormat = (short)(dataBase + tFormat);
			tdts.dArrayLength = GetTineArrayLength(data);
			// Clamps the element count to the requested length, e.g. a 100-element array with
			// length 10 reports 10.
			if (length < tdts.dArrayLength)
				tdts.dArrayLength = (uint)length;

			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			tdts.data = gchData.AddrOfPinnedObject();
			// pos is computed but not used below; the data pointer still starts at the array's
			// first element.
			int pos = (row * rowlen) + offset;
			tdts.dTag = new char[tagLength];
//special treatment of structures
			if (tFormat == fmtTAGGED)
			{
				Type t = data.GetType();
				String sname = getStructName(data);
				
				if (sname == null)
					return;
				
				char[] tagname = sname.ToCharArray();
				for (int i = 0; i < tagname.Length && i < tagLength; i++)
					tdts.dTag[i] = tagname[i];
				
				gchRef = data;//need to keep the original reference object on the heap !!
			}

			this.data = data;
		}

		public TDataType(DTYPE dt)
		{
			tdts.dFormat = dt.dFormat;
			tdts.dArrayLength = dt.dArrayLength;
			tdts.dStamp = dt.dStamp;
			tdts.dTag = new char[tagLength];
			// Tags longer than 16 chars are cut to 16; a null tag leaves the field all '\0'.
			if (dt.dTag != null)
			{
				int fLen = tagLength;
				if (dt.dTag.Length < fLen)
					fLen = dt.dTag.Length;
				Array.Copy(dt.dTag, tdts.dTag, fLen);
			}
			tdts.data = dt.data;
			// With this constructor the stored data object is the raw IntPtr, not a managed value.
			data = dt.data;
		}

		public TDataType(DTYPE dt, object dobj)
		{
			tdts.dFormat = dt.dFormat;
			tdts.dArrayLength = dt.dArrayLength;
			tdts.dStamp = dt.dStamp;
			tdts.dTag = new char[tagLength];
			if (dt.dTag != null)
			{
				int fLen = tagLength;
				if (dt.dTag.Length < fLen)
					fLen = dt.dTag.Length;
				Array.Copy(dt.dTag, tdts.dTag, fLen);
				// The extra object is only kept when a tag is given, so untagged data ignores
				// dobj.
				gchRef = dobj;//need to keep the original reference object on the heap !!
			}
			tdts.data = dt.data;
			data = dt.data;
		}

		/// <summary>
		/// constructor to create a data object of arbitrary length with the given data type 
		/// and a tag name
		/// </summary>
		/// <param name="dataSize">
		/// length of the new data object
		/// </param>
		/// <param name="dataFmt">data format of the new data object type
		/// 
		/// </param>
		/// <param name="dataTag">tagged name of the new data object</param>
		public TDataType(int dataSize, byte dataFmt, string dataTag)
		{
			tdts.dFormat = (short)(dataBase + dataFmt);
			tdts.dArrayLength = (uint)dataSize;
			tdts.dTag = new char[tagLength];
			if (dataTag != null)
			{
				int fLen = tagLength;
				if (dataTag.Length < fLen)
					fLen = dataTag.Length;
				Array.Copy(dataTag.ToCharArray(), tdts.dTag, fLen);
			}
			// The buffer is sized in bytes, e.g. 10 elements of an 8-byte format take 80 bytes,
			// and stays pinned until finalization.
			data = new byte[dataSize * Formats.GetSizeInBytes(dataFmt)];
			gchData = GCHandle.Alloc(data, GCHandleType.Pinned);
			tdts.data = GetTineDataPtr(data);
		}
		~TDataType()
		{
			// The handle is only allocated by some constructors, so the check avoids freeing an
			// unallocated handle.
			if (gchData.IsAllocated)
				gchData.Free();
		}
		
		public int GetData(ref Int16 data)
		{
			Int16[] tmp = new Int16[1];
			int err = native.GetValuesAsShort(ref tdts, tmp, 1);
			data = (Int16)tmp[0];
			return err;
		}

		public int GetData(ref UInt16 data)
		{
			// The native call only reads signed shorts; the cast reinterprets the bits, so -1
			// becomes 65535.
			Int16[] tmp = new Int16[1];
			int err = native.GetValuesAsShort(ref tdts, tmp, 1);
			data = (UInt16)tmp[0];
			return err;
		}

		public int GetData(ref Int32 data)
		{
			Int32[] tmp = new Int32[1];
			int err = native.GetValuesAsLong(ref tdts, tmp, 1);
			data = (Int32)tmp[0];
			return err;
		}

		public int GetData(ref UInt32 data)
		{
			Int32[] tmp = new Int32[1];
			int err = native.GetValuesAsLong(ref tdts, tmp, 1);
			data = (UInt32)tmp[0];
			return err;
		}

		public int GetData(ref float data)
		{
			float[] tmp = new float[1];
			int err = native.GetValuesAsFloat(ref tdts, tmp, 1);
			data = (float)tmp[0];
			return err;
		}

		public int GetData(ref double data)
		{
			double[] tmp = new double[1];
			int err = native.GetValuesAsDouble(ref tdts, tmp, 1);
			data = (double)tmp[0];
			return err;
		}

		public int GetData(object data)
		{
			// Arrays are handed to the ranged overload covering their full length from offset 0.
			if (data is Array) 
				return GetData(data, ((Array)data).Length, 0);
			
			int err = errInvalidFormat;
			int tFormat = GetTineType(data);
			Type dataType = data.GetType();
			
			// A structure is filled in place in its box below, which a boxed number cannot be;
			// GetData(ref ...) reads those.
			if (dataType.IsPrimitive)//passing the object by reference is a must
				return errNotByRef;

			switch (tFormat)
			{
				case fmtTAGGED :
				{
					string cname = getStructName(data);
					int csiz;
					if ((csiz = native.GetStructSize(cname)) > 0)
					{
						if (new string(tdts.dTag).CompareTo(cname) != 0)
							return errTagMismatch;
						
						object read = Marshal.PtrToStructure(tdts.data, dataType);
						foreach (FieldInfo field in dataType.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic))
							field.SetValue(data, field.GetValue(read));
					}
					err = 0;
					break;
				}
				default :
				{
					break;
				}
			}
			return (int)err;
		}

/// <summary>
/// copies the values from the native data directory into the given
/// managed array, starting at the given offset of the array.
/// </summary>
/// <param name="data">the managed one dimensional array receiving the values</param>
/// <param name="length">the number of elements to be copied</param>
/// <param name="offset">the start position in the destination array</param>
/// <returns>member function returns zero if ok, otherwise returns
/// a Tine error value</returns>
		public int GetData(object data, int length, int offset)
		{
			// length must be positive and data a 1-D array; other input gives errInvalidArgument
			// before any native call.
			if (!(length > 0))
				return errInvalidArgument;
			if (!(data is Array))
				return errInvalidArgument;
			if (((Array)data).Rank != 1)
				return errInvalidArgument;

			int err = errInvalidFormat;
			int tFormat = GetTineType(data);

			switch (tFormat)
			{
				case fmtBYTE :
				{
					if (((Array)data).Rank != 1)
						return errInvalidArgument;
					// With offset 0 values are written straight into the caller's array; otherwise
					// they go through a temporary and are copied to data[offset..offset+length),
					// which throws if that range exceeds the array.
					if (offset == 0)
						return native.GetValuesAsByte(ref tdts, (byte[])data, length);
					byte[] tmp = new byte[length];
					err = native.GetValuesAsByte(ref tdts, tmp, length);
					Array.Copy(tmp, 0, (byte[])data, offset, length);
					break;
				}
				case fmtCHAR :
				{
					if (((Array)data).Rank != 1)
						return errInvalidArgument;
					if (offset == 0)
						return native.GetValuesAsStringEx(ref tdts, (char[])data, fmtCHAR, length, 0);
					char[] tmp = new char[length];
					err = native.GetValuesAsStringEx(ref tdts, tmp, fmtCHAR, length, 0);
					Array.Copy(tmp, 0, (char[])data, offset, length);
					break;
				}
				case fmtINT16 :
				{
					if (offset == 0)
						return native.GetValuesAsShort(ref tdts, (Int16[])data, length);
					Int16[] tmp = new Int16[length];
					err = native.GetValuesAsShort(ref tdts, tmp, length);
					Array.Copy(tmp, 0, (Int16[])data, offset, length);
					break;
				}
				case fmtINT32 :
				{
					if (offset == 0)
						return native.GetValuesAsLong(ref tdts, (int[])data, length);
					int[] tmp = new int[length];
					err = native.GetValuesAsLong(ref tdts, tmp, length);
					Array.Copy(tmp, 0, (int[])data, offset, length);
					break;
				}
				case fmtINT64 :
				{
					IntPtr ptr = GetTineDataPtr(data);
					// INT64 uses the generic copy with the pinned array pointer, 64 as the size
					// argument and the offset passed to the native side.
					err = native.GetValuesAsAny(ref tdts, ptr, (short)(dataBase + fmtINT64), 64, length, offset);
					break;
				}
				case fmtFLOAT :
				{
					if (offset == 0)
						return native.GetValuesAsFloat(ref tdts, (float[])data, length);
					float[] tmp = new float[length];
					err = native.GetValuesAsFloat(ref tdts, tmp, length);
					Array.Copy(tmp, 0, (float[])data, offset, length);
					break;
				}
				case fmtDOUBLE :
				{
					if (offset == 0)
						return native.GetValuesAsDouble(ref tdts, (double[])data, length);
					double[] tmp = new double[length];
					err = native.GetValuesAsDouble(ref tdts, tmp, length);
					Array.Copy(tmp, 0, (double[])data, offset, length);
					break;
				}
				case fmtTAGGED :
				{
					string cname = getStructName(data);
					int csiz;
					if ((csiz = native.GetStructSize(cname)) > 0)
					{
						// The tag in the descriptor must equal the struct name exactly, including
						// any '\0' padding left in the 16-char field, or the copy is refused.
						if (new string(tdts.dTag).CompareTo(cname) != 0)
							return errTagMismatch;

						int count = 0;
						int len = ((Array)data).Length;
						object element;
						IntPtr ptr = tdts.data;
						// At most dArrayLength elements are read; each step moves the native pointer
						// by the native struct size.
						for (int i = 0; i < len && count < tdts.dArrayLength; i++)
						{
							element = ((Array)data).GetValue((i + offset) % length);
							((Array)data).SetValue(Marshal.PtrToStructure(ptr, element.GetType()), i);
							ptr = new IntPtr(ptr.ToInt64() + csiz);
							count++;
						}
					}
					err = 0;
					break;
				}
			}
			return err;
		}

/// <summary>
/// retrieves the data values from the managed management layer and 
/// copies (marshals) them into the native Tine directory. The user
/// needs to call the native Tine write function manually in order to
/// actually send the values over the network.
/// </summary>
/// <returns>member function returns zero if ok, otherwise returns
/// a negative Tine error value</returns>
		public int PutData()
		{
			// With nothing held in gchRef, there is nothing to marshal and 0 is returned.
			if (gchRef == null)//the pinned object
				return 0;
			return PutData(gchRef, (int)tdts.dArrayLength, 0);
		}

/// <summary>
/// copies the values from the managed layer to the native out. 
/// layer directory. The write operation as such must be performed
/// using the native write function.
/// </summary>
/// <param name="data">the managed data object that has been previous 
/// pinned using this TDataType class</param>
/// <returns>member function returns zero if ok, otherwise returns
/// a negative Tine error value</returns>
		public int PutData(object data)
		{
			int length = 1;
			// Only the first dimension sets the length; multi-dimensional input is then rejected
			// in the ranged overload.
			if (data is Array)
				length = ((Array)data).GetLength(0);
			return PutData(data, length, 0);
		}


/// <summary>
/// copies the values from the managed layer to the native out. 
/// layer directory. The write operation as such must be performed
/// using the native write function.
/// </summary>
/// <param name="data">the managed data object that has been previous 
/// pinned using this TDataType class</param>
///  <param name="length"> the number of 'elements' to be copied the type
/// if given by the data object</param>
/// <param name="offset">the relative write start position, for example, if offset
/// is 5, then the method will start copying at the 6th position of the destination
/// array</param>
/// <returns>member function returns zero if ok, otherwise returns
/// a negative Tine error value</returns>
		public int PutData(object data, int length, int offset)
		{
			int err = errInvalidFormat;
			int tFormat = GetTineType(data);
			
			switch(tFormat)
			{
				case fmtBYTE :
				{
					if (data is Array)
					{
						if(((Array)data).Rank != 1)
							return errInvalidArgument;
							
						err = native.PutValuesFromByteEx(ref tdts, (byte[])data, length, offset);
					}
					break;
				}
				case fmtCHAR :
				{
					if (data is Array)
					{
						if(((Array)data).Rank != 1)
							return errInvalidArgument;

						char[] arr = (char[])data;
						string charr = new string(arr);
						// Char arrays are turned into a string first, because the native string
						// copy takes text rather than a char buffer.
						err = native.PutValuesFromString(ref tdts, charr, (short)(dataBase + fmtCHAR), length, offset);
					}
					break;
				}
				case fmtINT16 :
				{
					if (data is Array)
					{
						if(((Array)data).Rank != 1)
							return errInvalidArgument;
						if (data is Int16[])
						{
							err = native.PutValuesFromShortEx(ref tdts, (Int16[])data, length, offset);
						}
						else if (data is UInt16[])
						{
							err = native.PutValuesFromUnsignedShortEx(ref tdts, (UInt16[])data, length, offset);
						}
							
					}
					else
					{
						if (data is Int16)
						{
							Int16[] tdata = new Int16[] {(Int16)data};
							err = native.PutValuesFromShortEx(ref tdts, tdata, 1, 0);
						}
						else if (data is UInt16)
						{
							UInt16[] tdata = new UInt16[] {(UInt16)data};
							err = native.PutValuesFromUnsignedShortEx(ref tdts, tdata, 1, 0);
						}
					}
					break;
				}
				case fmtINT32 :
				{
					if (data is Array)
					{
						if(((Array)data).Rank != 1)
							return errInvalidArgument;

						if (data is int[])
						{
							err = native.PutValuesFromLongEx(ref tdts, (int[])data, length, offset);
						}
						else if (data is uint[])
						{
							err = native.PutValuesFromUnsignedLongEx(ref tdts, (uint[])data, length, offset);
						}
							
					}
					else
					{
						if (data is Int32)
						{
							int[] tdata = new int[] {(int)data};
							err = native.PutValuesFromLongEx(ref tdts, tdata, 1, 0);
						}
						else if (data is UInt32)
						{
							uint[] tdata = new uint[] {(uint)data};
							err = native.PutValuesFromUnsignedLongEx(ref tdts, tdata, 1, 0);
						}
					}
					break;
				}
				case fmtINT64 :
				{
					if (data is Array)
					{
						if(((Array)data).Rank != 1)
							return errInvalidArgument;

						IntPtr ptr = GetTineDataPtr(data);
						err = native.PutValuesFromAny(ref tdts, ptr, (short)(dataBase + fmtINT64), 1, 64, length, offset);
					}
					break;
				}
				case fmtFLOAT :
				{
					if (data is Array)
					{
						if(((Array)data).Rank != 1)
							return errInvalidArgument;

						err = native.PutValuesFromFloatEx(ref tdts, (float[])data, length, offset);
					}
					else
					{
						float[] tdata = new float[] {(float)data};
						err = native.PutValuesFromFloatEx(ref tdts, tdata, 1, 0);
					}
					break;
				}
				case fmtDOUBLE :
				{
					if (data is Array)
					{
						if(((Array)data).Rank != 1)
							return errInvalidArgument;

						err = native.PutValuesFromDoubleEx(ref tdts, (double[])data, length, offset);
					}
					else
					{
						double[] tdata = new double[] {(double)data};
						err = native.PutValuesFromDoubleEx(ref tdts, tdata, 1, 0);
					}
					break;
				}
				case fmtTAGGED :
				{
					Type dataType = data.GetType();
					string cname = getStructName(data);
					int csiz;
					if ((csiz = native.GetStructSize(cname)) > 0)
					{
						if (new string(tdts.dTag).CompareTo(cname) != 0)
							return errTagMismatch;

						if (dataType.IsArray)
						{
							int count = 0;
							int len = ((Array)data).Length;
							object element;
							IntPtr ptr = tdts.data;
							for (int i = 0; length > 0 && i < len && count < tdts.dArrayLength; i++)
							{
								// The source index wraps modulo length, so offset rotates which
								// element goes first, e.g. length 4 and offset 1 gives order
								// 1,2,3,0; a length of zero marshals nothing, and at most
								// dArrayLength elements are marshalled.
								element = ((Array)data).GetValue((i + offset) % length);
								Marshal.StructureToPtr(element, ptr, true);
								ptr = new IntPtr(ptr.ToInt64() + csiz);
								count++;
							}
							// After the loop, length is cut to the number of elements actually
							// marshalled so the trimming below matches what was written.
							if (count < length)
								length = count;
						}
						else
						{
							Marshal.StructureToPtr(data, tdts.data, true);
						}
					}
					err = 0;
					break;
				}
				default :
				{
					// Formats without a dedicated case go through the generic copy with their size
					// in bytes from Formats.
					int siz = Formats.GetSizeInBytes(tFormat);
					{
						if (data is Array)
						{
							if(((Array)data).Rank != 1)
								return errInvalidArgument;

							IntPtr ptr = GetTineDataPtr(data);
							err = native.PutValuesFromAny(ref tdts, ptr, (short)(dataBase + tFormat), 1, siz, length, offset);
						}
						else
						{
							IntPtr dptr = GetTineDataPtr(data);
							err = native.PutValuesFromAny(ref tdts, dptr, (short)(dataBase + tFormat), 1, siz, length, offset);
						}
					}
					break;
				}
			}
			// Writes can only shrink the announced length, never enlarge it, so a shorter write
			// also shortens what is later sent.
			if (length < tdts.dArrayLength)
				tdts.dArrayLength = (uint)length;
			return err;
		}//public int PutData(object data, int length, int offset)

		/// <summary>
		/// copies the values from the given managed data object
		/// to the internal Tine C type directory that is used by the 
		/// native Tine library.
		/// </summary>
		/// <param name="data">The managed data object</param>
		/// <param name="row">the offset referring to the internal data object</param>
		/// <param name="length">the lenght of the elements to be copied</param>
		/// <param name="offset">the offset to be applied before copying starts</param>
		/// <returns></returns>
		public int PutData(object data, int row, int length, int offset)
		{
			int err = errInvalidFormat;
			if (!(data is Array))
				return errInvalidArgument; 
			
			// This overload only takes 2-D arrays; one row is copied out element by element into a
			// 1-D temporary before the native call.
			if (((Array)data).Rank !=2)
				return errInvalidArgument;

			int dataFmt = GetTineType(data);
			switch (dataFmt)
			{
				case fmtBYTE :
				{
					byte[] tdata = new byte[length];
					// Reads data[row, 0..length); a length beyond the row size throws
					// IndexOutOfRangeException.
					for(int i=0; i<length; i++)
						tdata[i] = ((byte[,])data)[row, i];
					
					err = native.PutValuesFromByteEx(ref tdts, tdata, (int)length, offset);
					break;
				}
				case fmtINT16 :
				{
					if (data is Int16[,])
					{
						Int16[] tdata = new Int16[length];
						for(int i=0; i<length; i++)
							tdata[i] = ((Int16[,])data)[row, i];
						
						err = native.PutValuesFromShortEx(ref tdts, (Int16[])tdata, (int)length, offset);
					}
					else if (data is UInt16[,])
					{
						UInt16[] tdata = new UInt16[length];
						for(int i=0; i<length; i++)
							tdata[i] = ((UInt16[,])data)[row, i];
						
						err = native.PutValuesFromUnsignedShortEx(ref tdts, (UInt16[])tdata, (int)length, offset);
					}
					break;
				}
				case fmtINT32 :
				{
					if (data is Int32[,])
					{
						int[] tdata = new int[length];
						for(int i=0; i<length; i++)
							tdata[i] = ((Int32[,])data)[row, i];
						
						err = native.PutValuesFromLongEx(ref tdts, (int[])tdata, (int)length, offset);
					}
					else if (data is UInt32[,])
					{
						uint[] tdata = new uint[length];
						for(int i=0; i<length; i++)
							tdata[i] = ((UInt32[,])data)[row, i];
						
						err = native.PutValuesFromUnsignedLongEx(ref tdts, (uint[])tdata, (int)length, offset);
					}
					break;
				}
				case fmtINT64 :
				{
					// 64-bit rows are not supported from a 2-D array and are reported as a
					// dimension mismatch.
					err = errDimensionMismatch;
					break;
				}
				case fmtDOUBLE :
				{
					double[] tdata = new double[length];
					for(int i=0; i<length; i++)
						tdata[i] = ((double[,])data)[row, i];
					err = native.PutValuesFromDoubleEx(ref tdts, (double[])tdata, (int)length, offset);
					
					break;
				}
				case fmtFLOAT :
				{
					float[] tdata = new float[length];
					for(int i=0; i<length; i++)
						tdata[i] = ((float[,])data)[row, i];
					err = native.PutValuesFromFloatEx(ref tdts, (float[])tdata, (int)length, offset);
					break;
				}
				default:
				{
					break;
				}
			}//switch(dataFmt)
			if (length < tdts.dArrayLength)
				tdts.dArrayLength = (uint)length;
			return err;
		}//public int PutData(object data, int row, int length, int offset)
		
		public double GetDataTimeStamp()
		{
			return tdts.dTimeStamp;
		}
		
		public void SetDataTimeStamp(double timestamp)
		{
			tdts.dTimeStamp = timestamp;
		}

		public int GetSystemStamp()
		{
			return tdts.sysStamp;
		}

/// <summary>
/// 
/// </summary>
/// <param name="sysStamp">The sys stamp.</param>
		public void SetSystemStamp(int sysStamp)
		{
			tdts.sysStamp = sysStamp;
		}

		public int GetUserStamp()
		{
			return tdts.dStamp;
		}

/// <summary>
/// 
/// </summary>
/// <param name="userStamp">The user stamp.</param>
		public void SetUserStamp(int userStamp)
		{
			tdts.dStamp = userStamp;
		}

		public uint GetDataArrayLength()
		{
			return tdts.dArrayLength;
		}
		
/// <summary>
/// 
/// </summary>
/// <param name="len">The len.</param>
		public void SetDataArrayLength(uint len)
		{
			tdts.dArrayLength = len;
		}
		
		/// <summary>
		/// The stored format carries dataBase (512) on top of the wire code; modulo 256 strips it,
		/// e.g. 512 + fmtINT32 (3) = 515, and 515 % 256 = 3. fmtINVALID (255) plus 512 is 767,
		/// which also reduces back to 255.
		/// </summary>
		public int GetDataFormat()
		{
			// Only works because dataBase is a multiple of 256 and every format code is below 256;
			// changing dataBase to something else would break this.
			return tdts.dFormat % 256;
		}

		public String GetDataTag()
		{
			if (tdts.dTag != null)
				return new string(tdts.dTag);
			return "";
		}

		private GCHandle gchData;

/// <summary>
/// registers a structure type with the tine.net API
/// </summary>
/// <param name="tstruct">this is a structure object that defines all members needed to define the structure, as well as the structure name</param>
/// <returns></returns>
		public static int RegisterStructure(Object tstruct)
		{
			// The registered structure is kept in structLst for the life of the process; this
			// method always returns 0.
			structLst.Add(new TTaggedStruct(tstruct));			
			return 0;
		}
	    static List<TTaggedStruct> structLst = new List<TTaggedStruct>();
	}//public class TDataType
}//namespace tine
