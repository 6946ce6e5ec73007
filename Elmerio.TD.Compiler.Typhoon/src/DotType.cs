namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// How a reference was written: a plain name, "a.b", "a..b" (class-qualified) or a name that
    /// is called.
    /// </summary>
    public enum DotType
    {
        NoDot,
        Dot,
        DoubleDot,
        FunCall
    }
}
