/*
 * Classifies how one font size compares with another.
 */
namespace Elmerio.TD.Compiler.DOM {
    public enum FontSizeRatio {
        Different,
        Larger,
        Equal,
        Smaller
    }
}
