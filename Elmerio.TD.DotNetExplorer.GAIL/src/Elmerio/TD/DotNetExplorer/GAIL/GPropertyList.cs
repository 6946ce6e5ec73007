using System.Collections.Generic;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	/// <summary>
	/// List of properties of a .NET class
	/// </summary>
	public class GPropertyList : GBaseMethodList
	{
		/// <summary>
		/// Initializes a new instance of the Gail Property List class
		/// </summary>
		public GPropertyList()
		{

		}
	}
}
