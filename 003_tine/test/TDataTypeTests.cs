/*
 * Runs xUnit tests of TDataType, TLink and TQuery against the native library, giving each test a
 * fresh instance and its own folder for written properties. The constructor points TINE_STORE at
 * that folder and registers TestRec, and Dispose removes the folder. Write links store data under
 * an address and property, and later read links or queries at the same address get it back, so the
 * steps within a test depend on their order.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using w4.tango;
using Xunit;

namespace tine.Tests
{
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi, Pack = 1)]
	public struct TestRec
	{
		[MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)] public char[] name;
		public int value;
	}

	[StructLayout(LayoutKind.Sequential, Pack = 1)]
	public struct Unregistered
	{
		public int value;
	}

	/// <summary>
	/// TDataType, TLink and TQuery as OpHist uses them, against the stand-in's property store
	/// (stubs/tine) in a temporary folder.
	/// </summary>
	public class TDataTypeTests : IDisposable
	{
		/// <summary>
		/// The "N" format gives 32 hex digits with no hyphens, which makes the folder name unique
		/// to each test instance.
		/// </summary>
		readonly string store = Path.Combine(Path.GetTempPath(), "tinetest" + Guid.NewGuid().ToString("N"));
		/// <summary>
		/// Wraps no data; it fills the unused side of each link, such as the output of a pure
		/// write.
		/// </summary>
		readonly TDataType tnull = new TDataType(IntPtr.Zero);

		public TDataTypeTests()
		{
			Environment.SetEnvironmentVariable("TINE_STORE", store);
			// An array is passed, so the registered type is its element type, TestRec, which later
			// gets format 7 and its tag.
			TDataType.RegisterStructure(new TestRec[1]);
		}

		public void Dispose()
		{
			if (Directory.Exists(store))
				Directory.Delete(store, true);
		}

		static TestRec Rec(string name, int value)
		{
			// The name array holds exactly 8 chars to match SizeConst; unused places stay '\0',
			// which is why the assertions trim them.
			TestRec r = new TestRec { name = new char[8], value = value };
			name.CopyTo(0, r.name, 0, name.Length);
			return r;
		}

		[Fact]
		public void WrapsValuesWithFormatLengthAndTag()
		{
			TDataType doubles = new TDataType(new double[5]);
			Assert.Equal(0, doubles.GetDataFormat());
			Assert.Equal(5u, doubles.GetDataArrayLength());

			TDataType names = new TDataType(new NAME64[3]);
			Assert.Equal(36, names.GetDataFormat());
			Assert.Equal(3u, names.GetDataArrayLength());

			TDataType recs = new TDataType(new TestRec[4]);
			Assert.Equal(7, recs.GetDataFormat());
			Assert.Equal(4u, recs.GetDataArrayLength());
			Assert.Equal("TestRec", recs.GetDataTag().TrimEnd('\0'));
		}

		static TDataType Wrap(double value)
		{
			// The value is Wrap's own parameter, so the wrapper must keep its own copy to read 2.5
			// back later.
			return new TDataType(ref value);
		}

		[Fact]
		public void SingleValuesAreHeldInTheirOwnCopy()
		{
			// The second call reuses the first one's stack frame.
			TDataType first = Wrap(2.5), second = Wrap(9);
			TDataType boxed = new TDataType((object)4.5);
			double d = 0;
			Assert.Equal(0, first.GetData(ref d));
			Assert.Equal(2.5, d);
			Assert.Equal(0, boxed.GetData(ref d));
			Assert.Equal(4.5, d);
		}

		[Fact]
		public void OnlyRegisteredStructuresAreTagged()
		{
			// The format is 255 before registration; registering one plain instance also works,
			// because its own type is used.
			Assert.Equal(255, new TDataType(new Unregistered[2]).GetDataFormat());
			TDataType.RegisterStructure(new Unregistered());
			TDataType data = new TDataType(new Unregistered[2]);
			Assert.Equal(7, data.GetDataFormat());
			Assert.Equal("Unregistered", data.GetDataTag().TrimEnd('\0'));
		}

		[Fact]
		public void GetDataConvertsTheFormat()
		{
			TDataType ints = new TDataType(new int[] { 1, -2, 300 });
			double[] d = new double[3];
			Assert.Equal(0, ints.GetData(d));
			Assert.Equal(new double[] { 1, -2, 300 }, d);
			short[] s = new short[4];
			// Two values land starting at index 2, so s[2] = 1 and s[3] = -2, while indexes 0 and
			// 1 stay 0.
			Assert.Equal(0, ints.GetData(s, 2, 2));
			Assert.Equal(new short[] { 0, 0, 1, -2 }, s);
			float f = 0;
			// A single target receives the first element, 1.
			Assert.Equal(0, ints.GetData(ref f));
			Assert.Equal(1f, f);
		}

		[Fact]
		public void PutDataWritesFromTheOffset()
		{
			double[] target = new double[5];
			TDataType data = new TDataType(target);
			// The two ints go to index 3 onward, giving target[3] = 7 and target[4] = 8, converted
			// to double.
			Assert.Equal(0, data.PutData(new int[] { 7, 8 }, 2, 3));
			Assert.Equal(new double[] { 0, 0, 0, 7, 8 }, target);
			// A shorter write also shortens what is later sent.
			Assert.Equal(2u, data.GetDataArrayLength());
		}

		[Fact]
		public void AFormatThatCannotBeConvertedIsAnError()
		{
			TDataType names = new TDataType(new NAME64[1]);
			// Names cannot become doubles, so the call answers a nonzero status.
			Assert.NotEqual(0, names.GetData(new double[1]));
		}

		[Fact]
		public void LinkWritesAStructureArrayAndAnotherReadsItBack()
		{
			TestRec[] sent = { Rec("first", 1), Rec("second", 2), Rec("third", 3) };
			TDataType din = new TDataType(sent);
			// Only the first two of the three records are sent.
			din.SetDataArrayLength(2);
			TLink write = new TLink("/CTX/SRV/DEV", "RECS", tnull, din, LinkCode.LNK_IMMEDIATE);
			// Execute first fills din's native buffer; with 12-byte records, the third record's
			// value sits at byte 32.
			Assert.Equal(0, write.Execute(100));
			// Only the two records sent reach the native buffer (12 bytes each).
			Assert.Equal(0, Marshal.ReadInt32(din.GetDTYPE().data, 2 * 12 + 8));

			TestRec[] got = new TestRec[10];
			TDataType dout = new TDataType(got);
			// The trailing slash still reaches the entry the write made.
			TLink read = new TLink("/CTX/SRV/DEV/", "RECS", dout, tnull, LinkCode.LNK_PASSIVE);
			Assert.Equal(0, read.Execute(100));
			Assert.Equal(0, read.GetStatus());
			Assert.Equal(2u, dout.GetDataArrayLength());
			Assert.Equal("second", new string(got[1].name).TrimEnd('\0'));
			Assert.Equal(2, got[1].value);
			// Records beyond the returned count are untouched, and a default TestRec has a null
			// name.
			Assert.Null(got[2].name);

			// An empty array is sent too, as a configuration with no profiles is.
			din.SetDataArrayLength(0);
			Assert.Equal(0, write.Execute(100));
			Assert.Equal(0, read.Execute(100));
			Assert.Equal(0u, dout.GetDataArrayLength());
		}

		[Fact]
		public void LinkWritesASingleStructureAndAnotherReadsItIntoItsBox()
		{
			object sent = Rec("single", 7);
			Assert.Equal(0, new TLink("/CTX/SRV/DEV", "REC", tnull, new TDataType(sent), LinkCode.LNK_IMMEDIATE).Execute(100));
			// The read copies into this boxed TestRec, so the cast shows the written values.
			object got = new TestRec();
			Assert.Equal(0, new TLink("/CTX/SRV/DEV", "REC", new TDataType(got), tnull, LinkCode.LNK_PASSIVE).Execute(100));
			Assert.Equal(7, ((TestRec)got).value);
			Assert.Equal("single", new string(((TestRec)got).name).TrimEnd('\0'));
		}

		static WeakReference Abandoned()
		{
			// Kept in its own method so that no local in the test frame keeps the array reachable.
			return new WeakReference(new TDataType(new TestRec[3]).GetDataObject());
		}

		[Fact]
		public void AnAbandonedStructureArrayIsCollected()
		{
			WeakReference wrapped = Abandoned();
			GC.Collect();
			GC.WaitForPendingFinalizers();
			// A second collection frees anything the finalizers released.
			GC.Collect();
			Assert.False(wrapped.IsAlive);
		}

		[Fact]
		public void LinkReadsANameList()
		{
			NAME64[] sent = new NAME64[2];
			sent[0].SetName("CTXA");
			sent[1].SetName("CTXB");
			// The parameterless link is aimed at its address and executed in a single call.
			Assert.Equal(0, new TLink().Execute("/SITE/ENS", "CONTEXTS", tnull, new TDataType(sent), LinkCode.LNK_IMMEDIATE, 100));

			NAME64[] names = new NAME64[100];
			TDataType dout = new TDataType(names);
			Assert.Equal(0, new TLink("/SITE/ENS", "CONTEXTS", dout, tnull, LinkCode.LNK_PASSIVE).Execute(100));
			Assert.Equal(2u, dout.GetDataArrayLength());
			Assert.Equal("CTXB", names[1].GetName());
		}

		[Fact]
		public void CommandLinkLeavesItsTraceAndIsQueried()
		{
			Assert.Equal(0, new TLink("/CTX/STATE", "RESTART", tnull, tnull, LinkCode.LNK_IMMEDIATE).Execute(100));
			// An empty command still leaves a file, with one folder for each path segment.
			Assert.True(File.Exists(Path.Combine(store, "CTX/STATE/RESTART")));

			Assert.Equal(0, new TLink("/CTX/HISTORY", "STATECNT", tnull, new TDataType(new int[4]), LinkCode.LNK_IMMEDIATE).Execute(100));
			PrpQueryStruct[] info = new PrpQueryStruct[2];
			// The count gives room for one entry, even though the array holds two.
			int count = 1;
			Assert.Equal(0, TQuery.GetPropertyInformation("/CTX/HISTORY", "STATECNT", info, ref count));
			Assert.Equal(4, info[0].prpSize);
			Assert.Equal(3, info[0].prpFormat);
		}

		[Fact]
		public void MissingEntryAnswersANonZeroStatus()
		{
			TLink link = new TLink("/CTX/NOSRV", "NOPRP", new TDataType(new NAME64[1]), tnull, LinkCode.LNK_PASSIVE);
			Assert.NotEqual(0, link.Execute(100));
			// GetStatus keeps the same failed status that Execute returned.
			Assert.NotEqual(0, link.GetStatus());
			PrpQueryStruct[] info = new PrpQueryStruct[1];
			int count = 1;
			Assert.NotEqual(0, TQuery.GetPropertyInformation("/CTX/NOSRV", "NOPRP", info, ref count));
		}
	}
}
