// The IDE's part of a compile: builds the DOM of a small SAL library (global functions, a
// constant and a global variable), runs the compiler's phases, writes the IL, assembles it with
// ilasm and calls the compiled functions.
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

            CompilationContext.InitializeContext(CompileTarget.Library, WPFApplicationType.Desktop);
            CompilationContext.SymbolTable.Initialize(500);
            CompilationContext.SymbolTable.LoadExternalSymbols();

            Application app = BuildProgram();
            app.Compile();
            foreach (ErrorItem error in CompilationContext.ErrorEngine)
                Console.WriteLine("compile message: " + CompilationContext.ErrorEngine.ErrorDescription(error) + " (item " + error.hItem + ")");

            string ilFile = Path.Combine(outDir, app.Name + ".il");
            string dllFile = Path.Combine(outDir, app.Name + ".dll");
            app.WriteILFile(ilFile);
            Process ilasm = Process.Start(new ProcessStartInfo("ilasm", "/dll /quiet \"/output:" + dllFile + "\" \"" + ilFile + "\"") { UseShellExecute = false });
            ilasm.WaitForExit();
            if (ilasm.ExitCode != 0)
            {
                Console.WriteLine("ilasm failed on " + ilFile);
                return 1;
            }
            Console.WriteLine("IL: " + ilFile);
            Console.WriteLine("assembly: " + dllFile);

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
