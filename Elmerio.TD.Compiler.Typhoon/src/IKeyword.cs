/*
 * Contract for a keyword: name, value, data type and reference kind, with Analyze run against an
 * AnalyzeContext.
 */
namespace Elmerio.TD.Compiler.Typhoon
{
    internal interface IKeyword
    {
        #region Properties

        string Name { get;}
        bool Analyze(AnalyzeContext ctx);
        Reference.ConvertedRefType RefType { get;}
        string Value { get;}
        Datatype DataType {get;}
        #endregion
    }
}
