using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection.Emit;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Root node of a program's DOM. Its functions, variables, constants and external functions
    /// live in the global class; every other child becomes a type of its own. The IDE runs the
    /// phases on it (LoadSymbols, LoadClassLinks, InitializeInheritance, Analyze, Emit), then
    /// writes the IL file and the symbol document.
    /// </summary>
    public class Application : SALDOMBase, ISALDOM
    {
        private static Application mCurrent;
        private string mAppPath = "";
        /// <summary>
        /// Classes made by the compiler itself (child grid and value type switching classes). They
        /// are kept apart from mChildren because they may be created while the children are walked.
        /// </summary>
        private List<GUIClass> mAutoClasses = new List<GUIClass>();
        private HashSet<string> mClassNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        private static readonly Dictionary<string, string> mPublicKeyTokens = new Dictionary<string, string>
        {
            { "mscorlib", "B7 7A 5C 56 19 34 E0 89" },
            { "System", "B7 7A 5C 56 19 34 E0 89" },
            { "System.Xml", "B7 7A 5C 56 19 34 E0 89" },
            { "System.Data", "B7 7A 5C 56 19 34 E0 89" },
            { "System.Windows.Forms", "B7 7A 5C 56 19 34 E0 89" },
            { "System.Drawing", "B0 3F 5F 7F 11 D5 0A 3A" },
            { "System.Web.Services", "B0 3F 5F 7F 11 D5 0A 3A" },
            { "Microsoft.VisualBasic", "B0 3F 5F 7F 11 D5 0A 3A" },
            { "PresentationFramework", "31 BF 38 56 AD 36 4E 35" },
            { "PresentationCore", "31 BF 38 56 AD 36 4E 35" },
            { "WindowsBase", "31 BF 38 56 AD 36 4E 35" },
            { "System.Web.Extensions", "31 BF 38 56 AD 36 4E 35" }
        };

        public Application()
        {
            mIsSymbol = false;
            mCurrent = this;
            // Window properties are converted through the property tables, which must be loaded
            // before the first window of the program is built.
            if (SALPropertyList.PropertiesLookupTable == null)
            {
                SALPropertyList.PropertiesLookupTable = new PropertyLookupInfoList(CompilationContext.CompileTarget);
                DefaultPropertyLoader.LoadDefaultProperties();
            }
        }

        #region Static access

        public static Application GetApplication()
        {
            return mCurrent;
        }

        /// <summary>
        /// The namespace every type of the program is declared in.
        /// </summary>
        public static string Namespace
        {
            get { return CompilationContext.AppNamespace; }
        }

        /// <summary>
        /// IL prefix of the assembly that holds Elmerio.TD.Runtime.Windows, e.g. "[Elmerio.TD.Runtime.Wpf.Windows]".
        /// </summary>
        public static string WindowsAssembly
        {
            get { return Utils.GetIL(RuntimeAssembly.Windows); }
        }

        /// <summary>
        /// Looks for a file as given, then beside the program, then in the PATH folders. The name
        /// comes back unchanged when it is found nowhere.
        /// </summary>
        public static string SearchForFile(string fileName)
        {
            if (File.Exists(fileName))
                return Path.GetFullPath(fileName);
            Application app = GetApplication();
            if (app != null && app.AppPath != "" && File.Exists(Path.Combine(app.AppPath, fileName)))
                return Path.Combine(app.AppPath, fileName);
            string found = fileName;
            if (app != null && app.FindFileInPath(fileName, ref found))
                return found;
            return fileName;
        }

        /// <summary>
        /// The characters as space separated hex bytes, as custom attribute blobs write them, e.g.
        /// "Acme" gives "41 63 6D 65".
        /// </summary>
        public static string CreateHexString(string text)
        {
            StringBuilder sb = new StringBuilder();
            foreach (byte b in Encoding.UTF8.GetBytes(text))
            {
                if (sb.Length > 0)
                    sb.Append(' ');
                sb.Append(b.ToString("X2"));
            }
            return sb.ToString();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Folder of the program's source; relative file names are looked up there.
        /// </summary>
        public string AppPath
        {
            get { return mAppPath; }
            set { mAppPath = value ?? ""; }
        }

        /// <summary>
        /// The global class, which holds the program's functions, variables and constants (and the
        /// context classes of its functions).
        /// </summary>
        public override string FullName
        {
            get { return Namespace + "." + CompilationContext.SalGlobalClass; }
        }

        /// <summary>
        /// Setting the name also names the output assembly and its namespace.
        /// </summary>
        public override string Name
        {
            get { return mName; }
            set
            {
                mName = value;
                CompilationContext.AppName = value;
                CompilationContext.AppNamespace = value;
            }
        }

        #endregion

        #region Auto classes

        /// <summary>
        /// Returns baseName, or baseName followed by the first number that makes it unused.
        /// </summary>
        public string GetUniqueClassName(string baseName)
        {
            string name = baseName;
            for (int i = 2; mClassNames.Contains(name) || HasChildNamed(name); i++)
                name = baseName + i.ToString();
            mClassNames.Add(name);
            return name;
        }

        private bool HasChildNamed(string name)
        {
            foreach (ISALDOM child in mChildren)
                if (string.Equals(child.Name, name, StringComparison.OrdinalIgnoreCase))
                    return true;
            return false;
        }

        /// <summary>
        /// A new compiler-made class owned by the application; it takes part in every later phase.
        /// </summary>
        public GUIClass CreateAutoClass()
        {
            GUIClass newClass = new GUIClass(this);
            newClass.AutoCreated = true;
            mAutoClasses.Add(newClass);
            return newClass;
        }

        #endregion

        #region Phases

        protected override bool IsValidChild(ISALDOM newChild)
        {
            return !(newChild is Application);
        }

        public override void LoadSymbols()
        {
            base.LoadSymbols();
            for (int i = 0; i < mAutoClasses.Count; i++)
                mAutoClasses[i].LoadSymbols();
        }

        public override void LoadClassLinks()
        {
            base.LoadClassLinks();
            for (int i = 0; i < mAutoClasses.Count; i++)
                mAutoClasses[i].LoadClassLinks();
        }

        internal override void InitializeInheritance()
        {
            mInheritanceInitialized = true;
            foreach (SALDOMBase child in mChildren)
                child.InitializeInheritance();
            for (int i = 0; i < mAutoClasses.Count; i++)
                if (!mAutoClasses[i].InheritanceInitialized)
                    mAutoClasses[i].InitializeInheritance();
            // With every class linked, each window takes its class, default and parent properties
            // (and a data field the type its Data Type names), down through its children.
            foreach (ISALDOM child in mChildren)
                if (child is GUIBase)
                    (child as GUIBase).InheritProperties(false);
        }

        /// <summary>
        /// Runs the phases in their order on the whole program: symbols, class links,
        /// inheritance, the structure and code analysis, then the emit. A load error stops it with
        /// the ErrorEngine's exception; the analysis reports every line's errors, and a program
        /// with errors above Warning is not emitted.
        /// </summary>
        public void Compile()
        {
            LoadSymbols();
            LoadClassLinks();
            InitializeInheritance();
            Analyze(AnalyzeScope.Structure);
            Analyze(AnalyzeScope.Code);
            if (CompilationContext.ErrorEngine.NumErrors == 0)
                Emit();
        }

        public override void Analyze(AnalyzeScope scope)
        {
            base.Analyze(scope);
            for (int i = 0; i < mAutoClasses.Count; i++)
                mAutoClasses[i].Analyze(scope);
        }

        /// <summary>
        /// The program itself is always used; only its items can be unused.
        /// </summary>
        public override void ListUnusedItems(List<ISALDOM> unusedItems)
        {
            foreach (ISALDOM c in mChildren)
                c.ListUnusedItems(unusedItems);
        }

        /// <summary>
        /// Windows, WPF and console targets build an .exe with a startup class; the others a .dll.
        /// </summary>
        private static bool IsExecutable
        {
            get
            {
                CompileTarget target = CompilationContext.CompileTarget;
                return target == CompileTarget.WinForm || target == CompileTarget.WPF || target == CompileTarget.Console;
            }
        }

        /// <summary>
        /// Emits the global class, then every other type of the program, then the startup class
        /// of an executable target.
        /// </summary>
        public override void Emit()
        {
            // A WPF program's windows are written as XAML files (beside the program) before their
            // classes, whose Connect methods refer to the controls the XAML lists.
            if (CompilationContext.CompileTarget == CompileTarget.WPF)
            {
                XamlEngine.Instance.InitializeEngine(CompilationContext.CompileTarget, mAppPath);
                foreach (ISALDOM child in mChildren)
                    if (child is FormBase)
                        (child as FormBase).GenerateXaml();
                XamlEngine.Instance.FinalizeEngine();
            }

            EmitGlobalClass();

            // Functions, variables, constants and external functions are in the global class;
            // application messages go to the startup class of an executable, and a library has none.
            // A window's named menus, and those of the windows in it, are classes of their own.
            foreach (ISALDOM child in mChildren)
                if (!(child is Variable || child is Constant || child is ExternalLibrary || child is Function))
                {
                    child.Emit();
                    if (child is FormBase && (child as FormBase).HasNamedMenuDefinitions)
                        (child as FormBase).EmitFormNamedMenus();
                }
            for (int i = 0; i < mAutoClasses.Count; i++)
                mAutoClasses[i].Emit();

            if (IsExecutable)
                EmitStartup();
        }

        private void EmitGlobalClass()
        {
            EmitEngine engine = CompilationContext.EmitEngine;
            string globalClass = Namespace + "." + CompilationContext.SalGlobalClass;

            engine.Add(".class public auto ansi abstract sealed beforefieldinit " + globalClass);
            engine.Add("       extends [mscorlib]System.Object");
            engine.Add("{");
            // The runtime looks up global bind and INTO variables in the classes so marked.
            engine.Add("  .custom instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.GlobalModuleAttribute::.ctor() = ( 01 00 00 00 )");
            foreach (ISALDOM child in mChildren)
            {
                if (child is Variable || child is Constant)
                    child.Emit();
                else if (child is Function && !(child as Function).IsMessage)
                    (child as Function).EmitStaticVariables();
            }
            EmitFunctionCtxClasses();
            foreach (ISALDOM child in mChildren)
                if (child is ExternalLibrary || (child is Function && !(child as Function).IsMessage))
                    child.Emit();

            // Globals are set up once, before the first use of the class.
            int maxStack = 0;
            engine.Add("");
            engine.Add("  .method private hidebysig specialname rtspecialname ");
            engine.Add("          static void  .cctor() cil managed");
            engine.Add("  {");
            engine.Add("    .maxstack  8");
            engine.BeginMethod(Datatype.NoneVoid);
            foreach (ISALDOM child in mChildren)
            {
                if (child is Variable)
                    (child as Variable).EmitInitialization();
                else if (child is Constant)
                    (child as Constant).EmitInitialization();
                else if (child is Function && !(child as Function).IsMessage)
                    (child as Function).EmitStaticVarInitialization();
            }
            engine.EndMethod(ref maxStack);
            engine.Add("  } // end of method " + CompilationContext.SalGlobalClass + "::.cctor");
            engine.Add("} // end of class " + globalClass);
            engine.Add("");
        }

        /// <summary>
        /// The startup class of an executable, a SalSolution of the Windows runtime (012). Main
        /// makes the WPF application, has SalSolution.Initialize take this assembly as the root
        /// (its Exit handler calls ShutdownApplication here), sends SAM_AppStartup to the
        /// application's actions, creates and shows the windows marked AutoCreate, then runs the
        /// application. ShutdownApplication sends SAM_AppExit (whose Return sets the exit code)
        /// and calls SalSolution.Shutdown. A console program has no window runtime: its Main
        /// sends SAM_AppStartup, then SAM_AppExit.
        /// </summary>
        private void EmitStartup()
        {
            EmitEngine engine = CompilationContext.EmitEngine;
            string appClass = Namespace + ".SAL$App";
            string solution = WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalSolution";
            string wpfApplication = "[PresentationFramework]System.Windows.Application";
            bool console = CompilationContext.CompileTarget == CompileTarget.Console;
            if (console)
                solution = "[mscorlib]System.Object";
            int maxStack = 0;
            engine.Add(".class private auto ansi beforefieldinit " + appClass);
            engine.Add("       extends " + solution);
            engine.Add("{");
            engine.Add("  .field private static class " + appClass + " 'SAL$Instance'");
            foreach (ISALDOM child in mChildren)
                if (child is Function && (child as Function).IsMessage)
                    child.Emit();

            engine.Add("  .method public hidebysig specialname rtspecialname instance void  .ctor() cil managed");
            engine.Add("  {");
            engine.Add("    .maxstack  8");
            engine.BeginMethod(Datatype.NoneVoid);
            engine.AddCodeLine(OpCodes.Ldarg_0, mhItem);
            engine.AddCodeLine(OpCodes.Call, "instance void " + solution + "::.ctor()", mhItem);
            engine.EndMethod(ref maxStack);
            engine.Add("  } // end of method SAL$App::.ctor");

            engine.Add("  .method public hidebysig static void  Main() cil managed");
            engine.Add("  {");
            engine.Add("    .entrypoint");
            engine.Add("    .custom instance void [mscorlib]System.STAThreadAttribute::.ctor() = ( 01 00 00 00 )");
            engine.Add("    .maxstack  8");
            engine.BeginMethod(Datatype.NoneVoid);
            if (!console)
            {
                engine.AddCodeLine(OpCodes.Newobj, "instance void " + wpfApplication + "::.ctor()", mhItem);
                engine.AddCodeLine(OpCodes.Pop, mhItem);
                engine.AddCodeLine(OpCodes.Call, "void " + solution + "::Initialize()", mhItem);
            }
            engine.AddCodeLine(OpCodes.Newobj, "instance void " + appClass + "::.ctor()", mhItem);
            engine.AddCodeLine(OpCodes.Stsfld, "class " + appClass + " " + appClass + "::'SAL$Instance'", mhItem);
            EmitApplicationMessage("SAM_AppStartup", appClass);
            if (console)
            {
                EmitApplicationMessage("SAM_AppExit", appClass);
                engine.EndMethod(ref maxStack);
                engine.Add("  } // end of method SAL$App::Main");
                engine.Add("} // end of class SAL$App");
                return;
            }
            foreach (ISALDOM child in mChildren)
            {
                // Shown the way an MDI window shows its AutoCreate children: no owner.
                if (child is FormBase && (child as FormBase).Properties.IsDefined(PropertyType.AutoCreate) &&
                    (child as FormBase).Properties[PropertyType.AutoCreate].ILValue == "Yes")
                {
                    engine.AddCodeLine(OpCodes.Newobj, "instance void " + child.FullName + "::.ctor()", mhItem);
                    engine.AddCodeLine(OpCodes.Ldnull, mhItem);
                    engine.AddCodeLine(OpCodes.Callvirt, "instance class " + WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalTopLevelWindow " + WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalManagedForm::Show(class " + WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalWindow)", mhItem);
                    engine.AddCodeLine(OpCodes.Pop, mhItem);
                }
            }
            engine.AddCodeLine(OpCodes.Call, "class " + wpfApplication + " " + wpfApplication + "::get_Current()", mhItem);
            engine.AddCodeLine(OpCodes.Callvirt, "instance int32 " + wpfApplication + "::Run()", mhItem);
            engine.AddCodeLine(OpCodes.Pop, mhItem);
            engine.EndMethod(ref maxStack);
            engine.Add("  } // end of method SAL$App::Main");

            engine.Add("  .method private hidebysig static void  ShutdownApplication() cil managed");
            engine.Add("  {");
            engine.Add("    .maxstack  8");
            engine.BeginMethod(Datatype.NoneVoid);
            EmitApplicationMessage("SAM_AppExit", appClass);
            engine.AddCodeLine(OpCodes.Call, "void " + solution + "::Shutdown()", mhItem);
            engine.EndMethod(ref maxStack);
            engine.Add("  } // end of method SAL$App::ShutdownApplication");
            engine.Add("} // end of class SAL$App");
        }

        /// <summary>
        /// Calls the application's action for a message, if it has one, with the message's args.
        /// </summary>
        private void EmitApplicationMessage(string message, string appClass)
        {
            foreach (ISALDOM child in mChildren)
            {
                Function action = child as Function;
                if (action != null && action.IsMessage && action.Name == message)
                {
                    EmitEngine engine = CompilationContext.EmitEngine;
                    engine.AddCodeLine(OpCodes.Ldsfld, "class " + appClass + " " + appClass + "::'SAL$Instance'", mhItem);
                    engine.AddCodeLine(OpCodes.Ldc_I4, action.MsgNumber.ToString(), mhItem);
                    engine.AddCodeLine(OpCodes.Newobj, "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs::.ctor(int32)", mhItem);
                    engine.AddCodeLine(OpCodes.Callvirt, "instance void " + appClass + "::" + Utils.GetILSafeValue(action.EventMethodName) + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", mhItem);
                }
            }
        }

        #endregion

        #region Output

        /// <summary>
        /// The assembly header: an extern for every assembly the emitted text names, then the
        /// program's own assembly and module.
        /// </summary>
        public string GetAssemblyHeader(string body)
        {
            StringBuilder sb = new StringBuilder();
            SortedSet<string> externs = new SortedSet<string>(StringComparer.Ordinal) { "mscorlib" };
            foreach (Match m in Regex.Matches(body, @"\[([A-Za-z_][\w\.]*)\]"))
                externs.Add(m.Groups[1].Value);

            foreach (string name in externs)
            {
                string token;
                sb.AppendLine(".assembly extern " + (name.Contains(".") ? "'" + name + "'" : name));
                sb.AppendLine("{");
                if (mPublicKeyTokens.TryGetValue(name, out token))
                {
                    sb.AppendLine("  .publickeytoken = (" + token + " )");
                    sb.AppendLine("  .ver 4:0:0:0");
                }
                else
                    sb.AppendLine("  .ver 0:0:0:0");
                sb.AppendLine("}");
            }

            Version v = CompilationContext.AppVersion;
            bool isExe = IsExecutable;
            sb.AppendLine(".assembly '" + mName + "'");
            sb.AppendLine("{");
            // The assemblies so marked are those whose types the runtime looks variables up in.
            sb.AppendLine("  .custom instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.VarLookupAttribute::.ctor() = ( 01 00 00 00 )");
            sb.AppendLine("  .ver " + v.Major + ":" + v.Minor + ":" + Math.Max(v.Build, 0) + ":" + Math.Max(v.Revision, 0));
            sb.AppendLine("}");
            sb.AppendLine(".module '" + mName + (isExe ? ".exe" : ".dll") + "'");
            sb.AppendLine(".imagebase 0x00400000");
            sb.AppendLine(".file alignment 0x00000200");
            sb.AppendLine(".stackreserve 0x00100000");
            sb.AppendLine(".subsystem " + (isExe && CompilationContext.CompileTarget != CompileTarget.Console ? "0x0002" : "0x0003"));
            sb.AppendLine(".corflags 0x00000001");
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Writes the header and the emitted text to one IL file for ilasm.
        /// </summary>
        public void WriteILFile(string ilFileName)
        {
            string body = CompilationContext.EmitEngine.GetText();
            // Mono's ilasm gives a referenced type the kind of its first mention, so a value type
            // first named bare as a method's owner ("[mscorlib]System.Decimal::.ctor") would be
            // encoded as a class in every signature. Owners of value types are spelled as such.
            HashSet<string> valueTypes = new HashSet<string>();
            foreach (Match m in Regex.Matches(body, @"valuetype (\[[\w\.]+\][\w\.]+)"))
                valueTypes.Add(m.Groups[1].Value);
            foreach (string valueType in valueTypes)
                body = Regex.Replace(body, "(?<!valuetype) " + Regex.Escape(valueType) + "::", " valuetype " + valueType + "::");
            File.WriteAllText(ilFileName, GetAssemblyHeader(body) + body, Encoding.UTF8);
        }

        /// <summary>
        /// The symbol document other programs import: the global class with its functions and
        /// fields, and the types that save their own symbols.
        /// </summary>
        public XmlDocument CreateSymbolDocument()
        {
            XmlDocument doc = new XmlDocument();
            XmlElement root = doc.CreateElement("symbolimport");
            doc.AppendChild(root);
            XmlElement assembly = doc.CreateElement("assembly");
            assembly.SetAttribute("name", mName);
            root.AppendChild(assembly);
            SaveSymbols(assembly);
            return doc;
        }

        public override void SaveSymbols(XmlNode parentNode)
        {
            XmlDocument doc = parentNode.OwnerDocument;
            XmlElement globals = doc.CreateElement("class");
            globals.SetAttribute("name", CompilationContext.SalGlobalClass);
            globals.SetAttribute("symbol", CompilationContext.SalGlobalClass);
            globals.SetAttribute("namespace", Namespace);
            parentNode.AppendChild(globals);
            XmlElement type = doc.CreateElement("type");
            type.SetAttribute("enum", Datatype.Object.ToString());
            globals.AppendChild(type);
            XmlElement functions = doc.CreateElement("functions");
            globals.AppendChild(functions);
            XmlElement fields = doc.CreateElement("fields");
            globals.AppendChild(fields);

            foreach (ISALDOM child in mChildren)
            {
                if (child is Function && !(child as Function).IsMessage)
                {
                    if (child.ExportAccessLevel == AccessLevel.PublicAccess)
                        child.SaveSymbols(functions);
                }
                else if (child is Variable)
                {
                    if (child.ExportAccessLevel == AccessLevel.PublicAccess)
                        child.SaveSymbols(fields);
                }
                else if (child is Class || child is GUIClass || child is FormBase)
                {
                    if (child.ExportAccessLevel == AccessLevel.PublicAccess)
                        child.SaveSymbols(parentNode);
                }
            }
        }

        public void WriteSymbolFile(string fileName)
        {
            CreateSymbolDocument().Save(fileName);
        }

        /// <summary>
        /// Writes the Win32 resources of the output (ilasm's /resource): the version information
        /// with the program's version, and the icon file when there is one.
        /// </summary>
        public void WriteWin32ResFile(string resFileName, string iconFile, string companyName, string productName,
            string description, string legalCopyright, string legalTrademarks)
        {
            VersionData data = new VersionData();
            data.companyName = companyName;
            data.productName = productName;
            data.description = description;
            data.fileVersion = CompilationContext.AppVersion.ToString();
            data.productVersion = data.fileVersion;
            data.internalName = mName;
            data.originalName = mName + (IsExecutable ? ".exe" : ".dll");
            data.legalCopyright = legalCopyright;
            data.legalTrademark = legalTrademarks;

            Win32ResFile resFile = new Win32ResFile();
            resFile.Initialize();
            resFile.AddVersionInfo(data.companyName, data.productName, data.description, data.fileVersion,
                data.productVersion, data.internalName, data.originalName, data.legalCopyright, data.legalTrademark);
            if (!string.IsNullOrEmpty(iconFile))
                resFile.AddIconFile(SearchForFile(iconFile));
            resFile.Save(resFileName);
        }

        #endregion

        public override string ToString()
        {
            return "DOM Application: " + mName;
        }
    }
}
