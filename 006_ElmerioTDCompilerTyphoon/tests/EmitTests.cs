using System;
using Elmerio.TD.Compiler.DOM;
using Elmerio.TD.Compiler.Typhoon;
using Elmerio.TD.Runtime.SalSystem;
using Xunit;

namespace Elmerio.TD.Compiler.Typhoon.Tests
{
    /// <summary>
    /// Statements are parsed, analyzed and emitted through Statement, Parser, Reference, Literal
    /// and EmitEngine; the IL is assembled with ilasm and run against the runtime assemblies.
    /// </summary>
    [Collection("compiler")]
    public class EmitTests
    {
        [Fact]
        public void RuntimeFunctionCallAndConcatenationRun()
        {
            CompilerTestHost.StartCompile();
            Function fcn = CompilerTestHost.NewFunction("Shout", Datatype.String);
            fcn.AddParameter("sText", Datatype.String);
            string il = CompilerTestHost.EmitFunction(fcn,
                new Line(StatementType.StateReturn, @"SalStrUpperX(sText) || ' \'s \\ ""!""' ! shout it"));
            Type t = CompilerTestHost.Assemble(il);
            Assert.Equal(@"ABC 's \ ""!""", t.GetMethod("Shout").Invoke(null, new object[] { "abc" }));
        }

        [Fact]
        public void ArithmeticFollowsOperatorPrecedence()
        {
            CompilerTestHost.StartCompile();
            Function fcn = CompilerTestHost.NewFunction("Calc", Datatype.Decimal);
            fcn.AddParameter("nA", Datatype.Decimal);
            string il = CompilerTestHost.EmitFunction(fcn,
                new Line(StatementType.StateReturn, "nA + 2 * (3 - 1) - 10 / 4 - -1 + 0x10"));
            Type t = CompilerTestHost.Assemble(il);
            object result = t.GetMethod("Calc").Invoke(null, new object[] { (SalDecimal)1m });
            Assert.Equal(19.5m, (decimal)(SalDecimal)result);
        }

        [Fact]
        public void WhileIfAndBreakBranchToTheirLines()
        {
            CompilerTestHost.StartCompile();
            Function fcn = CompilerTestHost.NewFunction("Count", Datatype.Decimal);
            fcn.AddParameter("nLimit", Datatype.Decimal);
            fcn.AddLocal("nI", Datatype.Decimal);
            string il = CompilerTestHost.EmitFunction(fcn,
                new Line(StatementType.StateSet, "nI = 0"),
                new Line(StatementType.StateWhile, "TRUE") { JumpItem = 6, JumpItem2 = 2 },
                new Line(StatementType.StateSet, "nI = nI + 1"),
                new Line(StatementType.StateIf, "nI >= nLimit OR nI > 100") { JumpItem = 2, JumpItem2 = 2 },
                new Line(StatementType.StateBreak, "") { JumpItem = 6, EmitEndAfter = 2 },
                new Line(StatementType.StateReturn, "nI"));
            Type t = CompilerTestHost.Assemble(il);
            object result = t.GetMethod("Count").Invoke(null, new object[] { (SalDecimal)3m });
            Assert.Equal(3m, (decimal)(SalDecimal)result);
        }

        [Fact]
        public void ArrayElementsAreReadAndWrittenThroughTheRuntimeArray()
        {
            CompilerTestHost.StartCompile();
            Datatype stringArray = Datatype.String;
            stringArray.IsArray = true;
            Function fcn = CompilerTestHost.NewFunction("Append", Datatype.String);
            fcn.AddParameter("sNames", stringArray);
            string il = CompilerTestHost.EmitFunction(fcn,
                new Line(StatementType.StateSet, "sNames[1 + 1] = sNames[0] || 'x'"),
                new Line(StatementType.StateReturn, "sNames[2]"));
            Type t = CompilerTestHost.Assemble(il);
            SalArray<string> names = new SalArray<string>();
            names[0] = "a";
            Assert.Equal("ax", t.GetMethod("Append").Invoke(null, new object[] { names }));
            Assert.Equal("ax", names[2]);
        }

        [Fact]
        public void FallingOffTheEndReturnsTheTypesDefault()
        {
            CompilerTestHost.StartCompile();
            Function fcn = CompilerTestHost.NewFunction("Maybe", Datatype.Decimal);
            fcn.AddParameter("nA", Datatype.Decimal);
            string il = CompilerTestHost.EmitFunction(fcn,
                new Line(StatementType.StateIf, "nA > 0") { JumpItem = 3, JumpItem2 = 3 },
                new Line(StatementType.StateReturn, "nA"));
            Type t = CompilerTestHost.Assemble(il);
            Assert.Equal(5m, (decimal)(SalDecimal)t.GetMethod("Maybe").Invoke(null, new object[] { (SalDecimal)5m }));
            Assert.Equal(0m, (decimal)(SalDecimal)t.GetMethod("Maybe").Invoke(null, new object[] { (SalDecimal)(-5m) }));
        }

        [Fact]
        public void ParseErrorsAreReportedAtTheirLine()
        {
            CompilerTestHost.StartCompile();
            Function fcn = CompilerTestHost.NewFunction("Broken", Datatype.Decimal);
            fcn.AddParameter("nA", Datatype.Decimal);
            Statement stmt = new Statement();
            stmt.hItem = 42;
            Assert.Throws<AnalyzeException>(() => stmt.Parse(StatementType.StateSet, "nA = (nA + 1", new Parser(), fcn));
            ErrorItem error = CompilationContext.ErrorEngine[0];
            Assert.Equal(ErrorCode.ParserErrMissingParen, error.Code);
            Assert.Equal(42, error.hItem);

            Assert.Throws<AnalyzeException>(() => stmt.Parse(StatementType.StateSet, "nA 1", new Parser(), fcn));
            Assert.Equal(ErrorCode.ParserErrMissingEQIn, CompilationContext.ErrorEngine[1].Code);
        }
    }
}
