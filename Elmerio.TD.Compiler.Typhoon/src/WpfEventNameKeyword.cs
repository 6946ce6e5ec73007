/*
 * Keyword wpfEventName, yielding the string from the static SalWPFHost.get_EventName call in the
 * Windows runtime assembly.
 */
using System;

namespace Elmerio.TD.Compiler.Typhoon
{
	internal class WpfEventNameKeyword : IKeyword
	{
		#region IKeyword Members

		public string Name
		{
			get { return "wpfEventName"; }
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
			get { return "string " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalWPFHost::get_EventName()"; }
		}

		public Datatype DataType
		{
			get { return Datatype.String; }
		}

		#endregion
	}

}
