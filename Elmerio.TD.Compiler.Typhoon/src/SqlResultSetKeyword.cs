/*
 * Keyword SqlResultSet, accepted in every context because Analyze always returns true, and
 * compiled as a static property set of SqlHandle.SqlResultSet whose parameter type is the Long
 * datatype's IL string.
 */
namespace Elmerio.TD.Compiler.Typhoon
{
	internal class SqlResultSetKeyword : IKeyword
	{
		#region IKeyword Members

		public string Name
		{
			get { return "SqlResultSet"; }
		}

		public bool Analyze(AnalyzeContext ctx)
		{
			return true;
		}

		public Reference.ConvertedRefType RefType
		{
			get { return Reference.ConvertedRefType.StaticPropertyCall; }
		}

		public string Value
		{
			get { return "void [Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SqlHandle::set_SqlResultSet(" + Datatype.Long.ToILString("", true) + ")"; }
		}

		public Datatype DataType
		{
			get { return Datatype.Long; }
		}

		#endregion
	}
}
