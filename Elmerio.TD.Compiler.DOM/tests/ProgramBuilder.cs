using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM.Tests
{
    /// <summary>
    /// Builds a program's DOM the way the IDE does: nodes with a parent, a name, a type and an
    /// outline handle, added to their parent.
    /// </summary>
    internal class ProgramBuilder
    {
        private int mItem = 1;
        public readonly Application App;

        /// <summary>
        /// A new compile whose symbol table holds the runtime's symbols and those of the symbol
        /// files given.
        /// </summary>
        public ProgramBuilder(string name, CompileTarget target, params string[] symbolFiles)
        {
            CompilationContext.InitializeContext(target, WPFApplicationType.Desktop);
            CompilationContext.SymbolTable.Initialize(500);
            foreach (string symbolFile in symbolFiles)
                CompilationContext.SymbolTable.ImportSymbolsFromIncludes(symbolFile);
            CompilationContext.SymbolTable.LoadExternalSymbols();
            MessageConverter.Initialize();
            App = new Application();
            App.Name = name;
        }

        public Variable Var(ISALDOM parent, string name, Datatype type, bool isParameter, int position)
        {
            Variable v = new Variable(parent, position);
            v.hItem = mItem++;
            v.Type = type;
            v.IsParameter = isParameter;
            v.Name = name;
            parent.AddChild(v);
            return v;
        }

        public Constant Constant(string name, Datatype type, string value)
        {
            Constant c = new Constant(App);
            c.hItem = mItem++;
            c.Type = type;
            c.Name = name;
            c.Value = value;
            App.AddChild(c);
            return c;
        }

        public CodeLine Line(ISALDOM parent, StatementType type, string text)
        {
            CodeLine line = new CodeLine(parent);
            line.hItem = mItem++;
            line.StatementType = type;
            line.Text = text;
            parent.AddChild(line);
            return line;
        }

        /// <summary>
        /// A functional class deriving from the classes named.
        /// </summary>
        public Class Class(string name, params string[] baseClasses)
        {
            Class c = Add(App, new Class(App), name, Datatype.Object);
            foreach (string baseClass in baseClasses)
                c.AddBaseClass(baseClass);
            return c;
        }

        /// <summary>
        /// A function of an external library (the library is made on first use), its return and
        /// parameters given with their native types: name, type, native type, Receive.
        /// </summary>
        public ExternalFunction External(string library, string name, Datatype returns, string nativeReturn, params object[] parameters)
        {
            ExternalLibrary lib = App.Children.OfType<ExternalLibrary>().FirstOrDefault(l => l.Name == library);
            if (lib == null)
            {
                lib = new ExternalLibrary(App);
                lib.hItem = mItem++;
                lib.Name = library;
                App.AddChild(lib);
            }
            ExternalFunction f = new ExternalFunction(lib);
            f.hItem = mItem++;
            f.Type = returns;
            f.MappedReturnType = nativeReturn;
            f.Name = name;
            lib.AddChild(f);
            for (int i = 0; i < parameters.Length; i += 4)
            {
                Variable v = new Variable(f, i / 4);
                v.hItem = mItem++;
                v.Type = (Datatype)parameters[i + 1];
                v.IsParameter = true;
                v.IsByRef = (bool)parameters[i + 3];
                v.MappedTypeName = (string)parameters[i + 2];
                v.Name = (string)parameters[i];
                f.AddChild(v);
            }
            return f;
        }

        /// <summary>
        /// A form or dialog of the program.
        /// </summary>
        public Form Window(ISALDOM parent, string name, Datatype type)
        {
            return Add(parent, new Form(parent), name, type);
        }

        /// <summary>
        /// A window class of the program (a form class, a data-field class ...).
        /// </summary>
        public GUIClass WindowClass(string name, Datatype type)
        {
            return Add(App, new GUIClass(App), name, type);
        }

        public MDI MDIWindow(string name)
        {
            return Add(App, new MDI(App), name, Datatype.MDI);
        }

        /// <summary>
        /// A menu item of a window, a menu or the application, its flags set before its name as
        /// the IDE does: a named menu, an instance of one (named as the named menu), or an item
        /// named by its text.
        /// </summary>
        public Menu Menu(ISALDOM parent, string name, bool popup = false, bool named = false, bool instance = false)
        {
            Menu menu = new Menu(parent);
            menu.hItem = mItem++;
            menu.IsPopup = popup;
            menu.IsNamedMenu = named;
            menu.IsNamedMenuInstance = instance;
            menu.Name = name;
            parent.AddChild(menu);
            return menu;
        }

        public Control Control(ISALDOM parent, string name, Datatype type)
        {
            return Add(parent, new Control(parent), name, type);
        }

        /// <summary>
        /// The node, with its outline handle, type and name, added to its parent.
        /// </summary>
        private T Add<T>(ISALDOM parent, T node, string name, Datatype type) where T : SALDOMBase
        {
            node.hItem = mItem++;
            node.Type = type;
            node.Name = name;
            parent.AddChild(node);
            return node;
        }

        /// <summary>
        /// The actions of a message (SAM_Click ...) of a window or control.
        /// </summary>
        public CodeBlock Message(ISALDOM parent, string message)
        {
            Function action = new Function(parent);
            action.hItem = mItem++;
            action.IsMessage = true;
            action.Name = message;
            parent.AddChild(action);
            CodeBlock code = new CodeBlock(action);
            code.hItem = mItem++;
            action.AddChild(code);
            return code;
        }

        /// <summary>
        /// A global function with its parameters and locals (name, type pairs); returns its actions.
        /// </summary>
        public CodeBlock Function(string name, Datatype returns, object[] parameters, params object[] locals)
        {
            return Function(App, name, returns, parameters, locals);
        }

        /// <summary>
        /// A function of the program or of one of its classes.
        /// </summary>
        public CodeBlock Function(ISALDOM owner, string name, Datatype returns, object[] parameters, params object[] locals)
        {
            Function f = new Function(owner);
            f.hItem = mItem++;
            f.Type = returns;
            f.Name = name;
            owner.AddChild(f);
            for (int i = 0; i < parameters.Length; i += 2)
                Var(f, (string)parameters[i], (Datatype)parameters[i + 1], true, i / 2);
            for (int i = 0; i < locals.Length; i += 2)
                Var(f, (string)locals[i], (Datatype)locals[i + 1], false, i / 2);
            CodeBlock actions = new CodeBlock(f);
            actions.hItem = mItem++;
            f.AddChild(actions);
            return actions;
        }

        /// <summary>
        /// Writes the IL, assembles it with ilasm (a .dll, or an .exe for an executable target)
        /// and loads the result.
        /// </summary>
        public Assembly Assemble(string dir, bool exe = false)
        {
            Directory.CreateDirectory(dir);
            string ilFile = Path.Combine(dir, App.Name + ".il");
            string dllFile = Path.Combine(dir, App.Name + (exe ? ".exe" : ".dll"));
            App.WriteILFile(ilFile);
            ProcessStartInfo psi = new ProcessStartInfo("ilasm", (exe ? "/exe" : "/dll") + " \"/output:" + dllFile + "\" \"" + ilFile + "\"");
            psi.UseShellExecute = false;
            psi.RedirectStandardOutput = true;
            Process ilasm = Process.Start(psi);
            string output = ilasm.StandardOutput.ReadToEnd();
            ilasm.WaitForExit();
            if (ilasm.ExitCode != 0)
                throw new Exception("ilasm failed:\n" + output + "\n" + File.ReadAllText(ilFile));
            return Assembly.LoadFrom(dllFile);
        }
    }
}
