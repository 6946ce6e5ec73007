/*
 * A constructor method list that adds nothing to GBaseMethodList.
 */
namespace Elmerio.TD.DotNetExplorer.GAIL
{
	public class GConstructorList : GBaseMethodList
	{
		public GConstructorList()
			: base()
		{
		}
	}
}
