/*
 * One test writes a symbol document that breaks the schema and checks that the import rejects it
 * with the expected error code.
 */
using System.IO;
using Elmerio.TD.Compiler.Typhoon;
using Xunit;

namespace Elmerio.TD.Compiler.Typhoon.Tests
{
    /// <summary>
    /// Symbol documents are checked against the import schema through SALSymbolTable.
    /// </summary>
    [Collection("compiler")]
    public class SymbolTests
    {
        [Fact]
        public void ADocumentThatBreaksTheSchemaIsRejected()
        {
            // A GUID in the name keeps runs from reusing the same temp file.
            string file = Path.Combine(Path.GetTempPath(), "Symbols" + System.Guid.NewGuid().ToString("N") + ".axl");
            // The class element carries only a name attribute.
            File.WriteAllText(file, "<symbolimport><assembly name=\"Bad\"><class name=\"NoNamespace\"/></assembly></symbolimport>");
            // StartCompile imports the file, which throws LoadException and records
            // LoadInvalidAXLFormat as the first entry.
            Assert.Throws<LoadException>(() => CompilerTestHost.StartCompile(file));
            Assert.Equal(ErrorCode.LoadInvalidAXLFormat, CompilationContext.ErrorEngine[0].Code);
        }
    }
}
