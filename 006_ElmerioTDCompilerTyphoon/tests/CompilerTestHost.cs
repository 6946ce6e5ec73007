using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using Elmerio.TD.Compiler.DOM;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.Typhoon.Tests
{
    /// <summary>
    /// A code line: its kind and text, and the branch targets the DOM would give it (by default
    /// the next line). EmitEndAfter names a line (an If or While) whose closing jump follows this
    /// line, as the DOM emits it after the line's last child.
    /// </summary>
    internal class Line
    {
        public Line(StatementType type, string text)
        {
            Type = type;
            Text = text;
        }

        public StatementType Type { get; private set; }
        public string Text { get; private set; }
        public int JumpItem { get; set; }
        public int JumpItem2 { get; set; }
        public int EmitEndAfter { get; set; }
    }

    internal static class CompilerTestHost
    {
        /// <summary>
        /// A global function of a new program's DOM, as the IDE builds it.
        /// </summary>
        public static Function NewFunction(string name, Datatype returns)
        {
            Application app = new Application();
            app.Name = "T";
            Function fcn = new Function(app);
            fcn.Type = returns;
            fcn.Name = name;
            app.AddChild(fcn);
            return fcn;
        }

        public static Variable AddParameter(this Function fcn, string name, Datatype type)
        {
            return AddVariable(fcn, name, type, true);
        }

        public static Variable AddLocal(this Function fcn, string name, Datatype type)
        {
            return AddVariable(fcn, name, type, false);
        }

        private static Variable AddVariable(Function fcn, string name, Datatype type, bool isParameter)
        {
            Variable v = new Variable(fcn, Variables(fcn, isParameter).Count());
            v.Type = type;
            v.IsParameter = isParameter;
            v.Name = name;
            fcn.AddChild(v);
            return v;
        }

        private static IEnumerable<Variable> Variables(Function fcn, bool parameters)
        {
            return ((ISALDOM)fcn).Children.OfType<Variable>().Where(v => v.IsParameter == parameters);
        }

        /// <summary>
        /// A new library compile with the runtime symbols and the given symbol files loaded, as
        /// the IDE starts one.
        /// </summary>
        public static void StartCompile(params string[] includes)
        {
            CompilationContext.InitializeContext("LIBRARY", "");
            CompilationContext.SymbolTable.Initialize(100);
            foreach (string include in includes)
            {
                CompilationContext.SymbolTable.ImportSymbolsFromIncludes(include);
            }
            CompilationContext.SymbolTable.LoadExternalSymbols();
        }

        /// <summary>
        /// Parses, analyzes and emits the lines of a function body, numbered 1, 2 ... as their
        /// hItems, the way the DOM's code lines do; returns the method's IL.
        /// </summary>
        public static string EmitFunction(Function fcn, params Line[] lines)
        {
            List<Statement> statements = new List<Statement>();
            Parser parser = new Parser();
            for (int i = 0; i < lines.Length; i++)
            {
                Statement stmt = new Statement();
                stmt.hItem = i + 1;
                stmt.Parse(lines[i].Type, lines[i].Text, parser, fcn);
                parser.Clear();
                stmt.JumpItem = lines[i].JumpItem != 0 ? lines[i].JumpItem : stmt.hItem + 1;
                stmt.JumpFirstChild = stmt.hItem + 1;
                stmt.JumpItem2 = lines[i].JumpItem2 != 0 ? lines[i].JumpItem2 : stmt.hItem + 1;
                stmt.Analyze(fcn, stmt.hItem);
                statements.Add(stmt);
            }
            EmitEngine emit = CompilationContext.EmitEngine;
            emit.Add(".method public static " + fcn.DataType.ToILString("", true) + " " + fcn.SymbolName + "(" + Parameters(fcn) + ") cil managed");
            emit.Add("{");
            emit.Add("  .maxstack 40");
            emit.BeginMethod(fcn.DataType, 0);
            foreach (Variable local in Variables(fcn, false))
            {
                emit.AddLocalVar(local.DataType, local.SymbolName, "");
            }
            for (int i = 0; i < statements.Count; i++)
            {
                statements[i].Emit(fcn);
                if (lines[i].EmitEndAfter > 0)
                    statements[lines[i].EmitEndAfter - 1].EmitEnd();
            }
            int maxStack = 40;
            emit.EndMethod(ref maxStack);
            emit.Add("}");
            return emit.GetText();
        }

        private static string Parameters(Function fcn)
        {
            return string.Join(", ", Variables(fcn, true).Select(p => p.DataType.ToILString("", true) + " " + p.SymbolName));
        }

        /// <summary>
        /// Assembles the methods into class T of a library with ilasm and loads it.
        /// </summary>
        public static Type Assemble(string methods)
        {
            string name = "T" + Guid.NewGuid().ToString("N");
            string dir = Path.Combine(Path.GetTempPath(), name);
            Directory.CreateDirectory(dir);
            string il = Path.Combine(dir, name + ".il");
            string dll = Path.Combine(dir, name + ".dll");
            File.WriteAllText(il,
                ".assembly extern mscorlib { .publickeytoken = (B7 7A 5C 56 19 34 E0 89) .ver 4:0:0:0 }\n" +
                ".assembly extern Elmerio.TD.Runtime.System { }\n" +
                ".assembly extern Elmerio.TD.Runtime.NumberDate { }\n" +
                ".assembly " + name + " { }\n.module " + name + ".dll\n" +
                ".class public auto ansi abstract sealed T extends [mscorlib]System.Object\n{\n" + methods + "}\n");
            ProcessStartInfo psi = new ProcessStartInfo("ilasm", "/dll /quiet /output:" + dll + " " + il);
            psi.UseShellExecute = false;
            psi.RedirectStandardOutput = true;
            psi.RedirectStandardError = true;
            using (Process p = Process.Start(psi))
            {
                string output = p.StandardOutput.ReadToEnd() + p.StandardError.ReadToEnd();
                p.WaitForExit();
                if (p.ExitCode != 0)
                    throw new InvalidOperationException("ilasm failed:\n" + output + "\n" + File.ReadAllText(il));
            }
            return Assembly.LoadFrom(dll).GetType("T");
        }
    }
}
