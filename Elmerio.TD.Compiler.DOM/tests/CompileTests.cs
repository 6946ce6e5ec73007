/*
 * Builds small programs through ProgramBuilder, compiles each with App.Compile and checks the
 * error engine that CompilationContext holds. Most tests then assemble the program into a fresh
 * directory under the temp path and check it by reflection, by the IL text written there, or by
 * running it. Generated functions become static methods on the program's globals type. Each takes
 * one trailing argument after its declared parameters, which Call and the direct Invoke calls
 * leave null. CompilationContext is reached statically, so the console test resets its window
 * setting right after compiling to keep later compilations unaffected.
 */
using System;
using System.Diagnostics;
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
        /// <summary>
        /// Parameter lists for b.Function come as name and Datatype pairs: these declare one
        /// Decimal parameter n and one String parameter s, shared by tests whose functions take a
        /// single argument. Pairs after the parameter list, as in Factorial, declare locals the
        /// same way.
        /// </summary>
        private static readonly object[] Number = { "n", Datatype.Decimal };
        private static readonly object[] Text = { "s", Datatype.String };

        /// <summary>
        /// Invokes a static generated function with every argument null except the first, which
        /// gets arg only when the method has more than one parameter. A function with no declared
        /// parameters still has its trailing argument, so it has exactly one parameter and arg is
        /// dropped; the callers of Shapes, Run and Scan therefore pass null.
        /// </summary>
        private static object Call(Type globals, string name, object arg)
        {
            MethodInfo m = globals.GetMethod(name);
            object[] args = new object[m.GetParameters().Length];
            if (args.Length > 1)
                args[0] = arg;
            return m.Invoke(null, args);
        }

        [Fact]
        public void LibraryProgramCompilesAssemblesAndRuns()
        {
            // A Library target; its globals type is read back below as CalcLib.SAL_Globals.
            ProgramBuilder b = new ProgramBuilder("CalcLib", CompileTarget.Library);
            b.Constant("STEP", Datatype.DecimalNative, "10");
            // gnTotal is an application-level variable, so what Accumulate adds to it persists
            // from one call to the next.
            b.Var(b.App, "gnTotal", Datatype.Decimal, false, 0);

            // For n = 5 the While TRUE loop multiplies nResult by 1 through 5, giving 120; at i =
            // 6 the nested If reaches Break, the loop's only exit.
            CodeBlock code = b.Function("Factorial", Datatype.Decimal, Number, "nResult", Datatype.Decimal, "i", Datatype.Decimal);
            b.Line(code, StatementType.Set, "nResult = 1");
            b.Line(code, StatementType.Set, "i = 1");
            CodeLine loop = b.Line(code, StatementType.While, "TRUE");
            // b.Line returns the line it creates, so passing that result back in nests the Break
            // under the If.
            b.Line(b.Line(loop, StatementType.If, "i > n"), StatementType.Break, "");
            b.Line(loop, StatementType.Set, "nResult = nResult * i");
            b.Line(loop, StatementType.Set, "i = i + 1");
            b.Line(code, StatementType.Return, "nResult");

            code = b.Function("Grade", Datatype.String, Number);
            // 95 takes the first branch, 50 the ElseIf because the test is >=, and 49 falls
            // through to Else.
            b.Line(b.Line(code, StatementType.If, "n >= 90"), StatementType.Return, "'A'");
            b.Line(b.Line(code, StatementType.ElseIf, "n >= 50"), StatementType.Return, "'B'");
            b.Line(b.Line(code, StatementType.Else, ""), StatementType.Return, "'C'");

            code = b.Function("Greet", Datatype.String, Text);
            // Grade(75) is called inside the expression and returns 'B', so Greet('World')
            // concatenates to 'Hello, World (B)'.
            b.Line(code, StatementType.Return, "'Hello, ' || s || ' (' || Grade(75) || ')'");

            code = b.Function("IsName", Datatype.Boolean, Text);
            // 'abc' passes both tests, '1abc' fails the identifier check, and 'xyz' sorts after
            // 'm'; only the first call returns TRUE.
            b.Line(code, StatementType.Return, "SalStrIsValidIdentifierName(s) AND s <= 'm'");

            code = b.Function("Accumulate", Datatype.Decimal, Number);
            // STEP is the constant 10 declared above. The first call gives 0 + 1 * 10 = 10 and the
            // second 10 + 2 * 10 = 30, so the two asserts depend on running in this order.
            b.Line(code, StatementType.Set, "gnTotal = gnTotal + n * STEP");
            b.Line(code, StatementType.Return, "gnTotal");

            // Precedence, a hex literal and unary minus; a quote and a backslash escaped in a
            // literal, and a trailing comment; a body that ends without Return.
            code = b.Function("Calc", Datatype.Decimal, Number);
            // With n = 1 this evaluates to 1 + 4 - 2.5 + 1 + 16 = 19.5. Multiplication and
            // division bind tighter, - -1 adds one, and 0x10 is 16.
            b.Line(code, StatementType.Return, "n + 2 * (3 - 1) - 10 / 4 - -1 + 0x10");
            code = b.Function("Shout", Datatype.String, Text);
            // The verbatim C# string hands the compiler the SAL literal ' \'s \\ "!"', which
            // decodes to a space followed by 's \ "!"; the text after the next ! is a comment.
            // Applied to 'abc', this gives the asserted ABC 's \ "!".
            b.Line(code, StatementType.Return, @"SalStrUpperX(s) || ' \'s \\ ""!""' ! shout it");
            code = b.Function("Positive", Datatype.Decimal, Number);
            // For -5 the If is false and the body ends without a Return, so the call yields the
            // Decimal zero.
            b.Line(b.Line(code, StatementType.If, "n > 0"), StatementType.Return, "n");
            // A literal with a trailing decimal point and an exponent.
            code = b.Function("Scale", Datatype.Decimal, Number);
            // 25.e-1 is 2.5, so an argument of 2 scales to 5.
            b.Line(code, StatementType.Return, "n * 25.e-1");
            // Two native dates subtract to the days between them.
            code = b.Function("Days", Datatype.Decimal, new object[] { "dtA", Datatype.DateNative, "dtB", Datatype.DateNative });
            // The assert passes two DateTime values three days apart and expects the Decimal 3.
            b.Line(code, StatementType.Return, "dtA - dtB");
            // A file handle compared with a zero literal, on either side, gives a Boolean.
            code = b.Function("IsUnopened", Datatype.Boolean, new object[] { "hF", Datatype.FileHandle });
            b.Line(code, StatementType.Return, "hF = 0");
            code = b.Function("IsUnopenedZeroFirst", Datatype.Boolean, new object[] { "hF", Datatype.FileHandle });
            // The mirrored comparison checks that the handle is recognized as the right operand
            // too; 0 still gives TRUE and 7 FALSE.
            b.Line(code, StatementType.Return, "0 = hF");
            // A function of parameters alone, with no actions, still takes the window argument.
            Function declared = new Function(b.App);
            declared.hItem = 1000;
            declared.Type = Datatype.Decimal;
            declared.Name = "Declared";
            b.App.AddChild(declared);
            b.Var(declared, "n", Datatype.Decimal, true, 0);

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            // A GUID in N format makes the output directory unique per run. Assemble returns the
            // loaded Assembly, from which the globals type is fetched by name.
            Type globals = b.Assemble(Path.Combine(Path.GetTempPath(), "domlib" + Guid.NewGuid().ToString("N")))
                .GetType("CalcLib.SAL_Globals");

            // Each call passes SalDecimal values and strings; Decimal results come back as
            // SalDecimal and String results as plain strings.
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
            Assert.Equal((SalDecimal)19.5m, Call(globals, "Calc", (SalDecimal)1m));
            Assert.Equal(@"ABC 's \ ""!""", Call(globals, "Shout", "abc"));
            Assert.Equal((SalDecimal)0m, Call(globals, "Positive", (SalDecimal)(-5m)));
            Assert.Equal((SalDecimal)5m, Call(globals, "Scale", (SalDecimal)2m));
            // Functions with two declared parameters are invoked directly, because Call fills only
            // the first one. The values are DateTime and int, and the trailing argument is null.
            Assert.Equal((SalDecimal)3m, globals.GetMethod("Days").Invoke(null, new object[] { new DateTime(2024, 3, 4), new DateTime(2024, 3, 1), null }));
            Assert.Equal(true, globals.GetMethod("IsUnopened").Invoke(null, new object[] { 0, null }));
            Assert.Equal(false, globals.GetMethod("IsUnopened").Invoke(null, new object[] { 7, null }));
            Assert.Equal(true, globals.GetMethod("IsUnopenedZeroFirst").Invoke(null, new object[] { 0, null }));
            Assert.Equal(false, globals.GetMethod("IsUnopenedZeroFirst").Invoke(null, new object[] { 7, null }));
            // Declared has one parameter plus the trailing argument, so Call passes the 1; with no
            // actions it returns the Decimal default 0.
            Assert.Equal((SalDecimal)0m, Call(globals, "Declared", (SalDecimal)1m));
        }

        [Fact]
        public void ProgramCallsAWindowRuntimeFunctionOnItsNullWindowPath()
        {
            ProgramBuilder b = new ProgramBuilder("WinCallLib", CompileTarget.Library);
            // With no declared parameters, WinState has only its trailing argument, so the assert
            // invokes it with a one-element array.
            CodeBlock code = b.Function("WinState", Datatype.LongNative, new object[0]);
            b.Line(code, StatementType.Return, "SalGetWindowState(hWndNULL)");
            code = b.Function("WinText", Datatype.String, Text);
            // SalGetWindowText on hWndNULL is expected to return 0 and leave s as given. The If
            // then returns 'kept'; any other result would return the empty string instead.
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
            // The same directory is set as AppPath and passed to Assemble, so StartApp.il is read
            // from it below.
            string dir = Path.Combine(Path.GetTempPath(), "domapp" + Guid.NewGuid().ToString("N"));
            ProgramBuilder b = new ProgramBuilder("StartApp", CompileTarget.WPF);
            b.App.AppPath = dir;
            b.Var(b.App, "gsState", Datatype.String, false, 0);
            CodeBlock code = null;
            foreach (string message in new[] { "SAM_AppStartup", "SAM_AppExit" })
            {
                code = b.Message(b.App, message);
                b.Line(code, StatementType.Set, "gsState = '" + message + "'");
            }
            // After the loop, code holds the SAM_AppExit block, so this Return 3 ends only the
            // exit action.
            b.Line(code, StatementType.Return, "3");
            // AutoCreate makes the entry point construct and show frmMain. The call list below
            // expects this between the startup action and Application.Run.
            b.Window(b.App, "frmMain", Datatype.Form).Properties.Add(PropertyType.AutoCreate, "Yes");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            // The returned Assembly is inspected for its entry point instead of a globals type.
            Assembly program = b.Assemble(dir, true);

            // WPF can't run here: the startup is checked by what its entry point names.
            Assert.Equal("SAL$App", program.EntryPoint.DeclaringType.Name);
            Assert.Equal(typeof(Elmerio.TD.Runtime.Windows.SalSolution), program.EntryPoint.DeclaringType.BaseType);
            string il = File.ReadAllText(Path.Combine(dir, "StartApp.il"));
            // Searching only from the Main header onward keeps matches in earlier methods of the
            // file from counting.
            string main = il.Substring(il.IndexOf("Main() cil managed"));
            string[] calls = { "SalSolution::Initialize()", "WindowsMsgEventArgs::.ctor(int32)", "StartApp__AppStartup",
                "'frmMain'::.ctor()", "SalManagedForm::Show(", "System.Windows.Application::Run()",
                "ShutdownApplication()", "StartApp__AppExit", "SalSolution::Shutdown()" };
            // Each search starts where the previous call was found, so the calls must appear in
            // this order. A missing call fails with its own name as the message.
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
            // v is returned without being assigned, so the result shows the value a Variant local
            // starts with.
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
            // One null per parameter covers the trailing argument.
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
            // The explorer's proxy generator writes base.apl as SAL text. Its lines are trimmed so
            // that keyword lines such as Actions compare exactly.
            CSalFile proxy = new CSalFile();
            new CNETBaseClass().GenerateProxy(proxy);
            proxy.Save(Path.Combine(dir, "base.apl"));
            string[] lines = File.ReadAllLines(Path.Combine(dir, "base.apl")).Select(l => l.Trim()).ToArray();
            // The search for Actions starts at the Number deserializer's header, so at marks that
            // function's Actions line rather than one from an earlier function.
            int at = Array.IndexOf(lines, "Actions", Array.IndexOf(lines, "Function: __Base_Deserialize_Number"));

            ProgramBuilder b = new ProgramBuilder("ExplorerLib", CompileTarget.Library);
            CodeBlock code = b.Function("DeserializeNumber", Datatype.Boolean, new object[] { "paramPayLoad", Datatype.String, "returnPayLoad", Datatype.Decimal });
            // Both parameters become by reference, so the consumed payload and the parsed number
            // can be written back to the caller.
            foreach (Variable parameter in code.Parent.Children.OfType<Variable>())
                parameter.IsByRef = true;
            // Copies each consecutive Set line after Actions, dropping the four-character 'Set '
            // prefix because the statement type is given separately. The first line not starting
            // with Set ends the copy.
            for (int i = at + 1; lines[i].StartsWith("Set "); i++)
                b.Line(code, StatementType.Set, lines[i].Substring(4));
            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            MethodInfo m = b.Assemble(dir).GetType("ExplorerLib.SAL_Globals").GetMethod("DeserializeNumber");

            // Reflection writes by-reference results back into args. The NUMBER element -12.5000
            // becomes the SalDecimal -12.5 in args[1], and args[0] keeps only the text after it.
            // The third element is the trailing argument.
            object[] args = { "<NUMBER numtype=\"Decimal\">-12.5000</NUMBER><BOOLEAN>TRUE</BOOLEAN>", SalDecimal.Null, null };
            m.Invoke(null, args);
            Assert.Equal((SalDecimal)(-12.5m), args[1]);
            Assert.Equal("<BOOLEAN>TRUE</BOOLEAN>", args[0]);
        }

        [Fact]
        public void ClassFunctionsOverrideAndReachTheirBase()
        {
            ProgramBuilder b = new ProgramBuilder("ShapeLib", CompileTarget.Library);
            Class shape = b.Class("cShape");
            b.Var(shape, "nSides", Datatype.Decimal, false, 0);
            // nMade is static, so every cShape and cTri object shares one count, starting at 0.
            b.Var(shape, "nMade", Datatype.Decimal, false, 1).IsStatic = true;
            b.Line(b.Function(shape, "Area", Datatype.Decimal, new object[0]), StatementType.Return, "nSides");
            b.Line(b.Function(shape, "Kind", Datatype.String, new object[0]), StatementType.Return, "'shape'");
            CodeBlock code = b.Function(shape, "Count", Datatype.Decimal, new object[0]);
            b.Line(code, StatementType.Set, "nMade = nMade + 1");
            b.Line(code, StatementType.Return, "nMade");
            // Describe calls Kind and Area unqualified, so on a cTri object they reach cTri's
            // overrides.
            b.Line(b.Function(shape, "Describe", Datatype.String, new object[0]), StatementType.Return, "Kind() || ' ' || SalNumberToStrX(Area(), 1)");
            Class tri = b.Class("cTri", "cShape");
            b.Var(tri, "nBase", Datatype.Decimal, false, 0);
            b.Var(tri, "nHeight", Datatype.Decimal, false, 1);
            b.Line(b.Function(tri, "Area", Datatype.Decimal, new object[0]), StatementType.Return, "nBase * nHeight / 2");
            b.Line(b.Function(tri, "Kind", Datatype.String, new object[0]), StatementType.Return, "'tri'");

            Datatype shapes = Datatype.Object;
            shapes.IsArray = true;
            code = b.Function("Shapes", Datatype.String, new object[0], "t", Datatype.Object, "s", Datatype.Object, "a", shapes, "i", Datatype.Decimal, "nSum", Datatype.Decimal);
            // Locals come in declaration order: t, s, a, i, nSum. Indexes 0 to 2 set their
            // classes, and the * dimension makes a a dynamic cShape array.
            Variable[] locals = code.Parent.Children.OfType<Variable>().ToArray();
            locals[0].BaseClass = "cTri";
            locals[1].BaseClass = "cShape";
            locals[2].BaseClass = "cShape";
            locals[2].AddDimension("*");
            b.Line(code, StatementType.Set, "t.nBase = 4");
            b.Line(code, StatementType.Set, "t.nHeight = 3");
            b.Line(code, StatementType.Set, "s = t");
            b.Line(code, StatementType.Set, "a[0] = t");
            b.Line(code, StatementType.Set, "a[1] = new cShape");
            b.Line(code, StatementType.Set, "a[1].nSides = 5");
            CodeLine loop = b.Line(code, StatementType.While, "i < 3");
            // Pass one adds a[0]'s 4 * 3 / 2 = 6, and Count raises nMade to 1, so i becomes 1.
            // Pass two adds a[1]'s 5, and nMade becomes 2, so i = 3 ends the loop with nSum at 11.
            b.Line(loop, StatementType.Set, "nSum = nSum + a[i].Area()");
            b.Line(loop, StatementType.Set, "i = i + a[i].Count()");
            b.Line(code, StatementType.Set, "a[2] = new cTri");
            // The new cTri leaves nMade at 2, so its Count returns 3. s refers to t, so Describe
            // gives 'tri 6.0'.
            b.Line(code, StatementType.Return, "s.Describe() || ' ' || SalNumberToStrX(nSum, 0) || ' ' || SalNumberToStrX(a[2].Count(), 0)");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Type globals = b.Assemble(Path.Combine(Path.GetTempPath(), "domcls" + Guid.NewGuid().ToString("N"))).GetType("ShapeLib.SAL_Globals");

            // The base-typed s runs cTri's Area and Kind; the array sums cTri's 6 and cShape's 5,
            // stepping by the class-wide count 1, then 2, which a new object leaves as it is.
            Assert.Equal("tri 6.0 11 3", Call(globals, "Shapes", null));
        }

        [Fact]
        public void ClassFunctionsReachTheirClassesVersionsSecondBasesAndTheirItem()
        {
            // A Console target assembled with true; the globals type read below is named
            // BindLab.SAL$Globals.
            ProgramBuilder b = new ProgramBuilder("BindLab", CompileTarget.Console);
            b.Line(b.Function(b.Class("cAnimal"), "Sound", Datatype.String, new object[0]), StatementType.Return, "'...'");
            Class dog = b.Class("cDog", "cAnimal");
            b.Line(b.Function(dog, "Sound", Datatype.String, new object[0]), StatementType.Return, "'woof'");
            // The unqualified Sound() reaches cDog's version and cAnimal.Sound() the base's,
            // giving 'woof/...'.
            b.Line(b.Function(dog, "Both", Datatype.String, new object[0]), StatementType.Return, "Sound() || '/' || cAnimal.Sound()");
            Class cBase = b.Class("cBase");
            b.Line(b.Function(cBase, "Kind", Datatype.String, new object[0]), StatementType.Return, "'base'");
            // The .. prefix calls the object's own Kind, so on a cDerived object Say returns 'I am
            // derived'.
            b.Line(b.Function(cBase, "Say", Datatype.String, new object[0]), StatementType.Return, "'I am ' || ..Kind()");
            b.Line(b.Function(b.Class("cDerived", "cBase"), "Kind", Datatype.String, new object[0]), StatementType.Return, "'derived'");
            Class left = b.Class("cLeft");
            b.Var(left, "nLeft", Datatype.Decimal, false, 0);
            b.Line(b.Function(left, "LeftName", Datatype.String, new object[0]), StatementType.Return, "'left'");
            Class right = b.Class("cRight");
            b.Var(right, "nRight", Datatype.Decimal, false, 0);
            b.Line(b.Function(right, "RightName", Datatype.String, new object[0]), StatementType.Return, "'right'");
            // cBoth names two bases. Names sets nLeft to 1 and nRight to 2, so the number is 1 + 2
            // * 10 = 21 and the text 'leftrightright21'.
            CodeBlock code = b.Function(b.Class("cBoth", "cLeft", "cRight"), "Names", Datatype.String, new object[0]);
            b.Line(code, StatementType.Set, "nLeft = 1");
            b.Line(code, StatementType.Set, "nRight = 2");
            b.Line(code, StatementType.Return, "LeftName() || RightName() || cRight.RightName() || SalNumberToStrX(nLeft + nRight * 10, 0)");
            // With no window, NoItem returns TRUE, which SalNumberToStrX turns into '1'.
            b.Line(b.Function(b.Class("cWhere"), "NoItem", Datatype.Boolean, new object[0]), StatementType.Return, "hWndItem = hWndNULL");

            code = b.Function("Run", Datatype.String, new object[0], "d", Datatype.Object, "e", Datatype.Object, "o", Datatype.Object, "w", Datatype.Object);
            string[] classes = { "cDog", "cDerived", "cBoth", "cWhere" };
            // Each local's Position indexes the class array, giving d cDog, e cDerived, o cBoth
            // and w cWhere.
            foreach (Variable local in code.Parent.Children.OfType<Variable>())
                local.BaseClass = classes[local.Position];
            b.Line(code, StatementType.Return, "d.Both() || ' ' || e.Say() || ' ' || o.Names() || ' ' || o.RightName() || ' ' || SalNumberToStrX(w.NoItem(), 0)");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Type globals = b.Assemble(Path.Combine(Path.GetTempPath(), "dombind" + Guid.NewGuid().ToString("N")), true).GetType("BindLab.SAL$Globals");

            // cAnimal.Sound() reaches cAnimal's version on the cDog object and ..Kind() the object's
            // own; cRight's members, qualified or not, live in cBoth's SAL$cRight object; with no
            // window, hWndItem is null.
            Assert.Equal("woof/... I am derived leftrightright21 right 1", Call(globals, "Run", null));
        }

        [Fact]
        public void ReceiveObjectsAreCopiedBackFromTheirOwnBuffers()
        {
            ProgramBuilder b = new ProgramBuilder("BufLib", CompileTarget.Library);
            b.Var(b.Class("cShape"), "nId", Datatype.Decimal, false, 0);
            b.Class("cTri", "cShape");
            CodeBlock code = b.Function("Make", Datatype.Object, new object[0], "s", Datatype.Object);
            ((Function)code.Parent).BaseClass = "cShape";
            code.Parent.Children.OfType<Variable>().Single().BaseClass = "cShape";
            b.Line(code, StatementType.Set, "s.nId = 1");
            b.Line(code, StatementType.Return, "s");
            code = b.Function("Mark", Datatype.Boolean, new object[] { "a", Datatype.Object, "c", Datatype.Object });
            foreach (Variable p in code.Parent.Children.OfType<Variable>())
            {
                p.BaseClass = "cShape";
                // Both parameters are by reference, so what Mark writes into c reaches the
                // caller's variable.
                p.IsByRef = true;
            }
            b.Line(code, StatementType.Set, "c.nId = a.nId + 6");
            b.Line(code, StatementType.Return, "TRUE");
            code = b.Function("Run", Datatype.String, new object[0], "t", Datatype.Object);
            code.Parent.Children.OfType<Variable>().Single().BaseClass = "cTri";
            // Make() returns an object whose nId is 1, passed as a. t, a cTri, is passed as c, so
            // Mark sets its nId to 1 + 6 = 7 and Run returns '7'.
            b.Line(code, StatementType.Call, "Mark(Make(), t)");
            b.Line(code, StatementType.Return, "SalNumberToStrX(t.nId, 0)");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Type globals = b.Assemble(Path.Combine(Path.GetTempPath(), "dombuf" + Guid.NewGuid().ToString("N"))).GetType("BufLib.SAL_Globals");

            // Make()'s result is buffered one way; the cTri object t comes back from its own buffer.
            Assert.Equal("7", Call(globals, "Run", null));
        }

        [Fact]
        public void DeclaredNativeFunctionsAreCalled()
        {
            ProgramBuilder b = new ProgramBuilder("ExtLab", CompileTarget.Library);
            // Each External gives the library, the entry point, the SAL return type and its
            // external type. Each parameter then follows as name, SAL type, external type and
            // by-reference flag; only strncpy's destination is by reference.
            b.External("libc.so.6", "abs", Datatype.Decimal, "INT", "n", Datatype.Decimal, "INT", false);
            b.External("libc.so.6", "strlen", Datatype.Decimal, "LONG", "s", Datatype.String, "LPSTR", false);
            b.External("libc.so.6", "strncpy", Datatype.Decimal, "LONG", "sDest", Datatype.String, "LPSTR", true,
                "sSrc", Datatype.String, "LPSTR", false, "n", Datatype.Decimal, "INT", false);
            CodeBlock code = b.Function("Native", Datatype.String, Text, "sBuf", Datatype.String);
            b.Line(code, StatementType.Set, "sBuf = '.....'");
            // strncpy copies three bytes of 'abcdef' over '.....' and writes no terminator after
            // them, leaving 'abc..'. The result returns to sBuf because sDest is by reference.
            b.Line(code, StatementType.Call, "strncpy(sBuf, s, 3)");
            // abs(-7) is 7 and strlen('abcdef') is 6, so the number part is 13.
            b.Line(code, StatementType.Return, "sBuf || ' ' || SalNumberToStrX(abs(-7) + strlen(s), 0)");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Type globals = b.Assemble(Path.Combine(Path.GetTempPath(), "domext" + Guid.NewGuid().ToString("N"))).GetType("ExtLab.SAL_Globals");

            Assert.Equal("abc.. 13", Call(globals, "Native", "abcdef"));
        }

        [Fact]
        public void ConsoleProgramRunsItsApplicationActionsFromMain()
        {
            string dir = Path.Combine(Path.GetTempPath(), "domcon" + Guid.NewGuid().ToString("N"));
            ProgramBuilder b = new ProgramBuilder("ConApp", CompileTarget.Console);
            b.App.AppPath = dir;
            // hFile is application-level, so the startup and exit actions work on the same handle.
            b.Var(b.App, "hFile", Datatype.FileHandle, false, 0);
            // With the window option set, a native function taking a window, or a struct holding one, is a warning and its call does nothing.
            b.External("user32.dll", "SetFocus", Datatype.Decimal, "LONG", "hWnd", Datatype.AnyWindow, "HWND", false);
            // The last child of the declared GetWindowInfo is its info parameter, which gets a
            // window-typed member: the struct that holds a window.
            ISALDOM info = b.External("user32.dll", "GetWindowInfo", Datatype.Boolean, "BOOL", "info", Datatype.StructPtr, "structPointer", false).Children.Cast<ISALDOM>().Last();
            b.Var(info, "hWnd", Datatype.AnyWindow, true, 0);
            // The setting stays on CompilationContext, so it is turned back off right after
            // Compile to keep later compilations unaffected.
            CompilationContext.CompileSettings.EmitExtWndsAsNoOp = true;
            CodeBlock code = b.Message(b.App, "SAM_AppStartup");
            b.Line(code, StatementType.Call, "SetFocus(hWndNULL)");
            // If greeting.txt can't be created, the startup action returns 1 before anything is
            // written.
            b.Line(b.Line(code, StatementType.If, "NOT SalFileOpen(hFile, 'greeting.txt', OF_Create | OF_Write)"), StatementType.Return, "1");
            b.Line(code, StatementType.Call, "SalFilePutStr(hFile, 'started')");
            code = b.Message(b.App, "SAM_AppExit");
            b.Line(code, StatementType.Call, "SalFilePutStr(hFile, 'exiting')");
            b.Line(code, StatementType.Call, "SalFileClose(hFile)");

            b.App.Compile();
            CompilationContext.CompileSettings.EmitExtWndsAsNoOp = false;
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            // The engine holds exactly these two ExtDllAnyWindow entries, and NumErrors still
            // counts zero.
            Assert.Equal(new[] { ErrorCode.ExtDllAnyWindow, ErrorCode.ExtDllAnyWindow }, CompilationContext.ErrorEngine.Select(e => e.Code).ToArray());
            string exe = b.Assemble(dir, true).Location;
            // The executable runs under mono. MONO_PATH points at the test assembly's directory so
            // assemblies beside it can be loaded, and the working directory is dir, so the
            // relative greeting.txt lands there.
            ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + exe + "\"");
            psi.UseShellExecute = false;
            psi.WorkingDirectory = dir;
            psi.EnvironmentVariables["MONO_PATH"] = Path.GetDirectoryName(typeof(CompileTests).Assembly.Location);
            Process program = Process.Start(psi);
            program.WaitForExit();

            Assert.Equal(0, program.ExitCode);
            // Startup writes the first line, and exit writes the second before closing the file.
            Assert.Equal(new[] { "started", "exiting" }, File.ReadAllLines(Path.Combine(dir, "greeting.txt")));
        }

        [Fact]
        public void NamedBreakLeavesItsLoopFromASelect()
        {
            ProgramBuilder b = new ProgramBuilder("ScanLib", CompileTarget.Library);
            CodeBlock code = b.Function("Scan", Datatype.Decimal, new object[0], "i", Datatype.Decimal);
            // The Loop is named scan, the name the Break under Case 5 refers to.
            CodeLine loop = b.Line(code, StatementType.Loop, "scan");
            b.Line(loop, StatementType.Set, "i = i + 1");
            b.Line(b.Line(loop, StatementType.If, "i > 20"), StatementType.Break, "");
            CodeLine select = b.Line(loop, StatementType.Select, "i");
            b.Line(b.Line(select, StatementType.Case, "5"), StatementType.Break, "scan");
            // An unnamed Break in Default leaves only the Select, so i keeps counting. At i = 5,
            // Break scan leaves the loop and 5 is returned before the i > 20 guard is ever
            // reached.
            b.Line(b.Line(select, StatementType.Default, ""), StatementType.Break, "");
            b.Line(code, StatementType.Return, "i");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Type globals = b.Assemble(Path.Combine(Path.GetTempPath(), "domscan" + Guid.NewGuid().ToString("N"))).GetType("ScanLib.SAL_Globals");

            Assert.Equal((SalDecimal)5m, Call(globals, "Scan", null));
        }

        [Fact]
        public void NegativeCasesAndStaticLocalsOfGlobalFunctions()
        {
            ProgramBuilder b = new ProgramBuilder("SignLib", CompileTarget.Library);
            CodeBlock code = b.Function("Sign", Datatype.String, Number, "nCalls", Datatype.Decimal);
            // The only non-parameter local, nCalls, becomes static, so its count persists between
            // calls.
            code.Parent.Children.OfType<Variable>().Single(v => !v.IsParameter).IsStatic = true;
            b.Line(code, StatementType.Set, "nCalls = nCalls + 1");
            CodeLine select = b.Line(code, StatementType.Select, "n");
            // A negative Case label. Sign(1) reaches Default with nCalls 1, and Sign(-1) matches
            // -1 with nCalls 2, so the asserts depend on their order.
            b.Line(b.Line(select, StatementType.Case, "-1"), StatementType.Return, "'minus ' || SalNumberToStrX(nCalls, 0)");
            b.Line(b.Line(select, StatementType.Default, ""), StatementType.Return, "'other ' || SalNumberToStrX(nCalls, 0)");

            b.App.Compile();
            Assert.Equal(0, CompilationContext.ErrorEngine.NumErrors);
            Type globals = b.Assemble(Path.Combine(Path.GetTempPath(), "domsign" + Guid.NewGuid().ToString("N"))).GetType("SignLib.SAL_Globals");

            Assert.Equal("other 1", Call(globals, "Sign", (SalDecimal)1m));
            Assert.Equal("minus 2", Call(globals, "Sign", (SalDecimal)(-1m)));
        }

        [Fact]
        public void BreakOutsideALoopIsReportedOnItsLine()
        {
            ProgramBuilder b = new ProgramBuilder("BreakLib", CompileTarget.Library);
            CodeBlock code = b.Function("F", Datatype.Decimal, Number);
            // The Break sits under an If, which is neither a While nor a Select, so compiling
            // reports it.
            CodeLine brk = b.Line(b.Line(code, StatementType.If, "n > 1"), StatementType.Break, "");
            b.Line(code, StatementType.Return, "n");

            b.App.Compile();

            // Single also requires exactly one such error, and its hItem must be the Break line's
            // own rather than the If's.
            ErrorItem error = CompilationContext.ErrorEngine.Single(e => e.Code == ErrorCode.BreakNotInWhileorSelect);
            Assert.Equal(brk.hItem, error.hItem);
            Assert.Equal(ErrorSeverity.Error, error.Severity);
        }
    }
}
