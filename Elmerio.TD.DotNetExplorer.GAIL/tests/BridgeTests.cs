/*
 * Drives one GAILInterop instance the way a native caller would. Each test loads this test
 * assembly, creates Sample objects by class name, and calls methods, statics and properties with
 * XML parameter payloads. A result comes back in two steps: a call that reports success and the
 * payload size, then GetResultPayload, and the helpers check the two against each other. The tests
 * also pin the exact error texts read through GetGAILLastError.
 */
using System;
using System.IO;
using Xunit;

namespace Elmerio.TD.DotNetExplorer.GAIL.Tests
{
	// What a native SAL program does through GAILWrapper.dll, here through GAILInterop itself.
	public class BridgeTests
	{
		const string SampleClass = "Elmerio.TD.DotNetExplorer.GAIL.Tests.Samples.Sample";
		readonly GAILInterop gail;

		/// <summary>
		/// xUnit builds a fresh instance for each test, so every test gets its own GAILInterop. The
		/// assembly is loaded from its folder and its file name, given as two separate arguments.
		/// </summary>
		public BridgeTests()
		{
			gail = new GAILInterop();
			string file = typeof(BridgeTests).Assembly.Location;
			Assert.True(gail.LoadCustomAssembly(Path.GetDirectoryName(file), Path.GetFileName(file)));
		}

		/// <summary>
		/// Returns the ID under which the bridge keeps the new object. An empty payload selects the
		/// default constructor; a Parameters element holding a String selects the string
		/// constructor.
		/// </summary>
		int Create(string parameters)
		{
			int id = 0;
			Assert.True(gail.CreateObject(SampleClass, ref id, parameters));
			return id;
		}

		/// <summary>
		/// Wraps the arguments in a Parameters element. It checks that the size reported by the
		/// call equals the length of the payload fetched afterwards.
		/// </summary>
		string Invoke(int id, string method, string parameters)
		{
			int size = 0;
			string result = null;
			Assert.True(gail.InvokeMethod_Overload1(id, method, "<Parameters>" + parameters + "</Parameters>", ref size));
			gail.GetResultPayload(ref result);
			Assert.Equal(size, result.Length);
			return result;
		}

		/// <summary>
		/// Builds the reference by which the bridge finds an object it already holds, made of its
		/// ID and its class.
		/// </summary>
		static string Obj(int id)
		{
			return "<ObjectInstance><ObjectID>" + id + "</ObjectID><Class>" + SampleClass + "</Class></ObjectInstance>";
		}

		[Fact]
		public void CreatesObjectsAndCallsOverloadsRefOutAndObjects()
		{
			int plain = Create("");
			int named = Create("<Parameters><String>bob</String></Parameters>");

			// Both Add overloads take two arguments, so only the element kind and numtype tell the
			// Int32 call apart from the string call.
			Assert.Equal("<Parameter><NUMBER>5</NUMBER></Parameter>", Invoke(plain, "Add", "<Number numtype=\"Int32\">2</Number><Number numtype=\"Int32\">3</Number>"));
			Assert.Equal("<Parameter><STRING>a|b</STRING></Parameter>", Invoke(plain, "Add", "<String>a</String><String>b</String>"));
			// ref and out results follow the (void) return in declaration order
			Assert.Equal("<Parameter><NUMBER>14</NUMBER><STRING>was 7</STRING></Parameter>",
				Invoke(plain, "Swap", "<Number numtype=\"Int32\" byref=\"true\">7</Number><String byref=\"true\"></String>"));

			// an object passed in by its ID, and an object returned under a new ID and passed back
			Assert.Equal("<Parameter><STRING>bob</STRING></Parameter>", Invoke(plain, "NameOf", Obj(named)));
			string child = Invoke(named, "Child", "");
			// The new ID is the text after the ObjectID start tag, up to the next tag. The 10 is
			// the length of that start tag.
			int childID = int.Parse(child.Substring(child.IndexOf("<ObjectID>") + 10).Split('<')[0]);
			Assert.Contains("<Class>" + SampleClass + "</Class>", child);
			Assert.Equal("<Parameter><STRING>bob.child</STRING></Parameter>", Invoke(plain, "NameOf", Obj(childID)));
			// an object passed for a parameter declared as a base class
			Assert.Equal("<Parameter><BOOLEAN>TRUE</BOOLEAN></Parameter>", Invoke(plain, "Is", Obj(plain)));
		}

		[Fact]
		public void PassesArraysEnumsAndDatesAndCallsStatics()
		{
			int id = Create("");
			Assert.Equal("<Parameter><NUMBER>6</NUMBER></Parameter>", Invoke(id, "Sum",
				"<Array><ArrayType>System.Int32</ArrayType><ArrayValues><Number>1</Number><Number>2</Number><Number>3</Number></ArrayValues></Array>"));
			Assert.Equal("<Parameter><ARRAY length=\"3\"><NUMBER>0</NUMBER><NUMBER>1</NUMBER><NUMBER>2</NUMBER></ARRAY></Parameter>",
				Invoke(id, "Range", "<Number numtype=\"Int32\">3</Number>"));
			Assert.Equal("<Parameter><NUMBER>5</NUMBER></Parameter>", Invoke(id, "Next",
				"<Enum><Value>0</Value><Type>Elmerio.TD.DotNetExplorer.GAIL.Tests.Samples.Color</Type></Enum>"));
			// The expected text is the following day, formatted by DateTime.ToString in the
			// current culture; the input crosses a leap day.
			string next = Invoke(id, "NextDay", "<DateTime>2024-02-28</DateTime>");
			Assert.Contains(new DateTime(2024, 2, 29).ToString(), next);

			int size = 0;
			string result = null;
			// InvokeMethod_Overload2 takes a class name instead of an object ID, for static
			// methods. A void method yields an ObjectNull payload.
			Assert.True(gail.InvokeMethod_Overload2(SampleClass, "Twice", "<Parameters><Number numtype=\"Int32\">21</Number></Parameters>", ref size));
			gail.GetResultPayload(ref result);
			Assert.Equal("<Parameter><NUMBER>42</NUMBER></Parameter>", result);
			Assert.True(gail.InvokeMethod_Overload2(SampleClass, "Nothing", "<Parameters></Parameters>", ref size));
			gail.GetResultPayload(ref result);
			Assert.Equal("<Parameter><ObjectNull /></Parameter>", result);
		}

		[Fact]
		public void SetsAndGetsPropertiesAndReportsErrorsAndReleases()
		{
			int id = Create("");
			int size = 0;
			string result = null;
			// Properties are reached by accessor name, such as set_Name and get_Name, or by the
			// plain name, as with Shade below.
			Assert.True(gail.SetProperty(id, "set_Name", "<Parameters><String>ann</String></Parameters>"));
			Assert.True(gail.GetProperty(id, "get_Name", ref size));
			gail.GetResultPayload(ref result);
			Assert.Equal("<Parameter><STRING>ann</STRING></Parameter>", result);
			Assert.True(gail.SetProperty(id, "set_Shade", "<Parameters><Enum><Value>5</Value><Type>Elmerio.TD.DotNetExplorer.GAIL.Tests.Samples.Color</Type></Enum></Parameters>"));
			Assert.True(gail.GetProperty(id, "Shade", ref size));
			gail.GetResultPayload(ref result);
			// An enum property comes back as its numeric value, 5 for Blue.
			Assert.Equal("<Parameter><NUMBER>5</NUMBER></Parameter>", result);

			string error = null;
			Assert.False(gail.InvokeMethod_Overload1(id, "Nope", "<Parameters></Parameters>", ref size));
			Assert.True(gail.GetGAILLastError(ref error));
			Assert.Equal("Unable to load method Nope from class Sample", error);

			// After release the ID no longer resolves, so the call fails with the locate error
			// rather than a method error.
			Assert.True(gail.ReleaseObject(id));
			Assert.False(gail.InvokeMethod_Overload1(id, "Add", "", ref size));
			gail.GetGAILLastError(ref error);
			Assert.Equal("Unable to locate object by id: " + id, error);
		}
	}
}
