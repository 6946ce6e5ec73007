/*
 * Models one function or message handler in the program tree and turns it into IL assembler text.
 * Analyze(Structure) must run before Emit. For a message it resolves the message number, the event
 * names and the IL full name. For a function it decides whether the function overrides a
 * base-class function. Emit then writes the method declaration, the locals, the body, any
 * copy-back of by-ref parameters and optional wrapper methods, all through the shared
 * CompilationContext.EmitEngine. As an IFunctionSymbol, the same object answers symbol lookups for
 * its parameters, locals and statics, and falls back to its parent. Turning on SeparateVars
 * rewrites each non-static child's FullName so that it names a field of the nested context class
 * that EmitFunctionScopeClass declares.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.IO;
using System.Xml;
using System.Reflection.Emit;
using Elmerio.TD.Compiler.Typhoon;
namespace Elmerio.TD.Compiler.DOM
{
    public class Function : SALDOMBase, ISALDOM, IFunctionSymbol
    {
        /// <summary>
        /// When true, the node is handled as a message. It is analyzed through AnalyzeMessage,
        /// declared with a WindowsMsgEventArgs parameter instead of the ordinary arguments, given
        /// no window-context argument, and never treated as unused.
        /// </summary>
        private bool mIsMessage;
        /// <summary>
        /// Set by AnalyzeUserMessage. It selects the quoted-name form in EmitMsgDeclaration and
        /// lets the Usage pass mark the message constant as used.
        /// </summary>
        private bool mIsUserMessage;
        private string mDescription = "";
        /// <summary>
        /// Name of the generated handler method, built during message analysis. For example, a
        /// GUIClass parent with a message alias of "Click" gives "OnClick".
        /// </summary>
        private string mEventMethodName = "";
        /// <summary>
        /// Event name used to build the "add_&lt;name&gt;" and "&lt;name&gt;EventHandler"
        /// references in event setup, and to detect duplicate messages on the same parent.
        /// </summary>
        private string mEventName = "";
        /// <summary>
        /// Cross-link symbol exposed through SideLink. MarkDirty resets it to null.
        /// </summary>
        private ISymbol mSideLink;
        /// <summary>
        /// Window type of the parent, filled by SetParentType during structure analysis and passed
        /// to MessageConverter.ValidateMessage to check whether a message fits this kind of window.
        /// </summary>
        Datatype mParentType;
        private bool mAutoCreated;



        /// <summary>
        /// Set during structure analysis when a base class of the parent already has a function
        /// with this name. EmitDeclaration then leaves out "newslot", so the method overrides that
        /// function.
        /// </summary>
        bool mOverridesBase;
        /// <summary>
        /// Set through ClassQualifiedFlag. When true, Emit also writes a wrapper method named with
        /// the parent name and "$" in front, which calls the real method non-virtually.
        /// </summary>
        bool mUsedClassQualified;
        /// <summary>
        /// When true, EmitWrapperMessage builds its call target from the parent's full name cut at
        /// the first "::" instead of from the whole parent full name.
        /// </summary>
        bool mEmbeddedWraper;
        /// <summary>
        /// When true, the function's locals and parameters live as fields of a nested context
        /// object held in local 0 instead of in IL locals and arguments.
        /// </summary>
        bool mEmitSeparateVars;

        /// <summary>
        /// Message number resolved by GetMessageNumber. It stays 0 until then and decides between
        /// the user-message and window-message paths.
        /// </summary>
        int mMsgNumber = 0;
        /// <summary>
        /// Dispatch id of an ActiveX event. It is only meaningful once the DispatchID setter has
        /// also set mIsAxMessage.
        /// </summary>
        int mDispId;
        bool mIsAxMessage = false;

        bool mIsWSOperation = false;

        /// <summary>
        /// Chooses the .maxstack that Emit declares: 100 when set, 40 otherwise.
        /// </summary>
        bool mUseBigStack;



        public bool AutoCreated
        {
            get { return mAutoCreated; }
            set { mAutoCreated = value; }
        }
        /// <summary>
        /// The base class is kept as entry 0 of mBaseClasses. The getter returns "" while the list
        /// is empty. The setter appends when the list is empty and otherwise replaces only entry 0,
        /// leaving any later entries in place.
        /// </summary>
        public string BaseClass
        {
            get
            {
                if (mBaseClasses.Count == 0)
                {
                    return "";
                }
                return mBaseClasses[0];
            }
            set
            {
                if (mBaseClasses.Count == 0)
                {
                    mBaseClasses.Add(value);
                } else
                {
                    mBaseClasses[0] = value;
                }
            }
        }

        public string Description
        {
            get
            {
                return mDescription;
            }
            set
            {
                mDescription = value;
            }
        }
        public bool IsMessage
        {
            get
            {
                return mIsMessage;
            }
            set
            {
                mIsMessage = value;
            }
        }

        public bool IsWSOperation
        {
            get
            {
                return mIsWSOperation;
            }
            set
            {
                mIsWSOperation = value;
            }
        }


        public bool IsUserMessage
        {
            get
            {
                return mIsUserMessage;
            }
            set
            {
                mIsUserMessage = value;
            }
        }

        public string EventMethodName
        {
            get
            {
                return mEventMethodName;
            }
            set
            {
                mEventMethodName = value;
            }
        }

        public string EventName
        {
            get
            {
                return mEventName;
            }
            set
            {
                mEventName = value;
            }
        }

        public int MsgNumber { get { return mMsgNumber; } }
        /// <summary>
        /// Setting the dispatch id also marks the node as an ActiveX message. That skips
        /// message-number resolution, keeps the ordinary declaration path in Emit and adds "final"
        /// to it.
        /// </summary>
        public int DispatchID { get { return mDispId; } set { mDispId = value; mIsAxMessage = true; } }
        internal bool IsActiveXMessage { get { return mIsAxMessage; } }
        /// <summary>
        /// Looks only at direct children, so a static declared anywhere else is not seen here.
        /// </summary>
        internal bool HasStaticVars
        {
            get
            {
                foreach (ISALDOM dom in mChildren)
                {
                    if (dom is Variable && (dom as Variable).IsStatic)
                    {
                        return true;
                    }
                }
                return false;
            }
        }
        /// <summary>
        /// For a non-message function, emits the initialization code of each static Variable child
        /// in child order. Messages return at once without emitting anything.
        /// </summary>
        internal void EmitStaticVars()
        {
            if (mIsMessage) return; // messages don't spport static vars at all so we don't need to worry about it
            foreach (ISALDOM dom in mChildren)
            {
                if (dom is Variable && (dom as Variable).IsStatic)
                {
                    (dom as Variable).EmitInitialization();
                }
            }
        }

        /// <summary>
        /// Both constructors start the node as a void-returning symbol. AnalyzeMessage later
        /// switches a message's type to MessageReturn.
        /// </summary>
        public Function()
        {
            mType = Datatype.NoneVoid;
            mIsSymbol = true;
        }

        public Function(ISALDOM parent)
            : base(parent)
        {
            mType = Datatype.NoneVoid;
            mIsSymbol = true;
        }

        /// <summary>
        /// True for ordinary functions unless the compile target is GUIClass or GUIInterface. The
        /// same test drives the trailing SAL$WinCtx parameter in EmitDeclaration, the extra
        /// argument loaded in EmitWrapperMethod, the add_win_ctx symbol attribute and the flag in
        /// LoadArgInfo. Keeping these in step keeps declared and called signatures the same.
        /// </summary>
        private bool EmitWinCtxArg
        {
            get { return !mIsMessage && CompilationContext.CompileTarget != CompileTarget.GUIClass && CompilationContext.CompileTarget != CompileTarget.GUIInterface;}
        }

        /// <summary>
        /// ActiveX messages keep their fixed names and skip number resolution. Otherwise
        /// GetMessageNumber fills mMsgNumber: a name such as "0x4001" gives 16385, which is at
        /// least 0x4000 and takes the user-message path, while a name giving 0x0200 takes the
        /// window-message path. The return type becomes MessageReturn even when resolution fails.
        /// </summary>
        private void AnalyzeMessage()
        {
            ISymbol foundSymbol = null;


            if (!mIsAxMessage && GetMessageNumber(out foundSymbol)) // AX event method names are fixed
            {
                if (mMsgNumber >= 0x4000)
                {
                    AnalyzeUserMessage(foundSymbol);
                }
                else
                {
                    AnalyzeWindowsMessage(foundSymbol);
                }
            }

            mType = Datatype.MessageReturn;
        }

        /// <summary>
        /// Registers a user-defined message with its window, then derives the event name, the
        /// handler method name and the IL full name from the message name and the kind of parent.
        /// </summary>
        private void AnalyzeUserMessage(ISymbol foundSymbol)
        {
            mIsUserMessage = true;

            // Global (Application) parents are not registered. Any other parent is cast to
            // GUIBase, and each earlier user message with the same number reports
            // D_MessageAlreadyDefined. The new entry is still added to both UserMessages and
            // AllMessages afterwards.
            if (!(mParent is Application))
            {
                // are we already defined?
                foreach (UserMessageInfo message in (mParent as GUIBase).UserMessages)
                {
                    if (message.MsgNum == mMsgNumber)
                    {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.D_MessageAlreadyDefined, ErrorSeverity.Error, mhItem, mName);
                    }
                }

                // create a message object and put us into it
                List<MessageScopeSwitch> switchList = new List<MessageScopeSwitch>();
                UserMessageInfo info;
                info = new UserMessageInfo(foundSymbol, switchList, mMsgNumber);
                (mParent as GUIBase).UserMessages.Add(info);
                (mParent as GUIBase).AllMessages.Add(info);
            }
            // For user messages, the event name is the message's own name without any alias
            // lookup.
            mEventName = mName;

            // Classes use "On" plus the name; controls and columns put their own name in front
            // with "__". For a control "btnOk" and a message "PM_Go" this gives "btnOk__OnPM_Go".
            if ((mParent is Class) || (mParent is GUIClass))
            {
                mEventMethodName = "On" + mName;
            }
            else if ((mParent is Control) || (mParent is Column))
            {
                mEventMethodName = mParent.Name + "__" + "On" + mName;
            }
            else
            {
                mEventMethodName = "On" + mName;
            }

            // Controls and columns keep the parent's full name only up to the first "::", the
            // containing type, and then add "::" and the method name. For example, "Ns.Frm::btnOk"
            // becomes "Ns.Frm::btnOk__OnPM_Go". When "::" is missing or at index 0, the name that
            // SetFullName produced earlier is used as the prefix.
            if ((mParent is Control) || (mParent is Column))
            {
                int dotIndex = mParent.FullName.IndexOf("::");
                if(dotIndex > 0) {
                    mFullName = mParent.FullName.Substring(0, dotIndex);
                }
                mFullName = mFullName + "::" + mEventMethodName;
            }
            else
            {
                // Other parents get the parent full name, "::", and the IL-safe form of the parent
                // name joined to the method name.
                mFullName = mParent.FullName + "::" + Utils.GetILSafeValue(mParent.Name + mEventMethodName);
            }

        }
        /// <summary>
        /// Validates a window-message number against the parent window type and derives the alias,
        /// the method name and the full name. Numbers below 0x1000 count as the init range and
        /// report D_InvalidInitMsgNumber instead of D_InvalidMessageNumber when invalid.
        /// </summary>
        private void AnalyzeWindowsMessage(ISymbol foundSymbol)
        {
            bool validNum = false;
            bool validDataType = false;
            string eventNameAlias = "";
            ISymbol myValidationSymbol = null;
            string oldRef = "";
            ScopeSwitchList switchList = null;
            bool IsInit = false;

            IsInit = (mMsgNumber < 0x1000);

            string msgConstName = "";
            // ValidateMessage fills the validity flags, the event alias and the name of the
            // message constant through its ref parameters. The constant name is used further down
            // for duplicate detection.
            MessageConverter.ValidateMessage(mMsgNumber, mParentType, ref validNum, ref validDataType, ref eventNameAlias, ref msgConstName, this.mhItem);

            if (!validNum)
            {
                if (IsInit)
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.D_InvalidInitMsgNumber, ErrorSeverity.Error, mhItem, mName);
                } else
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.D_InvalidMessageNumber, ErrorSeverity.Error, mhItem, mName);
                }
                // After an invalid number, the alias falls back to the message's own name so that
                // the method and full names can still be formed.
                eventNameAlias = mName;
            }
            else if (!validDataType)
            {
                // A known message that does not fit this window type is only a warning, and the
                // names are still built from the alias.
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.D_MessageNotValidForThisWindow, ErrorSeverity.Warning, mhItem, mName, mParentType.ToString());
            }

            // GUIClass parents get "On" plus the alias. Every other parent gets its name, "__" and
            // the alias, e.g. "btnOk__Click".
            if (mParent is GUIClass)
            {
                mEventMethodName = "On" + eventNameAlias;
            }
            else
            {
                mEventMethodName = mParent.Name + "__" + eventNameAlias;
            }

            mEventName = eventNameAlias; // remember for Linking parent to message later

            if (mParent is Control || (mParent is Column))
            {
                // Embedded controls on a toolbar attach to the toolbar's parent. Other embedded
                // controls ask their embedded source whether it defines this message: if so, the
                // name extends the control's own full name with "__"; if not, it hangs off the
                // control's parent.
                if (mParent is Control && ((Control)mParent).IsEmbedded)
                { // special stuff to deal with embedded stuff
                    if (mParent.Parent is Toolbar)
                    {
                        mFullName = mParent.Parent.Parent.FullName + "::" + mParent.Name + "__" + eventNameAlias;
                    }
                    else
                    {
                        switchList = new ScopeSwitchList();
                        if ((((Control)mParent).EmbeddedSource as Control).FindItem(mName, ref oldRef, ref myValidationSymbol, switchList, true))
                        {
                            mFullName = mParent.FullName + "__" + eventNameAlias;
                        }
                        else
                        {
                            mFullName = mParent.Parent.FullName + "::" + mParent.Name + "__" + eventNameAlias;
                        }
                    }
                }
                else if ((mParent is Column))
                {
                    // Columns close the name with a quote. When the IL-safe column name already
                    // ends in a quote, the Replace drops that inner quote, so only one closing
                    // quote follows the alias.
                    mFullName = mParent.Parent.FullName + "::" + Utils.GetILSafeValue(mParent.Name) + "__" + eventNameAlias + "'";
                    mFullName = mFullName.Replace("'__", "__");
                }
                else
                {
                    // The last character of the control's full name, a closing quote if one is
                    // there, is cut off and the quote is put back after the alias. For example,
                    // "Ns.Frm::'btn'" becomes "Ns.Frm::'btn__Click'".
                    mFullName = mParent.FullName;
                    mFullName = mFullName.Substring(0, mFullName.Length - 1);
                    mFullName = mFullName + "__" + eventNameAlias + "'";
                }
            }
            else
            {
                // Non-control parents use the parent full name, "::", and the IL-safe form of
                // "<parent>__<alias>".
                mFullName = mParent.FullName + "::" + Utils.GetILSafeValue(mParent.Name + "__" + eventNameAlias);
            }

            if (!(mParent is Application))
            {
                // foundSymbol is looked up again, this time as the message constant named by
                // ValidateMessage, so that the registered info refers to that constant.
                CompilationContext.SymbolTable.FindItem(msgConstName, out foundSymbol);
                List<MessageScopeSwitch> switchList2 = new List<MessageScopeSwitch>();
                UserMessageInfo info = new UserMessageInfo(foundSymbol, switchList2, mMsgNumber);
                // This is done in two steps because we need the EventName to check for dups and we need the foundSymbol to save in the Constant property
                info.EventName = mEventName;
                // A message counts as a duplicate when it resolves to the same constant symbol
                // name or produces the same event name as an earlier message of this window. An
                // error is reported, but the message is still added.
                foreach (UserMessageInfo message in (mParent as GUIBase).AllMessages)
                {
                    if ((foundSymbol != null && message.Constant != null && message.Constant.SymbolName == foundSymbol.SymbolName) || (message.EventName == mEventName))
                    {
                        CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.D_MessageAlreadyDefined, ErrorSeverity.Error, mhItem, mName);
                    }
                }
                (mParent as GUIBase).AllMessages.Add(info);
            }
            
        }



        /// <summary>
        /// Writes the nested 'SAL$&lt;name&gt;$FunctionCtx' class, which derives from
        /// SalFunctionContext. Its constructor only passes the IVariableLookup on to the base
        /// constructor. Each non-static Variable child, parameters included, becomes a public field
        /// of its TrueInheritedClass type. The class name must match FunctionCtxClassName, and the
        /// field names must match the FullName values that the SeparateVars setter assigns.
        /// </summary>
        internal void EmitFunctionScopeClass()
        {
            EmitEngine EMEngine = CompilationContext.EmitEngine;


            EMEngine.Add("    .class auto ansi nested private beforefieldinit 'SAL$" + mName + "$FunctionCtx'");
            EMEngine.Add("        extends [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalFunctionContext");
            EMEngine.Add("    {");
            EMEngine.Add("        .method public hidebysig specialname rtspecialname instance void .ctor(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVariableLookup pCtx) cil managed");
            EMEngine.Add("        {");
            EMEngine.Add("            .maxstack 8");
            EMEngine.Add("            ldarg.0");
            EMEngine.Add("            ldarg.1");
            EMEngine.Add("            call instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.SalFunctionContext::.ctor(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVariableLookup)");
            EMEngine.Add("            ret");
            EMEngine.Add("        }");
            EMEngine.Add("");

            foreach (SALDOMBase child in mChildren)
            {
                Variable var = child as Variable;
                if (var != null)
                {
                    if (!var.IsStatic)
                    {
                        // emit field decl
                        string fieldType = var.TrueInheritedClass;
                        string cleanName = Utils.GetILSafeValue(var.Name);
                            EMEngine.Add("        .field public " + fieldType + " " + cleanName);
                            EMEngine.Add("");
                    }
                }
                
            }


            EMEngine.Add("    }");
            EMEngine.Add("");
        }


        /// <summary>
        /// Writes the body: with separate vars it first creates the context object, then it stores
        /// the default return value, copies parameters into context fields, initializes non-static
        /// locals and emits code blocks in child order. Static variables are skipped here and
        /// handled by the static-variable emitters.
        /// </summary>
        internal void EmitBody()
        {

            bool bGlobal = mParent is Application; // make sure the IL emit is right for Global function


            // STEP 1. STUFF SPECIFIC TO Emit Separate Vars

            if (mEmitSeparateVars)
            {
                // Each branch leaves the context object's IVariableLookup on the stack. Global
                // functions in a Library or WebService target pass null.
                if (bGlobal && (CompilationContext.CompileTarget == CompileTarget.Library || CompilationContext.CompileTarget == CompileTarget.WebService))
                {
                    // A library or web service has no windows, so no parent context either.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, this.mhItem);
                }
                else if (bGlobal)
                {
                    // Other global functions look up the parent context from their SAL$WinCtx
                    // argument. GUIClass and GUIInterface targets have no such argument, matching
                    // EmitWinCtxArg, so they pass null to GetParentContext.
                    if (CompilationContext.CompileTarget != CompileTarget.GUIClass && CompilationContext.CompileTarget != CompileTarget.GUIInterface) { 
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, "SAL$WinCtx", this.mhItem);
                    }
                    else
                    {
                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, this.mhItem);
                    }
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalParentWindow " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalWindows::GetParentContext(class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalWindow)", this.mhItem);
                }
                else
                {
                    // Instance functions pass "this" as the lookup.
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
                }

                // The new context is stored in local 0. EmitVariableDeclarations declares the
                // context local before any other local, so its slot lines up with the ldloc.0 and
                // stloc.0 used here and below.
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void " + this.FunctionCtxClassName + "::.ctor(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.IVariableLookup)", this.mhItem);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc_0, this.mhItem);
            }

            // STEP 2 = EMIT ALL OF THE CHILD INITIALIZATION ETC. HERE
            EmitLoadDefaultReturn();

            for (int childIndex = 0; childIndex < mChildren.Count; childIndex++)
            {

                Variable var = mChildren[childIndex] as Variable;
                if (var != null)
                {

                    if (!var.IsStatic) {
                        if (var.IsParameter) // EMIT SET VARIABLE TO PARAM
                        {
                            // Without separate vars, parameters need no code here, because
                            // FindItem resolves them straight to argument indexes.
                            if (mEmitSeparateVars)
                            {
                                // Instance methods use argument 0 for "this", so positions shift
                                // up by one. For example, an instance function's second parameter
                                // (Position 1) is read with ldarg 2, while a global function's is
                                // read with ldarg 1.
                                int pos = var.Position;
                                if (!bGlobal)
                                {
                                    pos++;
                                }
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldloc_0, mhItem);
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, pos.ToString(), mhItem);
                                // A by-ref argument is dereferenced before it is stored in the
                                // field: ldind.ref for reference types, otherwise ldobj with the
                                // type token after the first space of TrueInheritedClass, e.g.
                                // "valuetype X" gives "X". Emit copies such values back out after
                                // the body.
                                if (var.IsByRef)
                                {
                                    if (var.DataType.IsReferenceType)
                                    {
                                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldind_Ref, mhItem);
                                    }
                                    else
                                    {
                                        CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldobj, var.TrueInheritedClass.Substring(var.TrueInheritedClass.IndexOf(' ') + 1), mhItem);
                                    }
                                }
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stfld, var.TrueInheritedClass + " " + var.FullName, mhItem);
                            }
                        }
                        else
                        {
                            // Non-parameter, non-static variables emit their own initialization
                            // code.
                            var.EmitInitialization();
                        }
                    } // if !IsStatic
                }
                else if (mChildren[childIndex] is CodeBlock) mChildren[childIndex].Emit();
            }
        }

        /// <summary>
        /// An interface member is an abstract declaration with an empty body. EmitDeclaration adds
        /// "abstract" and, for ActiveX messages, "preservesig".
        /// </summary>
        internal void EmitInterfaceSignature()
        {
            EmitDeclaration(null, true);
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.Add("  } // end of method " + mFullName);

        }
        /// <summary>
        /// Window messages that are not ActiveX messages get the message-shaped wrapper. Everything
        /// else gets the argument-forwarding wrapper. Both call the target virtually and have no
        /// name prefix.
        /// </summary>
        internal void EmitAsDelegationMethod(System.Collections.Generic.IList<string> scopeSwitches)
        {
            if (mIsMessage && !mIsAxMessage)
            {
                EmitWrapperMessage(null, scopeSwitches, true);
                return;
            }
            EmitWrapperMethod(null, scopeSwitches, true);
        }

        /// <summary>
        /// Writes a method with the same signature, which loads "this", walks the scope-switch
        /// fields to the target object, forwards each parameter and the window context, and calls
        /// mFullName. Emit uses it with a class prefix and a non-virtual call;
        /// EmitAsDelegationMethod uses it without a prefix and with callvirt.
        /// </summary>
        private void EmitWrapperMethod(string methodPrefix, System.Collections.Generic.IList<string> scopeSwitches, bool useVirtualCall)
        {
            int localCount = 0;
            string args = "";
            int localStackMax = 0;


            EmitDeclaration(methodPrefix, false);
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.Add("    .maxstack  40");
            CompilationContext.EmitEngine.BeginMethod(mType);

            // Each scope switch is a field reference loaded from the object on the stack, so the
            // chain moves step by step from "this" to the object that really holds the method.
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
            if (scopeSwitches != null)
            {
                foreach (string s in scopeSwitches)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + s, this.mhItem);
                }
            }

            int x;
            foreach (ISALDOM dom in mChildren)
            {
                if ((dom is Variable) && ((dom as Variable).IsParameter))
                {
                    // x is the IL argument index. localCount keeps the highest one so the window
                    // context can be loaded from the next slot. For example, parameters at
                    // positions 0 and 1 are loaded with ldarg 1 and ldarg 2, and the window
                    // context with ldarg 3.
                    x = (dom as Variable).Position + 1;
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, x.ToString(), this.mhItem);
                    args = args + ",";
                    
                    // Object, ComProxy and object-array parameters need their concrete class name
                    // in the call signature. Other types use the datatype's IL string.
                    if ((dom.Type == Datatype.Object) || (dom.Type == Datatype.ComProxy)
                        || ((dom.Type.IsArray) && (dom.Type.ElementType == Datatype.Object)))
                    {
                        args += dom.TrueInheritedClass;
                    } else
                    {
                        args += dom.Type.ToILString("");
                    }
                    if ((dom as Variable).IsByRef)
                    {
                        args = args + "&";
                    }
                    if (x > localCount)
                        localCount = x;
                }
            }

            if (EmitWinCtxArg)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg, (localCount + 1).ToString(), this.mhItem);
                args = args + "," + Datatype.AnyWindow.ToILString("");
            }

            // Every type was added with a leading comma, so the first character is dropped:
            // ",int32,string" becomes "int32,string".
            if (args.Length > 0)
            {
                args = args.Substring(1);
            }

            OpCode code = useVirtualCall ? OpCodes.Callvirt : OpCodes.Call;
            // Object and MessageReturn returns use the resolved class name. Other types use the
            // datatype's IL string.
            string ReturnType = mType == Datatype.Object || mType == Datatype.MessageReturn ? this.mTrueInheritedClass : mType.ToILString("");
            CompilationContext.EmitEngine.AddCodeLine(code, "instance " + ReturnType + " " 
                + mFullName + "(" + args +")", 
                this.mhItem);



            CompilationContext.EmitEngine.AddCodeBranch(OpCodes.Br, -1, this.mhItem);
            CompilationContext.EmitEngine.EndMethod(ref localStackMax);
            CompilationContext.EmitEngine.Add("  } // end of delegation method " + mName);
        }


        /// <summary>
        /// Writes a wrapper with the message signature, which walks the scope switches from "this"
        /// and passes its WindowsMsgEventArgs (argument 1) on to the real handler method.
        /// </summary>
        private void EmitWrapperMessage(string methodPrefix, System.Collections.Generic.IList<string> scopeSwitches, bool useVirtualCall)
        {
            int localStackMax = 0;
            EmitMsgDeclaration(methodPrefix);
            CompilationContext.EmitEngine.Add("  {");
            CompilationContext.EmitEngine.Add("    .maxstack  40");
            CompilationContext.EmitEngine.BeginMethod(mType);
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
            if (scopeSwitches != null)
            {
                foreach (string s in scopeSwitches)
                {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldfld, "class " + s, this.mhItem);
                }
            }
            CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, this.mhItem);
            string wrapperClass;
            // With mEmbeddedWraper set, the target type is the parent's full name only up to the
            // first "::", or the whole name when "::" is missing or at index 0.
            if (mEmbeddedWraper)
            {
                int dotIndex = ((SALDOMBase)mParent).FullName.IndexOf("::");
                if (dotIndex > 0)
                {
                    wrapperClass = ((SALDOMBase)mParent).FullName.Substring(0, dotIndex);
                }
                else
                {
                    wrapperClass = ((SALDOMBase)mParent).FullName;
                }
                wrapperClass = wrapperClass + "::" + mEventMethodName;
            } else
            {
                wrapperClass = ((SALDOMBase)mParent).FullName + "::" + mEventMethodName;
            }
            if (useVirtualCall)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + wrapperClass + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", this.mhItem);
            }
            else
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "instance void " + wrapperClass + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", this.mhItem);
            }
            CompilationContext.EmitEngine.EndMethod(ref localStackMax);
            CompilationContext.EmitEngine.Add("  } // end of delegation method " + mName);

        }

        /// <summary>
        /// Builds the .method header. Parameters are collected only until the first child that is
        /// not a parameter Variable, so parameters must be the leading children. The window-context
        /// parameter, when present, is added last.
        /// </summary>
        internal void EmitDeclaration(string methodPrefix, bool asInterface)
        {
            // The array is sized to the child count plus one, so a function whose children are
            // all parameters still has room for the WinCtx argument.
            string[] args = new string[mChildren.Count + 1];
            int x;
            int argCount = 0;
            System.Text.StringBuilder declaration = new System.Text.StringBuilder(64);

            foreach (ISALDOM dom in mChildren)
            {
                if ((!(dom is Variable)) || !(dom as Variable).IsParameter)
                {
                    break;
                }
                
                args[argCount] = (dom as Variable).GetIL();
                argCount++;
            }

            if (EmitWinCtxArg)
            {
                args[argCount] = "class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.ISalWindow SAL$WinCtx";
                argCount++;
            }

            if (!asInterface)
            {
                declaration.Append("  .method public hidebysig ");
            } else
            {
                declaration.Append("  .method public hidebysig ");
            }

            // Non-global functions are virtual. "newslot" is left out only when structure analysis
            // found a base function with the same name, so the method overrides that function.
            if (!(mParent is Application))
            {
                // Leaving out "newslot" makes the CLR override the matching base virtual.
                // mOverridesBase comes from Analyze(Structure), so Analyze must run before Emit.
                if (!mOverridesBase) declaration.Append("newslot ");
                declaration.Append("virtual ");
            }
            // Interface declarations are abstract. ActiveX message implementations are marked
            // "final".
            if (asInterface)
            {
                declaration.Append("abstract ");
            } else if (mIsAxMessage)
            {
                declaration.Append("final ");
            }
            // Global functions are static. All others are instance methods, which is why parameter
            // indexes elsewhere shift by one for them.
            if (this.mParent is Application)
            {
                declaration.Append("static ");
            }
            else
            {
                declaration.Append("instance ");
            }
            // Object returns use the first class symbol's full name, MessageReturn is emitted as
            // void, and object arrays wrap the class into the array IL string.
            if (mType == Datatype.Object)
            {
                declaration.Append("class ").Append(mClasses[0].FullName).Append(" ");
            } else if (mType == Datatype.MessageReturn)
            {
                declaration.Append("void ");
            } else if (mType.IsArray && mType.ElementType == Datatype.Object )
            {
                declaration.Append(mType.ToILString("class " + mClasses[0].FullName)).Append(" ");
            } else
            {
                declaration.Append(this.mType.ToILString("")).Append(" ");
            }

            // A prefix goes inside the quoted name. For example, prefix "Frm$" and name "Calc"
            // give 'Frm$Calc'.
            if (!string.IsNullOrEmpty(methodPrefix))
            {
                declaration.Append("\'" + methodPrefix);
                declaration.Append(mName + "\'");
            }
            else
            {
                declaration.Append("\'" + mName + "\'");
            }

            // The first argument stays on the header line. Each further argument gets its own
            // padded line, and the last one closes with ") cil managed". For example, three
            // arguments give the header ending in "(a0," and then the lines "a1," and "a2) cil
            // managed". A "preservesig" suffix is added only for ActiveX interface declarations.
            if (argCount > 0)
            {
                if (argCount == 1)
                {
                    declaration.Append("(").Append(args[0]).Append(") cil managed");
                    if (asInterface && mIsAxMessage)
                    {
                        declaration.Append(" preservesig");
                    }
                }
                else
                {
                    declaration.Append("(").Append(args[0]).Append(",");
                }
            } else
            {
                declaration.Append("() cil managed");
                if (asInterface && mIsAxMessage)
                {
                    declaration.Append(" preservesig");
                }
            }
            CompilationContext.EmitEngine.Add(declaration.ToString());
            for (x = 1; x < argCount; x++)
            {
                if (x < argCount - 1)
                {
                    CompilationContext.EmitEngine.Add("                                                            " + args[x] + ",");
                }
                else
                {
                    string msg = "                                                            " + args[x] + ") cil managed";
                    if (asInterface && mIsAxMessage)
                    {
                        msg += " preservesig";
                    }
                    CompilationContext.EmitEngine.Add(msg);
                }
            }
        }




        /// <summary>
        /// Hooks this message method to an event of a column field. Anything other than a Column
        /// returns without emitting. Embedded columns use the embedded source's class as the field
        /// type.
        /// </summary>
        public void EmitEmbeddedColumnEventSetup(ISALDOM IColumnInstance)
        {
            EmitEngine EMEngine = CompilationContext.EmitEngine;

            Datatype typ = Datatype.Column;
            string ColumnName = typ.ToILString("");
            string SourceType;
            if ((!(IColumnInstance is Column)))
            {
                return;
            }

            
            if ((IColumnInstance as Column).IsEmbedded)
            {
                SourceType = (IColumnInstance as Column).EmbeddedSource.TrueInheritedClass;
            } else
            { 
                SourceType = IColumnInstance.TrueInheritedClass;
            }
            
            // Drops as many leading characters of SourceType as come before the first space of the
            // Column IL type name, which leaves the bare type name used for the add_ call.
            string StrippedColumnName = SourceType.Substring(ColumnName.IndexOf(' ') + 1);


            // Stack order: the column field, then "this", duplicated because ldvirtftn consumes
            // it. newobj builds the delegate from the object and the function pointer, and
            // callvirt add_<event> consumes the column and the delegate.
            EMEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
            EMEngine.AddCodeLine(OpCodes.Ldfld, SourceType + " " + IColumnInstance.FullName, this.mhItem);
            EMEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
            EMEngine.AddCodeLine(OpCodes.Dup);
            EMEngine.AddCodeLine(OpCodes.Ldvirtftn, "instance void " + this.mFullName + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", this.mhItem);
            EMEngine.AddCodeLine(OpCodes.Newobj, "instance void " + ColumnName + "/" + this.mEventName + "EventHandler::.ctor(object, native int)", this.mhItem);
            EMEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + StrippedColumnName + "::add_" + this.mEventName + "(" + typ.ToILString("") + "/" + mEventName + "EventHandler)", this.mhItem);

        }

        /// <summary>
        /// Emits IL that subscribes this message method to its parent's event. It loads the target
        /// window, builds a delegate of the matching EventHandler type and calls
        /// add_&lt;EventName&gt;. The delegate and add_ types depend on what kind of window the
        /// parent is.
        /// </summary>
        public void EmitEventSetup(bool bXAMLEvent)
        {
            EmitEngine EMEngine = CompilationContext.EmitEngine;
            Datatype typ;
            string parentName = "";
            string strippedParent = "";

            if (mParent is FormBase)
            {
                if (mParent is TopLevelGrid)
                {
                    typ = Datatype.ParentGrid;
                }
                else if ((mParent is MDI))
                {
                    typ = Datatype.MDI;
                }
                else
                {
                    typ = Datatype.Form;
                }
            }
            else if (mParent is Column)
            {
                typ = Datatype.Column;
            }
            else
            {
                typ = mParent.Type;
                // For a non-XAML embedded control, nothing is emitted when the embedded source
                // already reports an event link for this message.
                if (!bXAMLEvent)
                {
                    if (((Control)mParent).IsEmbedded && (((Control)mParent).EmbeddedSource as Control).MessageHasEventLink(mName))
                    {
                        return;

                    }
                }
                // Text-box descendants and multiline fields share the TextBox delegate type.
                if (typ.IsDescendantOf(Datatype.TextBox) || (typ == Datatype.Multiline))
                {
                    typ = Datatype.TextBox;
                }
            } // set datatype of parent
            parentName = mParent.TrueInheritedClass;

            // Tree controls use the TreeView delegate type, except for Clicked, Validate and
            // events starting with "Item" or "Drag".
            if ((typ == Datatype.TreeControl) && (this.mEventName != "Clicked") && (!this.mEventName.StartsWith("Item"))
                && (!mEventName.StartsWith("Drag")) && (this.mEventName != "Validate"))
            {
                typ = Datatype.TreeView;
            }
            string ILTyp = typ.ToILString("");
            // strippedParent drops the same number of leading characters as come before the first
            // space in the delegate type's IL string, leaving a bare type name for the add_
            // reference.
            strippedParent = parentName.Substring(ILTyp.IndexOf(' ') + 1);


            // begin setup
            // 1. Load form class
            if ((mParent is Form) || (mParent is MDI) || (mParent is TopLevelGrid))
            {
                EMEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
            }
            else if (mParent is Column)
            {
                EMEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
                EMEngine.AddCodeLine(OpCodes.Ldfld, parentName + " " + this.mParent.FullName, this.mhItem);
            }
            else
            {
                EMEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
                EMEngine.AddCodeLine(OpCodes.Ldfld, parentName + " " + this.mParent.FullName, this.mhItem);
            }

            // 2. Load function pointer
            EMEngine.AddCodeLine(OpCodes.Ldarg_0, this.mhItem);
            // Form-level parents bind the method directly with ldftn. The others use dup and
            // ldvirtftn, because ldvirtftn consumes an object reference.
            if ((mParent is Form) || (mParent is MDI) || (mParent is TopLevelGrid))
            {
                EMEngine.AddCodeLine(OpCodes.Ldftn, "instance void " + mFullName + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", this.mhItem);
            }
            else
            {
                EMEngine.AddCodeLine(OpCodes.Dup);
                EMEngine.AddCodeLine(OpCodes.Ldvirtftn, "instance void " + mFullName + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs)", this.mhItem);
            }
            // 3. Create delegate object

            EMEngine.AddCodeLine(OpCodes.Newobj, "instance void " + ILTyp + "/" + mEventName + "EventHandler::.ctor(object, native int)", this.mhItem);
           
            
            // 5. call add_event on calss
            if (mParent is Form)
            {
                EMEngine.AddCodeLine(OpCodes.Call, "instance void " + strippedParent + "::add_" + mEventName + "(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalForm/" + mEventName + "EventHandler)", this.mhItem);
            } else if (mParent is MDI)
            {
                EMEngine.AddCodeLine(OpCodes.Call, "instance void " + strippedParent + "::add_" + mEventName + "(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalMDI/" + mEventName + "EventHandler)", this.mhItem);
            }
            else if (mParent is TopLevelGrid)
            {
                EMEngine.AddCodeLine(OpCodes.Call, "instance void " + strippedParent + "::add_" + mEventName + "(class " + Application.WindowsAssembly + "Elmerio.TD.Runtime.Windows.SalTopLevelGrid/" + mEventName + "EventHandler)", this.mhItem);
            } else
            {
                EMEngine.AddCodeLine(OpCodes.Callvirt, "instance void " + strippedParent + "::add_" + mEventName + "(" + typ.ToILString("") + "/" + mEventName + "EventHandler)", this.mhItem);
            }
            
        }
        

        /// <summary>
        /// Emits the declaration of each static Variable child. EmitStaticVarInitialization emits
        /// their initialization code separately.
        /// </summary>
        internal void EmitStaticVariables()
        {
            foreach (ISALDOM dom in mChildren)
            {
                if ((dom is Variable) && ((dom as Variable).IsStatic))
                {
                    dom.Emit();
                }
            }
        }


        /// <summary>
        /// Unlike EmitStaticVars, this also runs for messages.
        /// </summary>
        internal void EmitStaticVarInitialization()
        {
            foreach (ISALDOM dom in mChildren)
            {
                if ((dom is Variable) && ((dom as Variable).IsStatic))
                {
                    (dom as Variable).EmitInitialization();
                }
            }
        }

        /// <summary>
        /// Three header forms are possible, each with one WindowsMsgEventArgs parameter: GUIClass
        /// parents and window messages use the IL-safe name, with hidebysig added for window
        /// messages, while user messages use the raw name in quotes.
        /// </summary>
        internal void EmitMsgDeclaration(string sPrefix)
        {
            string def = "";

            if (!string.IsNullOrEmpty(sPrefix))
            {
                def = sPrefix;
            }
            def = def + mEventMethodName;
            if (mParent is GUIClass)
            {
                CompilationContext.EmitEngine.Add("  .method family public virtual ");
                CompilationContext.EmitEngine.Add("        instance void  " + Utils.GetILSafeValue(def) + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs SAL$WindowsMsgArgs) cil managed");
            }
            else if (mIsUserMessage)
            {
                CompilationContext.EmitEngine.Add("  .method family public virtual instance void ");
                CompilationContext.EmitEngine.Add("   \'" + def + "\'(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs SAL$WindowsMsgArgs) cil managed");

            }
            else
            {
                CompilationContext.EmitEngine.Add("  .method family hidebysig virtual ");
                CompilationContext.EmitEngine.Add("        instance void  " + Utils.GetILSafeValue(def) + "(class [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs SAL$WindowsMsgArgs) cil managed");
            }
        }



        /// <summary>
        /// With separate vars, a single local of the nested context class type stands for all
        /// variables. Otherwise each non-parameter, non-static Variable becomes its own local. The
        /// return local is declared last in both cases.
        /// </summary>
        private void EmitVariableDeclarations()
        {
            if (mEmitSeparateVars)
            {
                // emit our context class var
                CompilationContext.EmitEngine.AddLocalVar(Datatype.Object, "SAL$FunctionBindCtx", "class " + mParent.FullName + "/\'" + "SAL$" + mName + "$FunctionCtx\'");
            }
            else
            {
                foreach (SALDOMBase child in mChildren)
                {
                    if ((child is Variable && ((child as Variable).IsParameter == false)) && (!(child as Variable).IsStatic))
                    {
                        CompilationContext.EmitEngine.AddLocalVar(child.Type, child.Name, child.TrueInheritedClass);
                    }
                }
            }

            EmitRetunVarDeclaration();
        }

        /// <summary>
        /// No return local is declared for void or MessageReturn. Object-like types are declared
        /// with their class name, and the rest by datatype.
        /// </summary>
        private void EmitRetunVarDeclaration()
        {
            string retvar = "function$Return";
            if ((mType.ElementType == Datatype.Object) || (mType == Datatype.ObjectNative) || (mType == Datatype.ComProxy))
            {
                CompilationContext.EmitEngine.AddLocalVarNamed(mType, retvar, TrueInheritedClass);
            }
            else if (mType.ElementType == Datatype.NoneVoid)
            {
            }
            else if (mType.ElementType == Datatype.MessageReturn)
            {
            }
            else
            {
                CompilationContext.EmitEngine.AddLocalVarNamed(mType, retvar);
            }
        }

        /// <summary>
        /// Pushes a type-specific default and stores it into function$Return. Decimals become
        /// SalDecimal 0, strings "", booleans and file handles 0, dates SalDate.Null, and window,
        /// object and connection-like types null. Other types, void and MessageReturn store
        /// nothing. The 0 passed as the item handle means these lines belong to no source item.
        /// </summary>
        public void EmitLoadDefaultReturn()
        {
            bool NeedInit = true;
            if (mType.ElementType == Datatype.Decimal)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, 0);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Newobj, "instance void [mscorlib]System.Decimal::.ctor(int32)", 0);
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Call, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal " +
                 "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDecimal::op_Implicit(valuetype [mscorlib]System.Decimal)", 0);
            } else if (mType.ElementType == Datatype.String)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldstr, "\"\"", 0);
            } else if (mType.ElementType == Datatype.Boolean)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, 0);
            } else if (mType.ElementType == Datatype.Date)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldsfld, "valuetype [Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate " +
                "[Elmerio.TD.Runtime.NumberDate]Elmerio.TD.Runtime.SalSystem.SalDate::Null", 0);

            }
            else if (mType.ElementType == Datatype.FileHandle)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_0, 0);
            }
            else if (mType.ElementType == Datatype.AnyWindow || mType.ElementType == Datatype.DataObject
                || mType.ElementType == Datatype.Connection || mType.ElementType == Datatype.Object || mType.ElementType == Datatype.ContextMenu) {
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldnull, 0);
            }
            else if ((mType.ElementType == Datatype.NoneVoid) || (mType.ElementType == Datatype.MessageReturn))
            {
                NeedInit = false;
            } else
            {
                NeedInit = false;
            }

            if (NeedInit)
            {
                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Stloc, "function$Return", 0);
            }
        }


        /// <summary>
        /// Only the text before any "!" counts, trimmed. For example, "[*] ! list" becomes "[*]",
        /// which marks the return type as an array. Empty or other text leaves the type unchanged.
        /// </summary>
        public void SetWSReturnInfo(string extraText)
        {
            if (extraText != "")
            {
                if (extraText.Contains("!"))
                {
                    extraText = extraText.Substring(0, extraText.IndexOf("!")).Trim();
                }
                if (extraText == "[*]")
                {
                    Datatype dt = mType;
                    dt.IsArray = true;
                    mType = dt;
                }
            }
        }

        /// <summary>
        /// Maps the parent node to the window datatype used when validating messages. Forms are
        /// split into grid, MDI and plain form. Controls and GUI classes keep their own type,
        /// columns become Column, classes become Object, and anything else becomes NoneVoid.
        /// </summary>
        private void SetParentType()
        {
            // set parent type

            if (mParent is FormBase) {
                if (mParent is TopLevelGrid)
                {
                    mParentType = Datatype.ParentGrid;
                }
                else
                if (mParent is MDI)
                {
                    mParentType = Datatype.MDI;
                }
                else
                {
                    mParentType = Datatype.Form;
                }
            }
            else if (mParent is Control
                || mParent is GUIClass)
            {
                mParentType = mParent.Type;
            }
            else if (mParent is Column)
            {
                mParentType = Datatype.Column;
            }
            else if (mParent is Class)
            { // not parent, but it will be global or object so it doesn't matter
                mParentType = Datatype.Object;
            }
            else
            {
                mParentType = Datatype.NoneVoid;
            }
        }


        /// <summary>
        /// Determine the correct message number from a message symbol or number
        /// </summary>
        /// <param name="foundSymbol"></param>
        /// <returns></returns>
        private bool GetMessageNumber(out ISymbol foundSymbol)
        {
            int n;

            foundSymbol = null;

            // NOTE - On Windows Mobile, most of the windows messages are valid hex numbers.
            // We must check the hex numbers first to ensure that we do the correct thing.
            if (mName.StartsWith("0x", StringComparison.OrdinalIgnoreCase))
            {
                if (int.TryParse(mName.Substring(2), NumberStyles.HexNumber, new CultureInfo("en-US"), out n))
                {
                    mMsgNumber = n;
                    return true;
                }
                else
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.D_InvalidSymbolForMessageNumber, ErrorSeverity.Warning, mhItem, "");
                    return false;
                }
            }
            else if (System.Char.IsDigit(mName[0]))
            {
                if (int.TryParse(mName, NumberStyles.None, new CultureInfo("en-US"), out n))
                {
                    mMsgNumber = n;
                    return true;
                }
                else
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.D_InvalidSymbolForMessageNumber, ErrorSeverity.Warning, mhItem, "");
                    return false;
                }

            }
            else if (CompilationContext.SymbolTable.FindItem(mName, out foundSymbol))
            {
                if (foundSymbol.SymbolType == SymbolType.Constant)
                {
                    mMsgNumber = int.Parse(foundSymbol.GetResolvedValue());
                    return true;
                }
                else
                {
                    CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.D_InvalidSymbolForMessageNumber, ErrorSeverity.Warning, mhItem, "");
                    return false;
                }
            }
            else
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Analyze, ErrorCode.D_InvalidMessageNumber, ErrorSeverity.Error, mhItem, mName);
                return false;
            }

        }
        /// <summary>
        /// For example, parent "Ns.Frm" and function "Calc" give "Ns.Frm/'SAL$Calc$FunctionCtx'",
        /// the nested type that EmitFunctionScopeClass declares.
        /// </summary>
        public string FunctionCtxClassName
        {
            get { return mParent.FullName + "/\'" + "SAL$" + Name + "$FunctionCtx\'"; }
        }
        /// <summary>
        /// Global functions go on the generated global class, and MDI windows are addressed as
        /// Namespace.Name. Classes, GUI classes, forms and grids use the parent full name. Child
        /// grids use their control's base class, and ActiveX controls use their container. For
        /// other parents mFullName is left as it was, and message analysis later replaces the full
        /// name of messages.
        /// </summary>
        protected override void SetFullName()
        {
            string cleanName = Utils.GetILSafeValue(mName);
            if (mParent is Application)
            {
                mFullName = Application.Namespace + "." + CompilationContext.SalGlobalClass + "::" + cleanName;
            } else if (mParent is MDI)
            {
                mFullName = Application.Namespace + "." + mParent.Name + "::" + cleanName;
            }
            else if ((mParent is Class) || (mParent is GUIClass) || (mParent is Form) || (mParent is MDI) || (mParent is TopLevelGrid))
            {
                mFullName = mParent.FullName + "::" + cleanName;
            }
            else if (mParent.Type == Datatype.ChildGrid)
            {
                mFullName = Application.Namespace + "." + ((Control)mParent).BaseClass + "::" + cleanName;
            }
            else if (mParent.Type == Datatype.ActiveX)
            {
                mFullName = mParent.Parent.FullName + "::" + cleanName;
            }
        }


        /// <summary>
        /// Writes the name and then each child in order between &lt;Function&gt; tags. The name is
        /// written as is.
        /// </summary>
        internal override void Save(StreamWriter saveFile)
        {
            saveFile.WriteLine("<Function>");
            saveFile.WriteLine("<name>" + mName + "</name>");
            
            foreach (SALDOMBase child in mChildren)
            {
                child.Save(saveFile);
            }
            saveFile.WriteLine("</Function>");
        }
        /// <summary>
        /// Only variables and code blocks are accepted as children.
        /// </summary>
        protected override bool IsValidChild(ISALDOM newChild)
        {

            if ((newChild is Variable) || (newChild is CodeBlock))
            {
                return true;
            } 

            return false;
        }
        public override string ToString()
        {
            if (mIsMessage)
            {
                return "Message DOM object: " + mName;
            }
            return "Function DOM object: " + mName;
        }
        /// <summary>
        /// Messages are marked used, so the Usage pass never skips their children; ordinary
        /// functions start unused. Every child is reset as well.
        /// </summary>
        public override void ClearUsage()
        {
            if (mIsMessage)
            {
                mIsUsed = true;
            } else
            {
                mIsUsed = false;
            }
            foreach (ISALDOM child in this.mChildren)
            {
                child.ClearUsage();
            }
        }

        /// <summary>
        /// Messages load no symbols of their own.
        /// </summary>
        public override void LoadSymbols()
        {
            if (!mIsMessage)
                base.LoadSymbols();
        }
        

        /// <summary>
        /// The Structure pass sorts the children, fixes the parent type and then either analyzes
        /// the message or checks for a base-class override and upgrades access. The Usage pass
        /// marks a hidden message constant as used and returns early for unused functions. Every
        /// other case goes on to analyze the children with the same scope.
        /// </summary>
        public override void Analyze(AnalyzeScope scope)
        {

            ISymbol sym;

            // STEP 1. If this is the first time analyzing. Order children and determine the classes for node.
            if (scope == AnalyzeScope.Structure)
            {
                mChildren.Validate();
                SetParentType();


                if (mIsMessage) // if this is a message, most of the work has already been done
                {
                    AnalyzeMessage();
                }
                else
                {

                    // Each class symbol of the parent is searched for the name. Only a match that
                    // is a Function sets the override flag, and the search stops at the first one.
                    if (!(mParent is Application)) if ((mParent as SALDOMBase).BaseClasses.Count > 0)
                    {
                        ISymbol myValidationSymbol = null;
                        string oldRef = null;
                        ScopeSwitchList longClassScopeList = new ScopeSwitchList();
                        foreach (ISymbol classsym in (mParent as SALDOMBase).Classes)
                        {
                            if (classsym.FindItem(mName, ref oldRef, ref myValidationSymbol, longClassScopeList, true))
                            {
                                if (myValidationSymbol.SymbolType == SymbolType.Function)
                                { // only functions are overriddable - variables can only be hidden
                                    mOverridesBase = true;
                                    break;
                                }
                            }
                        }
                    }
                    // An internal function on a form whose export access is public is raised to
                    // public access.
                    if ((mAccessLevel == AccessLevel.InternalAccess) && 
                        (mParent.ExportAccessLevel == AccessLevel.PublicAccess) &&
                        (mParent is FormBase))
                    { // if this form has public internal idependants and this variable is internal upgrade it to public
                        mAccessLevel = AccessLevel.PublicAccess;
                    }
                }

                
            }
            else if (scope == AnalyzeScope.Usage)
            {
                if (mIsMessage)
                {
                    // User messages and numbers below 4096 (0x1000) look up a global symbol with
                    // the message name and mark it used if it is a Constant.
                    if (mIsUserMessage || mMsgNumber < 4096)
                    {
                        if (CompilationContext.SymbolTable.FindGlobalItem(mName, out sym))
                        {
                            if (sym is Constant)
                            { // could happened if message constant is hidden.
                                sym.MarkUsed();
                            }
                        }
                    }
                }
                if (!mIsUsed)
                {
                    return;
                }
            }

            // STEP 2. Analyze all children
            for (int x = 0; x < mChildren.Count; x++)
            {
                mChildren[x].Analyze(scope);
            }
        }



        /// <summary>
        /// Writes the complete method: the header, the locals or message prologue, the body, the
        /// copy-back of by-ref parameters, the closing brace and, if requested, the class-qualified
        /// wrapper. The same steps serve messages, with a WindowsMsgEventArgs header, and
        /// functions, with a full signature and a return variable.
        /// </summary>
        public override void Emit()
        {
            int localStackMax = 0;

            // STEP 0. Blank Line
            try
            {
                CompilationContext.EmitEngine.Add("");
                // Non-ActiveX message handlers set Processed to true on their event args before
                // the body runs.
                if (mIsMessage && !mIsAxMessage)
                {
                    EmitMsgDeclaration("");
                    CompilationContext.EmitEngine.Add("  {");
                    if (!mUseBigStack)
                    {
                        CompilationContext.EmitEngine.Add("    .maxstack  40");
                    } else
                    {
                        CompilationContext.EmitEngine.Add("    .maxstack  100");
                    }
                    
                    CompilationContext.EmitEngine.BeginMethod(mType, mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldarg_1, this.mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Ldc_I4_1, this.mhItem);
                    CompilationContext.EmitEngine.AddCodeLine(OpCodes.Callvirt, "instance void [Elmerio.TD.Runtime.System]Elmerio.TD.Runtime.SalSystem.WindowsMsgEventArgs::set_Processed(bool)", this.mhItem);
                }
                else
                {
                    EmitDeclaration(null, false);
                    CompilationContext.EmitEngine.Add("  {");
                    // Web-service operations get a WebMethod attribute. Classes flagged UseJSON
                    // also get a ScriptMethod attribute, whose constructor blob is written as is.
                    if (mIsWSOperation)
                    {
                        CompilationContext.EmitEngine.Add("  .custom instance void [System.Web.Services]System.Web.Services.WebMethodAttribute::.ctor() = ( 01 00 00 00 )");
                        if (mParent is Class)
                        {
                            if ((mParent as Class).UseJSON)
                            {
                                CompilationContext.EmitEngine.Add("  .custom instance void [System.Web.Extensions]System.Web.Script.Services.ScriptMethodAttribute::.ctor() = ( 01 00 01 00 54 55 80 83 53 79 73 74 65 6D 2E 57   // ....TU..System.W");
                                CompilationContext.EmitEngine.Add("                                                                                                               65 62 2E 53 63 72 69 70 74 2E 53 65 72 76 69 63   // eb.Script.Servic");
                                CompilationContext.EmitEngine.Add("                                                                                                               65 73 2E 52 65 73 70 6F 6E 73 65 46 6F 72 6D 61   // es.ResponseForma");
                                CompilationContext.EmitEngine.Add("                                                                                                               74 2C 20 53 79 73 74 65 6D 2E 57 65 62 2E 45 78   // t, System.Web.Ex");
                                CompilationContext.EmitEngine.Add("                                                                                                               74 65 6E 73 69 6F 6E 73 2C 20 56 65 72 73 69 6F   // tensions, Versio");
                                CompilationContext.EmitEngine.Add("                                                                                                               6E 3D 33 2E 35 2E 30 2E 30 2C 20 43 75 6C 74 75   // n=3.5.0.0, Cultu");
                                CompilationContext.EmitEngine.Add("                                                                                                               72 65 3D 6E 65 75 74 72 61 6C 2C 20 50 75 62 6C   // re=neutral, Publ");
                                CompilationContext.EmitEngine.Add("                                                                                                               69 63 4B 65 79 54 6F 6B 65 6E 3D 33 31 62 66 33   // icKeyToken=31bf3");
                                CompilationContext.EmitEngine.Add("                                                                                                               38 35 36 61 64 33 36 34 65 33 35 0E 52 65 73 70   // 856ad364e35.Resp");
                                CompilationContext.EmitEngine.Add("                                                                                                               6F 6E 73 65 46 6F 72 6D 61 74 00 00 00 00 )       // onseFormat....");
                            }
                        }
                    }
                    if (!mUseBigStack)
                    {
                        CompilationContext.EmitEngine.Add("    .maxstack  40");
                    } else
                    {
                        CompilationContext.EmitEngine.Add("    .maxstack  100");
                    }
                    CompilationContext.EmitEngine.BeginMethod(mType, mhItem);
                    // Functions use a return variable, which is declared by
                    // EmitVariableDeclarations right after this call.
                    CompilationContext.EmitEngine.IsUsingReturnVar = true;
                    EmitVariableDeclarations();

                }
                EmitBody();

                // With separate vars, by-ref parameters live in context fields during the body, so
                // each one is copied back to its argument after the body.
                if (mEmitSeparateVars)
                {
                    bool bGlobal = mParent is Application; // make sure the IL emit is right for Global function

                    // copy back out any byref values to the build local
                    bool bFirstFound = true;
                    foreach (SALDOMBase child in mChildren)
                    {
                        Variable chi;
                        chi = child as Variable;
                        if (chi != null && chi.IsStatic == false && chi.IsParameter && chi.IsByRef)
                        {
                            // The first by-ref parameter found triggers EmitDefaultReturn, points
                            // the engine's ImplicitReturn at that parameter's item and adds a
                            // marker nop, before any copy-back code is emitted.
                            if (bFirstFound)
                            {
                                CompilationContext.EmitEngine.EmitDefaultReturn();
                                CompilationContext.EmitEngine.ImplicitReturn = chi.hItem;
                                bFirstFound = false;
                                CompilationContext.EmitEngine.AddCodeLine(OpCodes.Nop, "// Emit Separate Vars target", chi.hItem);
                            }
                            
                            chi.EmitGetByRefSeparateVars(bGlobal);
                        }
                    }

                }
                CompilationContext.EmitEngine.EndMethod(ref localStackMax);
                CompilationContext.EmitEngine.Add("  } // end of method " + mFullName);
                // A class-qualified use needs a wrapper named "<parent>$<name>" that calls this
                // method non-virtually.
                if (mUsedClassQualified)
                {
                    if (mIsMessage)
                    {
                        this.EmitWrapperMessage(mParent.Name + "$", null, false);
                    }
                    else
                    {
                        this.EmitWrapperMethod(mParent.Name + "$", null, false);
                    }
                }

            }
            catch (EmitException e)
            {
                if (e.FailureSeverity == ErrorSeverity.ExceptionSevereness)
                {
                    throw e;
                }

                //Emit Exception due to severe error
            }
            catch
            {
                CompilationContext.ErrorEngine.Add(ErrorPhase.Emit, ErrorCode.E_EMIT_Unhandled, ErrorSeverity.Warning, mhItem, this.mName);
            }
        }
        /// <summary>
        /// Besides the base reset, the side link is cleared.
        /// </summary>
        public override void MarkDirty()
        {
            base.MarkDirty();

            mSideLink = null;
        }



        public override void SaveSymbols(XmlNode parentNode)
        {
            XmlElement function = parentNode.OwnerDocument.CreateElement("function");
            function.SetAttribute("name", mName);
            function.SetAttribute("symbol", mName);
            function.SetAttribute("implemented", "true");

            if (mParent is Application)
            {
                function.SetAttribute("loadasglobal", "true");
            }
            else
            {
                function.SetAttribute("loadasglobal", "false");
            }

            if (EmitWinCtxArg)
            {
                function.SetAttribute("add_win_ctx", "true");


            }

            parentNode.AppendChild(function);

            XmlElement functionType = parentNode.OwnerDocument.CreateElement("type");
            functionType.SetAttribute("enum", mType.ToString());
            if (mType == Datatype.Object)
            {
                XmlText txttype = parentNode.OwnerDocument.CreateTextNode(mClasses[0].SymbolName);
                functionType.AppendChild(txttype);
            }
            function.AppendChild(functionType);

            XmlElement parameters = parentNode.OwnerDocument.CreateElement("parameters");
            function.AppendChild(parameters);
            foreach (ISALDOM child in mChildren)
            {
                if ((child is Variable) && ((child as Variable).IsParameter))
                {
                    XmlElement param = parentNode.OwnerDocument.CreateElement("parameter");

                    if ((child as Variable).IsByRef)
                    {
                        param.SetAttribute("direction", "InOut");
                    }
                    else
                    {
                        param.SetAttribute("direction", "In");
                    }
                    functionType = parentNode.OwnerDocument.CreateElement("type");
                    functionType.SetAttribute("enum", child.Type.ToString());

                    if (child.Type == Datatype.Object)
                    {
                        XmlText txttype = parentNode.OwnerDocument.CreateTextNode(child.Class(0).SymbolName);
                        functionType.AppendChild(txttype);
                    }
                    param.AppendChild(functionType);
                    parameters.AppendChild(param);
                }
            }
        }

        /// <summary>
        /// This node adds one to the base size.
        /// </summary>
        public override int Size(bool includeCode)
        {
            int expectedSize = base.Size(includeCode);
            return expectedSize + 1;
        }

        #region IFunctionSymbol members

        /// <summary>
        /// An index of -1 means no class with true inheritance was recorded, and then null is
        /// returned.
        /// </summary>
        public ISymbol ClassSymbol
        {
            get
            {
                if (mClassWithTrueInheritance == -1)
                {
                    return null;
                }
                return mClasses[mClassWithTrueInheritance];
            }
        }

        public Datatype DataType
        {
            get { return mType; }
        }



        /// <summary>
        /// A function never derives from anything, so both derivation checks return false.
        /// </summary>
        public bool DerivesFrom(ISymbol obj)
        {
            return false;
        }

        public bool DerivesFromIndirect(ISymbol obj, ref List<ISymbol> delegateSymbols)
        {
            return false;
        }

        /// <summary>
        /// The search goes to the parent, which is always asked to include itself whatever
        /// includeCurrent is here.
        /// </summary>
        public void FindAllInheritedItems(string name, bool includeCurrent, FoundSymbolInfoList foundItems, IList<string> delegateScopeShifts)
        {
            if (mParent is ISymbol)
            {
                ((ISymbol)mParent).FindAllInheritedItems(name, true, foundItems, delegateScopeShifts);
            }
        }

        /// <summary>
        /// For ordinary functions, looks up a child by name first. A parameter resolves to its IL
        /// argument index, shifted by one for instance methods. A static resolves to a field
        /// reference. A local resolves to its position. A child that is not a Variable is returned
        /// without changing newReference. Messages go straight to the parent search.
        /// </summary>
        public bool FindItem(string itemName, ref string newReference, ref ISymbol foundItem, ScopeSwitchList scopeList, bool searchParent)
        {
            if (mIsMessage == false)
            {
                for (int x = 0 ; x < mChildren.Count ; x++)
                {
                    if (mChildren[x].Name == itemName)
                    {
                        foundItem = (mChildren[x] as ISymbol);

                        if (mChildren[x] is Variable)
                        {
                            Variable chi = mChildren[x] as Variable;
                            if (chi.IsParameter)
                            {
                                if (mParent is Application)
                                {
                                    newReference = chi.Position.ToString();
                                }
                                else
                                {
                                    newReference = (chi.Position + 1).ToString();
                                }
                            }
                            else if (chi.IsStatic)
                            {
                                // For example, TrueInheritedClass "int32", full name
                                // "Ns.Frm::'Calc'" and symbol "n" give "int32 Ns.Frm::'Calc'$n'".
                                // The Replace then joins the quoted parts into "int32
                                // Ns.Frm::'Calc$n'".
                                newReference = chi.TrueInheritedClass + " " + this.mFullName + "$" + chi.SymbolName + '\'';
                                newReference = newReference.Replace("\'$", "$");
                            }
                            else
                            {
                                newReference = chi.Position.ToString();
                            }
                        }


                        return true;
                    }
                }
            }

            // if we are not in the message or variable then search the parent

            if (mParent is Application)
            { 
                return false;
            }
            else if ((mParent as ISymbol).FindItem(itemName, ref newReference, ref foundItem, scopeList, searchParent))
            {
                if ((mParent is Form) || (mParent is TopLevelGrid) || (mParent is MDI))
                {
                    scopeList.Add(ScopeSwitchType.ParentType);
                }
                else if (mParent is Class)
                {
                    scopeList.Add(ScopeSwitchType.ParentType);
                }
                else if (mParent is GUIClass)
                {
                    if ((mParent.Type == Datatype.DialogBox) || (mParent.Type == Datatype.Form))
                    {
                        // On dialog or form GUI classes, hWndForm resolves to a GetWindowForm call
                        // instead of a field. A class inherited via delegation also first goes
                        // through its SAL$myRoot field. It returns at once, because no field is
                        // read.
                        if (itemName == "hWndForm")
                        {
                            newReference = "class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalWindow " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.SalWindows::GetWindowForm(class " + Utils.GetIL(RuntimeAssembly.Windows) + "Elmerio.TD.Runtime.Windows.ISalWindow)";
                            scopeList.Add(ScopeSwitchType.ParentType);
                            if ((mParent is GUIClass) && ((mParent as GUIClass).InheritedViaDelegation))
                            {
                                scopeList.AddFirst(ScopeSwitchType.ParentObject, "class " + Utils.GetInterfaceName(mParent.FullName) + " " + mParent.FullName + "::SAL$myRoot");
                            }
                            return true; // return here because we aren't pullin the variable out of the class as usual
                        }
                    }
                    scopeList.Add(ScopeSwitchType.ParentType);
                }
                else if (mParent is Column)
                {
                    scopeList.Add(ScopeSwitchType.ParentType);
                }
                else if (mParent is Control)
                {
                    scopeList.Add(ScopeSwitchType.ParentType);
                }


                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Describes where the function sits. For a control or column parent, it records the
        /// control or column and the enclosing form, class or MDI, looking through a toolbar. For a
        /// form parent, it records the form and any MDI around it. For a class parent, it records
        /// the class.
        /// </summary>
        public SALContext GetContext()
        {
            SALContext oReturn = new SALContext(mName);
            ISALDOM parent;
            

            if (mParent is Control)
            {
                oReturn.Control = ((Control)mParent).Name;
                parent = mParent.Parent;
                if (parent is Toolbar)
                {
                    parent = parent.Parent;
                }
                if (parent is Form)
                {
                    oReturn.Form = parent.Name;
                }
                else if ((parent is Class) || (parent is GUIClass))
                {
                    oReturn.Class = parent.Name;
                }
                else if (parent is MDI)
                {
                    oReturn.MDI = parent.Name;
                }
            }
            else if (mParent is Column)
            {
                oReturn.Column = ((Column)mParent).Name;
                if (mParent.Parent is Control)
                {
                    oReturn.Control = ((Control)mParent.Parent).Name;
                    parent = mParent.Parent.Parent;
                    if (parent is Toolbar)
                    {
                        parent = parent.Parent;
                    }

                    if (parent is Form)
                    {
                        oReturn.Form = parent.Name;
                    }
                    else if ((parent is Class) || (parent is GUIClass))
                    {
                        oReturn.Class = parent.Name;
                    }
                    else if (parent is MDI)
                    {
                        oReturn.MDI = parent.Name;
                    }
                }
                else if ((mParent.Parent is Class) || (mParent.Parent is GUIClass))
                {
                    oReturn.Class = mParent.Parent.Name;
                }
            } else if (mParent is Form)
            {
                oReturn.Form = mParent.Name;
                if (mParent.Parent is MDI)
                {
                    oReturn.MDI = mParent.Parent.Name;
                }
            } else if ((mParent is Class) || (mParent is GUIClass))
            {
                oReturn.Class = mParent.Name;
            }

            return oReturn;

        }

        public string GetResolvedValue()
        {
            return "";
        }

        /// <summary>
        /// Returns the first child symbol with the given name.
        /// </summary>
        public bool GetChild(string name, ref ISymbol foundChild)
        {
            foreach (ISALDOM chi in mChildren)
            {
                if ((chi is ISymbol) && (chi.Name == name))
                {
                    foundChild = (ISymbol)chi;
                    return true;
                }
            }
            return false;
        }

        public bool IsGlobalSymbol
        {
            get { return mParent is Application; }
        }

        /// <summary>
        /// The window-context flag is set first. Collection stops at the first child that is not a
        /// Variable, and non-parameter variables are skipped. Object, ObjectNative and ComProxy
        /// arguments also carry their class name.
        /// </summary>
        public void LoadArgInfo(ArgInfoList argInfo)
        {
            if (EmitWinCtxArg)
            {
                argInfo.NeedsWincontextArg = true;
            }

            foreach (SALDOMBase child in mChildren)
            {
                if (!(child is Variable))
                {
                    break;  // arguments are guaranteed to be at the beginning of the vars of the function
                }

                Variable chi = child as Variable;
                if (chi.IsParameter)
                {
                    ISymbol cs = chi;
                    argInfo.Add(new FcnArgInfo(chi.DataType, chi.IsByRef, ((chi.DataType == Datatype.Object)
                        || (chi.DataType == Datatype.ObjectNative 
                        || (chi.DataType == Datatype.ComProxy))) ? chi.TrueInheritedClass : "", cs));
                }    
            }
        }

        public ISymbol ParentSymbol
        {
            get { return mParent as ISymbol; }
        }

        public ISymbol SideLink
        {
            get { return mSideLink; }
            set { mSideLink = value; }
        }

        public string SymbolName
        {
            get { return mName; }
        }

        public SymbolType SymbolType
        {
            get { return SymbolType.Function; }
        }

        public bool EmitAsNoOp
        {
            get { return false; }
        }

        public ISymbol ReturnSymbol
        {
            get
            {
                if (mType == Datatype.Object)
                {
                    return mClasses[0];
                }
                else
                {
                    return null;
                }
            }
        }

        public bool IsConstructor
        {
            get { return false; }
        }

        /// <summary>
        /// Only non-parameter, non-static locals are matched by position.
        /// </summary>
        public ISymbol GetVariableAtPosition(int pos)
        {
            foreach (SALDOMBase child in mChildren)
            {
                Variable chi = child as Variable;
                if (chi != null && chi.IsParameter == false && chi.IsStatic == false)
                {
                    if (chi.Position == pos)
                    {
                        return chi;
                    }
                }
            }
            return null;
        }

        public ISymbol GetArgByName(string argName)
        {
            foreach (SALDOMBase child in mChildren)
            {
                Variable chi = child as Variable;
                if (chi != null && chi.IsParameter == true)
                {
                    if (chi.SymbolName == argName)
                    {
                        return chi;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// When the parent is a symbol, the position passed in is one higher, matching the shifted
        /// indexes from FindItem, so it is brought back to the parameter's own Position before
        /// matching.
        /// </summary>
        public ISymbol GetArgAtPosition(int pos)
        {
            if (this.ParentSymbol != null)
            {
                pos--;
            }
            foreach (SALDOMBase child in mChildren)
            {
                Variable chi = child as Variable;
                if (chi != null && chi.IsParameter == true)
                {
                    if (chi.Position == pos)
                    {
                        return chi;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// The text is the return type, then a comma and a type for each parameter, using the class
        /// name for object-like types. Ordinary functions end with ",Window Handle" and messages do
        /// not.
        /// </summary>
        public string Signature
        {
            get
            {
                System.Text.StringBuilder builder = new System.Text.StringBuilder(64);
                builder.Append(mType.ToSALString());
                foreach (ISALDOM dom in mChildren)
                {
                    Variable chi = dom as Variable;
                    if (chi != null && chi.IsParameter)
                    {
                        builder.Append(',');
                        if ((chi.DataType == Datatype.Object) || (chi.DataType == Datatype.ComProxy)
                            || (chi.DataType == Datatype.ObjectNative))
                        {
                            builder.Append(chi.TrueInheritedClass);
                        }
                        else
                        {
                            builder.Append(chi.DataType.ToSALString());
                        }
                    }
                }
                if (!mIsMessage)
                { // messages don't take window handles
                    builder.Append(',').Append("Window Handle");
                }
                return builder.ToString();
            }
        }

        public bool ClassQualifiedFlag
        {
            get { return mUsedClassQualified; }
            set
            {
                mUsedClassQualified = value;
            }

        }

        public bool BindProcess
        {
            get { return false; }
        }

        /// <summary>
        /// Turning the flag on rewrites each non-static child's FullName to "&lt;context
        /// class&gt;::&lt;IL-safe name&gt;", matching the fields EmitFunctionScopeClass declares.
        /// Turning it off leaves those names as they are.
        /// </summary>
        public bool SeparateVars
        {
            get { return mEmitSeparateVars; }
            set {
                mEmitSeparateVars = value;
                if (mEmitSeparateVars)
                {
                    foreach (SALDOMBase child in mChildren)
                    {
                        Variable chi = child as Variable;
                        if (chi != null && !chi.IsStatic)
                        {
                            chi.FullName = this.FunctionCtxClassName + "::" + Utils.GetILSafeValue(chi.Name);
                        }
                    }
                }
            }
        }

        public bool AddSqlErrArg
        {
            get { return false; }
        }


        /// <summary>
        /// Read by Emit to declare a .maxstack of 100 instead of 40.
        /// </summary>
        public bool UseBigStack
        {
            get { return mUseBigStack; }
            set
            {
                mUseBigStack = value;
            }
        }

        #endregion
    }
}
