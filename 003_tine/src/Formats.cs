using static tine.TDataType;

namespace tine
{
	/// <summary>
	/// Properties of the format codes TDataType lists; a format may carry the data base (512).
	/// </summary>
	public static class Formats
	{
		/// <summary>
		/// Single numbers, booleans and characters are primitive; records and tagged data are not.
		/// </summary>
		public static bool IsPrimitive(int format)
		{
			switch (format % 256)
			{
				case fmtDOUBLE: case fmtINT16: case fmtBYTE: case fmtINT32: case fmtCHAR: case fmtFLOAT: case fmtINT64: case fmtBOOL:
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// The size of one element: 4 per int or float, 8 per double, the name's length for names.
		/// </summary>
		public static int GetSizeInBytes(int format)
		{
			switch (format % 256)
			{
				case fmtDOUBLE: return 8;
				case fmtINT16: return 2;
				case fmtBYTE: return 1;
				case fmtINT32: return 4;
				case fmtCHAR: return 1;
				case fmtFLOAT: return 4;
				case fmtINT64: return 8;
				case fmtTAGGED: return 1;  // counted in bytes
				case fmtNAME8: return 8;
				case fmtNAME16: return 16;
				case fmtNAME16FI: return 24;
				case fmtNAME32: return 32;
				case fmtFLTINT: case fmtINTINT: case fmtFLTFLT: return 8;
				case fmtINTFLTINT: case fmtFLTFLTINT: case fmtFLTINTINT: case fmtINTINTINT: return 12;
				case fmtNAME48: return 48;
				case fmtNAME8I: return 12;
				case fmtNAME16I: return 20;
				case fmtNAME32I: return 36;
				case fmtNAME48I: return 52;
				case fmtDUSTRING: return 96;
				case fmtINTFLTFLTFLT: case fmtINTINTINTINT: case fmtDWINDOW: case fmtINTINTFLTFLT: case fmtFLTINTFLTINT: return 16;
				case fmtBOOL: return 1;
				case fmtNAME64: return 64;
				case fmtNAME64I: return 68;
				case fmtDBLDBL: return 16;
				case fmtNAME16DBLDBL: return 32;
				case fmtNAME16II: return 24;
				case fmtNAME32DBLDBL: return 48;
				case fmtNAME64DBLDBL: return 80;
				case fmtDBLDBLDBL: return 24;
				case fmtNAME64DBLDBLDBL: return 88;
				case fmtNAME64DBL: return 72;
				case fmtSTRING: return 1;
				default: return 0;
			}
		}
	}
}
