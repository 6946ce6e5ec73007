using System;
using System.Reflection;
using SalCDK;
using System.IO;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	/// <summary>
	/// Represents a .NET assembly locate in GAC
	/// </summary>
	public class GACAssembly : GAssembly
	{
		/// <summary>
		/// Loads the assembly by its assembly name
		/// </summary>
		/// <param name="assemblyName"></param>
		public GACAssembly(AssemblyName assemblyName)
		{
			// A load failure reaches the caller, so no assembly is listed without its NETAssembly.
			this.NETAssembly = Assembly.Load(assemblyName); 

			this.Name = assemblyName.Name;
			this.Path = (this.NETAssembly != null) ? this.NETAssembly.Location : string.Empty;
			
			base.Initialize(assemblyName);
		}

		/// <summary>
		/// A rooted path is loaded from file, and anything else as an assembly display name. On
		/// failure Name, Path and Initialize are all left unset.
		/// </summary>
		public GACAssembly(string assemblyName)
		{
			try
			{
				// Add support for explicity loading framework assembilies
				if (System.IO.Path.IsPathRooted(assemblyName))
				{
					this.NETAssembly = Assembly.LoadFrom(assemblyName);
				}
				else
				{
					this.NETAssembly = Assembly.Load(assemblyName);
				}
				
				this.Name = this.NETAssembly.GetName().Name;
				this.Path = (this.NETAssembly != null) ? this.NETAssembly.Location : string.Empty;

				base.Initialize(this.NETAssembly.GetName());
			}
			catch(Exception)
			{}
		}

		/// <summary>
		/// Addes the constructor call on the proxy class generated.
		/// </summary>
		/// <param name="function"></param>
		public override void AddConstructorCall(CSalFunction function, string className)
		{
			function.AddLine("Call this.__Base_Constructor_Overload1( '" + this.NETAssembly.FullName + 
				"', '" + className + "', payLoad )", 0);
		}

		public override void AddLoadAssemblyCall(CSalFunction function)
		{
			function.AddLine("Call GAIL_LoadGACAssembly('" + this.NETAssembly.FullName + "')", 0);
		}
	}
}
