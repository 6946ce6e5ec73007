using System.Linq;
using Elmerio.TD.Compiler.DOM;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.Typhoon.Tests
{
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
            Variable v = new Variable(fcn, ((ISALDOM)fcn).Children.OfType<Variable>().Count(p => p.IsParameter));
            v.Type = type;
            v.IsParameter = true;
            v.Name = name;
            fcn.AddChild(v);
            return v;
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
    }
}
