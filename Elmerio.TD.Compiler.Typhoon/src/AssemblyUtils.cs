/*
 * Maps each runtime assembly enum value to a library name for either the WinForm or the WPF build,
 * and works with the netbin folder beside the compiler's own assembly. CopyRequiredLibs walks that
 * folder and copies the listed libraries into the output directory. For GUI targets it also loads
 * each DLL reflection-only into a static cache that is chosen by the current compile target.
 * GetRequiredLibs and GetAssembly read that cache afterwards, so they find nothing for a target
 * until CopyRequiredLibs has filled that target's cache. The members that read the target take it
 * from CompilationContext, which must be initialized before they are used.
 */
using System;
using Microsoft.Win32;
using System.Reflection;
using System.Security.Permissions;
using System.Security.Policy;
using System.Security;
using System.Security.Principal;
using System.IO;

using Microsoft.Build.Framework;
using Microsoft.Build.Utilities;
using Microsoft.Build.Tasks;
using Elmerio.TD.Compiler.Typhoon;
using System.Collections.Generic;

namespace Elmerio.TD.Compiler.Typhoon
{
	public static class AssemblyUtils
	{
		private const string LIB_DIR = "netbin";
		/// <summary>
		/// There is one cache for WinForm and one for all other targets, keyed by DLL file name or
		/// by folder plus file name. AssemblyCache selects between them, so the two target families
		/// never share loaded assemblies.
		/// </summary>
		private static IDictionary<string, System.Reflection.Assembly> winformAssemblyCache = new Dictionary<string, Assembly>();
		private static IDictionary<string, System.Reflection.Assembly> wpfAssemblyCache = new Dictionary<string, Assembly>();

		private static string[] winformsAssemblyMap;

		private static string[] wpfAssemblyMap;

		/// <summary>
		/// Built once by AssemblyNameList and then returned on every later call, whatever the
		/// compile target is by then.
		/// </summary>
		private static List<String> wpfAssemblyNames;

		/// <summary>
		/// Holds the file names that CopyRequiredLibs copies to the output and that
		/// CopyFilesForDebug and AssemblyNameList skip; it is built from dbRequiredLibs in the
		/// static constructor.
		/// </summary>
		private static HashSet<string> dbRequiredLibsSet;

		private static readonly String[] dbRequiredLibs = new String[] { };

		static AssemblyUtils()
		{
			// The WinForm table has ten slots, so enum values of 10 or above cannot be indexed
			// here. The WPF table has two extra entries, WPF and Automation.
			winformsAssemblyMap = new string[10];
			// Each slot index is the enum's integer value, so the enum's numbering decides which
			// name a lookup returns.
			winformsAssemblyMap[(int)RuntimeAssembly.Common] = "Elmerio.TD.Common";
			winformsAssemblyMap[(int)RuntimeAssembly.Database] = "Elmerio.TD.Runtime.Database";
			winformsAssemblyMap[(int)RuntimeAssembly.Windows] = "Elmerio.TD.Runtime.Windows";
			winformsAssemblyMap[(int)RuntimeAssembly.CompilerLinked] = "Elmerio.TD.Runtime.Windows.CSharp";
			winformsAssemblyMap[(int)RuntimeAssembly.System] = "Elmerio.TD.Runtime.System";
			winformsAssemblyMap[(int)RuntimeAssembly.NumberDate] = "Elmerio.TD.Runtime.NumberDate";
			winformsAssemblyMap[(int)RuntimeAssembly.Emulation] = "System.Windows.Forms";
			winformsAssemblyMap[(int)RuntimeAssembly.Report] = "Elmerio.TD.Runtime.Report";
			winformsAssemblyMap[(int)RuntimeAssembly.SalWinAPI] = "Elmerio.TD.Runtime.WinAPI";
			winformsAssemblyMap[(int)RuntimeAssembly.Mail] = "Elmerio.TD.Runtime.Mail";

			wpfAssemblyMap = new string[12];
			wpfAssemblyMap[(int)RuntimeAssembly.Common] = "Elmerio.TD.Wpf.Common";
			wpfAssemblyMap[(int)RuntimeAssembly.Database] = "Elmerio.TD.Runtime.Database";
			wpfAssemblyMap[(int)RuntimeAssembly.Windows] = "Elmerio.TD.Runtime.Wpf.Windows";
			wpfAssemblyMap[(int)RuntimeAssembly.CompilerLinked] = "Elmerio.TD.Runtime.Windows.CSharp";
			wpfAssemblyMap[(int)RuntimeAssembly.System] = "Elmerio.TD.Runtime.System";
			wpfAssemblyMap[(int)RuntimeAssembly.NumberDate] = "Elmerio.TD.Runtime.NumberDate";
			wpfAssemblyMap[(int)RuntimeAssembly.Emulation] = "Elmerio.TD.Runtime.Wpf.Emulation";
			wpfAssemblyMap[(int)RuntimeAssembly.Report] = "Elmerio.TD.Runtime.Wpf.Report";
			wpfAssemblyMap[(int)RuntimeAssembly.SalWinAPI] = "Elmerio.TD.Runtime.Wpf.SalWinAPI";
			wpfAssemblyMap[(int)RuntimeAssembly.Mail] = "Elmerio.TD.Runtime.Wpf.Mail";
			// In this table, WPF and Emulation resolve to the same assembly name.
			wpfAssemblyMap[(int)RuntimeAssembly.WPF] = "Elmerio.TD.Runtime.Wpf.Emulation";
			wpfAssemblyMap[(int)RuntimeAssembly.Automation] = "Elmerio.TD.Runtime.Automation";

			dbRequiredLibsSet = new HashSet<String>(dbRequiredLibs);
		}

		public static string GetAssemblyName(RuntimeAssembly assembly)
		{
			// Every target other than WinForm, including Library and Console, uses the WPF table;
			// an enum value beyond the chosen array throws IndexOutOfRangeException.
			return CompilationContext.CompileTarget == CompileTarget.WinForm
					? winformsAssemblyMap[(int)assembly] : wpfAssemblyMap[(int)assembly];
		}

		public static string GetAssemblyName(RuntimeAssembly assembly, CompileTarget target)
		{
			return target == CompileTarget.WinForm
					? winformsAssemblyMap[(int)assembly] : wpfAssemblyMap[(int)assembly];
		}
		public static DirectoryInfo NetbinDirInfo
		{
			get
			{
				// A new DirectoryInfo is built on each access, pointing at netbin in the folder of
				// the file this class was loaded from.
				return new DirectoryInfo(Path.Combine(Path.GetDirectoryName(typeof(AssemblyUtils).Assembly.Location), LIB_DIR));
			}
		}

		internal static bool IsDbDriverAssembly(string name)
		{
			return dbRequiredLibsSet.Contains(name);
		}

		public static void CopyRequiredLibs(string outputPath)
		{
			if (!Directory.Exists(outputPath))
				throw new Exception(outputPath + " is not a valid path");

			var assemblyCache = AssemblyCache;

			DirectoryInfo binDirInfo = NetbinDirInfo;
			var isGUIType = CompileTargetExtension.IsGUIType(CompilationContext.CompileTarget);
			foreach (FileInfo fi in binDirInfo.GetFiles("*.dll"))
			{
				string assemblyName = fi.Name;
				if (dbRequiredLibsSet.Contains(assemblyName))
				{
					string targetFileName = Path.Combine(outputPath, assemblyName);
					var targetFile = new FileInfo(targetFileName);
					// A copy happens only when the output file is missing or has an older write
					// time; an equal timestamp leaves the existing file in place.
					if (!targetFile.Exists || fi.LastWriteTime > targetFile.LastWriteTime)
					{
						try
						{
							fi.CopyTo(targetFileName, true);
						}
						catch (IOException ex)
						{
							// A failed copy is tolerated when some file already exists at the
							// target path; otherwise the IOException is rethrown.
							if (!File.Exists(targetFileName))
								throw ex;
						}
					}
				}
				if (isGUIType && !assemblyCache.ContainsKey(assemblyName))
				{
					// Reflection-only loading reads the library's metadata without running its
					// code, and the ContainsKey check keeps a name from being loaded again on
					// later calls.
					var fAssembly = System.Reflection.Assembly.ReflectionOnlyLoadFrom(fi.FullName);
					assemblyCache[assemblyName] = fAssembly;
				}
			}
			if (isGUIType)
			{
				foreach (DirectoryInfo subDirInfo in binDirInfo.GetDirectories("??"))
				{
					foreach (FileInfo fi in subDirInfo.GetFiles("*.dll"))
					{
						// Satellite files are keyed by folder and file name, e.g. folder de and
						// file X.resources.dll give de/X.resources.dll, so same-named files in
						// different folders do not collide.
						string culturesAssemblyName = subDirInfo.Name + "/" + fi.Name;
						if (!assemblyCache.ContainsKey(culturesAssemblyName))
						{
							var fAssembly = System.Reflection.Assembly.ReflectionOnlyLoadFrom(fi.FullName);
							assemblyCache[culturesAssemblyName] = fAssembly;
						}
					}
				}
			}
		}

		public static void CopyFilesForDebug(string srcPath, string targetDir)
		{
			// Trimming makes the Replace below swap exactly the source prefix: srcPath C:\a\ with
			// targetDir D:\b turns C:\a\x.dll into D:\b\x.dll.
			srcPath = srcPath.TrimEnd('\\');
			targetDir = targetDir.TrimEnd('\\');

			try
			{
				foreach (var dll in Directory.GetFiles(srcPath, "*.dll"))
				{
					FileInfo fi = new FileInfo(dll);
					if (dbRequiredLibsSet.Contains(fi.Name))
						continue;

					// File.Copy overwrites a file that already exists. Any error ends the remaining
					// copying and is passed on to the caller.
					File.Copy(dll, dll.Replace(srcPath, targetDir), true);
				}
				// INI files are copied without checking dbRequiredLibsSet.
				foreach (var ini in Directory.GetFiles(srcPath, "*.ini"))
				{
					File.Copy(ini, ini.Replace(srcPath, targetDir), true);
				}
			}
			catch (Exception)
			{
				throw;
			}
		}

		public static IList<string> AssemblyNameList
		{
			get
			{
				if (wpfAssemblyNames == null)
				{
					var binDirInfo = NetbinDirInfo;

					var assemblyNameList = new List<string>();

					foreach (var fi in binDirInfo.GetFiles("*.dll"))
					{
						if (!dbRequiredLibsSet.Contains(fi.Name))
						{
							assemblyNameList.Add(fi.FullName);
						}
					}
					// DLLs in subdirectories are added without the dbRequiredLibsSet filter, as
					// full paths like the top-level ones.
					foreach (var subDirInfo in binDirInfo.GetDirectories("??"))
					{
						foreach (FileInfo fi in subDirInfo.GetFiles("*.dll"))
						{
							assemblyNameList.Add(fi.FullName);
						}
					}
					wpfAssemblyNames = assemblyNameList;
				}
				return wpfAssemblyNames;
			}
		}

		public static IList<System.Reflection.Assembly> GetRequiredLibs()
		{
			// Returns a new list of the current target's cached assemblies, so the caller can
			// change it without touching the cache.
			return new List<System.Reflection.Assembly>(AssemblyCache.Values);
		}

		internal static System.Reflection.Assembly GetAssembly(String name)
		{
			System.Reflection.Assembly assembly;
			// TryGetValue leaves assembly null when the name is absent, so an unknown name yields
			// null rather than an exception.
			AssemblyCache.TryGetValue(name, out assembly);
			return assembly;
		}

		private static IDictionary<string, System.Reflection.Assembly> AssemblyCache
		{
			get
			{
				// Uses the same rule as GetAssemblyName: WinForm gets its own cache and every
				// other target shares the WPF one.
				return CompilationContext.CompileTarget == CompileTarget.WinForm
				? winformAssemblyCache : wpfAssemblyCache;
			}
		}
	}
}
