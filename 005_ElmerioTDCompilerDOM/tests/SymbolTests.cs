using System;
using System.IO;
using System.Reflection;
using Elmerio.TD.Compiler.Typhoon;
using Elmerio.TD.Runtime.SalSystem;
using Xunit;

namespace Elmerio.TD.Compiler.DOM.Tests
{
    public class SymbolTests
    {
        [Fact]
        public void ExportedLibrarySymbolsAreCallableFromAnotherProgram()
        {
            string dir = Path.Combine(Path.GetTempPath(), "domsym" + Guid.NewGuid().ToString("N"));
            object[] number = { "n", Datatype.Decimal };
            ProgramBuilder lib = new ProgramBuilder("MathLib", CompileTarget.Library);
            CodeBlock code = lib.Function("Square", Datatype.Decimal, number);
            code.Parent.ExportAccessLevel = AccessLevel.PublicAccess;
            lib.Line(code, StatementType.Return, "n * n");
            lib.App.Compile();
            lib.Assemble(dir);
            string symbols = Path.Combine(dir, "MathLib.axl");
            lib.App.WriteSymbolFile(symbols);

            ProgramBuilder user = new ProgramBuilder("MathUser", CompileTarget.Library, symbols);
            code = user.Function("SumOfSquares", Datatype.Decimal, new object[] { "a", Datatype.Decimal, "b", Datatype.Decimal });
            user.Line(code, StatementType.Return, "Square(a) + Square(b)");
            user.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            MethodInfo sum = user.Assemble(dir).GetType("MathUser.SAL_Globals").GetMethod("SumOfSquares");

            Assert.Equal((SalDecimal)25m, sum.Invoke(null, new object[] { (SalDecimal)3m, (SalDecimal)4m, null }));
        }
    }
}
