/*
 * Keyword named hWndFrame; everything except the name is inherited from HwndFormKeyword.
 */
namespace Elmerio.TD.Compiler.Typhoon
{
	internal class HwndFrameKeyword : HwndFormKeyword
	{
		#region IKeyword Members

		public override string Name
		{
			get { return "hWndFrame"; }
		}

		#endregion
	}

}
