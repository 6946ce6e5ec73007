namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Marks the keywords that name a window (hWndForm, hWndItem, hWndMDI); such a keyword cannot
    /// be assigned to.
    /// </summary>
    internal interface IWindowKeyword
    {
    }
}
