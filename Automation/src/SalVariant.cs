using System;

namespace Elmerio.TD.Runtime.Automation
{
    /// <summary>
    /// A SAL Variant, the type ActiveX methods return. A compiled program creates each Variant
    /// variable with the parameterless constructor, and a SalArray gives each slot its own one.
    /// </summary>
    public class SalVariant
    {
    }
}
