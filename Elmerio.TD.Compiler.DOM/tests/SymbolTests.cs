/*
 * Checks that a compiled program can call functions it knows only through a symbol file. The first
 * test uses a function exported by another library built with ProgramBuilder. The second uses a
 * static .NET method whose symbols the explorer's LibManager generates from this test assembly.
 * Each user program is compiled against the imported symbols, assembled, and its function invoked
 * by reflection.
 */
using System;
using System.Collections;
using System.IO;
using System.Reflection;
using Elmerio.TD.Compiler.Typhoon;
using Elmerio.TD.DotNetExplorer.GAIL;
using Elmerio.TD.Runtime.SalSystem;
using Xunit;

namespace Elmerio.TD.Compiler.DOM.Tests
{
    public class SymbolTests
    {
        [Fact]
        public void ExportedLibrarySymbolsAreCallableFromAnotherProgram()
        {
            // The folder is not created here, because Assemble creates it.
            string dir = Path.Combine(Path.GetTempPath(), "domsym" + Guid.NewGuid().ToString("N"));
            object[] number = { "n", Datatype.Decimal };
            ProgramBuilder lib = new ProgramBuilder("MathLib", CompileTarget.Library);
            CodeBlock code = lib.Function("Square", Datatype.Decimal, number);
            // code.Parent is the Function that owns the actions. It gets public export access as
            // the symbol the second program calls.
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
            // This count is read after the user program's compile. The context is static and was
            // initialized again by the second builder.
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            MethodInfo sum = user.Assemble(dir).GetType("MathUser.SAL_Globals").GetMethod("SumOfSquares");

            // 3 squared plus 4 squared is 25. The trailing null fills the extra parameter the
            // compiled function has beyond a and b.
            Assert.Equal((SalDecimal)25m, sum.Invoke(null, new object[] { (SalDecimal)3m, (SalDecimal)4m, null }));
        }

        [Fact]
        public void StaticMethodsInTheExplorersSymbolFileAreCallable()
        {
            string dir = Path.Combine(Path.GetTempPath(), "domaxl" + Guid.NewGuid().ToString("N"));
            // The folder is created here because the explorer writes its proxy and symbol file
            // into it before any Assemble runs.
            Directory.CreateDirectory(dir);
            string self = typeof(SymbolTests).Assembly.Location;
            LibManager explorer = new LibManager();
            explorer.LoadCustomAssembly(Path.GetDirectoryName(self), Path.GetFileName(self));
            // A proxy is generated only for Samples.TextTools of this assembly.
            explorer.GenerateProxy(explorer.AssemblyList["Elmerio.TD.Compiler.DOM.Tests"], new ArrayList { typeof(Samples.TextTools).FullName }, dir, false);
            explorer.ExportSymbols(dir);

            ProgramBuilder user = new ProgramBuilder("ToolUser", CompileTarget.Library, Path.Combine(dir, "Elmerio.TD.Compiler.DOM.Tests.axl"));
            CodeBlock code = user.Function("Frame", Datatype.String, new object[] { "s", Datatype.String });
            // The imported name is the type's full name with its dots as underscores, followed by
            // the method name.
            user.Line(code, StatementType.Return, "Elmerio_TD_Compiler_DOM_Tests_Samples_TextTools_Bracket(s)");
            user.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            MethodInfo frame = user.Assemble(dir).GetType("ToolUser.SAL_Globals").GetMethod("Frame");

            Assert.Equal("[abc]", frame.Invoke(null, new object[] { "abc", null }));
        }
    }
}

namespace Elmerio.TD.Compiler.DOM.Tests.Samples
{
    public class TextTools
    {
        public static string Bracket(string s)
        {
            return "[" + s + "]";
        }
    }
}
