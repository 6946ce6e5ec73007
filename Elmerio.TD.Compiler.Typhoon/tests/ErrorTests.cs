/*
 * Tests run the compile's error engine the way the IDE does: StartCompile resets the shared
 * CompilationContext, statements are parsed and analyzed against a function built by
 * CompilerTestHost, and the entries that come back are checked with their code, severity and
 * hItem. The tests also cover the text export, the migration summary, and which kinds of entry
 * make Add throw. Every test reads CompilationContext.ErrorEngine, so each one starts with its own
 * StartCompile.
 */
using System.IO;
using Elmerio.TD.Compiler.DOM;
using Elmerio.TD.Compiler.Typhoon;
using Xunit;

namespace Elmerio.TD.Compiler.Typhoon.Tests
{
    /// <summary>
    /// The "compiler" collection puts these tests with SymbolTests in one xUnit collection, so they
    /// never run in parallel against the static CompilationContext.
    /// </summary>
    [Collection("compiler")]
    public class ErrorTests
    {
        /// <summary>
        /// The statement gets hItem before Parse, so any entry it records carries that line.
        /// Swallowing the exception lets one test analyze several lines and then inspect all of
        /// them.
        /// </summary>
        private static void AnalyzeLine(Function fcn, int hItem, StatementType type, string text)
        {
            Statement stmt = new Statement();
            stmt.hItem = hItem;
            stmt.Parse(type, text, new Parser(), fcn);
            try
            {
                stmt.Analyze(fcn, hItem);
            }
            catch (AnalyzeException)
            {
                // The entry is recorded before the phase is stopped, as the DOM's code lines expect.
            }
        }

        [Fact]
        public void UndefinedVariableAndTypeMismatchAreReportedAndExported()
        {
            CompilerTestHost.StartCompile();
            Function fcn = CompilerTestHost.NewFunction("Check", Datatype.NoneVoid);
            fcn.AddParameter("sText", Datatype.String);
            // nMissing is never declared, so analysis records CompileReferenceUnknown at hItem 10.
            AnalyzeLine(fcn, 10, StatementType.StateSet, "nMissing = 1");
            // A Number expression assigned to the String parameter records CompileSasicConversion
            // at hItem 11.
            AnalyzeLine(fcn, 11, StatementType.StateSet, "sText = 5 * 2");
            // With ErrorSeverity.Default the engine chooses the level; for this code the entry is
            // stored as a Warning.
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileTempNoResources, ErrorSeverity.Default, 12, "");

            ErrorEngine errors = CompilationContext.ErrorEngine;
            Assert.Equal(3, errors.Count);
            Assert.Equal(ErrorCode.CompileReferenceUnknown, errors[0].Code);
            Assert.Equal(ErrorSeverity.Error, errors[0].Severity);
            Assert.Equal(10, errors[0].hItem);
            Assert.Equal(ErrorCode.CompileSasicConversion, errors[1].Code);
            Assert.Equal(ErrorSeverity.Error, errors[1].Severity);
            Assert.Equal(11, errors[1].hItem);
            Assert.Equal(ErrorSeverity.Warning, errors[2].Severity);
            // AllErrors counts the two analysis errors but not the warning, which gives 2.
            Assert.Equal(2, errors.CountType(ErrorSeverity.AllErrors));

            string file = Path.GetTempFileName();
            errors.Export(file);
            // Export writes one line per entry: the numeric code, a tab, the severity name, " - ",
            // then the message.
            string[] exported = File.ReadAllLines(file);
            Assert.Equal(3, exported.Length);
            Assert.Equal(((int)ErrorCode.CompileReferenceUnknown).ToString() + "\tError - Undefined symbol: nMissing", exported[0]);
            Assert.Contains("Cannot convert Number to String", exported[1]);

            // Of the three entries, only the CompileTempNoResources one becomes a migration issue,
            // keyed by its code with hItem 12.
            errors.CompileMigrationData();
            Assert.Equal(new[] { ErrorCode.CompileTempNoResources }, errors.MigrationIssueKeys);
            Assert.Equal(new[] { 12 }, errors.MigrationIssues[ErrorCode.CompileTempNoResources].hItems);
        }

        [Fact]
        public void AWarningIsExportedUnderItsLevelsName()
        {
            CompilerTestHost.StartCompile();
            // A deprecated function at Default severity is stored as a warning, so Export labels
            // it "Warning - ".
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileDeprecatedFunction, ErrorSeverity.Default, 1, "SalOld");
            StringWriter export = new StringWriter();
            CompilationContext.ErrorEngine.Export(export, ErrorSeverity.All);
            Assert.StartsWith(((int)ErrorCode.CompileDeprecatedFunction).ToString() + "\tWarning - ", export.ToString());
        }

        [Fact]
        public void AMessageReportedWithoutItemTextKeepsNoPlaceholder()
        {
            CompilerTestHost.StartCompile();
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileTempNoResources, ErrorSeverity.Default, 12, "");
            // The item text is empty, but ErrorDescription must still fill the message's {0} slot
            // rather than leave it in the text.
            Assert.DoesNotContain("{0}", CompilationContext.ErrorEngine.ErrorDescription(CompilationContext.ErrorEngine[0]));
        }

        [Fact]
        public void ParseErrorsAreReportedAtTheirLine()
        {
            CompilerTestHost.StartCompile();
            Function fcn = CompilerTestHost.NewFunction("Broken", Datatype.Decimal);
            fcn.AddParameter("nA", Datatype.Decimal);
            Statement stmt = new Statement();
            stmt.hItem = 42;
            // Parse throws AnalyzeException itself, after recording ParserErrMissingParen at the
            // statement's hItem 42.
            Assert.Throws<AnalyzeException>(() => stmt.Parse(StatementType.StateSet, "nA = (nA + 1", new Parser(), fcn));
            ErrorItem error = CompilationContext.ErrorEngine[0];
            Assert.Equal(ErrorCode.ParserErrMissingParen, error.Code);
            Assert.Equal(42, error.hItem);

            // The same Statement is reused and entries accumulate, so this one is at index 1.
            Assert.Throws<AnalyzeException>(() => stmt.Parse(StatementType.StateSet, "nA 1", new Parser(), fcn));
            Assert.Equal(ErrorCode.ParserErrMissingEQIn, CompilationContext.ErrorEngine[1].Code);

            // A string literal that is not closed on its line.
            Assert.Throws<AnalyzeException>(() => stmt.Parse(StatementType.StateSet, "nA = 'abc", new Parser(), fcn));
            Assert.Equal(ErrorCode.SyntaxError, CompilationContext.ErrorEngine[2].Code);
        }

        [Fact]
        public void AnErrorAboveWarningStopsThePhaseOfItsKind()
        {
            CompilerTestHost.StartCompile();
            ErrorEngine errors = CompilationContext.ErrorEngine;
            // A warning is stored and Add returns normally.
            errors.Add(ErrorPhase.Analyze, ErrorCode.CompileDeprecatedFunction, ErrorSeverity.Default, 1, "SalOld");
            // An entry above warning throws the exception of its phase, here LoadException for
            // ErrorPhase.Load.
            Assert.Throws<LoadException>(() => errors.Add(ErrorPhase.Load, ErrorCode.CompileDuplicateSymbol, ErrorSeverity.Default, 2, "x"));
            // The Emit phase throws EmitException, which carries the severity that was passed in.
            EmitException emitError = Assert.Throws<EmitException>(() => errors.Add(ErrorPhase.Emit, ErrorCode.EmitFailedILEmission, ErrorSeverity.SevereError, 3, "y"));
            Assert.Equal(ErrorSeverity.SevereError, emitError.FailureSeverity);
            // Entries that threw are stored as well, which makes three.
            Assert.Equal(3, errors.Count);
            Assert.Equal(ErrorSeverity.Warning, errors[0].Severity);

            // Past the 2000 stored entries a warning is still only a warning.
            while (errors.Count < 2000)
                errors.Add(ErrorPhase.Analyze, ErrorCode.CompileDeprecatedFunction, ErrorSeverity.Default, 4, "SalOld");
            // No assert follows: the test passes if this Add returns without throwing.
            errors.Add(ErrorPhase.Analyze, ErrorCode.CompileDeprecatedFunction, ErrorSeverity.Default, 5, "SalOld");
        }
    }
}
