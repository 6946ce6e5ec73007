/*
 * Holds a start and end pair for one array dimension, set together by the constructor.
 */
namespace Elmerio.TD.Compiler.DOM
{
    internal struct ArrayDimRange
    {
        internal int Start;
        internal int End;

        public ArrayDimRange(int newStart, int newEnd)
        {
            Start = newStart;
            End = newEnd;
        }
    }
}
