/*
 * Keeps the state of one compilation in a single instance held in a static field and exposes it
 * through static properties. That state is the emit and error engines, compile target, WPF
 * application type, symbol table, runtime target, settings, global class name and application
 * version. InitializeContext builds a fresh instance and replaces the current one, carrying over
 * only the previous context's compiler settings. Every static property except Current dereferences
 * that instance, so InitializeContext or the Current setter must run first.
 */
using System;
using System.Security.Permissions;
using Microsoft.Build.Framework;
using Microsoft.Build.Utilities;


namespace Elmerio.TD.Compiler.Typhoon
{
	public class CompilationContext
	{
		private static CompilationContext current;

		public static string AppName;
		public static string AppNamespace;

		public static string CustomXAMLDir;

		private EmitEngine emitEngine;
		private ErrorEngine errEngine;
		private CompileTarget target;
		private WPFApplicationType wpfType;
		private SALSymbolTable symbolTable;
		private NetRuntimeTarget netRuntime;
		private CompilerSettings compSettings;
		private string salGlobalClass;
		private Version appVersion;

		public bool UsesAutomation;

		private CompilationContext()
		{
			// The version comes from Utils.GetUniqueVersion with the YYMMDD option, and the
			// AppVersion setter can overwrite it later.
			this.appVersion = Utils.GetUniqueVersion(Utils.GetUniqueType.YYMMDD);
		}

		public static void InitializeContext(String targetType, String wpfApplicationType)
		{
			CompileTarget compileType;

			WPFApplicationType applicationWPFType = WPFApplicationType.Desktop;
			// Matching is exact and case-sensitive, and any unrecognized value selects WinForm.
			// wpfApplicationType is consulted only for WPF, where anything but Browser keeps
			// Desktop.
			if (targetType == "WPF")
			{
				compileType = CompileTarget.WPF;
				if (wpfApplicationType == "Browser")
				{
					applicationWPFType = WPFApplicationType.Browser;
				}
			}
			else if (targetType == "LIBRARY")
			{
				compileType = CompileTarget.Library;
			}
			else if (targetType == "DYNALIB")
			{
				compileType = CompileTarget.Dynalib;
			}
			else if (targetType == "WEBSERVICE")
			{
				compileType = CompileTarget.WebService;
			}
			else if (targetType == "CONSOLE")
			{
				compileType = CompileTarget.Console;
			}
			else
			{
				compileType = CompileTarget.WinForm;
			}

			EmitEngine emitEng = new EmitEngine();
			ErrorEngine errEng = new ErrorEngine();

			SALSymbolTable symbolTable = null;
			try
			{
				symbolTable = new SALSymbolTable();
			}
			catch (TypeInitializationException e)
			{
				// A SymbolImportException thrown by the symbol table's type initializer is
				// unwrapped and rethrown. Any other TypeInitializationException is caught, and the
				// context is built with a null symbol table.
				if (e.InnerException is SymbolImportException)
				{
					throw e.InnerException;
				}
			}


			CompilationContext context = new CompilationContext();
			context.emitEngine = emitEng;
			context.errEngine = errEng;
			context.target = compileType;
			context.wpfType = applicationWPFType;
			context.symbolTable = symbolTable;
			context.netRuntime = NetRuntimeTarget.V_20;
			// Settings survive re-initialization: the first call creates them, and each later call
			// reuses the object from the previous context.
			context.compSettings = current == null ? new CompilerSettings() : current.compSettings;
			// Library targets get SAL_Globals, and every other target gets SAL$Globals.
			context.salGlobalClass = compileType == CompileTarget.Library ? "SAL_Globals" : "SAL$Globals";
			current = context;
		}

		public static void InitializeContext(CompileTarget compileTarget, WPFApplicationType wpfAppType)
		{
			EmitEngine emitEng = new EmitEngine();
			ErrorEngine errEng = new ErrorEngine();
			// Unlike the string overload, this overload lets any exception from constructing
			// SALSymbolTable propagate to the caller.
			SALSymbolTable symbolTable = new SALSymbolTable();

			CompilationContext context = new CompilationContext();
			context.emitEngine = emitEng;
			context.errEngine = errEng;
			context.target = compileTarget;
			context.wpfType = wpfAppType;
			context.symbolTable = symbolTable;
			context.netRuntime = NetRuntimeTarget.V_20;
			context.compSettings = current == null ? new CompilerSettings() : current.compSettings;
			context.salGlobalClass = compileTarget == CompileTarget.Library ? "SAL_Globals" : "SAL$Globals";
			current = context;
		}

		public static CompilationContext Current
		{
			get { return current; }
			set { current = value; }
		}

		public static EmitEngine EmitEngine
		{
			get { return current.emitEngine; }
			set { current.emitEngine = value; }
		}

		public static ErrorEngine ErrorEngine
		{
			get { return current.errEngine; }
		}

		public static CompileTarget CompileTarget
		{
			get { return current.target; }
		}

		public static WPFApplicationType WpfType
		{
			get { return current.wpfType; }
		}

		public static SALSymbolTable SymbolTable
		{
			get { return current.symbolTable; }
		}

		public static NetRuntimeTarget NetRuntime
		{
			get
			{
				return current.netRuntime;
			}
			set
			{
				current.netRuntime = value;
			}
		}

		public static CompilerSettings CompileSettings
		{
			get
			{
				return current.compSettings;
			}
		}

		public static string SalGlobalClass
		{
			get
			{
				return current.salGlobalClass;
			}

		}

		public static Version AppVersion
		{
			get
			{
				return current.appVersion;
			}
			set
			{
				current.appVersion = value;
			}
		}

		public static bool SalCanDebug
		{
			get
			{
				// It returns false only for a Browser WPF application on OS version 5.1 where
				// Utils.NETVersionIsInstalled(V_4) reports true; every other case returns true.
				if (current.wpfType == WPFApplicationType.Browser)
				{
					Version os = Environment.OSVersion.Version;

					//XP
					if (os.Major == 5 && os.Minor == 1)
					{
						bool has45 = Utils.NETVersionIsInstalled(NetRuntimeTarget.V_4);
						if (has45)
							return false;
					}
				}
				return true;
			}
		}
	}

}
