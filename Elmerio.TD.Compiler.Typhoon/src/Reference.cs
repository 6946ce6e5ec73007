using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection.Emit;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// A name in an expression: a variable, parameter, constant, keyword, function or class,
    /// possibly qualified ("obj.Field", "Class..Function") or indexed ("arr[i]"). Analyze resolves it
    /// through the keywords, the host function's FindItem (locals, parameters, and through the
    /// parents the fields of the window or class) and the global symbols, and records how it is
    /// loaded; EmitLoad/EmitStore write that IL. The scope steps the lookup recorded (ScopeLoads)
    /// are emitted first, so that a store finds its target object under the value.
    /// </summary>
    public class Reference
    {
        /// <summary>
        /// How a resolved name is reached.
        /// </summary>
        public enum ConvertedRefType
        {
            None,
            Literal,
            Null,
            LocalVariable,
            FunctionParameter,
            FunctionByRefParameter,
            StaticField,
            InstanceField,
            GlobalFunction,
            StaticFunctionCall,
            InstanceFunction,
            StaticPropertyCall,
            PropertyCall,
            LatePropertyCall,
            LateReference,
            Constructor,
            Class,
            ThisSelf,
            MessageParameter,
            SQLErrorParameter,
            WhenSQLErrorParameter,
            CLASS_REF_METHOD,
            // The debugger's name for a literal.
            STRLITERAL = Literal
        }

        private Reference mQualifier;
        private ISymbol mHostFcn;
        private int mhItem;
        private Datatype mArrayType;
        private bool mElementAccess;
        private bool mValueProperty;

        public Reference(string baseText)
        {
            BaseText = baseText;
            ClassName = "";
            ConvertedValue = "";
            ScopeLoads = new ScopeSwitchList();
            RefDotType = DotType.NoDot;
        }

        /// <summary>
        /// "qualifier.baseText" (Dot) or "qualifier..baseText" (DoubleDot).
        /// </summary>
        public Reference(Reference qualifier, DotType dotType, string baseText) : this(baseText)
        {
            mQualifier = qualifier;
            RefDotType = dotType;
        }

        /// <summary>
        /// The name as written, without qualifier or index.
        /// </summary>
        public string BaseText { get; private set; }

        /// <summary>
        /// The IL class of an object value ("class X"), "" for other types.
        /// </summary>
        public string ClassName { get; set; }
        public ConvertedRefType ConvertedReferenceType { get; set; }
        public Datatype ConvertedType { get; set; }

        /// <summary>
        /// What the load needs: the argument or local number, the field or method reference, or
        /// a literal's text.
        /// </summary>
        public string ConvertedValue { get; set; }
        public bool IsArray { get; set; }
        public bool WhenSqlErrorChild { get; set; }
        public ISymbol Symbol { get; private set; }
        public ScopeSwitchList ScopeLoads { get; private set; }
        public ExpressionList IndexExpressions { get; set; }
        public DotType RefDotType { get; set; }

        public bool IsIndexed
        {
            get { return IndexExpressions != null && IndexExpressions.Count > 0; }
        }

        public bool IsDoubleDotted
        {
            get { return RefDotType == DotType.DoubleDot; }
        }

        public bool IsWindowKeyword
        {
            get { return mQualifier == null && Keywords.IsWindowKeyword(BaseText); }
        }

        public bool EmitAsNoOp
        {
            get { return Symbol is IFunctionSymbol && (Symbol as IFunctionSymbol).EmitAsNoOp; }
        }

        public bool FcnNeedsFormArgs
        {
            get { return Symbol is ExternalFunction && (Symbol as ExternalFunction).AddFormArgs; }
        }

        public bool HostFunctionSepVars
        {
            get { return mHostFcn is IFunctionSymbol && (mHostFcn as IFunctionSymbol).SeparateVars; }
        }

        /// <summary>
        /// A local or parameter of a function that keeps its variables apart (SeparateVars, known
        /// only once every line is analyzed): a field of the context object in local 0.
        /// </summary>
        private bool InContextObject
        {
            get
            {
                return HostFunctionSepVars && Symbol != null && Symbol.ParentSymbol == mHostFcn &&
                       (ConvertedReferenceType == ConvertedRefType.LocalVariable ||
                        ConvertedReferenceType == ConvertedRefType.FunctionParameter ||
                        ConvertedReferenceType == ConvertedRefType.FunctionByRefParameter);
            }
        }

        private string ContextField
        {
            get { return Symbol.TrueInheritedClass + " " + Symbol.FullName; }
        }

        #region Analyze

        /// <summary>
        /// Resolves the name. argInfo is given for a called name and receives the formal arguments.
        /// An unknown name is reported (and ErrorEngine throws for it); false is returned when the
        /// name could not be resolved.
        /// </summary>
        public bool Analyze(ISymbol hostFcn, ArgInfoList argInfo, int hItem)
        {
            mHostFcn = hostFcn;
            mhItem = hItem;
            mElementAccess = false;
            mValueProperty = false;
            ScopeLoads = new ScopeSwitchList();
            AnalyzeContext ctx = new AnalyzeContext(hostFcn, hItem, ScopeLoads, argInfo, this, WhenSqlErrorChild);

            if (IsIndexed)
            {
                foreach (Expression index in IndexExpressions)
                    index.Analyze(hostFcn, hItem);
            }

            if (mQualifier != null)
                return AnalyzeQualified(hostFcn, argInfo, hItem);

            if (argInfo == null && Keywords.AnalyzeKeyword(BaseText, ctx))
            {
                ScopeLoads = FromLast(ScopeLoads);
                return true;
            }

            string newReference = "";
            ISymbol found = null;
            bool local = hostFcn != null && hostFcn.FindItem(BaseText, ref newReference, ref found, ScopeLoads, true);
            if (!local)
            {
                ScopeLoads.Clear();
                newReference = "";
                if (CompilationContext.SymbolTable == null || !CompilationContext.SymbolTable.FindGlobalItem(BaseText, out found))
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze,
                        argInfo != null ? ErrorCode.CompileUndefinedFunction : ErrorCode.CompileReferenceUnknown,
                        ErrorSeverity.Default, hItem, BaseText);
                    return false;
                }
            }
            Resolve(found, newReference, argInfo, hostFcn, false);
            return true;
        }

        /// <summary>
        /// "a.b": b is looked up in the class of a. A class qualifier reaches its static members,
        /// and in a class that is or derives from it its functions; an object qualifier reaches its
        /// instance members.
        /// </summary>
        private bool AnalyzeQualified(ISymbol hostFcn, ArgInfoList argInfo, int hItem)
        {
            if (!mQualifier.Analyze(hostFcn, null, hItem))
                return false;
            ISymbol scope = mQualifier.Symbol;
            bool isClass = mQualifier.ConvertedReferenceType == ConvertedRefType.Class;
            if (scope != null && !isClass && scope.ClassSymbol != null)
                scope = scope.ClassSymbol;
            string newReference = "";
            ISymbol found = null;
            if (scope == null || !scope.FindItem(BaseText, ref newReference, ref found, ScopeLoads, true))
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze,
                    argInfo != null ? ErrorCode.CompileUndefinedFunction : ErrorCode.CompileReferenceUnknown,
                    ErrorSeverity.Default, hItem, mQualifier.BaseText + "." + BaseText);
                return false;
            }
            ISymbol hostClass = hostFcn != null ? hostFcn.ParentSymbol : null;
            bool classFunction = isClass && found is IFunctionSymbol && !(found is ExternalFunction) && hostClass != null;
            FoundSymbolInfo reached = null;
            if (classFunction && hostClass != scope && !hostClass.DerivesFrom(scope))
            {
                // A class that has it through a second base reaches it through the SAL$ fields on the way.
                FoundSymbolInfoList inherited = new FoundSymbolInfoList();
                hostClass.FindAllInheritedItems(found.SymbolName, false, inherited, new List<string>());
                reached = inherited.Find(info => info.Method == found);
            }
            if (classFunction && (hostClass == scope || hostClass.DerivesFrom(scope) || reached != null))
            {
                // That class's version, called on this object through its non-virtual wrapper.
                ((IFunctionSymbol)found).ClassQualifiedFlag = true;
                if (reached != null)
                {
                    ScopeLoads.Clear();
                    for (int i = reached.ScopeSwitches.Count - 1; i >= 0; i--)
                        ScopeLoads.Add(ScopeSwitchType.cast, "class " + reached.ScopeSwitches[i]);
                }
                ScopeLoads.Add(ScopeSwitchType.This);
                Resolve(found, newReference, argInfo, hostFcn, false);
                ConvertedValue = ConvertedValue.Replace("::'" + found.SymbolName + "'", "::'" + found.ParentSymbol.SymbolName + "$" + found.SymbolName + "'");
                return true;
            }
            if (!isClass && found is IFunctionSymbol && ScopeLoads.Count > 0 && ScopeLoads.First.Value.SwitchType == ScopeSwitchType.cast)
            {
                // A function of a second base class: the class's delegation method, which reaches
                // it through the class's SAL$ field.
                ScopeLoads.Clear();
                Resolve(found, newReference, argInfo, hostFcn, true);
                ConvertedValue = ConvertedValue.Replace(found.ParentSymbol.FullName + "::", scope.FullName + "::");
                return true;
            }
            Resolve(found, newReference, argInfo, hostFcn, !isClass);
            return true;
        }

        /// <summary>
        /// A keyword lists its steps from the window it names back to the object the code runs on,
        /// and a lookup from the member it finds back to the object it starts from (the object the
        /// code runs on, or the qualifier): they are taken from the last (as FunctionCall.Emit does).
        /// </summary>
        private static ScopeSwitchList FromLast(ScopeSwitchList steps)
        {
            ScopeSwitchList fromLast = new ScopeSwitchList();
            foreach (ScopeSwitchInfo step in steps)
                fromLast.AddFirst(step);
            return fromLast;
        }

        private void Resolve(ISymbol found, string newReference, ArgInfoList argInfo, ISymbol hostFcn, bool throughObject)
        {
            ScopeLoads = FromLast(ScopeLoads);
            Symbol = found;
            ConvertedType = found.DataType;
            IsArray = found.DataType.IsArray;
            ClassName = ObjectClass(found);

            switch (found.SymbolType)
            {
                case SymbolType.FunctionSymbol:
                    if (argInfo != null)
                        found.LoadArgInfo(argInfo);
                    ExternalFunction ext = found as ExternalFunction;
                    if (ext != null && ext.Hardcode)
                    {
                        ConvertedValue = "HARDCODE";
                        ConvertedReferenceType = ConvertedRefType.GlobalFunction;
                        break;
                    }
                    string target = ext != null ? ext.FullName : found.FullName;
                    string returnType = ext != null ? ReturnIL(ext) : (ClassName != "" ? ClassName : found.DataType.ToILString("", true));
                    ConvertedValue = returnType + " " + target;
                    if (ext != null && ext.IsConstructor)
                    {
                        ConvertedValue = "class " + target;
                        ConvertedReferenceType = ConvertedRefType.Constructor;
                    }
                    else if (throughObject || (ext == null && ScopeLoads.Count > 0))
                    {
                        ConvertedReferenceType = ConvertedRefType.InstanceFunction;
                    }
                    else
                    {
                        ConvertedReferenceType = ConvertedRefType.GlobalFunction;
                    }
                    break;

                case SymbolType.ParameterSymbol:
                    ConvertedReferenceType = ConvertedRefType.FunctionParameter;
                    ConvertedValue = newReference;
                    break;

                case SymbolType.ParameterByRefSymbol:
                    ConvertedReferenceType = ConvertedRefType.FunctionByRefParameter;
                    ConvertedValue = newReference;
                    break;

                case SymbolType.ConstantSymbol:
                    ConvertedReferenceType = ConvertedRefType.Literal;
                    ConvertedValue = newReference != "" && found is ExternalConstant ? newReference : found.GetResolvedValue();
                    break;

                case SymbolType.ClassSymbol:
                case SymbolType.GUIClassSymbol:
                    ConvertedReferenceType = ConvertedRefType.Class;
                    ClassName = (found is IClass && (found as IClass).IsValueType ? "valuetype " : "class ") + found.FullName;
                    break;

                default:
                    if (newReference == "this")
                    {
                        // The window or class whose code runs: its own name, or hWndForm in a form;
                        // the class is what SalCreateWindow makes another of.
                        ConvertedReferenceType = ConvertedRefType.ThisSelf;
                        ConvertedValue = found.FullName;
                        ScopeLoads.Clear();
                    }
                    else if (newReference.Contains("::") && found.SymbolType == SymbolType.StaticVariableSymbol)
                    {
                        // A static local or static class variable: FindItem gives its field.
                        ConvertedReferenceType = ConvertedRefType.StaticField;
                        ConvertedValue = newReference;
                        ScopeLoads.Clear();
                    }
                    else if (newReference.Contains("::"))
                    {
                        // A window variable, control or instance variable of the enclosing object.
                        ConvertedReferenceType = ConvertedRefType.InstanceField;
                        ConvertedValue = newReference;
                        if (!throughObject && ScopeLoads.Count == 0)
                            ScopeLoads.Add(ScopeSwitchType.This);
                        ResolveValueProperty(found);
                    }
                    else if (found.SymbolType == SymbolType.WindowSymbol && found.IsGlobalSymbol)
                    {
                        // Another window by name: its class, which SalModalDialog and
                        // SalCreateWindow create; as a value, the open instance (its myref).
                        ConvertedReferenceType = ConvertedRefType.Class;
                        ConvertedValue = found.FullName;
                        ClassName = "class " + found.FullName;
                    }
                    else if (found.ParentSymbol == hostFcn && hostFcn != null && newReference != "")
                    {
                        ConvertedReferenceType = ConvertedRefType.LocalVariable;
                        ConvertedValue = newReference;
                    }
                    else if (found.IsGlobalSymbol || found.SymbolType == SymbolType.StaticVariableSymbol)
                    {
                        ConvertedReferenceType = ConvertedRefType.StaticField;
                        ConvertedValue = FieldType(found) + " " + found.FullName;
                    }
                    else
                    {
                        ConvertedReferenceType = ConvertedRefType.InstanceField;
                        ConvertedValue = FieldType(found) + " " + found.FullName;
                        if (!throughObject && ScopeLoads.Count == 0)
                            ScopeLoads.Add(ScopeSwitchType.This);
                    }
                    break;
            }

            // "arr[i]" reads and writes one element: the reference has the element's type, and
            // the variable only supplies the array.
            if (IsIndexed && found.DataType.IsArray && argInfo == null)
            {
                mElementAccess = true;
                mArrayType = found.DataType;
                ConvertedType = found.DataType.ElementType;
                ClassName = found.ClassSymbol != null ? "class " + found.ClassSymbol.FullName : "";
            }
        }

        /// <summary>
        /// A data field, combo box, check box or radio button holds its value in a property of the
        /// runtime control: the reference then loads the control (its field is the last scope
        /// step), ConvertedValue is the value setter that a Set calls, and EmitGetFieldValue reads
        /// the value through the matching getter.
        /// </summary>
        private void ResolveValueProperty(ISymbol found)
        {
            Datatype type = found.DataType;
            Datatype valueType = type.GetValueType();
            if (!(found is IGUISymbol) || type.IsArray || valueType == Datatype.Object ||
                !(type.IsField || type == Datatype.CheckBox || type == Datatype.Radio || type == Datatype.ComboBox))
                return;
            string property = valueType == Datatype.Decimal || valueType == Datatype.Date ? "NullableValue" : "Value";
            ScopeLoads.Add(ScopeSwitchType.ToObject, ConvertedValue);
            ConvertedReferenceType = ConvertedRefType.None;
            ConvertedValue = "void " + (found as IGUISymbol).ValuePropSource + "::set_" + property + "(" + valueType.ToILString("", true) + ")";
            mValueProperty = true;
        }

        private static string ReturnIL(ExternalFunction fcn)
        {
            Datatype type = fcn.DataType;
            if (type == Datatype.ObjectNative || type == Datatype.Object || type == Datatype.Enumeration ||
                (type.IsArray && type.ElementType == Datatype.ObjectNative))
            {
                string cls = fcn.ReturnClassName;
                if (cls == "")
                    return type.ToILString("", true);
                return type.IsArray ? type.ToILString("class " + cls, true) : (type == Datatype.Enumeration ? "valuetype " : "class ") + cls;
            }
            return type.ToILString("", true);
        }

        private static string FieldType(ISymbol symbol)
        {
            string trueClass = symbol.TrueInheritedClass;
            return string.IsNullOrEmpty(trueClass) ? symbol.DataType.ToILString("", true) : trueClass;
        }

        private static string ObjectClass(ISymbol symbol)
        {
            Datatype type = symbol.DataType;
            if (type == Datatype.Object || type == Datatype.ObjectNative || type.ElementType == Datatype.Object ||
                type.ElementType == Datatype.ObjectNative)
            {
                string trueClass = symbol.TrueInheritedClass;
                if (!string.IsNullOrEmpty(trueClass))
                    return trueClass;
                if (symbol.ClassSymbol != null)
                    return "class " + symbol.ClassSymbol.FullName;
            }
            return "";
        }

        public void AnalyzeUsage()
        {
            if (mQualifier != null)
                mQualifier.AnalyzeUsage();
            if (Symbol != null)
                Symbol.MarkUsed();
            if (IsIndexed)
            {
                foreach (Expression index in IndexExpressions)
                    index.AnalyzeUsage();
            }
        }

        /// <summary>
        /// The constant text of a literal, constant or keyword; "" for anything else.
        /// </summary>
        public string ResolveConstant(Datatype constType, int hItem)
        {
            if (Symbol == null && ConvertedReferenceType == ConvertedRefType.None)
                Analyze(null, null, hItem);
            if (ConvertedReferenceType == ConvertedRefType.Literal)
                return ConvertedValue;
            CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.CompileInvalidConstantRef, ErrorSeverity.Default, hItem, BaseText);
            return "";
        }

        #endregion

        #region Emit

        /// <summary>
        /// Pushes the value, or with loadAddress its address (for by-reference arguments and
        /// stores through a pointer).
        /// </summary>
        public void EmitLoad(bool loadAddress, bool emitAsTemplate)
        {
            EmitScopeSwitchesLoads(false);
            if (mElementAccess)
                EmitElementAccess(false);
            else
                EmitValueLoad(loadAddress);
        }

        private void EmitValueLoad(bool loadAddress)
        {
            EmitEngine emit = CompilationContext.EmitEngine;
            if (InContextObject)
            {
                emit.AddCodeLine(loadAddress ? OpCodes.Ldflda : OpCodes.Ldfld, ContextField, mhItem);
                return;
            }
            switch (ConvertedReferenceType)
            {
                case ConvertedRefType.Literal:
                    EmitLiteral();
                    break;
                case ConvertedRefType.Null:
                    emit.AddCodeLine(OpCodes.Ldnull, mhItem);
                    break;
                case ConvertedRefType.FunctionParameter:
                    emit.AddCodeLine(loadAddress ? OpCodes.Ldarga : OpCodes.Ldarg, ConvertedValue, mhItem);
                    break;
                case ConvertedRefType.FunctionByRefParameter:
                    emit.AddCodeLine(OpCodes.Ldarg, ConvertedValue, mhItem);
                    if (!loadAddress)
                        emit.AddCodeLine(OpCodes.Ldobj, StoredType(), mhItem);
                    break;
                case ConvertedRefType.LocalVariable:
                    emit.AddCodeLine(loadAddress ? OpCodes.Ldloca : OpCodes.Ldloc, ConvertedValue, mhItem);
                    break;
                case ConvertedRefType.StaticField:
                    emit.AddCodeLine(loadAddress ? OpCodes.Ldsflda : OpCodes.Ldsfld, ConvertedValue, mhItem);
                    break;
                case ConvertedRefType.InstanceField:
                    emit.AddCodeLine(loadAddress ? OpCodes.Ldflda : OpCodes.Ldfld, ConvertedValue, mhItem);
                    break;
                case ConvertedRefType.StaticPropertyCall:
                    emit.AddCodeLine(OpCodes.Call, GetterOf(ConvertedValue), mhItem);
                    break;
                case ConvertedRefType.StaticFunctionCall:
                    // A keyword's runtime lookup (GetWindowItem ...) of what the scope loads pushed.
                    emit.AddCodeLine(OpCodes.Call, ConvertedValue, mhItem);
                    break;
                case ConvertedRefType.PropertyCall:
                    if (!loadAddress)
                        emit.AddCodeLine(OpCodes.Callvirt, "instance " + GetterOf(ConvertedValue), mhItem);
                    break;
                case ConvertedRefType.ThisSelf:
                    emit.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    break;
                case ConvertedRefType.Class:
                    if (Symbol != null && Symbol.SymbolType == SymbolType.WindowSymbol)
                        emit.AddCodeLine(OpCodes.Call, ClassName + " " + ConvertedValue + "::get_myref()", mhItem);
                    break;
            }
        }

        /// <summary>
        /// Stores the value on the stack; the scope loads were emitted before the value.
        /// </summary>
        public void EmitStore()
        {
            EmitEngine emit = CompilationContext.EmitEngine;
            if (mElementAccess)
            {
                EmitElementAccess(true);
                return;
            }
            if (InContextObject)
            {
                emit.AddCodeLine(OpCodes.Stfld, ContextField, mhItem);
                return;
            }
            switch (ConvertedReferenceType)
            {
                case ConvertedRefType.FunctionParameter:
                    emit.AddCodeLine(OpCodes.Starg, ConvertedValue, mhItem);
                    break;
                case ConvertedRefType.FunctionByRefParameter:
                    emit.AddCodeLine(OpCodes.Stobj, StoredType(), mhItem);
                    break;
                case ConvertedRefType.LocalVariable:
                    emit.AddCodeLine(OpCodes.Stloc, ConvertedValue, mhItem);
                    break;
                case ConvertedRefType.StaticField:
                    emit.AddCodeLine(OpCodes.Stsfld, ConvertedValue, mhItem);
                    break;
                case ConvertedRefType.InstanceField:
                    emit.AddCodeLine(OpCodes.Stfld, ConvertedValue, mhItem);
                    break;
                case ConvertedRefType.StaticPropertyCall:
                    emit.AddCodeLine(OpCodes.Call, ConvertedValue, mhItem);
                    break;
                case ConvertedRefType.PropertyCall:
                    emit.AddCodeLine(OpCodes.Callvirt, "instance " + ConvertedValue, mhItem);
                    break;
                default:
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Emit, ErrorCode.CompileInvalidAssignment, ErrorSeverity.Default, mhItem, BaseText);
                    break;
            }
        }

        /// <summary>
        /// Pushes only the object that holds the value (the scope loads), not the value.
        /// </summary>
        public void EmitLoadObjectOnly()
        {
            EmitScopeSwitchesLoads(false);
        }

        /// <summary>
        /// Pushes what a member access needs under it: the qualifier's value for an instance member,
        /// then each recorded scope step.
        /// </summary>
        public void EmitScopeSwitchesLoads(bool setGlobalFrame)
        {
            if (mQualifier != null && mQualifier.ConvertedReferenceType != ConvertedRefType.Class &&
                ConvertedReferenceType != ConvertedRefType.GlobalFunction && ConvertedReferenceType != ConvertedRefType.StaticField)
            {
                mQualifier.EmitLoad(false, false);
            }
            if (InContextObject)
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, mhItem);
            foreach (ScopeSwitchInfo info in ScopeLoads)
            {
                EmitScopeLoad(info, setGlobalFrame);
            }
            if (mElementAccess)
            {
                EmitValueLoad(false);
                foreach (Expression index in IndexExpressions)
                {
                    Datatype indexType = index.ConvertedType;
                    index.Emit(false);
                    index.EmitFieldValue(ref indexType);
                    indexType.EmitTypeConversion(Datatype.Integer, mhItem);
                }
            }
        }

        /// <summary>
        /// Reads (or with store, writes) the element whose array and indices are on the stack:
        /// through the indexer of the runtime's SalArray, or ldelem/stelem for a native array.
        /// </summary>
        private void EmitElementAccess(bool store)
        {
            EmitEngine emit = CompilationContext.EmitEngine;
            string element = ClassName != "" ? ClassName : ConvertedType.ToILString("", true);
            string arrayIL = mArrayType.ToILString(ClassName, true);
            if (!arrayIL.StartsWith("class "))
            {
                emit.AddCodeLine(store ? OpCodes.Stelem : OpCodes.Ldelem, element, mhItem);
                return;
            }
            string indices = string.Join(", ", Enumerable.Repeat("int32", IndexExpressions.Count));
            string owner = "class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalArray`1<" + element + ">";
            if (store)
                emit.AddCodeLine(OpCodes.Callvirt, "instance void " + owner + "::set_Item(" + indices + ", !0)", mhItem);
            else
                emit.AddCodeLine(OpCodes.Callvirt, "instance !0 " + owner + "::get_Item(" + indices + ")", mhItem);
        }

        /// <summary>
        /// One scope step: the enclosing object (this), an argument, a local or a field holding
        /// the object whose member is reached next, or the form of the window loaded before.
        /// </summary>
        public void EmitScopeLoad(ScopeSwitchInfo scopeInfo, bool setGlobalFrame)
        {
            EmitEngine emit = CompilationContext.EmitEngine;
            switch (scopeInfo.SwitchType)
            {
                case ScopeSwitchType.This:
                case ScopeSwitchType.ParentType:
                case ScopeSwitchType.ToDirectForm:
                    emit.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    break;
                case ScopeSwitchType.ToArgument:
                    emit.AddCodeLine(OpCodes.Ldarg, scopeInfo.ScopeName, mhItem);
                    break;
                case ScopeSwitchType.ToLocalObject:
                    emit.AddCodeLine(OpCodes.Ldloc, scopeInfo.ScopeName, mhItem);
                    break;
                case ScopeSwitchType.ToContextForm:
                    emit.AddCodeLine(OpCodes.Call, "class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalWindow " +
                        Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalWindows::GetWindowForm(class " +
                        Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalWindow)", mhItem);
                    break;
                case ScopeSwitchType.ToContextItem:
                    FunctionCall.EmitClassItemContext(scopeInfo.ScopeName, mhItem);
                    break;
                case ScopeSwitchType.ToObject:
                case ScopeSwitchType.PushOn:
                case ScopeSwitchType.cast:
                    emit.AddCodeLine(OpCodes.Ldfld, scopeInfo.ScopeName, mhItem);
                    break;
                case ScopeSwitchType.ParentObject:
                    emit.AddCodeLine(OpCodes.Ldarg_0, mhItem);
                    emit.AddCodeLine(OpCodes.Ldfld, scopeInfo.ScopeName, mhItem);
                    break;
                case ScopeSwitchType.ToGlobalObject:
                    emit.AddCodeLine(OpCodes.Ldsfld, scopeInfo.ScopeName, mhItem);
                    break;
            }
        }

        /// <summary>
        /// Fields, controls and check boxes hold their value in a property, which replaces the
        /// control on the stack; a plain variable is its value, so nothing is emitted and baseType
        /// stays the reference's type.
        /// </summary>
        public void EmitGetFieldValue(ref Datatype baseType)
        {
            baseType = ConvertedType;
            if (mValueProperty)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance " + GetterOf(ConvertedValue), mhItem);
                baseType = ConvertedType.GetValueType();
            }
        }

        private string StoredType()
        {
            return ClassName != "" && !ConvertedType.IsArray ? ClassName : ConvertedType.ToILString(ClassName, true);
        }

        private void EmitLiteral()
        {
            EmitEngine emit = CompilationContext.EmitEngine;
            string value = ConvertedValue ?? "";
            if (value == "null")
            {
                emit.AddCodeLine(OpCodes.Ldnull, mhItem);
            }
            else if (ConvertedType == Datatype.String || ConvertedType == Datatype.LongString)
            {
                emit.AddCodeLine(OpCodes.Ldstr, Literal.QuoteIL(value), mhItem);
            }
            else if (ConvertedType == Datatype.Boolean)
            {
                bool isTrue = value == "1" || value.Equals("TRUE", StringComparison.OrdinalIgnoreCase);
                emit.AddCodeLine(isTrue ? OpCodes.Ldc_I4_1 : OpCodes.Ldc_I4_0, mhItem);
            }
            else if (ConvertedType == Datatype.Integer || ConvertedType == Datatype.FileHandle)
            {
                emit.AddCodeLine(OpCodes.Ldc_I4, ((int)ParseNumber(value)).ToString(CultureInfo.InvariantCulture), mhItem);
            }
            else if (ConvertedType == Datatype.LongNative)
            {
                emit.AddCodeLine(OpCodes.Ldc_I8, ((long)ParseNumber(value)).ToString(CultureInfo.InvariantCulture), mhItem);
            }
            else
            {
                Literal.EmitDecimal(ParseNumber(value), mhItem);
                if (ConvertedType != Datatype.DecimalNative)
                    emit.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", mhItem);
            }
        }

        private decimal ParseNumber(string value)
        {
            decimal number;
            if (value.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
                return long.Parse(value.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
            if (!decimal.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, out number))
                CompilationContext.ErrorEngine.Add(ErrorPhase.Emit, ErrorCode.CompileInvalidConstantType, ErrorSeverity.Default, mhItem, BaseText);
            return number;
        }

        /// <summary>
        /// "void C::set_P(T)" gives "T C::get_P()".
        /// </summary>
        private static string GetterOf(string setter)
        {
            int open = setter.LastIndexOf('(');
            string type = setter.Substring(open + 1, setter.Length - open - 2);
            string member = setter.Substring(setter.IndexOf(' ') + 1, open - setter.IndexOf(' ') - 1).Replace("::set_", "::get_");
            return type + " " + member + "()";
        }

        #endregion

        public override string ToString()
        {
            string text = mQualifier == null ? BaseText : mQualifier + (RefDotType == DotType.DoubleDot ? ".." : ".") + BaseText;
            return IsIndexed ? text + "[...]" : text;
        }
    }
}
