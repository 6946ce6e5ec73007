using System.Collections.Generic;
using System.Linq;
using Elmerio.TD.Compiler.Typhoon;
using Xunit;

namespace Elmerio.TD.Compiler.DOM.Tests
{
    public class UsageTests
    {
        [Fact]
        public void ListsTheItemsNothingUsedReaches()
        {
            ProgramBuilder b = new ProgramBuilder("UsageLib", CompileTarget.Library);
            b.Var(b.App, "gnUsed", Datatype.Decimal, false, 0);
            b.Var(b.App, "gnUnused", Datatype.Decimal, false, 0);
            object[] number = { "n", Datatype.Decimal };
            CodeBlock root = b.Function("Root", Datatype.Decimal, new object[0]);
            b.Line(root, StatementType.Return, "Helper(1)");
            b.Line(b.Function("Orphan", Datatype.Decimal, new object[0]), StatementType.Return, "0");
            // Helper comes after its caller, so one usage pass is not enough to reach it.
            b.Line(b.Function("Helper", Datatype.Decimal, number), StatementType.Return, "n + gnUsed");
            b.App.Compile();

            // The IDE's part: the library's entry point is used, then usage is analyzed until no
            // more items get marked.
            b.App.ClearUsage();
            ((Function)root.Parent).MarkUsed();
            int marked;
            do
            {
                marked = SALDOMBase.ItemsMarkedUsed;
                b.App.Analyze(AnalyzeScope.Usage);
            } while (marked != SALDOMBase.ItemsMarkedUsed);
            List<ISALDOM> unused = new List<ISALDOM>();
            b.App.ListUnusedItems(unused);

            Assert.Equal(new[] { "gnUnused", "Orphan" }, unused.Select(u => u.Name).OrderBy(n => n).ToArray());
        }
    }
}
