using System;
using System.IO;
using System.Linq;
using System.Reflection;
using Elmerio.TD.Compiler.Typhoon;
using Elmerio.TD.DotNetExplorer.GAIL.Proxy;
using Elmerio.TD.Runtime.SalSystem;
using SalCDK;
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
        public void ProgramCallsAWindowRuntimeFunctionOnItsNullWindowPath()
        {
            ProgramBuilder b = new ProgramBuilder("WinCallLib", CompileTarget.Library);
            CodeBlock code = b.Function("WinState", Datatype.LongNative, new object[0]);
            b.Line(code, StatementType.Return, "SalGetWindowState(hWndNULL)");
            code = b.Function("WinText", Datatype.String, Text);
            b.Line(b.Line(code, StatementType.If, "SalGetWindowText(hWndNULL, s, 10) = 0"), StatementType.Return, "s");
            b.Line(code, StatementType.Return, "''");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Type globals = b.Assemble(Path.Combine(Path.GetTempPath(), "domwin" + Guid.NewGuid().ToString("N")))
                .GetType("WinCallLib.SAL_Globals");

            // A missing window reports the Restored state and leaves the text it was given.
            Assert.Equal(1L, globals.GetMethod("WinState").Invoke(null, new object[1]));
            Assert.Equal("kept", Call(globals, "WinText", "kept"));
        }

        [Fact]
        public void ExecutableStartsThroughTheWindowRuntime()
        {
            string dir = Path.Combine(Path.GetTempPath(), "domapp" + Guid.NewGuid().ToString("N"));
            ProgramBuilder b = new ProgramBuilder("StartApp", CompileTarget.WPF);
            b.App.AppPath = dir;
            b.Var(b.App, "gsState", Datatype.String, false, 0);
            CodeBlock code = null;
            foreach (string message in new[] { "SAM_AppStartup", "SAM_AppExit" })
            {
                Function action = new Function(b.App);
                action.hItem = 200 + b.NextItem;
                action.IsMessage = true;
                action.Name = message;
                b.App.AddChild(action);
                code = new CodeBlock(action);
                action.AddChild(code);
                b.Line(code, StatementType.Set, "gsState = '" + message + "'");
            }
            b.Line(code, StatementType.Return, "3");
            Form form = new Form(b.App);
            form.hItem = 100;
            form.Type = Datatype.Form;
            form.Name = "frmMain";
            b.App.AddChild(form);
            form.Properties.Add(PropertyType.AutoCreate, "Yes");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Assembly program = b.Assemble(dir, true);

            // WPF can't run here: the startup is checked by what its entry point names.
            Assert.Equal("SAL$App", program.EntryPoint.DeclaringType.Name);
            Assert.Equal(typeof(Elmerio.TD.Runtime.Windows.SalSolution), program.EntryPoint.DeclaringType.BaseType);
            string il = File.ReadAllText(Path.Combine(dir, "StartApp.il"));
            string main = il.Substring(il.IndexOf("Main() cil managed"));
            string[] calls = { "SalSolution::Initialize()", "WindowsMsgEventArgs::.ctor(int32)", "StartApp__AppStartup",
                "'frmMain'::.ctor()", "SalManagedForm::Show(", "System.Windows.Application::Run()",
                "ShutdownApplication()", "StartApp__AppExit", "SalSolution::Shutdown()" };
            int at = 0;
            foreach (string call in calls)
            {
                at = main.IndexOf(call, at);
                Assert.True(at >= 0, call);
            }
        }

        [Fact]
        public void VariantAndComProxyVariablesAreTheAutomationRuntimesTypes()
        {
            ProgramBuilder b = new ProgramBuilder("AutomationLib", CompileTarget.Library);
            CodeBlock code = b.Function("NewVariant", Datatype.Variant, new object[0], "v", Datatype.Variant);
            b.Line(code, StatementType.Return, "v");
            code = b.Function("NewProxy", Datatype.ComProxy, new object[0], "p", Datatype.ComProxy);
            b.Line(code, StatementType.Return, "p");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Type globals = b.Assemble(Path.Combine(Path.GetTempPath(), "domauto" + Guid.NewGuid().ToString("N")))
                .GetType("AutomationLib.SAL_Globals");

            // Each variable starts as a new object of the type ilasm bound in the real assembly.
            MethodInfo m = globals.GetMethod("NewVariant");
            Assert.IsType<Elmerio.TD.Runtime.Automation.SalVariant>(m.Invoke(null, new object[m.GetParameters().Length]));
            m = globals.GetMethod("NewProxy");
            Assert.IsType<Elmerio.TD.Runtime.Automation.SalComProxyClass>(m.Invoke(null, new object[m.GetParameters().Length]));
        }

        [Fact]
        public void ExplorersNumberDeserializerReadsItsPayload()
        {
            // The actions the .NET explorer writes for reading a Number result, from its SAL text.
            string dir = Path.Combine(Path.GetTempPath(), "domgail" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            CSalFile proxy = new CSalFile();
            new CNETBaseClass().GenerateProxy(proxy);
            proxy.Save(Path.Combine(dir, "base.apl"));
            string[] lines = File.ReadAllLines(Path.Combine(dir, "base.apl")).Select(l => l.Trim()).ToArray();
            int at = Array.IndexOf(lines, "Actions", Array.IndexOf(lines, "Function: __Base_Deserialize_Number"));

            ProgramBuilder b = new ProgramBuilder("ExplorerLib", CompileTarget.Library);
            CodeBlock code = b.Function("DeserializeNumber", Datatype.Boolean, new object[] { "paramPayLoad", Datatype.String, "returnPayLoad", Datatype.Decimal });
            foreach (Variable parameter in ((ISALDOM)code.Parent).Children.OfType<Variable>())
                parameter.IsByRef = true;
            for (int i = at + 1; lines[i].StartsWith("Set "); i++)
                b.Line(code, StatementType.Set, lines[i].Substring(4));
            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            MethodInfo m = b.Assemble(dir).GetType("ExplorerLib.SAL_Globals").GetMethod("DeserializeNumber");

            object[] args = { "<NUMBER numtype=\"Decimal\">-12.5000</NUMBER><BOOLEAN>TRUE</BOOLEAN>", SalDecimal.Null, null };
            m.Invoke(null, args);
            Assert.Equal((SalDecimal)(-12.5m), args[1]);
            Assert.Equal("<BOOLEAN>TRUE</BOOLEAN>", args[0]);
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
