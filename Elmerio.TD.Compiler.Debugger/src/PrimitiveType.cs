/*
 * Pairs a .NET Type with its CorDebug element type code, both set by the constructor and kept as
 * public fields.
 */
using System;
using Microsoft.Samples.Debugging.CorDebug.NativeApi;

namespace Elmerio.TD.Compiler.Debugger
{
    struct PrimitiveType
    {
        public PrimitiveType(Type type, CorElementType elementType)
        {
            this.type = type;
            this.elementType = elementType;
        }

        public Type type;
        public CorElementType elementType;
    }
}
