// The IDE's part of a compile: builds the DOM of a small SAL console program and of a small SAL
// library (global functions, a constant and a global variable), runs the compiler's phases,
// writes the IL and assembles it with ilasm; starts the console program under Mono and calls the
// library's compiled functions.
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Elmerio.TD.Compiler.DOM;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.Examples.Compiler
{
    static class Program
    {
        static int sItem = 1;

        static Variable Var(ISALDOM parent, string name, Datatype type, bool isParameter, int position)
        {
            Variable v = new Variable(parent, position);
            v.hItem = sItem++;
            v.Type = type;
            v.IsParameter = isParameter;
            v.Name = name;
            parent.AddChild(v);
            return v;
        }

        static CodeLine Line(ISALDOM parent, StatementType type, string text)
        {
            CodeLine line = new CodeLine(parent);
            line.hItem = sItem++;
            line.StatementType = type;
            line.Text = text;
            parent.AddChild(line);
            return line;
        }

        /// <summary>
        /// A global function: its parameters (name, type pairs), then its locals, then its actions.
        /// </summary>
        static CodeBlock Function(Application app, string name, Datatype returns, object[] parameters, params object[] locals)
        {
            Function f = new Function(app);
            f.hItem = sItem++;
            f.Type = returns;
            f.Name = name;
            app.AddChild(f);
            for (int i = 0; i < parameters.Length; i += 2)
                Var(f, (string)parameters[i], (Datatype)parameters[i + 1], true, i / 2);
            for (int i = 0; i < locals.Length; i += 2)
                Var(f, (string)locals[i], (Datatype)locals[i + 1], false, i / 2);
            CodeBlock actions = new CodeBlock(f);
            actions.hItem = sItem++;
            f.AddChild(actions);
            return actions;
        }

        /// <summary>
        /// The actions of an application message (SAM_AppStartup ...).
        /// </summary>
        static CodeBlock Message(Application app, string message)
        {
            Function action = new Function(app);
            action.hItem = sItem++;
            action.IsMessage = true;
            action.Name = message;
            app.AddChild(action);
            CodeBlock actions = new CodeBlock(action);
            actions.hItem = sItem++;
            action.AddChild(actions);
            return actions;
        }

        /// <summary>
        /// A console program: SAM_AppStartup opens a file and writes to it, SAM_AppExit writes
        /// its last line and closes it.
        /// </summary>
        static Application BuildConsoleProgram()
        {
            Application app = new Application();
            app.Name = "SalGreeter";
            Var(app, "hFile", Datatype.FileHandle, false, 0);
            CodeBlock code = Message(app, "SAM_AppStartup");
            Line(Line(code, StatementType.If, "NOT SalFileOpen(hFile, 'greeting.txt', OF_Create | OF_Write)"), StatementType.Return, "1");
            Line(code, StatementType.Call, "SalFilePutStr(hFile, 'Hello from ' || SalStrUpperX('sal'))");
            code = Message(app, "SAM_AppExit");
            Line(code, StatementType.Call, "SalFilePutStr(hFile, 'Goodbye')");
            Line(code, StatementType.Call, "SalFileClose(hFile)");
            return app;
        }

        /// <summary>
        /// Runs the phases, writes the IL and assembles it; the output's path, or null.
        /// </summary>
        static string Compile(Application app, string outDir, bool exe)
        {
            app.Compile();
            foreach (ErrorItem error in CompilationContext.ErrorEngine)
                Console.WriteLine("compile message: " + CompilationContext.ErrorEngine.ErrorDescription(error) + " (item " + error.hItem + ")");

            string ilFile = Path.Combine(outDir, app.Name + ".il");
            string output = Path.Combine(outDir, app.Name + (exe ? ".exe" : ".dll"));
            app.WriteILFile(ilFile);
            Process ilasm = Process.Start(new ProcessStartInfo("ilasm", (exe ? "/exe" : "/dll") + " /quiet \"/output:" + output + "\" \"" + ilFile + "\"") { UseShellExecute = false });
            ilasm.WaitForExit();
            if (ilasm.ExitCode != 0)
            {
                Console.WriteLine("ilasm failed on " + ilFile);
                return null;
            }
            Console.WriteLine("IL: " + ilFile);
            Console.WriteLine("assembly: " + output);
            return output;
        }

        /// <summary>
        /// The console program starts from its own Main, finding the runtime beside this example.
        /// </summary>
        static bool RunConsoleProgram(string outDir)
        {
            CompilationContext.InitializeContext(CompileTarget.Console, WPFApplicationType.Desktop);
            CompilationContext.SymbolTable.Initialize(500);
            CompilationContext.SymbolTable.LoadExternalSymbols();
            MessageConverter.Initialize();
            string exe = Compile(BuildConsoleProgram(), outDir, true);
            if (exe == null)
                return false;
            ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, WorkingDirectory = outDir };
            psi.EnvironmentVariables["MONO_PATH"] = AppDomain.CurrentDomain.BaseDirectory;
            Process program = Process.Start(psi);
            program.WaitForExit();
            Console.WriteLine("SalGreeter exited with " + program.ExitCode + " and wrote greeting.txt:");
            foreach (string line in File.ReadAllLines(Path.Combine(outDir, "greeting.txt")))
                Console.WriteLine("  " + line);
            return program.ExitCode == 0;
        }

        static Application BuildProgram()
        {
            Application app = new Application();
            app.Name = "SalExample";

            Constant step = new Constant(app);
            step.hItem = sItem++;
            step.Type = Datatype.DecimalNative;
            step.Name = "STEP";
            step.Value = "10";
            app.AddChild(step);
            Var(app, "gnTotal", Datatype.Decimal, false, 0);

            // Number Factorial(Number n): a While loop left with Break.
            object[] number = { "n", Datatype.Decimal };
            CodeBlock code = Function(app, "Factorial", Datatype.Decimal, number, "nResult", Datatype.Decimal, "i", Datatype.Decimal);
            Line(code, StatementType.Set, "nResult = 1");
            Line(code, StatementType.Set, "i = 1");
            CodeLine loop = Line(code, StatementType.While, "TRUE");
            CodeLine test = Line(loop, StatementType.If, "i > n");
            Line(test, StatementType.Break, "");
            Line(loop, StatementType.Set, "nResult = nResult * i");
            Line(loop, StatementType.Set, "i = i + 1");
            Line(code, StatementType.Return, "nResult");

            // String Grade(Number n): If / Else If / Else.
            code = Function(app, "Grade", Datatype.String, number);
            Line(Line(code, StatementType.If, "n >= 90"), StatementType.Return, "'A'");
            Line(Line(code, StatementType.ElseIf, "n >= 50"), StatementType.Return, "'B'");
            Line(Line(code, StatementType.Else, ""), StatementType.Return, "'C'");

            // String Greet(String s): concatenation and a call of the program's own function.
            code = Function(app, "Greet", Datatype.String, new object[] { "s", Datatype.String });
            Line(code, StatementType.Return, "'Hello, ' || s || ' (' || Grade(75) || ')'");

            // Boolean IsName(String s): a runtime function.
            code = Function(app, "IsName", Datatype.Boolean, new object[] { "s", Datatype.String });
            Line(code, StatementType.Return, "SalStrIsValidIdentifierName(s)");

            // Number Accumulate(Number n): the global variable and the constant.
            code = Function(app, "Accumulate", Datatype.Decimal, number);
            Line(code, StatementType.Set, "gnTotal = gnTotal + n * STEP");
            Line(code, StatementType.Return, "gnTotal");
            return app;
        }

        static int Main(string[] args)
        {
            string outDir = Path.GetFullPath(args.Length > 0 ? args[0] : "compiled");
            Directory.CreateDirectory(outDir);
            if (!RunConsoleProgram(outDir))
                return 1;

            // The library is compiled last: it is the program the Debugger example goes on with.
            CompilationContext.InitializeContext(CompileTarget.Library, WPFApplicationType.Desktop);
            CompilationContext.SymbolTable.Initialize(500);
            CompilationContext.SymbolTable.LoadExternalSymbols();
            string dllFile = Compile(BuildProgram(), outDir, false);
            if (dllFile == null)
                return 1;

            Type globals = Assembly.LoadFrom(dllFile).GetType(Application.Namespace + "." + CompilationContext.SalGlobalClass);
            foreach (string call in new[] { "Factorial(5)", "Grade(95)", "Grade(60)", "Grade(10)", "Greet('World')", "IsName('abc')", "IsName('1a')", "Accumulate(1)", "Accumulate(2)" })
            {
                string name = call.Substring(0, call.IndexOf('('));
                string arg = call.Substring(name.Length + 1, call.Length - name.Length - 2);
                MethodInfo m = globals.GetMethod(name);
                object value = arg.StartsWith("'") ? (object)arg.Trim('\'') : ConvertNumber(decimal.Parse(arg), m.GetParameters()[0].ParameterType);
                object[] callArgs = new object[m.GetParameters().Length];
                callArgs[0] = value;
                Console.WriteLine(call + " = " + m.Invoke(null, callArgs));
            }
            return 0;
        }

        /// <summary>
        /// A Number parameter is the runtime's SalDecimal; its implicit conversion from Decimal makes one.
        /// </summary>
        static object ConvertNumber(decimal value, Type target)
        {
            MethodInfo implicitOp = target.GetMethod("op_Implicit", new[] { typeof(decimal) });
            return implicitOp != null ? implicitOp.Invoke(null, new object[] { value }) : Convert.ChangeType(value, target);
        }
    }
}
