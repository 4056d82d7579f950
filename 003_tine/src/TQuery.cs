using w4.tango;

namespace tine
{
	public static class TQuery
	{
		/// <summary>
		/// Fills prpList with the information of the property on the server; count gives the room
		/// and gets the number filled. Answers a status.
		/// </summary>
		public static int GetPropertyInformation(string srvName, string devProperty, PrpQueryStruct[] prpList, ref int count)
		{
			return native.GetPropertyInformation(srvName, devProperty, prpList, ref count);
		}
	}
}

namespace w4.tango
{
	using System.Runtime.InteropServices;

	/// <summary>A property's information: its number of elements and its format.</summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct PrpQueryStruct
	{
		public int prpSize;
		public short prpFormat;

		public static string getStructTag()
		{
			return "PrpQueryStruct";
		}
	}
}
