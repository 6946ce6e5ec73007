/*
 * Tests TDDebugger against an MDbg engine whose runs are scripted as lists of call stacks. The
 * static constructor builds a small SAL application in the DOM, compiles it to IL, assembles it
 * with ilasm into a per-process temp directory and loads its global class, whose methods the
 * scripted frames carry. Each test registers a run with Give, starts the debugger with a
 * breakpoint, then drives Go, the steps or Interrupt and checks the stops collected by the
 * DebuggerStopped handler. The handler releases a semaphore that Then waits on, and Dispose quits
 * the debugger and clears the shared TDDebugger instance.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Elmerio.TD.Compiler.DOM;
using Elmerio.TD.Compiler.Typhoon;
using Elmerio.TD.Runtime.SalSystem;
using Microsoft.Samples.Debugging.MdbgEngine;
using Xunit;

namespace Elmerio.TD.Compiler.Debugger.Tests
{
    /// <summary>
    /// The IDE's side of a debug session. The program's DOM holds Grade(Number n), Greet(String s)
    /// and Square(Number i) with a Date local, compiled and assembled with ilasm; the MDbg stand-in is given a run of
    /// Greet calling Grade(75), its frames carrying the compiled methods and the outline hItems of
    /// the lines as source positions.
    /// </summary>
    public class DebuggerTests : IDisposable
    {
        /// <summary>
        /// The source file name every scripted frame reports and every breakpoint is set against;
        /// the expected callback log line shows it as file=Sal.app.
        /// </summary>
        const string File = "Sal.app";
        /// <summary>
        /// The process id in the directory name keeps test processes running at the same time from
        /// writing over each other's assembly.
        /// </summary>
        static readonly string Program = Path.Combine(Path.GetTempPath(), "dbg_" + Process.GetCurrentProcess().Id, "Sal.dll");
        static readonly Type Globals;
        /// <summary>
        /// Each DOM node takes the next hItem from here, so hItems follow creation order: Grade
        /// gets 1, n 2, sText 3, its actions 4, gradeIf 5, the nested Return 6, gradeSet 7,
        /// gradeReturn 8.
        /// </summary>
        static int item = 1;
        static CodeLine gradeIf, gradeSet, gradeReturn, greetSet, greetReturn, squareReturn;

        // A field of the object Greet's frames run in.
        public int nCalls = 3;

        /// <summary>
        /// n is 75, so Grade's "n &gt;= 90" is false and the runs never reach Return 'A'. Every
        /// Grade frame of a test shares this dictionary, so a value set at one stop is seen at
        /// later ones.
        /// </summary>
        readonly Dictionary<string, object> gradeVars = new Dictionary<string, object> { { "n", new SalDecimal(75m) }, { "SAL$WinCtx", null }, { "sText", "B" } };
        readonly Dictionary<string, object> greetVars = new Dictionary<string, object> { { "s", "World" }, { "SAL$WinCtx", null } };
        /// <summary>
        /// Only stops raised through the event land here; the stop that Run returns is checked from
        /// its result and is not added.
        /// </summary>
        readonly List<DebuggerStoppedEventArgs> stops = new List<DebuggerStoppedEventArgs>();
        readonly SemaphoreSlim stopped = new SemaphoreSlim(0);
        TDDebugger debugger;

        static DebuggerTests()
        {
            // The context, the symbol table and the external symbols are set up before any DOM
            // node is built or compiled.
            CompilationContext.InitializeContext(CompileTarget.Library, WPFApplicationType.Desktop);
            CompilationContext.SymbolTable.Initialize(500);
            CompilationContext.SymbolTable.LoadExternalSymbols();
            Application app = new Application();
            app.Name = "Sal";
            CodeBlock grade = Function(app, "Grade", Datatype.String, "n", Datatype.Decimal, "sText", Datatype.String);
            gradeIf = Line(grade, StatementType.If, "n >= 90");
            // The If's Return is a child of the If line, not of the actions block; it still takes
            // an hItem, which shifts all later ones by one.
            Line(gradeIf, StatementType.Return, "'A'");
            gradeSet = Line(grade, StatementType.Set, "sText = 'B'");
            gradeReturn = Line(grade, StatementType.Return, "sText");
            CodeBlock greet = Function(app, "Greet", Datatype.String, "s", Datatype.String, "sName", Datatype.String);
            greetSet = Line(greet, StatementType.Set, "s = s || Grade(75)");
            greetReturn = Line(greet, StatementType.Return, "'Hello, ' || s");
            // Square carries a Date local so the date-setting test has a variable of that type.
            squareReturn = Line(Function(app, "Square", Datatype.Decimal, "i", Datatype.Decimal, "dWhen", Datatype.Date), StatementType.Return, "i * i");
            app.Compile();
            Directory.CreateDirectory(Path.GetDirectoryName(Program));
            string il = Path.ChangeExtension(Program, ".il");
            app.WriteILFile(il);
            // Process.Start with a bare "ilasm" finds the assembler through the PATH; the
            // constructor waits for it before loading the output.
            Process ilasm = Process.Start(new ProcessStartInfo("ilasm", "/dll /quiet \"/output:" + Program + "\" \"" + il + "\"") { UseShellExecute = false });
            ilasm.WaitForExit();
            Globals = Assembly.LoadFrom(Program).GetType(Application.Namespace + "." + CompilationContext.SalGlobalClass);
        }

        /// <summary>
        /// Adds a function with one parameter and one local, then the actions block that code lines
        /// go under, and returns that block.
        /// </summary>
        static CodeBlock Function(Application app, string name, Datatype returns, string parameter, Datatype parameterType, string local, Datatype localType)
        {
            Function f = new Function(app) { hItem = item++, Type = returns, Name = name };
            app.AddChild(f);
            // Item3 of each tuple marks the parameter; the parameter is added before the local.
            foreach (var v in new[] { Tuple.Create(parameter, parameterType, true), Tuple.Create(local, localType, false) })
                f.AddChild(new Variable(f, 0) { hItem = item++, Type = v.Item2, IsParameter = v.Item3, Name = v.Item1 });
            CodeBlock actions = new CodeBlock(f) { hItem = item++ };
            f.AddChild(actions);
            return actions;
        }

        static CodeLine Line(ISALDOM parent, StatementType type, string text)
        {
            CodeLine line = new CodeLine(parent) { hItem = item++, StatementType = type, Text = text };
            parent.AddChild(line);
            return line;
        }

        /// <summary>
        /// Grade frames have no object to run in, while Greet frames run in this test instance,
        /// which is how nCalls can be read as a field.
        /// </summary>
        MDbgFrame InGrade(CodeLine line) { return new MDbgFrame(Globals.GetMethod("Grade"), File, line.hItem, 0, gradeVars, null); }
        MDbgFrame InGreet(CodeLine line) { return new MDbgFrame(Globals.GetMethod("Greet"), File, line.hItem, 0, greetVars, this); }
        /// <summary>
        /// A frame with no source file and hItem 0, on a method of the test class: code the
        /// debugger has no SAL source for.
        /// </summary>
        MDbgFrame Native() { return new MDbgFrame(GetType().GetMethod("Dispose"), null, 0, 0, null, null); }

        /// <summary>
        /// Each inner array is the call stack, innermost first, at one step of the run; the run is
        /// keyed by the assembly's file name.
        /// </summary>
        void Give(params MDbgFrame[][] steps) { MDbgProcess.GivenRuns[Path.GetFileName(Program)] = steps; }

        /// <summary>Greet's Set line calls Grade, which skips its If, sets sText and returns; Greet then returns.</summary>
        void GiveGreetRun()
        {
            MDbgFrame caller = InGreet(greetSet);
            Give(new[] { caller }, new[] { InGrade(gradeIf), caller }, new[] { InGrade(gradeSet), caller },
                new[] { InGrade(gradeReturn), caller }, new[] { InGreet(greetReturn) });
        }

        /// <summary>
        /// Returns the number SetBreakpoint hands out, so a test can later remove that breakpoint.
        /// </summary>
        int Start(TDDebugger tdDebugger, CodeLine breakAt)
        {
            debugger = tdDebugger;
            debugger.DebuggerStopped += (sender, e) => { stops.Add(e); stopped.Release(); };
            int number;
            debugger.SetBreakpoint(File, breakAt.hItem, out number);
            // Run blocks until the first stop and returns its reason; the assertion fails the test
            // if the run does not stop at the breakpoint.
            Assert.Equal(StopReason.BreakpointHit, debugger.Run(Program, ""));
            return number;
        }

        /// <summary>Go, the steps and Interrupt run on a thread of their own when the caller is not MTA: wait for their stop.</summary>
        void Then(Action command)
        {
            command();
            // Waits up to ten seconds for the handler to release the semaphore.
            Assert.True(stopped.Wait(10000), "no stop");
        }

        /// <summary>Function evaluations must be called from an MTA thread.</summary>
        static T OnMta<T>(Func<T> call)
        {
            T result = default(T);
            // A new thread is used because its apartment state can be set before Start; the caller
            // blocks on Join for the result.
            Thread t = new Thread(() => result = call());
            t.SetApartmentState(ApartmentState.MTA);
            t.Start();
            t.Join();
            return result;
        }

        public void Dispose()
        {
            if (debugger != null)
                debugger.Quit();
            // Clears the instance GetTDDebugger hands out so the next test gets a fresh one.
            TDDebugger.ClearTDDebugger();
        }

        [Fact]
        public void RunStopsAtABreakpointByHItemStepsRunsAgainWithItsBreakpointsAndGoesToTheEnd()
        {
            GiveGreetRun();
            Start(new TDDebugger(new MDbgEngine()), greetSet);
            Assert.Equal(greetSet.hItem, debugger.CallStack[0].HItemLow);
            Then(debugger.StepInto);
            Then(debugger.StepOut);
            // A missing file is reported by Run without ending the session; the next Run starts
            // again and stops at the breakpoint still set at greetSet.
            Assert.Equal(StopReason.FileNotFound, debugger.Run(Program + ".missing", ""));
            Assert.Equal(StopReason.BreakpointHit, debugger.Run(Program, ""));
            Then(debugger.StepOver);
            Then(debugger.Go);
            // Traced: StepInto goes from greetSet into Grade's If; StepOut comes back to Greet at
            // greetReturn; after rerunning, StepOver from greetSet skips Grade's frames and lands
            // on greetReturn; Go runs to the end, whose stop has hItem 0.
            Assert.Equal(new[] { StopReason.StepComplete, StopReason.StepComplete, StopReason.StepComplete, StopReason.ProcessExited }, stops.Select(s => s.StopReason).ToArray());
            Assert.Equal(new[] { gradeIf.hItem, greetReturn.hItem, greetReturn.hItem, 0 }, stops.Select(s => s.HItemLow).ToArray());
        }

        [Fact]
        public void InterruptStopsAProgramWaitingInNativeCodeAtTheNearestSourceFrameAndQuitEndsIt()
        {
            MDbgFrame caller = InGreet(greetSet);
            Give(new[] { caller }, new[] { Native(), caller }, new[] { InGreet(greetReturn) });
            MDbgEngine engine = new MDbgEngine();
            Start(new TDDebugger(engine), greetSet);
            debugger.Go();
            // Interrupt is only sent once the engine reports the process running, while it waits
            // in the native frame.
            while (!engine.Processes.Active.IsRunning)
                Thread.Sleep(10);
            Then(debugger.Interrupt);
            Assert.Equal(StopReason.AsyncStop, stops.Single().StopReason);
            // The native frame is innermost, so the stop is placed at the nearest frame with SAL
            // source, Greet's Set line.
            Assert.Equal(greetSet.hItem, stops.Single().HItemLow);
            Assert.Equal(File, stops.Single().File);
            debugger.Quit();
            string value;
            // After Quit there is no process left to read a variable from.
            Assert.False(debugger.GetVariableAsString("s", 0, out value));
        }

        [Fact]
        public void EachStopReachesTheIdeThroughTheSeneoCallback()
        {
            string log = Path.GetTempFileName();
            // While SENEO_LOG names a file, each stop is written to it as the IDE's callback line;
            // the variable is cleared right after Go so later tests do not log.
            Environment.SetEnvironmentVariable("SENEO_LOG", log);
            GiveGreetRun();
            Start(TDDebugger.GetTDDebugger(new MDbgEngine()), greetSet);
            int number;
            debugger.SetBreakpoint(File, gradeReturn.hItem, out number);
            Then(debugger.Go);
            Environment.SetEnvironmentVariable("SENEO_LOG", null);
            Assert.Equal(StopReason.BreakpointHit, stops.Single().StopReason);
            Assert.Equal(gradeReturn.hItem, stops.Single().HItemLow);
            Assert.Equal("SalDebuggerStopCallBack stopReason=0 file=Sal.app hItemLow=" + gradeReturn.hItem + " hItemHigh=0 variable=(null) errors=0",
                System.IO.File.ReadAllText(log).Trim());
        }

        [Fact]
        public void AStopShowsTheCallStackVariablesAndSetsAVariable()
        {
            GiveGreetRun();
            Start(new TDDebugger(new MDbgEngine()), gradeSet);
            Assert.Equal(new[] { gradeSet.hItem, greetSet.hItem }, debugger.CallStack.Select(p => p.HItemLow));
            // Grade's local is listed before its parameter, with SAL$WinCtx last.
            Assert.Equal(new[] { "sText", "n", "SAL$WinCtx" }, debugger.GetLocalVariableNames());
            string value;
            // Frame 1 is Greet, the caller of the Grade frame stopped in, where s is "World".
            Assert.True(debugger.GetVariableAsString("s", 1, out value));
            Assert.Equal("\"World\"", value);
            // String values are given and shown as quoted literals.
            Assert.True(debugger.SetVariable("sText", 0, "\"C\""));
            Assert.True(debugger.GetVariableAsString("sText", 0, out value));
            Assert.Equal("\"C\"", value);
        }

        [Fact]
        public void VariablesFallBackToFieldsOfThisAndSetOnlyValuesOfTheirType()
        {
            GiveGreetRun();
            Start(new TDDebugger(new MDbgEngine()), greetSet);
            string value;
            // nCalls is neither a local nor a parameter, so it is found as a field of the frame's
            // object, this test instance.
            Assert.True(debugger.GetVariableAsString("nCalls", 0, out value));
            Assert.Equal("3", value);
            Assert.False(debugger.GetVariableAsString("nUnknown", 0, out value));
            // "5" is not a String literal, so s, a String, keeps its value.
            Assert.False(debugger.SetVariable("s", 0, "5"));
            Assert.False(debugger.SetVariable("nUnknown", 0, "5"));
        }

        [Fact]
        public void EvaluatesSalExpressionsAndFunctionCallsAtAStop()
        {
            GiveGreetRun();
            Start(new TDDebugger(new MDbgEngine()), gradeSet);
            // With n at 75: 75 * 2 + 1 = 151.
            Assert.Equal("151", debugger.Evaluate("n * 2 + 1", new List<string>()));
            Assert.Equal("TRUE", debugger.EvaluateTDExpression("n = 75", false));
            Assert.Equal("String: \"B\"", debugger.Evaluate("sText", new List<string>()));
            Assert.Equal("\"B\"", debugger.EvaluateTDExpression("sText", false));
            // SalStrLength of "B" is 1, plus 1 gives 2.
            Assert.Equal("2", debugger.Evaluate("SalStrLength(sText) + 1", new List<string>()));
            // A Set expression answers SET! and writes sText, which becomes 'C' || 'B' = "CB".
            Assert.Equal("SET!", debugger.Evaluate("Set sText = 'C' || sText", new List<string>()));
            Assert.Equal("\"CB\"", debugger.EvaluateTDExpression("sText", false));
            string result = null, value;
            // result receives the name of the value the call produced, which GetVariableAsString
            // then reads back.
            Assert.Equal(StopReason.EvalComplete, OnMta(() => debugger.EvaluateFunctionCall("mscorlib!System.Decimal.Parse", 0, new[] { "\"12.5\"" }, out result)));
            Assert.True(debugger.GetVariableAsString(result, 0, out value));
            Assert.Equal("12.5", value);
            Assert.Equal(StopReason.EvalComplete, OnMta(() => debugger.NewObject("System.Text.StringBuilder", 0, new[] { "\"ab\"" }, out result)));
            Assert.True(debugger.GetVariableAsString(result, 0, out value));
            Assert.Equal("ab", value);
            // An unknown method and, below, an unterminated string literal both end in UserError.
            Assert.Equal(StopReason.UserError, OnMta(() => debugger.EvaluateFunctionCall("mscorlib!System.Decimal.NoSuchMethod", 0, new string[0], out result)));
            Assert.Equal(StopReason.UserError, OnMta(() => debugger.NewObject("System.Text.StringBuilder", 0, new[] { "\"ab" }, out result)));
        }

        [Fact]
        public void AProgramFunctionReturningANumberEvaluatesAtAStop()
        {
            GiveGreetRun();
            Start(new TDDebugger(new MDbgEngine()), gradeSet);
            // Square(75) = 75 * 75 = 5625.
            Assert.Equal("Number: 5625", debugger.Evaluate("Square(n)", new List<string>()));
        }

        [Fact]
        public void NumberLiteralsAndComputedNumbersPassToANumberParameter()
        {
            GiveGreetRun();
            Start(new TDDebugger(new MDbgEngine()), gradeSet);
            // 75 + Square(2) = 75 + 4 = 79; Square(n + 1) = 76 * 76 = 5776.
            Assert.Equal("79", debugger.Evaluate("n + Square(2)", new List<string>()));
            Assert.Equal("5776", debugger.EvaluateTDExpression("Square(n + 1)", false));
        }

        [Fact]
        public void NumberAndDateVariablesTakeTheTextTypedAndASetExpression()
        {
            Dictionary<string, object> squareVars = new Dictionary<string, object> { { "i", new SalDecimal(3m) }, { "dWhen", SalDate.Null }, { "SAL$WinCtx", null } };
            Give(new[] { new MDbgFrame(Globals.GetMethod("Square"), File, squareReturn.hItem, 0, squareVars, null) });
            Start(new TDDebugger(new MDbgEngine()), squareReturn);
            // A Number takes the typed text as a number and a Date the text as a date; both writes
            // reach squareVars.
            Assert.True(debugger.SetVariable("i", 0, "12.5"));
            Assert.True(debugger.SetVariable("dWhen", 0, "2024-01-31"));
            Assert.Equal("Number: 12.5", debugger.Evaluate("i", new List<string>()));
            Assert.Equal(new SalDate(new DateTime(2024, 1, 31)), squareVars["dWhen"]);
            Assert.Equal("SET!", debugger.Evaluate("Set i = i + 1", new List<string>()));
            Assert.Equal("SET!", debugger.Evaluate("Set dWhen = SalStrToDate('2025-02-28')", new List<string>()));
            // Set i = i + 1 took 12.5 to 13.5.
            Assert.Equal("Number: 13.5", debugger.Evaluate("i", new List<string>()));
            Assert.Equal(new SalDate(new DateTime(2025, 2, 28)), squareVars["dWhen"]);
        }

        [Fact]
        public void AnExpressionThatDoesNotAnalyseReturnsItsErrors()
        {
            GiveGreetRun();
            Start(new TDDebugger(new MDbgEngine()), gradeSet);
            Assert.Contains("nUnknown", debugger.Evaluate("nUnknown + 1", new List<string>()));
        }

        /// <summary>The IDE's compiler: evaluates a condition at the stop, as SAL's TRUE or FALSE.</summary>
        class IdeCompiler : ITDCompiler
        {
            public bool Evaluate(string source, TDDebugger debugger, List<string> errors, out string result, out StopReason reason)
            {
                // The expression's SAL answer, TRUE or FALSE, is handed back lower-cased.
                result = debugger.EvaluateTDExpression(source, false).ToLowerInvariant();
                reason = StopReason.EvalComplete;
                return true;
            }
        }

        [Fact]
        public void ConditionalBreakpointsStopWhenTrueAndRemovedBreakpointsNever()
        {
            GiveGreetRun();
            Start(new TDDebugger(new IdeCompiler()), greetSet);
            int skipped, hit, removed;
            // With n at 75, "n = 10" is false and the If breakpoint is skipped; "n = 75" stops at
            // gradeSet; the gradeReturn breakpoint is removed, so the second Go runs to the end.
            debugger.SetBreakpoint(File, gradeIf.hItem, "n = 10", out skipped);
            debugger.SetBreakpoint(File, gradeSet.hItem, "n = 75", out hit);
            debugger.SetBreakpoint(File, gradeReturn.hItem, out removed);
            debugger.RemoveBreakpoint(removed);
            Then(debugger.Go);
            Then(debugger.Go);
            Assert.Equal(new[] { StopReason.BreakpointHit, StopReason.ProcessExited }, stops.Select(s => s.StopReason).ToArray());
            Assert.Equal(gradeSet.hItem, stops[0].HItemLow);
        }

        [Fact]
        public void ABreakpointSetAfterARemovalIsRemovedByItsOwnNumber()
        {
            GiveGreetRun();
            Start(new TDDebugger(new MDbgEngine()), greetSet);
            int first, second;
            debugger.SetBreakpoint(File, gradeIf.hItem, out first);
            debugger.RemoveBreakpoint(first);
            debugger.SetBreakpoint(File, gradeSet.hItem, out second);
            debugger.RemoveBreakpoint(second);
            Then(debugger.Go);
            Assert.Equal(StopReason.ProcessExited, stops.Single().StopReason);
        }

        [Fact]
        public void WithoutACompilerConditionsAreEvaluatedAtRunsFirstStopAndOnGo()
        {
            GiveGreetRun();
            // Without Start: breakpoints with conditions are set before the first Run, on a
            // debugger built without a compiler.
            debugger = TDDebugger.GetTDDebugger(new MDbgEngine());
            debugger.DebuggerStopped += (sender, e) => { stops.Add(e); stopped.Release(); };
            int number;
            // s is "World" in Greet, so this condition is false and Run passes greetSet to stop
            // first at gradeSet.
            debugger.SetBreakpoint(File, greetSet.hItem, "s = 'Nobody'", out number);
            debugger.SetBreakpoint(File, gradeSet.hItem, "n = 75", out number);
            debugger.SetBreakpoint(File, gradeReturn.hItem, "n = 10", out number);
            Assert.Equal(StopReason.BreakpointHit, debugger.Run(Program, ""));
            Assert.Equal(gradeSet.hItem, debugger.CallStack[0].HItemLow);
            Then(debugger.Go);
            Assert.Equal(StopReason.ProcessExited, stops.Single().StopReason);
        }

        [Fact]
        public void ARunAfterARemovalKeepsEachBreakpointsNumberAndCondition()
        {
            GiveGreetRun();
            int first = Start(new TDDebugger(new IdeCompiler()), greetSet);
            int never, last;
            debugger.SetBreakpoint(File, gradeIf.hItem, "n = 10", out never);
            debugger.SetBreakpoint(File, gradeReturn.hItem, out last);
            // The breakpoint Start set at greetSet is removed, and "n = 10" stays false, so the
            // rerun's first stop is gradeReturn.
            debugger.RemoveBreakpoint(first);
            Assert.Equal(StopReason.BreakpointHit, debugger.Run(Program, ""));
            Assert.Equal(gradeReturn.hItem, debugger.CallStack[0].HItemLow);
            debugger.RemoveBreakpoint(last);
            // With every remaining breakpoint removed or false, the run goes to the end.
            Assert.Equal(StopReason.ProcessExited, debugger.Run(Program, ""));
        }

        [Fact]
        public void ABreakpointRemovedBeforeRunIsNotSetAndOneSetAfterItIsRemovedByItsOwnNumber()
        {
            GiveGreetRun();
            debugger = new TDDebugger(new MDbgEngine());
            int first, second;
            debugger.SetBreakpoint(File, gradeIf.hItem, out first);
            debugger.RemoveBreakpoint(first);
            debugger.SetBreakpoint(File, gradeSet.hItem, out second);
            Assert.Equal(StopReason.BreakpointHit, debugger.Run(Program, ""));
            Assert.Equal(gradeSet.hItem, debugger.CallStack[0].HItemLow);
            debugger.RemoveBreakpoint(second);
            Assert.Equal(StopReason.ProcessExited, debugger.Run(Program, ""));
        }

        [Fact]
        public void AStepIntoCodeWithoutSalSourceOrOntoTheSamePositionStepsOn()
        {
            MDbgFrame caller = InGreet(greetSet);
            // After greetSet the run passes a native frame and then the same position again before
            // reaching greetReturn; a single StepInto steps on through both.
            Give(new[] { caller }, new[] { Native(), caller }, new[] { caller }, new[] { InGreet(greetReturn) });
            int number = Start(new TDDebugger(new MDbgEngine()), greetSet);
            debugger.RemoveBreakpoint(number);
            Then(debugger.StepInto);
            Assert.Equal(StopReason.StepComplete, stops.Single().StopReason);
            Assert.Equal(greetReturn.hItem, stops.Single().HItemLow);
        }
    }
}
