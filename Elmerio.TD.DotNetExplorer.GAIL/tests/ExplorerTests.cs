/*
 * Checks the explorer side. A GAssemblyList loads assemblies by path or by full name, lists their
 * classes with methods, properties, constructors, constants and enum items, and records referenced
 * assemblies. LibManager then writes a SAL proxy (.apl) and a symbol file (.axl) for chosen
 * classes into a temporary folder, and the tests match fixed lines in both files. The last test
 * requires two generation runs to give identical text.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Reflection;
using Xunit;

namespace Elmerio.TD.DotNetExplorer.GAIL.Tests
{
	// Explore an assembly, then generate its SAL proxy (.apl) and symbol file (.axl).
	public class ExplorerTests
	{
		static readonly string TestFile = typeof(ExplorerTests).Assembly.Location;
		const string Ns = "Elmerio.TD.DotNetExplorer.GAIL.Tests.Samples.";

		[Fact]
		public void ListsClassesMethodsPropertiesEnumsAndConstants()
		{
			GAssemblyList list = new GAssemblyList();
			IGAssembly byPath = list.AddCustom(TestFile);
			// A GAC assembly is added by its full display name, yet its Name is the short one.
			IGAssembly byName = list.AddGAC("System.Xml, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089");
			Assert.Equal("System.Xml", byName.Name);
			Assert.NotNull(list.FindClass("System.Xml.XmlDocument"));

			byPath.LoadAllClasses();
			IGClass sample = list["Elmerio.TD.DotNetExplorer.GAIL.Tests.dll"].Classes[Ns + "Sample"];
			Assert.True(byPath.Classes[Ns + "Color"].InternalObjectType.IsEnum);
			// The member list is read only after GetSalClass(false), and the assertions below
			// depend on that order.
			sample.GetSalClass(false);
			Assert.Contains(sample.GMethodListObject, m => m is GMethod && m.Name == "Swap");
			Assert.Contains(sample.GMethodListObject, m => m is GProperty && m.Name == "get_Name");
			Assert.Contains(sample.GMethodListObject, m => m is GConstructor);
			// The constant is found by the end of its name, which leaves open any prefix the
			// explorer adds. Its value comes back as text.
			Assert.Equal("10", sample.ConstantList.Single(c => c.Name.EndsWith("_Limit")).Value);
			// Offset has a long underlying type, so this checks that a negative item is read as
			// -1.
			Assert.Equal(-1, new GEnum(byPath, typeof(Samples.Offset)).EnumItems.Single(e => e.mItemName == "Before").mItemValue);

			// each referenced assembly is listed once, however often the references are loaded
			list.LoadReleatedAssemblies(byPath);
			// The count after the first load is the baseline, and a second load must not grow the
			// list.
			int count = list.Count;
			list.LoadReleatedAssemblies(byPath);
			Assert.Equal(count, list.Count);
			Assert.Equal(byPath.NETAssembly.GetReferencedAssemblies().Length, byPath.ReferencedAssemblies.Count);
			// a reference that cannot be loaded is left out, not listed without its assembly
			IGAssembly broken = new CustomAssembly(Path.GetFileName(TestFile), Path.GetDirectoryName(TestFile)) { NETAssembly = new MissingReference() };
			list.LoadReleatedAssemblies(broken);
			Assert.Empty(broken.ReferencedAssemblies);
		}

		/// <summary>
		/// An Assembly subclass whose only override reports a single reference, to an assembly that
		/// does not exist.
		/// </summary>
		class MissingReference : Assembly
		{
			public override AssemblyName[] GetReferencedAssemblies() { return new[] { new AssemblyName("Missing, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null") }; }
		}

		[Fact]
		public void AssemblyAddedHandlerCanCancelTheScan()
		{
			GAssemblyList list = new GAssemblyList();
			// Setting Cancel in the handler stops the folder scan after the first assembly, so the
			// list keeps one entry.
			list.AssemblyAdded += args => args.Cancel = true;
			list.Assemblies(Path.GetDirectoryName(TestFile));
			Assert.Single(list);
		}

		[Fact]
		public void GeneratesProxyAndSymbolFile()
		{
			// A random folder under the temp path keeps runs apart. It is deleted at the end,
			// which is reached only when every assertion passes.
			string outDir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
			Directory.CreateDirectory(outDir);
			LibManager lib = new LibManager();
			Assert.True(lib.LoadCustomAssembly(Path.GetDirectoryName(TestFile), Path.GetFileName(TestFile)));
			IGAssembly assembly = lib.AssemblyList["Elmerio.TD.DotNetExplorer.GAIL.Tests"];

			Assert.True(lib.GenerateProxy(assembly, new ArrayList { Ns + "Sample" }, outDir, false));
			lib.ExportSymbols(outDir);

			string apl = File.ReadAllText(Path.Combine(outDir, "Elmerio.TD.DotNetExplorer.GAIL.Tests.apl"));
			Assert.Contains("Functional Class: Elmerio_TD_GAIL_CNETBase", apl);
			Assert.Contains("Library name: GAILWrapper.dll", apl);
			// Leading tabs are part of the expected text: four for the bridge's external
			// functions, and three for the global function checked below.
			Assert.Contains("\t\t\t\tFunction: GAIL_InvokeMethod_Overload1", apl);
			Assert.Contains("Functional Class: Elmerio_TD_DotNetExplorer_GAIL_Tests_Samples_Sample", apl);
			Assert.Contains("Class: System_Object", apl);
			// the static method is a global function, the enum a dependency of Next
			Assert.Contains("\t\t\tFunction: Elmerio_TD_DotNetExplorer_GAIL_Tests_Samples_Sample_Twice", apl);
			Assert.Contains("Enumeration: Elmerio_TD_DotNetExplorer_GAIL_Tests_Samples_Color", apl);
			// object parameters are declared with their class and serialized as objects
			Assert.Contains("Elmerio_TD_DotNetExplorer_GAIL_Tests_Samples_Sample: other", apl);
			Assert.Contains("Call other.__Base_Serialize_Object( payLoad )", apl);
			Assert.Contains("If Not _returnObject.__Base_Deserialize_Object( payLoad )", apl);
			Assert.Contains("Receive Number: a", apl);

			string axl = File.ReadAllText(Path.Combine(outDir, "Elmerio.TD.DotNetExplorer.GAIL.Tests.axl"));
			Assert.Contains("<class name=\"Sample\" symbol=\"Elmerio_TD_DotNetExplorer_GAIL_Tests_Samples_Sample\"", axl);
			Assert.Contains("<function name=\"Twice\" symbol=\"Elmerio_TD_DotNetExplorer_GAIL_Tests_Samples_Sample_Twice\" implemented=\"true\" loadasglobal=\"true\"", axl);
			Assert.Contains("<enumvalue name=\"Blue\" value=\"5\" />", axl);
			Directory.Delete(outDir, true);
		}

		[Fact]
		public void TwoProxyRunsInARowGiveTheSameProxyAndSymbolFile()
		{
			// Each run builds its own LibManager and output folder, and returns the .apl text
			// followed by the .axl text.
			Func<string> generate = () =>
			{
				string outDir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
				Directory.CreateDirectory(outDir);
				LibManager lib = new LibManager();
				lib.LoadCustomAssembly(Path.GetDirectoryName(TestFile), Path.GetFileName(TestFile));
				lib.GenerateProxy(lib.AssemblyList["Elmerio.TD.DotNetExplorer.GAIL.Tests"], new ArrayList { Ns + "Sample" }, outDir, false);
				lib.ExportSymbols(outDir);
				string files = File.ReadAllText(Path.Combine(outDir, "Elmerio.TD.DotNetExplorer.GAIL.Tests.apl")) + File.ReadAllText(Path.Combine(outDir, "Elmerio.TD.DotNetExplorer.GAIL.Tests.axl"));
				Directory.Delete(outDir, true);
				return files;
			};
			Assert.Equal(generate(), generate());
		}
	}
}
