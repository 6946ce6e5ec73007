/*
 * Assemblies, classes, enums and methods extend this to write their symbol information to an
 * XmlWriter.
 */
using System.Xml;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
	public interface ISymbolEmitter
	{
		void EmitSymbolInfo(XmlWriter writer);
	}
}
