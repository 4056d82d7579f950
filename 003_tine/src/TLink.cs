namespace tine
{
	/// <summary>How a link is called: once passively, at once, delayed, or as a plain read.</summary>
	public enum LinkCode : short
	{
		LNK_READ = 1,
		LNK_PASSIVE = 2,
		LNK_IMMEDIATE = 3,
		LNK_DELAYED = 4
	}

	/// <summary>
	/// A synchronous call to a device address and property: dout receives, din sends.
	/// </summary>
	public class TLink
	{
		string devName;
		string devProperty;
		TDataType dout;
		TDataType din;
		LinkCode code;
		int status;

		public TLink()
		{
		}

		public TLink(string devName, string devProperty, TDataType dout, TDataType din, LinkCode code)
		{
			Attach(devName, devProperty, dout, din, code);
		}

		/// <summary>Points the link at another address and data, then executes it.</summary>
		public int Execute(string devName, string devProperty, TDataType dout, TDataType din, LinkCode code, int timeout)
		{
			Attach(devName, devProperty, dout, din, code);
			return Execute(timeout);
		}

		void Attach(string devName, string devProperty, TDataType dout, TDataType din, LinkCode code)
		{
			this.devName = devName;
			this.devProperty = devProperty;
			this.dout = dout;
			this.din = din;
			this.code = code;
		}

		/// <summary>
		/// Hands a tagged input to its native buffer, makes the call, keeps the status, and gives
		/// dout the length that came back; tagged output is copied back into its managed array.
		/// </summary>
		public int Execute(int timeout)
		{
			din.PutData();
			DTYPE dto = dout.GetDTYPE();
			DTYPE dti = din.GetDTYPE();
			status = native.ExecLink(devName, devProperty, ref dto, ref dti, (short)code, timeout);
			if (status == 0)
			{
				dout.SetDataArrayLength(dto.dArrayLength);
				if (dout.GetReferencedDataObject() != null)
					dout.GetData(dout.GetReferencedDataObject());
			}
			return status;
		}

		public int GetStatus()
		{
			return status;
		}
	}
}
