using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Elmerio.TD.Compiler.Typhoon;
using Elmerio.TD.Runtime.SalSystem;
using Xunit;

namespace Elmerio.TD.Compiler.DOM.Tests
{
    public class CompileTests
    {
        private static readonly object[] Number = { "n", Datatype.Decimal };
        private static readonly object[] Text = { "s", Datatype.String };

        private static object Call(Type globals, string name, object arg)
        {
            MethodInfo m = globals.GetMethod(name);
            object[] args = new object[m.GetParameters().Length];
            args[0] = arg;
            return m.Invoke(null, args);
        }

        [Fact]
        public void LibraryProgramCompilesAssemblesAndRuns()
        {
            ProgramBuilder b = new ProgramBuilder("JobOneLib", CompileTarget.Library);
            b.Constant("STEP", Datatype.DecimalNative, "10");
            b.Var(b.App, "gnTotal", Datatype.Decimal, false, 0);

            CodeBlock code = b.Function("Factorial", Datatype.Decimal, Number, "nResult", Datatype.Decimal, "i", Datatype.Decimal);
            b.Line(code, StatementType.Set, "nResult = 1");
            b.Line(code, StatementType.Set, "i = 1");
            CodeLine loop = b.Line(code, StatementType.While, "TRUE");
            b.Line(b.Line(loop, StatementType.If, "i > n"), StatementType.Break, "");
            b.Line(loop, StatementType.Set, "nResult = nResult * i");
            b.Line(loop, StatementType.Set, "i = i + 1");
            b.Line(code, StatementType.Return, "nResult");

            code = b.Function("Grade", Datatype.String, Number);
            b.Line(b.Line(code, StatementType.If, "n >= 90"), StatementType.Return, "'A'");
            b.Line(b.Line(code, StatementType.ElseIf, "n >= 50"), StatementType.Return, "'B'");
            b.Line(b.Line(code, StatementType.Else, ""), StatementType.Return, "'C'");

            code = b.Function("Greet", Datatype.String, Text);
            b.Line(code, StatementType.Return, "'Hello, ' || s || ' (' || Grade(75) || ')'");

            code = b.Function("IsName", Datatype.Boolean, Text);
            b.Line(code, StatementType.Return, "SalStrIsValidIdentifierName(s) AND s <= 'm'");

            code = b.Function("Accumulate", Datatype.Decimal, Number);
            b.Line(code, StatementType.Set, "gnTotal = gnTotal + n * STEP");
            b.Line(code, StatementType.Return, "gnTotal");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Type globals = b.Assemble(Path.Combine(Path.GetTempPath(), "domjob1" + Guid.NewGuid().ToString("N")))
                .GetType("JobOneLib.SAL_Globals");

            Assert.Equal((SalDecimal)120m, Call(globals, "Factorial", (SalDecimal)5m));
            Assert.Equal("A", Call(globals, "Grade", (SalDecimal)95m));
            Assert.Equal("B", Call(globals, "Grade", (SalDecimal)50m));
            Assert.Equal("C", Call(globals, "Grade", (SalDecimal)49m));
            Assert.Equal("Hello, World (B)", Call(globals, "Greet", "World"));
            Assert.Equal(true, Call(globals, "IsName", "abc"));
            Assert.Equal(false, Call(globals, "IsName", "1abc"));
            Assert.Equal(false, Call(globals, "IsName", "xyz"));
            Assert.Equal((SalDecimal)10m, Call(globals, "Accumulate", (SalDecimal)1m));
            Assert.Equal((SalDecimal)30m, Call(globals, "Accumulate", (SalDecimal)2m));
        }

        [Fact]
        public void BreakOutsideALoopIsReportedOnItsLine()
        {
            ProgramBuilder b = new ProgramBuilder("BreakLib", CompileTarget.Library);
            CodeBlock code = b.Function("F", Datatype.Decimal, Number);
            CodeLine brk = b.Line(b.Line(code, StatementType.If, "n > 1"), StatementType.Break, "");
            b.Line(code, StatementType.Return, "n");

            b.App.Compile();

            ErrorItem error = CompilationContext.ErrorEngine.Single(e => e.Code == ErrorCode.BreakNotInWhileorSelect);
            Assert.Equal(brk.hItem, error.hItem);
            Assert.Equal(ErrorSeverity.Error, error.Severity);
        }
    }
}
