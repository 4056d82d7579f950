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
				case 0: case 1: case 2: case 3: case 4: case 5: case 6: case 33:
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
				case 0: return 8;  // double
				case 1: return 2;  // int16
				case 2: return 1;  // byte
				case 3: return 4;  // int32
				case 4: return 1;  // char
				case 5: return 4;  // float
				case 6: return 8;  // int64
				case 7: return 1;  // tagged: counted in bytes
				case 8: return 8;  // NAME8
				case 9: return 16; // NAME16
				case 10: return 24; // NAME16FI
				case 13: return 32; // NAME32
				case 14: case 15: case 31: return 8; // FLTINT, INTINT, FLTFLT
				case 18: case 25: case 26: case 43: return 12; // INTFLTINT, FLTFLTINT, FLTINTINT, INTINTINT
				case 19: return 48; // NAME48
				case 20: return 12; // NAME8I
				case 21: return 20; // NAME16I
				case 22: return 36; // NAME32I
				case 23: return 52; // NAME48I
				case 24: return 96; // DUSTRING
				case 27: case 29: case 30: case 34: case 35: return 16; // INTFLTFLTFLT, INTINTINTINT, DWINDOW, INTINTFLTFLT, FLTINTFLTINT
				case 33: return 1;  // bool
				case 36: return 64; // NAME64
				case 37: return 68; // NAME64I
				case 40: return 16; // DBLDBL
				case 41: return 32; // NAME16DBLDBL
				case 42: return 24; // NAME16II
				case 44: return 48; // NAME32DBLDBL
				case 45: return 80; // NAME64DBLDBL
				case 48: return 24; // DBLDBLDBL
				case 49: return 88; // NAME64DBLDBLDBL
				case 54: return 72; // NAME64DBL
				case 57: return 1;  // string
				default: return 0;
			}
		}
	}
}
