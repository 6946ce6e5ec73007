/*
 * A list of IGAssembly entries, filled by scanning the GAC folders under %WinDir% or a given
 * directory for .dll files. The file paths are sorted by file name and added one by one. Each
 * successful add raises AssemblyAdded, and a handler can set Cancel to stop the rest of the scan.
 * Lookups by file name, by .NET assembly full name, or by name plus version walk the list in order
 * and return the first match or null. LoadReleatedAssemblies links an entry to its references,
 * appending GACAssembly entries for references not yet in the list.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	public class GAssemblyList : List<IGAssembly>, IGAssemblyList
	{
		private const string GAC_FOLDER_NAME = "ASSEMBLY\\GAC_MSIL";
		private const string GAC_32_FOLDER_NAME = "ASSEMBLY\\GAC_32";
		private const string GAC_64_FOLDER_NAME = "ASSEMBLY\\GAC_64";

		public event AssemblyAddedHandler AssemblyAdded;

		/// <summary>
		/// Strips a trailing ".dll" or ".exe" from the given path before comparing it with each
		/// Name, ignoring case; for example "C:\libs\Foo.dll" looks up "Foo". Returns null when
		/// nothing matches.
		/// </summary>
		public IGAssembly this[string fileName]
		{
			get
			{
				string key;
				IGAssembly gAssembly = null;

				key = GetFileName( fileName );

				foreach ( IGAssembly value in this )
				{
					if ( value.Name.Equals( key, StringComparison.OrdinalIgnoreCase ) )
					{
						gAssembly = value;
						break;
					}
				}

				return gAssembly;
			}
		}

		/// <summary>
		/// Matches on the full assembly name, ignoring case, and returns the first match or null.
		/// </summary>
		public IGAssembly this[Assembly assembly]
		{
			get
			{
				IGAssembly gAssembly = null;

				foreach ( IGAssembly value in this )
				{
					if ( value.NETAssembly.FullName.Equals( assembly.FullName, StringComparison.OrdinalIgnoreCase ) )
					{
						gAssembly = value;
						break;
					}
				}

				return gAssembly;
			}
		}

		/// <summary>
		/// Both the stripped name and the version string must match, each ignoring case.
		/// </summary>
		public IGAssembly this[string assemblyName, string version]
		{
			get
			{
				IGAssembly gAssembly = null;
				string key = GetFileName( assemblyName );

				foreach ( IGAssembly value in this )
				{
					if ( value.Name.Equals( key, StringComparison.OrdinalIgnoreCase ) &&
						 value.Version.Equals( version, StringComparison.OrdinalIgnoreCase )
					)
					{
						gAssembly = value;
						break;
					}
				}

				return gAssembly;
			}
		}

		/// <summary>
		/// All three GAC folders are searched in one pass, so their files are sorted together
		/// rather than folder by folder.
		/// </summary>
		public void Assemblies()
		{
			string windowsFolder = Environment.ExpandEnvironmentVariables( "%WinDir%" );

			if ( String.IsNullOrEmpty( windowsFolder ) )
			{
				throw new ApplicationException( "Unable to find GAC location." );
			}

			string gacFolder = Path.Combine( windowsFolder, GAC_FOLDER_NAME );
			string gac32Folder = Path.Combine( windowsFolder, GAC_32_FOLDER_NAME );
			string gac64Folder = Path.Combine( windowsFolder, GAC_64_FOLDER_NAME );

			FindAssemblies( new string[] { gacFolder, gac32Folder, gac64Folder } );
		}

		/// <summary>
		/// Scans a single directory; a null or empty path throws ApplicationException before any
		/// search.
		/// </summary>
		public void Assemblies( string path )
		{
			if ( String.IsNullOrEmpty( path ) )
			{
				throw new ApplicationException( "Path is null or empty." );
			}

			FindAssemblies( new string[] { path } );
		}

		/// <summary>
		/// The entry is added only when the new GACAssembly has a non-empty Name. Otherwise null is
		/// returned, the list is unchanged, and FindAssemblies uses that null to skip raising
		/// AssemblyAdded.
		/// </summary>
		public IGAssembly AddGAC( string assemblyName )
		{
			FileInfo info = new FileInfo( assemblyName );
			IGAssembly gAssembly = new GACAssembly( assemblyName );

			if ( !String.IsNullOrEmpty( gAssembly.Name ) )
			{
				Add( gAssembly );
			}
			else
			{
				return null;
			}

			return gAssembly;
		}

		/// <summary>
		/// Always appends, with no duplicate check, splitting the path into file name and directory
		/// for CustomAssembly.
		/// </summary>
		public IGAssembly AddCustom( string assemblyName )
		{
			FileInfo info = new FileInfo( assemblyName );
			IGAssembly gAssembly = new CustomAssembly( info.Name, info.DirectoryName );

			Add( gAssembly );

			return gAssembly;
		}

		/// <summary>
		/// Sets gAssembly from the full-name indexer, so on a miss it becomes null and false is
		/// returned.
		/// </summary>
		public bool TryGetValue( Assembly netAssembly, ref IGAssembly gAssembly )
		{
			bool isExist = false;

			gAssembly = this[netAssembly];

            if (gAssembly != null)
            {
                isExist = true;
            }

			return isExist;
		}
		
		/// <summary>
		/// For each referenced AssemblyName, reuses an entry with the same full name or creates and
		/// appends a GACAssembly. It then adds that entry to ReferencedAssemblies only once.
		/// </summary>
		public void LoadReleatedAssemblies( IGAssembly assembly )
		{
			AssemblyName[] refAssemblies = assembly.NETAssembly.GetReferencedAssemblies();

			IGAssembly refAssembly;

			foreach ( AssemblyName value in refAssemblies )
			{
				// A failure on one reference is logged and the loop moves on to the next, so one
				// bad reference does not stop the rest.
				try
				{
					refAssembly = FindByFullName( value.FullName );

					if ( refAssembly == null )
					{
						refAssembly = new GACAssembly( value );
						this.Add( refAssembly );
					}
					if ( !assembly.ReferencedAssemblies.Contains( refAssembly ) )
					{
						assembly.ReferencedAssemblies.Add( refAssembly );
					}
				}
				catch ( Exception e )
				{
					// Something must be wrong with these assemblies...
					Utils.Log( e.ToString() );

					continue;
				}
			}
		}

		public void LoadReleatedAssemblies( string assemblyName )
		{
			FileInfo fileInfo = new FileInfo( assemblyName );
			IGAssembly assembly = this[fileInfo.Name];

			LoadReleatedAssemblies( assembly );
		}

		/// <summary>
		/// Compares by reference, not by name.
		/// </summary>
		public bool Contains( IGAssembly assembly )
		{
			bool isContained = false;

			foreach ( IGAssembly assem in this )
			{
				if ( assem == assembly )
				{
					isContained = true;
					break;
				}
			}

			return isContained;
		}
		/// <summary>
		/// Compares the string with Name as given, without stripping an extension as the file-name
		/// indexer does.
		/// </summary>
		public bool Contains( string sAssembly )
		{
			bool isContained = false;

			foreach ( IGAssembly assem in this )
			{
				if ( assem.Name.Equals( sAssembly, StringComparison.OrdinalIgnoreCase ) )
				{
					isContained = true;
					break;
				}
			}

			return isContained;
		}

		/// <summary>
		/// Asks each assembly in list order; the first non-null class wins.
		/// </summary>
		public IGClass FindClass( string qualifiedClassName )
		{
			IGClass gClass = null;
			foreach ( IGAssembly assembly in this )
			{
				gClass = assembly.FindClass( qualifiedClassName );

				if ( gClass != null )
				{
                    break;
				}
			}
			return gClass;

		}

		/// <summary>
		/// Collects every .dll path from all directories before sorting, so the add order follows
		/// file names across folders. Scanning stops as soon as a handler sets Cancel.
		/// </summary>
		private void FindAssemblies( string[] searchDirs )
		{
			List<string> assemblies = new List<string>( 1024 );

			foreach ( string searchDir in searchDirs )
			{
				Utils.SearchFiles( searchDir, "*.dll", assemblies );
			}

			// List<string>.Sort didn't work for directories...
			assemblies.Sort( FileComparison );

			IGAssembly gAssembly;
			AssemblyAddedEventArgs args;

			foreach ( string fileName in assemblies )
			{
				gAssembly = AddGAC( fileName );

				if ( ( gAssembly != null ) && ( AssemblyAdded != null ) )
				{
					args = new AssemblyAddedEventArgs();
					args.AddedAssembly = gAssembly;

					AssemblyAdded( args );

					if ( args.Cancel )
					{
						break;
					}
				}
			}
		}

		private IGAssembly FindByFullName( string fullName )
		{
			foreach ( IGAssembly value in this )
			{
				if ( value.NETAssembly != null && value.NETAssembly.FullName.Equals( fullName, StringComparison.OrdinalIgnoreCase ) )
				{
					return value;
				}
			}

			return null;
		}

		/// <summary>
		/// Orders by file name alone, ignoring directories, so "GAC_64\x\A.dll" sorts before
		/// "GAC_MSIL\y\B.dll".
		/// </summary>
		private int FileComparison( string file1, string file2 )
		{
			string name1 = new FileInfo( file1 ).Name;
			string name2 = new FileInfo( file2 ).Name;

			return name1.CompareTo( name2 );
		}

		/// <summary>
		/// Cuts at the last ".dll" or ".exe" in the file name, matching case, so "Foo.dll" gives
		/// "Foo". Input containing neither is returned unchanged, including any directory part.
		/// </summary>
		private string GetFileName( string assemblyName )
		{
			FileInfo fileInfo;

			fileInfo = new FileInfo( assemblyName );
			string fileName = assemblyName;
			if ( fileInfo != null && fileInfo.Name.Contains( ".dll" ) )
			{
				fileName = fileInfo.Name.Substring( 0, fileInfo.Name.LastIndexOf( ".dll" ) );
			}
			else if ( fileInfo != null && fileInfo.Name.Contains( ".exe" ) )
			{
				fileName = fileInfo.Name.Substring( 0, fileInfo.Name.LastIndexOf( ".exe" ) );
			}

			return fileName;
		}
	}
}
