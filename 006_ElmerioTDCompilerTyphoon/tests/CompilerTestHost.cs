using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.Typhoon.Tests
{
    /// <summary>
    /// Test helper: a global function with parameters, the part of the DOM's Function that the
    /// statements and references ask for, and the steps the IDE takes to start a compile.
    /// </summary>
    internal class TestFunction : IFunctionSymbol
    {
        private readonly List<TestVariable> mVariables = new List<TestVariable>();
        private readonly List<TestVariable> mLocals = new List<TestVariable>();

        public TestFunction(string name, Datatype returnType)
        {
            SymbolName = name;
            DataType = returnType;
        }

        public TestVariable AddParameter(string name, Datatype type)
        {
            TestVariable v = new TestVariable(this, name, type, SymbolType.ParameterSymbol, mVariables.Count);
            mVariables.Add(v);
            return v;
        }

        public TestVariable AddLocal(string name, Datatype type)
        {
            TestVariable v = new TestVariable(this, name, type, SymbolType.VariableSymbol, mLocals.Count);
            mLocals.Add(v);
            return v;
        }

        public IList<TestVariable> Locals { get { return mLocals; } }

        public SymbolType SymbolType { get { return SymbolType.FunctionSymbol; } }
        public string SymbolName { get; private set; }
        public ISymbol SideLink { get; set; }
        public ISymbol ParentSymbol { get { return null; } }
        public bool DerivesFrom(ISymbol obj) { return false; }
        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols) { return false; }
        public Datatype DataType { get; private set; }
        public ISymbol ClassSymbol { get { return null; } }
        public void LoadArgInfo(ArgInfoList argInfo) { }

        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            foreach (TestVariable v in mVariables.Concat(mLocals))
            {
                if (v.SymbolName == itemName)
                {
                    foundItem = v;
                    newReference = v.Position.ToString();
                    return true;
                }
            }
            return false;
        }

        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts) { }
        public bool IsGlobalSymbol { get { return true; } }
        public SALContext GetContext() { return new SALContext(SymbolName); }
        public void MarkUsed() { }
        public string GetResolvedValue() { return ""; }
        public string FullName { get; set; }
        public string TrueInheritedClass { get { return null; } }
        public bool EmitAsNoOp { get { return false; } }
        public string Signature { get { return ""; } }
        public bool ClassQualifiedFlag { get; set; }
        public bool AddSqlErrArg { get { return false; } }
        public bool BindProcess { get { return false; } }
        public bool SeparateVars { get; set; }
        public bool IsConstructor { get { return false; } }
        public bool IsWSOperation { get { return false; } }
        public ISymbol GetArgAtPosition(int pos) { return mVariables[pos]; }
        public ISymbol GetArgByName(string argName) { return mVariables.Find(v => v.SymbolName == argName); }
        public ISymbol GetVariableAtPosition(int pos) { return mVariables[pos]; }
        public ISymbol ReturnSymbol { get { return null; } }
        public bool UseBigStack { get; set; }
        public string EventMethodName { get { return ""; } }
    }

    internal class TestVariable : ISymbol
    {
        public TestVariable(ISymbol parent, string name, Datatype type, SymbolType kind, int position)
        {
            ParentSymbol = parent;
            SymbolName = name;
            DataType = type;
            SymbolType = kind;
            Position = position;
        }

        public int Position { get; private set; }
        public SymbolType SymbolType { get; private set; }
        public string SymbolName { get; private set; }
        public ISymbol SideLink { get; set; }
        public ISymbol ParentSymbol { get; private set; }
        public bool DerivesFrom(ISymbol obj) { return false; }
        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols) { return false; }
        public Datatype DataType { get; private set; }
        public ISymbol ClassSymbol { get { return null; } }
        public void LoadArgInfo(ArgInfoList argInfo) { }
        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent) { return false; }
        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts) { }
        public bool IsGlobalSymbol { get { return false; } }
        public SALContext GetContext() { return new SALContext(SymbolName); }
        public void MarkUsed() { }
        public string GetResolvedValue() { return ""; }
        public string FullName { get; set; }
        public string TrueInheritedClass { get { return DataType.ToILString("", true); } }
    }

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
        public static string EmitFunction(TestFunction fcn, params Line[] lines)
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
            foreach (TestVariable local in fcn.Locals)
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

        private static string Parameters(TestFunction fcn)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; ; i++)
            {
                ISymbol p;
                try { p = fcn.GetArgAtPosition(i); } catch (ArgumentOutOfRangeException) { break; }
                if (sb.Length > 0) sb.Append(", ");
                sb.Append(p.DataType.ToILString("", true)).Append(' ').Append(p.SymbolName);
            }
            return sb.ToString();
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
