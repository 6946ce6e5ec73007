namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// A property of a referenced class; it is read from a property element like a field, and is
    /// set through its setter rather than stored.
    /// </summary>
    class ExternalProperty : ExternalField
    {
        internal ExternalProperty(ISymbol parent) : base(parent)
        {
        }
    }
}
