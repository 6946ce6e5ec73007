/*
 * Holds one breakpoint's source file, line number and condition string, set once by the internal
 * constructor and read directly as fields.
 */
namespace Elmerio.TD.Compiler.Debugger
{
    class BreakPointInfo
    {
        internal string file;
        internal int line;
        internal string condition;

        internal BreakPointInfo(string file, int line, string condition)
        {
            this.file = file;
            this.line = line;
            this.condition = condition;
        }
    }
}
