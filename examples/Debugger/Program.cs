// The IDE's part of a debug session: starts the Compiler example's program (it builds the DOM of
// SalExample, compiles it to SalExample.dll and loads it), gives the MDbg stand-in the run of
// Greet('World') calling Grade(75), and debugs it through TDDebugger: a breakpoint by hItem, the
// call stack, a variable, an evaluated expression, then on to the end.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Elmerio.TD.Compiler.Debugger;
using Elmerio.TD.Compiler.DOM;
using Elmerio.TD.Compiler.Typhoon;
using Microsoft.Samples.Debugging.MdbgEngine;

namespace Elmerio.Examples.Debugger
{
    static class Program
    {
        const string SourceFile = "SalExample.app";

        static List<CodeLine> Lines(Application app, string function)
        {
            Function f = app.Children.OfType<Function>().First(c => c.Name == function);
            List<CodeLine> lines = new List<CodeLine>();
            Action<ISALDOM> walk = null;
            walk = node => { foreach (ISALDOM child in node.Children) { if (child is CodeLine) lines.Add((CodeLine)child); walk(child); } };
            walk(f.Children.OfType<CodeBlock>().First());
            return lines;
        }

        static int Main(string[] args)
        {
            string outDir = Path.GetFullPath(args.Length > 0 ? args[0] : "compiled");
            if ((int)Assembly.Load("Compiler").EntryPoint.Invoke(null, new object[] { new[] { outDir } }) != 0)
                return 1;
            Application app = Application.GetApplication();
            string program = Path.Combine(outDir, app.Name + ".dll");
            Type globals = Assembly.LoadFrom(program).GetType(Application.Namespace + "." + CompilationContext.SalGlobalClass);
            MethodInfo greet = globals.GetMethod("Greet"), grade = globals.GetMethod("Grade");

            // The run the stand-in is given: Greet's Return line calls Grade(75), which tests
            // "n >= 90", then "n >= 50", and returns 'B'.
            var greetVars = new Dictionary<string, object> { { "s", "World" } };
            object n = grade.GetParameters()[0].ParameterType.GetMethod("op_Implicit", new[] { typeof(decimal) }).Invoke(null, new object[] { 75m });
            var gradeVars = new Dictionary<string, object> { { "n", n } };
            List<CodeLine> greetLines = Lines(app, "Greet"), gradeLines = Lines(app, "Grade");
            Func<CodeLine, MethodInfo, Dictionary<string, object>, MDbgFrame> frame = (line, m, vars) => new MDbgFrame(m, SourceFile, line.hItem, 0, vars, null);
            MDbgFrame greetCall = frame(greetLines[0], greet, greetVars);
            MDbgProcess.GivenRuns[Path.GetFileName(program)] = new List<MDbgFrame[]>
            {
                new[] { greetCall },
                new[] { frame(gradeLines[0], grade, gradeVars), greetCall },
                new[] { frame(gradeLines[2], grade, gradeVars), greetCall },
                new[] { frame(gradeLines[3], grade, gradeVars), greetCall },
                new[] { greetCall },
            };

            TDDebugger debugger = TDDebugger.GetTDDebugger(new MDbgEngine());
            debugger.DebuggerStopped += (sender, e) => Console.WriteLine("stopped: " + e.StopReason + " in " + e.File + " at hItem " + e.HItemLow);
            int breakpoint;
            debugger.SetBreakpoint(SourceFile, gradeLines[2].hItem, out breakpoint);
            Console.WriteLine("breakpoint " + breakpoint + " at hItem " + gradeLines[2].hItem + ": Else If " + gradeLines[2].Text);
            Console.WriteLine("Run: " + debugger.Run(program, ""));
            foreach (TDPosition pos in debugger.CallStack)
                Console.WriteLine("  " + pos);
            string value;
            debugger.GetVariableAsString("n", 0, out value);
            Console.WriteLine("n = " + value);
            List<string> errors = new List<string>();
            Console.WriteLine("n * 2 + 1 evaluates to " + debugger.Evaluate("n * 2 + 1", errors));
            debugger.Go();
            return debugger.StopEvent.StopReason == StopReason.ProcessExited ? 0 : 1;
        }
    }
}
