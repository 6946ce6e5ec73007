using System.IO;
using Elmerio.TD.Compiler.DOM;
using Elmerio.TD.Compiler.Typhoon;
using Xunit;

namespace Elmerio.TD.Compiler.Typhoon.Tests
{
    /// <summary>
    /// Symbols another compile exported (the DOM's symbol document) are imported through
    /// SALSymbolTable and called like the runtime's functions.
    /// </summary>
    [Collection("compiler")]
    public class SymbolTests
    {
        private static string WriteFile(string text)
        {
            string file = Path.Combine(Path.GetTempPath(), "Symbols" + System.Guid.NewGuid().ToString("N") + ".axl");
            File.WriteAllText(file, text);
            return file;
        }

        private static string CompileCall(string call)
        {
            Function fcn = CompilerTestHost.NewFunction("UseLibrary", Datatype.Decimal);
            fcn.AddParameter("nA", Datatype.Decimal);
            return CompilerTestHost.EmitFunction(fcn, new Line(StatementType.StateReturn, call));
        }

        [Fact]
        public void ExportedLibrarySymbolsAreCallableInAnotherCompile()
        {
            string file = WriteFile(
                "<symbolimport><assembly name=\"MathLib\">" +
                "<class name=\"SAL_Globals\" symbol=\"SAL_Globals\" namespace=\"MathLib\"><type enum=\"Object\"/>" +
                "<functions><function name=\"Twice\" symbol=\"Twice\" implemented=\"true\" loadasglobal=\"true\"><type enum=\"Decimal\"/>" +
                "<parameters><parameter direction=\"IN\"><type enum=\"Decimal\"/></parameter></parameters></function></functions>" +
                "<fields><field name=\"nCount\" symbol=\"nCount\" loadasglobal=\"true\"><type enum=\"Decimal\"/></field></fields>" +
                "</class></assembly></symbolimport>");
            CompilerTestHost.StartCompile(file);

            ISymbol twice;
            Assert.True(CompilationContext.SymbolTable.FindGlobalItem("Twice", out twice));
            Assert.Equal("Number,Number", (twice as IFunctionSymbol).Signature);
            string il = CompileCall("Twice(nA) + nCount");
            Assert.Contains("call valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [MathLib]MathLib.SAL_Globals::'Twice'(valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal)", il);
            Assert.Contains("ldsfld valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [MathLib]MathLib.SAL_Globals::nCount", il);
        }

        [Fact]
        public void ADocumentThatBreaksTheSchemaIsRejected()
        {
            string file = WriteFile("<symbolimport><assembly name=\"Bad\"><class name=\"NoNamespace\"/></assembly></symbolimport>");
            Assert.Throws<LoadException>(() => CompilerTestHost.StartCompile(file));
            Assert.Equal(ErrorCode.LoadInvalidAXLFormat, CompilationContext.ErrorEngine[0].Code);
        }
    }
}
