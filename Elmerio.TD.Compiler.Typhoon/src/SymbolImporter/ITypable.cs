/*
 * Exposes an object's Datatype as a readable and writable Type property.
 */
using System;
using Elmerio.TD.Compiler.Typhoon.SymbolImporter;

namespace Elmerio.TD.Compiler.Typhoon.SymbolImporter
{
    public interface ITypable
    {
        Datatype Type { get; set; }
    }
}
