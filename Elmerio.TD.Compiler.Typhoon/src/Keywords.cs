/*
 * Maps reserved words of the source language, such as TRUE, hWndForm, SqlUser or strArgArray, to
 * what the code generator should emit for them. The static constructor uses reflection to find
 * every concrete IKeyword type in the assembly, creates one instance of each and files it under
 * its Name. AnalyzeKeyword looks up a name, runs that keyword's Analyze against the current
 * AnalyzeContext, and then copies the keyword's reference type, data type and value onto
 * ctx.CurrentReference. Constant keywords return fixed IL literals, field references or setter
 * signatures. The window-related keywords inspect the search scope, add scope switches to
 * ctx.ScopeList and store their results in instance fields. Each keyword has a single shared
 * instance, so Analyze and the reads of RefType, DataType and Value that follow it must happen
 * together, with no other Analyze of the same keyword in between.
 */
#region

using System;
using System.Collections;
using System.Collections.Generic;

#endregion

namespace Elmerio.TD.Compiler.Typhoon {
    internal static class Keywords {
        /// <summary>
        /// Registry of keyword singletons keyed by Name. It uses the default string comparer, so
        /// lookups are ordinal and case-sensitive: "TRUE" resolves, but "true" is not found.
        /// </summary>
        private static IDictionary<string, IKeyword> keywords;

        /// <summary>
        /// Runs once, before the first call to AnalyzeKeyword or IsWindowKeyword, so the registry
        /// is complete before any lookup.
        /// </summary>
        static Keywords() {
            keywords = new Dictionary<string, IKeyword>();
            // Scans only this compiler assembly, so a keyword type defined in another assembly is
            // never registered.
            Type[] types = typeof (Keywords).Assembly.GetTypes();
            foreach (Type type in types) {
                // The interface check keeps IKeyword itself and any derived interface out of the
                // scan. Every other implementer must have a parameterless constructor, because
                // Activator.CreateInstance builds it with no arguments.
                if (typeof (IKeyword).IsAssignableFrom(type) && !(type.IsInterface)) {
                    // Creates one instance per type. That instance is reused for every occurrence
                    // of the keyword during the whole compilation.
                    IKeyword key = Activator.CreateInstance(type) as IKeyword;
                    // The indexer overwrites instead of throwing, so when two types report the
                    // same Name, the one enumerated later replaces the earlier one.
                    keywords[key.Name] = key;
                }
            }
        }

        /// <summary>
        /// Returns false when the name is not a keyword or when the keyword's Analyze rejects the
        /// current context. Analyze may already have changed ctx before it rejects it, for example
        /// by logging an error, adding scope switches or setting WindowKeywordScope.
        /// </summary>
        internal static bool AnalyzeKeyword(string keywordName, AnalyzeContext ctx) {
            // analyzes a keyword
            IKeyword key = null;
            // The lookup is checked first, so an unknown name never reaches Analyze and leaves
            // CurrentReference untouched. On either failure nothing is copied onto
            // CurrentReference.
            if (!keywords.TryGetValue(keywordName, out key) || !key.Analyze(ctx)) {
                return false;
            }
            // These three properties are read only after Analyze has succeeded, because the
            // scope-dependent keywords compute them inside Analyze and keep them in instance
            // fields.
            ctx.CurrentReference.ConvertedReferenceType = key.RefType;
            ctx.CurrentReference.ConvertedType = key.DataType;
            ctx.CurrentReference.ConvertedValue = key.Value;
            // Only wParam and lParam report MessageParameter, so this re-tagging applies to those
            // two keywords alone.
            if (key.RefType == Reference.ConvertedRefType.MessageParameter) {
                // fix converted type if within a whensqlerror
                if (ctx.WhenSqlErrorChild) {
                    ctx.CurrentReference.ConvertedReferenceType =
                        Reference.ConvertedRefType.WhenSQLErrorParameter;
                    // Example: inside a when-SQL-error child, lParam becomes an Integer
                    // WhenSQLErrorParameter, while wParam becomes a DataObject
                    // WhenSQLErrorParameter.
                    if (key is LParamKeyword) {
                        ctx.CurrentReference.ConvertedType = Datatype.Integer;
                    }
                    else {
                        ctx.CurrentReference.ConvertedType = Datatype.DataObject;
                    }
                }
                else if (ctx.HostFunction != null) {
                    // make sure only SQLERROR and SessionERROR can have the msgargs
                    if (ctx.HostFunction.SymbolName.Contains("SAM_SqlError") ||
                        ctx.HostFunction.SymbolName.Contains(
                            "SAM_SessionError")) {
                        // The match uses Contains, not equality, so any host function whose symbol
                        // name includes either message name qualifies. The data type stays
                        // MessageParam here. With a null host function, or any other name, the
                        // reference keeps MessageParameter.
                        ctx.CurrentReference.ConvertedReferenceType =
                            Reference.ConvertedRefType.SQLErrorParameter;
                    }
                }
            }
            // A successful conversion always returns true, whether or not the message-parameter
            // rules changed anything.
            return true;
        }

        /// <summary>
        /// Only checks how the keyword is classified and never runs Analyze, so it has no effect on
        /// ctx. Of the keywords shown, only hWndForm, hWndItem and hWndMDI implement
        /// IWindowKeyword.
        /// </summary>
        internal static bool IsWindowKeyword(string keywordName) {
            // receives a keyword name and check if its is a window keyword
            IKeyword key = null;
            // An unregistered name gives false through the short-circuit, so the type test never
            // sees a null key.
            return keywords.TryGetValue(keywordName, out key) &&
                   key is IWindowKeyword;
        }
    }

    /// <summary>
    /// Constant keyword: TRUE is emitted as the integer literal "1", and its Analyze accepts every
    /// context.
    /// </summary>
    internal class TrueKeyword : IKeyword {
        public string Name {
            get { return "TRUE"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.Literal; }
        }

        public string Value {
            get { return "1"; }
        }

        public Datatype DataType {
            get { return Datatype.Integer; }
        }
    }

    /// <summary>
    /// Counterpart of TrueKeyword: FALSE is emitted as the integer literal "0".
    /// </summary>
    internal class FalseKeyword : IKeyword {
        public string Name {
            get { return "FALSE"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.Literal; }
        }

        public string Value {
            get { return "0"; }
        }

        public Datatype DataType {
            get { return Datatype.Integer; }
        }
    }

    /// <summary>
    /// Assignment target keyword: Value is a full IL method reference to a static string property
    /// setter on SqlHandle, in the form return type, [assembly]type::method(argument types).
    /// </summary>
    internal class SqlDatabaseKeyword : IKeyword {
        public string Name {
            get { return "SqlDatabase"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        /// <summary>
        /// The "set_" prefix follows the .NET convention for a property setter, so the keyword is
        /// written to through a call rather than read.
        /// </summary>
        public string Value {
            get {
                return
                    "void [Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SqlHandle::set_SqlDatabase(string)";
            }
        }

        public Datatype DataType {
            get { return Datatype.String; }
        }
    }

    /// <summary>
    /// Same shape as SqlDatabaseKeyword, but it targets the SqlIsolationLevel setter on SqlHandle
    /// and takes a string.
    /// </summary>
    internal class SqlIsolationLevel : IKeyword {
        public string Name {
            get { return "SqlIsolationLevel"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        public string Value {
            get {
                return
                    "void [Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SqlHandle::set_SqlIsolationLevel(string)";
            }
        }

        public Datatype DataType {
            get { return Datatype.String; }
        }
    }

    /// <summary>
    /// String setter keyword for SqlUser on SqlHandle, built the same way as the other Sql
    /// connection keywords.
    /// </summary>
    internal class SqlUserKeyword : IKeyword {
        public string Name {
            get { return "SqlUser"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        public string Value {
            get {
                return
                    "void [Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SqlHandle::set_SqlUser(string)";
            }
        }

        public Datatype DataType {
            get { return Datatype.String; }
        }
    }

    /// <summary>
    /// Resolves to the SqlConnectOptions string setter, but it also reports a diagnostic each time
    /// it is used.
    /// </summary>
    internal class SqlConnectOptions : IKeyword {
        public string Name {
            get { return "SqlConnectOptions"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            // Logs CompileNoSqlConnectOptions with default severity against the current item,
            // using an empty extra text.
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze,
                                               ErrorCode.CompileNoSqlConnectOptions,
                                               ErrorSeverity.Default,
                                               ctx.hItem, "");
            // Returns true even after logging, so AnalyzeKeyword still copies the setter reference
            // onto the reference.
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        public string Value {
            get {
                return
                    "void [Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SqlHandle::set_SqlConnectOptions(string)";
            }
        }

        public Datatype DataType {
            get { return Datatype.String; }
        }
    }

    /// <summary>
    /// String setter keyword for SqlPassword on SqlHandle.
    /// </summary>
    internal class SqlPasswordKeyword : IKeyword {
        public string Name {
            get { return "SqlPassword"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        public string Value {
            get {
                return
                    "void [Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SqlHandle::set_SqlPassword(string)";
            }
        }

        public Datatype DataType {
            get { return Datatype.String; }
        }
    }

    /// <summary>
    /// Null window handle: it has Null reference kind and AnyWindow type, so it is accepted
    /// wherever any window type is expected.
    /// </summary>
    internal class HWndNullKeyword : IKeyword {
        public string Name {
            get { return "hWndNULL"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            // Uses the Null kind with the text "null". BinaryNullKeyword emits the same text but
            // as a Literal kind.
            get { return Reference.ConvertedRefType.Null; }
        }

        public string Value {
            get { return "null"; }
        }

        public Datatype DataType {
            get { return Datatype.AnyWindow; }
        }
    }

    /// <summary>
    /// Numeric null keyword, emitted as a load of a static field rather than as a literal.
    /// </summary>
    internal class NumberNullKeyword : IKeyword {
        public string Name {
            get { return "NUMBER_Null"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticField; }
        }

        /// <summary>
        /// IL field reference in the form field type, then [assembly]type::field, here the static
        /// Null field of SalDecimal.
        /// </summary>
        public string Value {
            get {
                return
                    "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::Null";
            }
        }

        public Datatype DataType {
            get { return Datatype.Decimal; }
        }
    }

    /// <summary>
    /// The string null keyword maps to String.Empty, so NUMBER_Null-style null handling becomes an
    /// empty string for strings.
    /// </summary>
    internal class StringNullKeyword : IKeyword {
        public string Name {
            get { return "STRING_Null"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticField; }
        }

        /// <summary>
        /// Static field reference to System.String.Empty in mscorlib.
        /// </summary>
        public string Value {
            get { return "string [mscorlib]System.String::Empty"; }
        }

        public Datatype DataType {
            get { return Datatype.String; }
        }
    }

    /// <summary>
    /// Date null keyword, emitted as the static Null field of SalDate with Date type.
    /// </summary>
    internal class DateNullKeyword : IKeyword {
        public string Name {
            get { return "DATETIME_Null"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticField; }
        }

        public string Value {
            get {
                return
                    "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::Null";
            }
        }

        public Datatype DataType {
            get { return Datatype.Date; }
        }
    }

    /// <summary>
    /// Binary null keyword: a plain null literal typed as Binary.
    /// </summary>
    internal class BinaryNullKeyword : IKeyword {
        public string Name {
            get { return "BINARY_Null"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.Literal; }
        }

        public string Value {
            get { return "null"; }
        }

        public Datatype DataType {
            get { return Datatype.Binary; }
        }
    }

    /// <summary>
    /// Resolves hWndForm to the form that owns the code being compiled. What it emits depends on
    /// where the search scope sits: an application-level function, a named toolbar, a GUI class, an
    /// MDI, or a menu.
    /// </summary>
    internal class HwndFormKeyword : IWindowKeyword, IKeyword {
        /// <summary>
        /// These three fields hold the result of the latest Analyze call on the shared instance. A
        /// branch that does not assign one of them leaves the value from an earlier call in place.
        /// </summary>
        private Datatype mConvertedType;
        private Reference.ConvertedRefType mConvertedRefType;
        private string mConvertedValue;

        /// <summary>
        /// Virtual, so a subclass can register the same resolution logic under a different keyword
        /// name.
        /// </summary>
        public virtual string Name {
            get { return "hWndForm"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            // Window handles are rejected when compiling a library or a web service. The error is
            // logged and the method returns false, so AnalyzeKeyword converts nothing.
            if (CompilationContext.CompileTarget == CompileTarget.Library ||
                CompilationContext.CompileTarget == CompileTarget.WebService) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze,
                                                   ErrorCode.CompileNoHwndInLibs,
                                                   ErrorSeverity.Default,
                                                   ctx.hItem, "");
                return false;
            }
            // SearchScope is the symbol that lookup starts from, and ScopeList collects the scope
            // switches that the code generator replays to reach the form.
            ISymbol symbol = ctx.SearchScope;
            ScopeSwitchList switchList = ctx.ScopeList;
            // Set before any branch is taken, so the flag stays set even when no branch matches
            // and the method returns false at the end.
            ctx.WindowKeywordScope = true;
            // A null search scope skips every branch and gives false.
            if (symbol != null) {
                // The null parent is tested first, so every later branch can safely read
                // ParentSymbol. This branch covers top-level functions and members of non-GUI
                // classes.
                if ((symbol.ParentSymbol == null) ||
                    (symbol.ParentSymbol.SymbolType == SymbolType.ClassSymbol)) {
                    if ((symbol.SymbolName == "SAM_AppStartup") ||
                        (symbol.SymbolName == "SAM_AppExit") ||
                        (symbol.SymbolName == "SAM_SqlError") ||
                        (symbol.SymbolName == "SAM_SessionError")) {
                        // all of these message functions doesn't have a form attached to it
                        // so we set it as null
                        mConvertedRefType = Reference.ConvertedRefType.Literal;
                        // The four application-level messages have no form, so hWndForm compiles
                        // to a null literal of type AnyWindow and adds no scope switch.
                        mConvertedType = Datatype.AnyWindow;
                        mConvertedValue = "null";
                    }
                    else if ((symbol.SymbolType == SymbolType.NamedToolbarSymbol)) {
                        // we are inside a named toolbar
                        switchList.Add(ScopeSwitchType.ToDirectForm);
                        // In a named toolbar, the form is read from the toolbar's instance field
                        // parentForm after switching to the direct form.
                        mConvertedType = Datatype.ParentWindow;
                        mConvertedValue = mConvertedType.ToILString("", true) + " " +
                                          Utils.GetIL(RuntimeAssembly.Windows) +
                                          "Elmerio.TD.Runtime.Windows.SalNamedToolbar::parentForm";
                        mConvertedRefType = Reference.ConvertedRefType.InstanceField;
                    }
                    else {
                        // Other top-level or class code takes the form from the window context
                        // argument SAL$WinCtx: first ToContextForm, then ToArgument. Both switches
                        // must be added in this order.
                        switchList.Add(ScopeSwitchType.ToContextForm);
                        switchList.Add(ScopeSwitchType.ToArgument, "SAL$WinCtx");
                        mConvertedType = Datatype.AnyWindow;
                        mConvertedRefType = Reference.ConvertedRefType.InstanceFunction;
                    }
                    // All three sub-cases of a top-level or class member succeed.
                    return true;
                }
                else if (symbol.ParentSymbol.SymbolType == SymbolType.GUIClassSymbol) {
                    // within a class window, get the method
                    if (symbol.ParentSymbol.DataType == Datatype.ChildGrid) {
                        // In a child grid class the grid itself stands in for the form, so the
                        // result is ThisSelf. A ToDirectForm switch is stored as
                        // SearchScopeLoadInfo instead of being added to the list.
                        mConvertedRefType = Reference.ConvertedRefType.ThisSelf;
                        ctx.SearchScopeLoadInfo =
                            new ScopeSwitchInfo(ScopeSwitchType.ToDirectForm);
                        mConvertedType = Datatype.AnyWindow;
                        return true;
                    }
                    else {
                        // For other GUI classes the path is: switch to the context form, push the
                        // class's SAL$myRoot field, typed by the class's interface name, and then
                        // move to its direct form.
                        string idName =
                            Utils.GetInterfaceName(symbol.ParentSymbol.FullName);
                        switchList.Add(ScopeSwitchType.ToContextForm);
                        switchList.Add(ScopeSwitchType.PushOn,
                                       "class " + idName + " " +
                                       symbol.ParentSymbol.FullName + "::SAL$myRoot");
                        switchList.Add(ScopeSwitchType.ToDirectForm);
                        mConvertedType = Datatype.AnyWindow;
                        mConvertedRefType =
                            Reference.ConvertedRefType.InstanceFunction;
                        return true;
                    }
                }
                else if ((symbol.ParentSymbol.DataType == Datatype.MDI) ||
                         ((symbol.ParentSymbol.ParentSymbol != null) &&
                          (symbol.ParentSymbol.ParentSymbol.DataType ==
                           Datatype.MDI))) {
                    // inside a MDI
                    mConvertedType = Datatype.AnyWindow;
                    mConvertedRefType = Reference.ConvertedRefType.InstanceFunction;
                    // When the parent or grandparent is an MDI window, hWndForm means the active
                    // MDI child. ToActiveMDIChild must come before ToDirectForm.
                    switchList.Add(ScopeSwitchType.ToActiveMDIChild);
                    switchList.Add(ScopeSwitchType.ToDirectForm);
                    return true;
                }
                else if ((symbol.ParentSymbol.SymbolType == SymbolType.MenuSymbol)) {
                    // inside a menu
                    switchList.Add(ScopeSwitchType.ToDirectForm);
                    // A menu item's form is found at run time by passing the menu to
                    // SalWindows.GetMenuParentForm, typed as ParentWindow.
                    mConvertedType = Datatype.ParentWindow;
                    mConvertedRefType = Reference.ConvertedRefType.StaticFunctionCall;
                    mConvertedValue = mConvertedType.ToILString("", true) + " " +
                                      Utils.GetIL(RuntimeAssembly.Windows) +
                                      "Elmerio.TD.Runtime.Windows.SalWindows::GetMenuParentForm(object)";
                    return true;
                }
            }
            // Reached for a null scope, or for a parent that is none of the shapes above, such as
            // an ordinary window symbol. In that case only WindowKeywordScope has been changed.
            return false;
        }

        public Reference.ConvertedRefType RefType {
            get { return mConvertedRefType; }
        }

        public string Value {
            get { return mConvertedValue; }
        }

        public Datatype DataType {
            get { return mConvertedType; }
        }
    }

    /// <summary>
    /// Resolves hWndItem, the window that owns the running code, with the same library and
    /// web-service ban as hWndForm. It dispatches first on whether the search scope is a function
    /// or a menu, and then on the kind of its parent.
    /// </summary>
    internal class HwndItemKeyword : IWindowKeyword, IKeyword {
        private Datatype mConvertedType;
        private Reference.ConvertedRefType mConvertedRefType;
        private string mConvertedValue;

        public string Name {
            get { return "hWndItem"; }
        }

        /// <summary>
        /// Returns false for library and web-service targets after logging CompileNoHwndInLibs,
        /// exactly as hWndForm does.
        /// </summary>
        public bool Analyze(AnalyzeContext ctx) {
            if (CompilationContext.CompileTarget == CompileTarget.Library ||
                CompilationContext.CompileTarget == CompileTarget.WebService) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze,
                                                   ErrorCode.CompileNoHwndInLibs,
                                                   ErrorSeverity.Default,
                                                   ctx.hItem, "");
                return false;
            }
            ISymbol symbol = ctx.SearchScope;
            ScopeSwitchList switchList = ctx.ScopeList;
            // Like hWndForm, this marks the reference as window-scoped before resolution and keeps
            // that mark even if resolution later fails.
            ctx.WindowKeywordScope = true;
            if (symbol != null) {
                // A function scope is resolved by its parent: none, a class, a GUI class, or a
                // window.
                if (symbol.SymbolType == SymbolType.FunctionSymbol) {
                    if (symbol.ParentSymbol == null) {
                        mConvertedType = Datatype.AnyWindow;
                        // A top-level function whose data type is MessageReturn has no item, so
                        // the result is the null literal. Other top-level functions read the
                        // window context parameter SAL$WinCtx.
                        if (symbol.DataType == Datatype.MessageReturn) {
                            mConvertedRefType = Reference.ConvertedRefType.Null;
                            mConvertedValue = "null";
                        }
                        else {
                            mConvertedType = Datatype.AnyWindow;
                            mConvertedRefType =
                                Reference.ConvertedRefType.FunctionParameter;
                            mConvertedValue = "SAL$WinCtx";
                        }
                        return true;
                    }
                    else if (symbol.ParentSymbol.SymbolType ==
                             SymbolType.ClassSymbol) {
                        // In a class member the item comes from the context. The parent's full
                        // name travels with the ToContextItem switch, and no value is emitted,
                        // because RefType is None.
                        mConvertedType = Datatype.AnyWindow;
                        mConvertedRefType = Reference.ConvertedRefType.None;
                        switchList.Add(ScopeSwitchType.ToContextItem,
                                       symbol.ParentSymbol.FullName);
                        return true;
                    }
                    else if (symbol.ParentSymbol.SymbolType ==
                             SymbolType.GUIClassSymbol) {
                        string idName =
                            Utils.GetInterfaceName(symbol.ParentSymbol.FullName);
                        Datatype dt = symbol.ParentSymbol.DataType;
                        // Controls and general windows are their own item, so the result takes the
                        // class's own data type and reaches it through SAL$myRoot and the direct
                        // form, without a context-form switch.
                        if (dt.IsControl ||
                            (symbol.ParentSymbol.DataType == Datatype.GeneralWindow)) {
                            mConvertedType = symbol.ParentSymbol.DataType;
                            mConvertedRefType = Reference.ConvertedRefType.None;
                            switchList.Add(ScopeSwitchType.PushOn,
                                           "class " + idName + " " +
                                           symbol.ParentSymbol.FullName + "::SAL$myRoot");
                            switchList.Add(ScopeSwitchType.ToDirectForm);
                            return true;
                        }
                        else {
                            // Other GUI classes, forms for example, first switch to the context
                            // form and push SAL$myRoot. GetWindowItem is then called on the
                            // resulting ISalWindow.
                            switchList.Add(ScopeSwitchType.ToContextForm);
                            switchList.Add(ScopeSwitchType.PushOn,
                                           "class " + idName + " " +
                                           symbol.ParentSymbol.FullName + "::SAL$myRoot");
                            switchList.Add(ScopeSwitchType.ToDirectForm);
                            mConvertedType = Datatype.AnyWindow;
                            mConvertedRefType =
                                Reference.ConvertedRefType.StaticFunctionCall;
                            mConvertedValue = "class " +
                                              Utils.GetIL(RuntimeAssembly.Windows) +
                                              "Elmerio.TD.Runtime.Windows.ISalWindow " +
                                              Utils.GetIL(RuntimeAssembly.Windows) +
                                              "Elmerio.TD.Runtime.Windows.SalWindows::GetWindowItem(class " +
                                              Utils.GetIL(RuntimeAssembly.Windows) +
                                              "Elmerio.TD.Runtime.Windows.ISalWindow)";
                            return true;
                        }
                    }
                    else if (symbol.ParentSymbol.SymbolType == SymbolType.WindowSymbol) {
                        Datatype psDt = symbol.ParentSymbol.DataType;
                        // A window function whose parent is a control other than a parent grid
                        // refers to that control directly, as an instance field named by its
                        // inherited class and full name. Example: a parent with TrueInheritedClass
                        // "A" and FullName "B" gives the value "A B".
                        if (psDt.IsDescendantOf(Datatype.Control) &&
                            (symbol.ParentSymbol.DataType != Datatype.ParentGrid)) {
                            // we are using this form to access a item
                            mConvertedType = Datatype.AnyWindow;
                            mConvertedRefType =
                                Reference.ConvertedRefType.InstanceField;
                            mConvertedValue = symbol.ParentSymbol.TrueInheritedClass +
                                              " " + symbol.ParentSymbol.FullName;
                            switchList.Add(ScopeSwitchType.ToDirectForm);
                            // FountItem and NewReference tell later lookup which symbol was found
                            // and which reference text replaces the keyword.
                            ctx.FountItem = symbol.ParentSymbol;
                            ctx.NewReference = mConvertedValue;
                            return true;
                        }
                        else {
                            // Non-control windows and parent grids ask GetWindowItem at run time,
                            // after switching to the direct form.
                            mConvertedType = Datatype.AnyWindow;
                            mConvertedRefType =
                                Reference.ConvertedRefType.StaticFunctionCall;
                            mConvertedValue = "class " +
                                              Utils.GetIL(RuntimeAssembly.Windows) +
                                              "Elmerio.TD.Runtime.Windows.ISalWindow " +
                                              Utils.GetIL(RuntimeAssembly.Windows) +
                                              "Elmerio.TD.Runtime.Windows.SalWindows::GetWindowItem(class " +
                                              Utils.GetIL(RuntimeAssembly.Windows) +
                                              "Elmerio.TD.Runtime.Windows.ISalWindow)";
                            switchList.Add(ScopeSwitchType.ToDirectForm);
                            return true;
                        }
                    }
                }
                else if (symbol.SymbolType == SymbolType.MenuSymbol) {
                    // Inside a nested menu, hWndItem resolves to the menu's parent form, the same
                    // way hWndForm does for menus.
                    if ((symbol.ParentSymbol.SymbolType == SymbolType.MenuSymbol)) {
                        // hwditem belongs to a menu, use the function to retreive.
                        switchList.Add(ScopeSwitchType.ToDirectForm);
                        mConvertedType = Datatype.ParentWindow;
                        mConvertedRefType = Reference.ConvertedRefType.StaticFunctionCall;
                        mConvertedValue = mConvertedType.ToILString("", true) + " " +
                                          Utils.GetIL(RuntimeAssembly.Windows) +
                                          "Elmerio.TD.Runtime.Windows.SalWindows::GetMenuParentForm(object)";
                        return true;
                    }
                    else if ((symbol.ParentSymbol.SymbolType ==
                              SymbolType.WindowSymbol)) {
                        // alright, this one is a menubar, make it top level.
                        mConvertedType = Datatype.TopLevel;
                        // A menu directly under a window is a menubar, so hWndItem becomes the
                        // window itself, typed TopLevel.
                        mConvertedRefType = Reference.ConvertedRefType.ThisSelf;
                        return true;
                    }
                }
            }
            // Reached for a null scope, for symbol kinds other than function or menu, and for
            // parent kinds that no branch handles.
            return false;
        }

        public Reference.ConvertedRefType RefType {
            get { return mConvertedRefType; }
        }

        public string Value {
            get { return mConvertedValue; }
        }

        public Datatype DataType {
            get { return mConvertedType; }
        }
    }

    /// <summary>
    /// Resolves hWndMDI: it first looks for a symbol with that name reachable from the scope, and
    /// otherwise falls back to a run-time MDI lookup.
    /// </summary>
    internal class HwndMDIKeyword : IWindowKeyword, IKeyword {
        public string Name {
            get { return "hWndMDI"; }
        }

        /// <summary>
        /// Apart from the target ban, this always returns true, because the fallback branch accepts
        /// any scope, including a null one.
        /// </summary>
        public bool Analyze(AnalyzeContext ctx) {
            if (CompilationContext.CompileTarget == CompileTarget.Library ||
                CompilationContext.CompileTarget == CompileTarget.WebService) {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze,
                                                   ErrorCode.CompileNoHwndInLibs,
                                                   ErrorSeverity.Default,
                                                   ctx.hItem, "");
                return false;
            }
            ISymbol symbol = ctx.SearchScope;
            ScopeSwitchList switchList = ctx.ScopeList;
            string refStr = null;
            ISymbol foundSymbol = null;
            // FindItem receives the scope list and may add switches to it while searching. Its
            // results come back through the two ref arguments.
            if (symbol != null &&
                symbol.FindItem("hWndMDI", ref refStr, ref foundSymbol, switchList, true)) {
                // A found symbol replaces the keyword, so the constant properties below describe
                // only the fallback case.
                ctx.NewReference = refStr;
                ctx.FountItem = foundSymbol;
            }
            else {
                // With no scope, or no match, a ToRemoteMDI switch is added and the reference is
                // marked window-scoped. In this path only the fallback marks WindowKeywordScope.
                switchList.Add(ScopeSwitchType.ToRemoteMDI);
                ctx.WindowKeywordScope = true;
            }
            return true;
        }

        /// <summary>
        /// The constant None, null value and AnyWindow type mean that the emitted code comes
        /// entirely from the scope switches or from the found reference.
        /// </summary>
        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.None; }
        }

        public string Value {
            get { return null; }
        }

        public Datatype DataType {
            get { return Datatype.AnyWindow; }
        }
    }

    /// <summary>
    /// Resolves MyValue to the nearest enclosing window or GUI class symbol. Unlike the hWnd
    /// keywords, it applies no compile-target check.
    /// </summary>
    internal class MyValueKeyword : IKeyword {
        private Datatype mConvertedType;
        private Reference.ConvertedRefType mRefType;

        public string Name {
            get { return "MyValue"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            ISymbol symbol = ctx.SearchScope;
            // Walks up from SearchScope itself, so a scope that is already a window or GUI class
            // stops at once.
            while ((symbol != null) &&
                   ((symbol.SymbolType != SymbolType.WindowSymbol) &&
                    (symbol.SymbolType != SymbolType.GUIClassSymbol))) {
                symbol = symbol.ParentSymbol;
            }
            // No enclosing window anywhere in the chain, for example inside a top-level function,
            // gives false.
            if (symbol == null) {
                return false;
            }
            // The result takes the found symbol's own data type.
            mConvertedType = symbol.DataType;
            // GUI class members reach the value through an instance function. Concrete windows are
            // addressed as an instance field named by the inherited class and full name, which
            // becomes the new reference text.
            if (symbol.SymbolType == SymbolType.GUIClassSymbol) {
                mRefType = Reference.ConvertedRefType.InstanceFunction;
            }
            else {
                mRefType = Reference.ConvertedRefType.InstanceField;
                ctx.NewReference = symbol.TrueInheritedClass + " " + symbol.FullName;
            }
            // Both cases switch to the found symbol's direct form and report it as FountItem.
            ctx.ScopeList.Add(new ScopeSwitchInfo(ScopeSwitchType.ToDirectForm));
            ctx.FountItem = symbol;
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return mRefType; }
        }

        public string Value {
            get { return null; }
        }

        public Datatype DataType {
            get { return mConvertedType; }
        }
    }

    internal class ThisKeyword : IKeyword {
        private Datatype mConvertedType;
        private Reference.ConvertedRefType mConvertedRefType;
        private string mConvertedValue;

        public string Name {
            get { return "this"; }
        }

        /// <summary>
        /// A null HostFunction, or one without a parent, gives false. This keyword only resolves inside
        /// methods of non-GUI classes and returns false elsewhere.
        /// </summary>
        public bool Analyze(AnalyzeContext ctx) {
            if (ctx.HostFunction != null && ctx.HostFunction.ParentSymbol != null &&
                ctx.HostFunction.ParentSymbol.SymbolType == SymbolType.ClassSymbol) {
                // "this" used before a dot, as in this.x, only selects the lookup scope. If the
                // scope is a function, its parent class is used. ToDirectForm is added, and the
                // three result fields are not assigned in this branch.
                if (ctx.RootReference.RefDotType == DotType.Dot) {
                    if (ctx.SearchScope.SymbolType == SymbolType.FunctionSymbol) {
                        ctx.FountItem = ctx.SearchScope.ParentSymbol;
                    }
                    else {
                        ctx.FountItem = ctx.SearchScope;
                    }
                    ctx.ScopeList.Add(ScopeSwitchType.ToDirectForm);
                }
                else {
                    // A bare "this" is the enclosing class instance itself: ThisSelf, typed by the
                    // class and emitted as "this".
                    ctx.FountItem = ctx.HostFunction.ParentSymbol;
                    ctx.NewReference = "this";
                    mConvertedRefType = Reference.ConvertedRefType.ThisSelf;
                    mConvertedType = ctx.HostFunction.ParentSymbol.DataType;
                    mConvertedValue = "this";
                }
                return true;
            }
            return false;
        }

        public Reference.ConvertedRefType RefType {
            get { return mConvertedRefType; }
        }

        public string Value {
            get { return mConvertedValue; }
        }

        public Datatype DataType {
            get { return mConvertedType; }
        }
    }

    /// <summary>
    /// Message parameter wParam. Its final reference kind and, in when-SQL-error children, its type
    /// are decided by AnalyzeKeyword.
    /// </summary>
    internal class WParamKeyword : IKeyword {
        public string Name {
            get { return "wParam"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.MessageParameter; }
        }

        /// <summary>
        /// The value is the parameter name, emitted as written.
        /// </summary>
        public string Value {
            get { return "wParam"; }
        }

        public Datatype DataType {
            get { return Datatype.MessageParam; }
        }
    }

    /// <summary>
    /// Message parameter lParam. AnalyzeKeyword treats it specially and types it Integer inside a
    /// when-SQL-error child.
    /// </summary>
    internal class LParamKeyword : IKeyword {
        public string Name {
            get { return "lParam"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.MessageParameter; }
        }

        public string Value {
            get { return "lParam"; }
        }

        public Datatype DataType {
            get { return Datatype.MessageParam; }
        }
    }

    /// <summary>
    /// Boolean flag keyword that compiles to the static setter SalSolution.set_MenuBarAsRibbonBar.
    /// </summary>
    internal class RibbonMenuKeyword : IKeyword {
        public string Name {
            get { return "bMenuBarAsRibbonBar"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        /// <summary>
        /// Utils.GetIL(RuntimeAssembly.Windows) supplies the assembly part of the reference that
        /// the Sql keywords write out literally.
        /// </summary>
        public string Value {
            get {
                return "void " + Utils.GetIL(RuntimeAssembly.Windows) +
                       "Elmerio.TD.Runtime.Windows.SalSolution::set_MenuBarAsRibbonBar(bool)";
            }
        }

        public Datatype DataType {
            get { return Datatype.Boolean; }
        }
    }

    /// <summary>
    /// Boolean flag keyword for the static setter SalSolution.set_MaxDataLengthInBytes.
    /// </summary>
    internal class MaxDataLengthKeyword : IKeyword {
        public string Name {
            get { return "bMaxDataLengthInBytes"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        public string Value {
            get {
                return "void " + Utils.GetIL(RuntimeAssembly.Windows) +
                       "Elmerio.TD.Runtime.Windows.SalSolution::set_MaxDataLengthInBytes(bool)";
            }
        }

        public Datatype DataType {
            get { return Datatype.Boolean; }
        }
    }

    /// <summary>
    /// Boolean flag keyword bDeferCreatingTabChildren, mapped to
    /// SalSolution.set_DeferCreatingTabChildren.
    /// </summary>
    internal class DelayTabChildrenKeyword : IKeyword {
        public string Name {
            get { return "bDeferCreatingTabChildren"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        public string Value {
            get {
                return "void " + Utils.GetIL(RuntimeAssembly.Windows) +
                       "Elmerio.TD.Runtime.Windows.SalSolution::set_DeferCreatingTabChildren(bool)";
            }
        }

        public Datatype DataType {
            get { return Datatype.Boolean; }
        }
    }

    /// <summary>
    /// Boolean flag keyword whose setter sits on SalManagedForm rather than on SalSolution.
    /// </summary>
    internal class StaticWindowsKeyword : IKeyword {
        public string Name {
            get { return "bStaticsAsWindows"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        public string Value {
            get {
                return "void " + Utils.GetIL(RuntimeAssembly.Windows) +
                       "Elmerio.TD.Runtime.Windows.SalManagedForm::set_bStaticsAsWindows(bool)";
            }
        }

        public Datatype DataType {
            get { return Datatype.Boolean; }
        }
    }

    /// <summary>
    /// Read-only keyword: it compiles to the static getter get_nArgCount, which returns int64 and
    /// is typed LongNative.
    /// </summary>
    internal class NArgCountKeyword : IKeyword {
        public string Name {
            get { return "nArgCount"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        public string Value {
            get {
                return "int64 " + Utils.GetIL(RuntimeAssembly.Windows) +
                       "Elmerio.TD.Runtime.Windows.SalSolution::get_nArgCount()";
            }
        }

        public Datatype DataType {
            get { return Datatype.LongNative; }
        }
    }

    /// <summary>
    /// Resolves strArgArray, the argument array. An unindexed use yields the whole StringArray
    /// through a static getter, while an indexed use yields one string element.
    /// </summary>
    internal class ArgArrayKeyword : IKeyword {
        private Reference.ConvertedRefType mConvertedRefType;
        private string mConvertedValue;
        private Datatype mConvertedType;

        public string Name {
            get { return "strArgArray"; }
        }

        /// <summary>
        /// realClass is the IL reference to the static getter SalSolution.get_strArgArray, which
        /// returns a StringArray.
        /// </summary>
        public bool Analyze(AnalyzeContext ctx) {
            string realClass = "class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.StringArray " +
                               Utils.GetIL(RuntimeAssembly.Windows) +
                               "Elmerio.TD.Runtime.Windows.SalSolution::get_strArgArray()";
            // The default type is a string array, and the indexed branch narrows it to one string.
            mConvertedType = Datatype.String;
            mConvertedType.IsArray = true;
            // Example: strArgArray[1] is indexed. The reference becomes an array access on
            // StringArray, the keyword's type is a plain string, and the index expressions drive
            // the element switch.
            if (ctx.CurrentReference.IsIndexed) {
                ctx.CurrentReference.ClassName =
                    "class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.StringArray";
                mConvertedType.IsArray = false;
                ctx.CurrentReference.IsArray = true;
                // The element switch is added before the property switch and carries the
                // reference's own index expressions.
                ScopeSwitchInfo switchInfo = new ScopeSwitchInfo(ScopeSwitchType.ToArrayElement);
                switchInfo.SwitchExpressionList = ctx.CurrentReference.IndexExpressions;
                ctx.ScopeList.Add(switchInfo);
                // The getter itself is added as a property scope switch, so the array is loaded
                // through realClass before the element is read.
                ctx.ScopeList.Add(new PropertyScopeSwitchInfo(realClass, true));
            }
            else {
                // Without an index, the keyword is a static property call, and realClass serves
                // directly as the emitted value.
                mConvertedRefType = Reference.ConvertedRefType.StaticPropertyCall;
                mConvertedValue = realClass;
            }
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return mConvertedRefType; }
        }

        public string Value {
            get { return mConvertedValue; }
        }

        public Datatype DataType {
            get { return mConvertedType; }
        }
    }

    /// <summary>
    /// Object null keyword: the Null kind with Object type.
    /// </summary>
    internal class ObjNullKeyword : IKeyword {
        public string Name {
            get { return "OBJ_Null"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.Null; }
        }

        public string Value {
            get { return "null"; }
        }

        public Datatype DataType {
            get { return Datatype.Object; }
        }
    }

    /// <summary>
    /// String setter keyword for SqlUDL. Unlike the other Sql keywords, it targets SalConnection
    /// rather than SqlHandle.
    /// </summary>
    internal class SqlUDLKeyword : IKeyword {
        public string Name {
            get { return "SqlUDL"; }
        }

        public bool Analyze(AnalyzeContext ctx) {
            return true;
        }

        public Reference.ConvertedRefType RefType {
            get { return Reference.ConvertedRefType.StaticPropertyCall; }
        }

        public string Value {
            get {
                return "void [Elmerio.TD.Runtime.Database]Elmerio.TD.Runtime.Database.SalConnection::set_SqlUDL(string)";
            }
        }

        public Datatype DataType {
            get { return Datatype.String; }
        }
    }
}
