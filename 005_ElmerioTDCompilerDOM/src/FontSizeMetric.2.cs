namespace Elmerio.TD.Compiler.DOM {
}
