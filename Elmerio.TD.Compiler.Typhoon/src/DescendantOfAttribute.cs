/*
 * Attribute that tags a field with Datatype.InternalType parents; AllowMultiple lets one field
 * carry several such parents.
 */
using System;

namespace Elmerio.TD.Compiler.Typhoon
{
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = true)]
    internal class DescendantOfAttribute : Attribute
    {
        public DescendantOfAttribute(Datatype.InternalType parent)
        {
            Parent = parent;
        }

        public Datatype.InternalType Parent
        {
            get;
            set;
        }
    }
}
