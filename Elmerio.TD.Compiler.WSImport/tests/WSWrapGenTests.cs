/*
 * The tests build a wrapper with WSWrapGen in a fixed order, RetrieveWSDL, GenerateWrapperCode,
 * GenerateWrapper, GenerateAXL, and then load the built assembly or read the AXL symbol file. Each
 * test writes into its own new temp directory, so output from one test never mixes with another's.
 */
using System;
using System.Collections;
using System.IO;
using System.Reflection;
using Elmerio.TD.DotNetExplorer.GAIL;
using Xunit;

namespace Elmerio.TD.Compiler.WSImport.Tests
{
	// Import a web service from its WSDL, as the IDE's import dialog drives WSWrapGen.
	public class WSWrapGenTests
	{
		/// <summary>
		/// All paths and names are set before InitializeEnvironment. The fixed assembly name and
		/// namespace let the tests find CalculatorService.dll and CalculatorService.axl.
		/// </summary>
		static WSWrapGen Importer(string wsdl, string outDir)
		{
			WSWrapGen gen = new WSWrapGen();
			gen.WSDLPath = wsdl;
			gen.OutputPath = outDir;
			gen.AssemblyName = "CalculatorService.dll";
			gen.TargetNamespace = "CalculatorService";
			gen.InitializeEnvironment();
			return gen;
		}

		static string NewDir()
		{
			string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
			Directory.CreateDirectory(dir);
			return dir;
		}

		[Fact]
		public void BuildsTheWrapperAssemblyAndItsSymbolFile()
		{
			string outDir = NewDir();
			// Calculator.wsdl is read from the test binaries' directory.
			WSWrapGen gen = Importer(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Calculator.wsdl"), outDir);
			gen.RetrieveWSDL();
			gen.GenerateWrapperCode();
			gen.GenerateWrapper();
			gen.GenerateAXL();

			// The built wrapper must expose Calculator as a SoapHttpClientProtocol subclass with
			// an int Add(int, int).
			Assembly wrapper = Assembly.LoadFile(Path.Combine(outDir, "CalculatorService.dll"));
			Type service = wrapper.GetType("CalculatorService.Calculator");
			Assert.Equal("System.Web.Services.Protocols.SoapHttpClientProtocol", service.BaseType.FullName);
			Assert.Equal(typeof(int), service.GetMethod("Add", new[] { typeof(int), typeof(int) }).ReturnType);

			string axl = File.ReadAllText(Path.Combine(outDir, "CalculatorService.axl"));
			Assert.Contains("<import_description>Web Service Interop: CalculatorService</import_description>", axl);
			Assert.Contains("<class name=\"Calculator\" symbol=\"CalculatorService_Calculator\"", axl);
			Assert.Contains("<function name=\"Add\" symbol=\"Add\"", axl);
		}

		[Fact]
		public void AnImportAfterAnExplorationHoldsOnlyTheServiceAndAnExplorationAfterItHasNoImportTitle()
		{
			string dir = AppDomain.CurrentDomain.BaseDirectory, outDir = NewDir();
			// The exploration loads this test assembly with LibManager, generates a proxy for this
			// test class, and exports its symbols into the same output directory as the import.
			Action explore = () =>
			{
				LibManager lib = new LibManager();
				lib.LoadCustomAssembly(dir, "Elmerio.TD.Compiler.WSImport.Tests.dll");
				lib.GenerateProxy(lib.AssemblyList["Elmerio.TD.Compiler.WSImport.Tests"], new ArrayList { typeof(WSWrapGenTests).FullName }, outDir, false);
				lib.ExportSymbols(outDir);
			};
			explore();
			WSWrapGen gen = Importer(Path.Combine(dir, "Calculator.wsdl"), outDir);
			gen.RetrieveWSDL();
			gen.GenerateWrapperCode();
			gen.GenerateWrapper();
			gen.GenerateAXL();
			// Symbols from the earlier exploration must not leak into the service's AXL.
			Assert.DoesNotContain("Elmerio.TD.Compiler.WSImport.Tests", File.ReadAllText(Path.Combine(outDir, "CalculatorService.axl")));
			explore();
			// An exploration run after the import must not pick up the import's description
			// element.
			Assert.DoesNotContain("import_description", File.ReadAllText(Path.Combine(outDir, "Elmerio.TD.Compiler.WSImport.Tests.axl")));
		}

		[Fact]
		public void ReportsWsdlThatDoesNotParse()
		{
			string outDir = NewDir();
			string bad = Path.Combine(outDir, "bad.wsdl");
			File.WriteAllText(bad, "<definitions><unclosed></definitions>");
			// Unparseable XML makes RetrieveWSDL throw a plain Exception whose message begins with
			// the fixed prefix and two CRLFs.
			Exception error = Assert.Throws<Exception>(() => Importer(bad, outDir).RetrieveWSDL());
			Assert.StartsWith("Failed to import the WSDL:\r\n\r\n", error.Message);

			// A missing file gives exactly "File not found" after the same prefix.
			error = Assert.Throws<Exception>(() => Importer(Path.Combine(outDir, "missing.wsdl"), outDir).RetrieveWSDL());
			Assert.Equal("Failed to import the WSDL:\r\n\r\nFile not found", error.Message);
		}
	}
}
