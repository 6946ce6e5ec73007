/*
 * Keyword wpfEventCancelled, compiled as a static Boolean property set through
 * SalWPFHost.set_Cancelled in the Windows runtime assembly.
 */
using System;

namespace Elmerio.TD.Compiler.Typhoon
{
	internal class WpfEventCancelledKeyword : IKeyword
	{


		#region IKeyword Members

		public string Name
		{
			get { return "wpfEventCancelled"; }
		}

		/// <summary>
		/// Accepts the keyword only when the host function has a parent symbol whose type is
		/// WPFHost; everywhere else it returns false.
		/// </summary>
		public bool Analyze(AnalyzeContext ctx)
		{
			if (ctx.HostFunction.ParentSymbol != null && ctx.HostFunction.ParentSymbol.DataType == Datatype.WPFHost)
			{
				return true;
			}

			return false;
		}

		public Reference.ConvertedRefType RefType
		{
			get { return Reference.ConvertedRefType.StaticPropertyCall; }
		}

		public string Value
		{
			get { return "void " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalWPFHost::set_Cancelled(bool)"; }
		}

		public Datatype DataType
		{
			get { return Datatype.Boolean; }
		}

		#endregion
	}

}
