// Does the SAL IDE's part for the .NET explorer and the web-service import.
using System;
using System.Collections;
using System.IO;
using Elmerio.TD.Compiler.WSImport;
using Elmerio.TD.DotNetExplorer.GAIL;

namespace Explorer
{
	/// <summary>
	/// The small assembly explored: this program's own public classes.
	/// </summary>
	public class Calculator
	{
		public int Add(int a, int b) { return a + b; }
		public Shape Kind { get; set; }
	}

	public enum Shape { Circle, Square }

	public static class Program
	{
		public static void Main()
		{
			string dir = AppDomain.CurrentDomain.BaseDirectory;
			string outDir = Path.Combine(dir, "out");
			Directory.CreateDirectory(outDir);

			// 1. Explore: load this assembly and list its classes.
			LibManager lib = new LibManager();
			lib.LoadCustomAssembly(dir, "Explorer.exe");
			IGAssembly assembly = lib.AssemblyList["Explorer"];
			foreach (IGClass gClass in assembly.Classes)
			{
				Console.WriteLine("class " + gClass.FullName);
			}

			// 2. Generate the SAL proxy (.apl) and the symbol file (.axl).
			lib.GenerateProxy(assembly, new ArrayList { "Explorer.Calculator" }, outDir, false);
			lib.ExportSymbols(outDir);
			Console.WriteLine("wrote " + Path.Combine(outDir, "Explorer.apl") + " and Explorer.axl");

			// 3. Call a method through the bridge, as a SAL program does.
			GAILInterop gail = GAILInterop.GetInstance();
			int objectID = 0, size = 0;
			string result = null;
			gail.LoadCustomAssembly(dir, "Explorer.exe");
			gail.CreateObject("Explorer.Calculator", ref objectID, "");
			gail.InvokeMethod_Overload1(objectID, "Add", "<Parameters><Number numtype=\"Int32\">2</Number><Number numtype=\"Int32\">3</Number></Parameters>", ref size);
			gail.GetResultPayload(ref result);
			Console.WriteLine("Add(2, 3) -> " + result);
			gail.ReleaseObject(objectID);

			// 4. Import the web service described beside this program.
			WSWrapGen gen = new WSWrapGen();
			gen.WSDLPath = Path.Combine(dir, "Calculator.wsdl");
			gen.OutputPath = outDir;
			gen.AssemblyName = "CalculatorService.dll";
			gen.TargetNamespace = "CalculatorService";
			gen.InitializeEnvironment();
			gen.RetrieveWSDL();
			gen.GenerateWrapperCode();
			gen.GenerateWrapper();
			gen.GenerateAXL();
			Console.WriteLine("wrote " + Path.Combine(outDir, "CalculatorService.dll") + " and CalculatorService.axl");
		}
	}
}
