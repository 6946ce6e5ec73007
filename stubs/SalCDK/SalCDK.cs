// Stand-in for the SAL IDE's SalCDK object model (outside code): builds SAL outline declarations; CSalFile.Save writes them as SAL source text.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace SalCDK
{
	/// <summary>
	/// Object (functional class) types are Undefined: ClassId and ADK name that same value.
	/// </summary>
	public enum SalDataType
	{
		Undefined,
		ClassId = Undefined,
		ADK = Undefined,
		Boolean,
		DateTime,
		Number,
		String,
		Binary
	}

	public class CSalVariable
	{
		internal string Name { get; set; }
		internal SalDataType DataType { get; set; }
		internal bool IsByRef { get; set; }
		internal string ClassName { get; set; }
		internal bool IsArray { get; set; }

		public CSalVariable(string name, SalDataType dataType) : this(name, dataType, false, null, false) { }
		public CSalVariable(string name, SalDataType dataType, bool isByRef) : this(name, dataType, isByRef, null, false) { }
		public CSalVariable(string name, SalDataType dataType, bool isByRef, string className) : this(name, dataType, isByRef, className, false) { }
		public CSalVariable(string name, SalDataType dataType, bool isByRef, string className, bool isArray)
		{
			Name = name;
			DataType = dataType;
			IsByRef = isByRef;
			ClassName = className;
			IsArray = isArray;
		}

		internal static string TypeName(SalDataType dataType, string className)
		{
			switch (dataType)
			{
				case SalDataType.Boolean: return "Boolean";
				case SalDataType.DateTime: return "Date/Time";
				case SalDataType.Number: return "Number";
				case SalDataType.String: return "String";
				case SalDataType.Binary: return "Binary";
				default: return string.IsNullOrEmpty(className) ? "FunctionalVar" : className;
			}
		}

		/// <summary>
		/// "Receive Number: n", "String: s[*]", or the class name as the type of an object.
		/// </summary>
		internal string ToDeclaration(bool parameter)
		{
			return (parameter && IsByRef ? "Receive " : "") + TypeName(DataType, ClassName) + ": " + Name + (IsArray ? "[*]" : "");
		}
	}

	public class CSalConstant
	{
		public string Name { get; set; }
		public string Value { get; set; }
		internal SalDataType DataType { get; set; }

		public CSalConstant(string name, string value, SalDataType dataType)
		{
			Name = name;
			Value = value;
			DataType = dataType;
		}

		internal string ToDeclaration()
		{
			string value = DataType == SalDataType.String ? "'" + Value + "'" : Value;
			return CSalVariable.TypeName(DataType, null) + ": " + Name + " = " + value;
		}
	}

	public class CSalEnum
	{
		internal string Name { get; set; }
		internal List<KeyValuePair<string, int>> Items { get; } = new List<KeyValuePair<string, int>>();

		public CSalEnum(string name)
		{
			Name = name;
		}

		public void AddItem(string name, int value)
		{
			Items.Add(new KeyValuePair<string, int>(name, value));
		}

		internal void Write(SalWriter w, int level)
		{
			w.Line(level, "Enumeration: " + Name);
			w.Lines(level + 1, Items.Select(item => item.Key + " = " + item.Value));
		}
	}

	public class CSalFunction
	{
		internal string Name { get; set; }
		internal CSalVariable ReturnType { get; set; }
		internal string Description { get; set; }
		internal List<CSalVariable> Parameters { get; } = new List<CSalVariable>();
		internal List<CSalVariable> LocalVariables { get; } = new List<CSalVariable>();
		internal List<string> Lines { get; } = new List<string>();

		public CSalFunction(string name) : this(name, null) { }
		public CSalFunction(string name, CSalVariable returnType)
		{
			Name = name;
			ReturnType = returnType;
		}

		public void AddDescription(string description)
		{
			Description = description;
		}

		public void AddParameter(CSalVariable parameter)
		{
			Parameters.Add(parameter);
		}

		/// <summary>
		/// A local declared twice under one name (generated array loops ask again) is kept once.
		/// </summary>
		public void AddLocalVariable(CSalVariable variable)
		{
			if (!LocalVariables.Exists(v => v.Name == variable.Name))
			{
				LocalVariables.Add(variable);
			}
		}

		public void AddLine(string line)
		{
			AddLine(line, 0);
		}

		/// <summary>
		/// The level is the line's depth below the Actions heading.
		/// </summary>
		public void AddLine(string line, int level)
		{
			Lines.Add(new string('\t', level) + line.Trim());
		}

		internal virtual void Write(SalWriter w, int level)
		{
			w.Line(level, "Function: " + Name);
			w.Line(level + 1, "Description: " + Description);
			w.Line(level + 1, "Returns");
			if (ReturnType != null)
			{
				w.Line(level + 2, ReturnType.ToDeclaration(false));
			}
			w.Line(level + 1, "Parameters");
			w.Lines(level + 2, Parameters.Select(parameter => parameter.ToDeclaration(true)));
			w.Line(level + 1, "Static Variables");
			w.Line(level + 1, "Local variables");
			w.Lines(level + 2, LocalVariables.Select(variable => variable.ToDeclaration(false)));
			w.Line(level + 1, "Actions");
			w.Lines(level + 2, Lines);
		}
	}

	public class CSalExternalFunction : CSalFunction
	{
		public CSalExternalFunction(string name, CSalVariable returnType) : base(name, returnType) { }

		internal override void Write(SalWriter w, int level)
		{
			w.Line(level, "Function: " + Name);
			w.Line(level + 1, "Description: " + Description);
			w.Line(level + 1, "Export Ordinal: 0");
			w.Line(level + 1, "Returns");
			w.Line(level + 2, ReturnType.ToDeclaration(false));
			w.Line(level + 1, "Parameters");
			w.Lines(level + 2, Parameters.Select(parameter => parameter.ToDeclaration(true)));
		}
	}

	public class CSalExternalLibrary
	{
		internal string Name { get; set; }
		internal List<CSalExternalFunction> Functions { get; } = new List<CSalExternalFunction>();

		public CSalExternalLibrary(string name)
		{
			Name = name;
		}

		public void AddFunction(CSalExternalFunction function)
		{
			Functions.Add(function);
		}
	}

	public class CSalClass
	{
		internal string Name { get; set; }
		internal List<string> DerivedFrom { get; } = new List<string>();
		internal List<CSalVariable> LocalVariables { get; } = new List<CSalVariable>();
		internal List<CSalFunction> Functions { get; } = new List<CSalFunction>();

		public CSalClass(string name)
		{
			Name = name;
		}

		public void AddDerivedFrom(string className)
		{
			DerivedFrom.Add(className);
		}

		public void AddLocalVariable(CSalVariable variable)
		{
			LocalVariables.Add(variable);
		}

		/// <summary>
		/// A null function (nothing to generate) is not added.
		/// </summary>
		public void AddFunction(CSalFunction function)
		{
			if (function != null)
			{
				Functions.Add(function);
			}
		}

		internal void Write(SalWriter w, int level)
		{
			w.Line(level, "Functional Class: " + Name);
			w.Line(level + 1, "Description:");
			w.Line(level + 1, "Derived From");
			w.Lines(level + 2, DerivedFrom.Select(baseClass => "Class: " + baseClass));
			w.Line(level + 1, "Class Variables");
			w.Line(level + 1, "Instance Variables");
			w.Lines(level + 2, LocalVariables.Select(variable => variable.ToDeclaration(false)));
			w.Line(level + 1, "Functions");
			foreach (CSalFunction function in Functions)
			{
				function.Write(w, level + 2);
			}
		}
	}

	/// <summary>
	/// One SAL source file (an include library): what is added is written by Save as tab-indented
	/// outline text.
	/// </summary>
	public class CSalFile
	{
		public string AssemblySymbolFile { get; set; }
		internal List<string> Documentation { get; } = new List<string>();
		internal List<CSalClass> Classes { get; } = new List<CSalClass>();
		internal List<CSalConstant> Constants { get; } = new List<CSalConstant>();
		internal List<CSalExternalLibrary> ExternalLibraries { get; } = new List<CSalExternalLibrary>();
		internal List<CSalFunction> Functions { get; } = new List<CSalFunction>();
		internal List<CSalEnum> Enums { get; } = new List<CSalEnum>();
		internal List<CSalVariable> Variables { get; } = new List<CSalVariable>();

		public void AddDocumentation(string text) { Documentation.Add(text); }
		public void AddClass(CSalClass salClass) { Classes.Add(salClass); }
		public void AddConstant(CSalConstant constant) { Constants.Add(constant); }
		public void AddExternalLibrary(CSalExternalLibrary library) { ExternalLibraries.Add(library); }
		public void AddFunction(CSalFunction function) { Functions.Add(function); }
		public void AddEnum(CSalEnum salEnum) { Enums.Add(salEnum); }
		public void AddVariable(CSalVariable variable) { Variables.Add(variable); }

		public void Save(string path)
		{
			SalWriter w = new SalWriter();
			w.Line(0, "Application Description: " + string.Join(" ", Documentation));
			w.Line(1, "Outline Version - 4.0.28");
			w.Line(1, "Libraries");
			if (!string.IsNullOrEmpty(AssemblySymbolFile))
			{
				w.Line(2, "Assembly Symbol File: " + AssemblySymbolFile);
			}
			w.Line(1, "Global Declarations");
			w.Line(2, "External Functions");
			foreach (CSalExternalLibrary library in ExternalLibraries)
			{
				w.Line(3, "Library name: " + library.Name);
				foreach (CSalExternalFunction function in library.Functions)
				{
					function.Write(w, 4);
				}
			}
			w.Line(2, "Constants");
			w.Line(3, "System");
			w.Line(3, "User");
			w.Lines(4, Constants.Select(constant => constant.ToDeclaration()));
			w.Line(2, "Enumerations");
			foreach (CSalEnum salEnum in Enums)
			{
				salEnum.Write(w, 3);
			}
			w.Line(2, "Variables");
			w.Lines(3, Variables.Select(variable => variable.ToDeclaration(false)));
			w.Line(2, "Internal Functions");
			foreach (CSalFunction function in Functions)
			{
				function.Write(w, 3);
			}
			w.Line(2, "Class Definitions");
			foreach (CSalClass salClass in Classes)
			{
				salClass.Write(w, 3);
			}
			File.WriteAllText(path, w.ToString());
		}
	}

	internal class SalWriter
	{
		private readonly StringBuilder text = new StringBuilder();

		public void Line(int level, string line)
		{
			text.Append('\t', level).Append(line).Append("\r\n");
		}

		public void Lines(int level, IEnumerable<string> lines)
		{
			foreach (string line in lines)
			{
				Line(level, line);
			}
		}

		public override string ToString()
		{
			return text.ToString();
		}
	}
}
