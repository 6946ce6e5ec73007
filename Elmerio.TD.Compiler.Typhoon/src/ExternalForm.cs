namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// A form class of a referenced assembly: an external class whose symbol is a window.
    /// </summary>
    public class ExternalForm : ExternalClass
    {
        public override SymbolType SymbolType
        {
            get { return SymbolType.WindowSymbol; }
        }

        public override Datatype DataType
        {
            get { return Datatype.Form; }
        }
    }
}
