/*
 * Drives the MDbg managed-debugging engine for a debuggee program, offering run, attach, step,
 * breakpoint, expression evaluation and variable operations to a front end, and it treats .app,
 * .apl and .apt files as source. Public methods hand their work to private *Delegate methods
 * through CallDelegate, which runs them on a background multithreaded-apartment thread when the
 * caller is not already on one. Synchronous calls wait for the result, while Go and the step
 * methods return at once and report later through DebuggerStopped. WaitForApplicationToStop is the
 * shared wait loop: it resumes past breakpoints whose conditions are false and past steps that
 * land outside those source files, then builds and raises the stop event. Breakpoint conditions
 * sit in a list indexed by breakpoint number minus one, and breakpoints set before a process
 * exists wait in a pending list until Run recreates them, so numbering must stay in step with the
 * engine. GetTDDebugger keeps a shared instance in a static field.
 */
using System;
using System.IO;
using System.Reflection;
using System.Collections;
using System.Collections.Generic;
using System.Security.Principal;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Threading;

using Microsoft.Win32;
using Microsoft.Samples.Debugging.CorDebug;
using Microsoft.Samples.Debugging.CorDebug.NativeApi;
using Microsoft.Samples.Debugging.MdbgEngine;
using System.Diagnostics.SymbolStore;

using Elmerio.TD.Compiler.DOM;
using Elmerio.TD.Compiler.Typhoon;


namespace Elmerio.TD.Compiler.Debugger
{
    /// <summary>
    /// This class wraps the MDbgEngine class to facilitate the debugging of TD programs.
    /// </summary>
    public class TDDebugger
    {
        #region events
        /// <summary>
        /// Shared instance handed out by the static GetTDDebugger overloads; ClearTDDebugger sets
        /// it back to null so the next GetTDDebugger(engine) call builds a new one.
        /// </summary>
        private static TDDebugger m_TheTDDebugger;
        /// <summary>
        /// Backing delegate for DebuggerStopped; OnDebuggerStopped reads it once into a local
        /// before invoking it.
        /// </summary>
        private DebuggerStoppedEventHandler debuggerStopped;
        public event DebuggerStoppedEventHandler DebuggerStopped
        {
            // MethodImplOptions.Synchronized makes each accessor lock on the instance, so
            // subscriptions made at the same time from different threads do not lose each other's
            // handlers.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { debuggerStopped += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { debuggerStopped -= value; }
        }
        #endregion events
        #region TD Debugger

        /// <summary>
        /// Builds the shared instance only on the first call and attaches a TDDebuggerEvent handler
        /// to its stop event; later calls return that same instance and ignore the engine passed
        /// in.
        /// </summary>
        public static TDDebugger GetTDDebugger(MDbgEngine debugger)
        {
            if (m_TheTDDebugger == null)
            {
                m_TheTDDebugger = new TDDebugger(debugger);
                if (m_TheTDDebugger != null)
                {
                    TDDebuggerEvent evet = new TDDebuggerEvent();
                    m_TheTDDebugger.DebuggerStopped += new DebuggerStoppedEventHandler(evet.TDDebugger_DebuggerStopped);
                }
            }
            return m_TheTDDebugger;
        }
        /// <summary>
        /// Only drops the static reference; the old instance keeps its engine, processes and event
        /// subscriptions.
        /// </summary>
        public static void ClearTDDebugger()
        {
            m_TheTDDebugger = null;
        }
        /// <summary>
        /// Returns null until GetTDDebugger(engine) has run, and again after ClearTDDebugger.
        /// </summary>
        public static TDDebugger GetTDDebugger()
        {
            return m_TheTDDebugger;
        }
        #endregion TD Debugger
        /// <summary>
        /// The MDbg engine whose processes, threads and breakpoints this class works with.
        /// </summary>
        private MDbgEngine debugger;
        /// <summary>
        /// When set, breakpoint conditions are evaluated through it; when null,
        /// EvaluateBreakpointCondition evaluates them with this class's own expression path.
        /// </summary>
        private ITDCompiler compiler;

        /// <summary>
        /// Shape of the work methods handed to CallDelegate: the synchronous form returns its
        /// result through output, which CallDelegate passes back to the caller, while the
        /// asynchronous form returns nothing and is not waited for.
        /// </summary>
        internal delegate void SynchronousDelegate(object[] inputs, out object output);
        internal delegate void AsynchronousDelegate(object[] inputs);

        #region dictionaries
        /// <summary>
        /// Maps both the C# keyword and the full CLR name of each primitive type, for example int
        /// and System.Int32, to one PrimitiveType; lookups are case-sensitive.
        /// </summary>
        private Dictionary<string, PrimitiveType> primitiveTypes;
        #endregion

        private static int nextDebuggerVariable;
        /// <summary>
        /// Condition text per engine breakpoint: entry n minus one belongs to breakpoint n, and a
        /// null or empty entry means the breakpoint always stops. Entries are only ever appended,
        /// never removed, so existing indexes stay fixed.
        /// </summary>
        private List<string> conditions = new List<string>();
        /// <summary>
        /// Breakpoints that could not be placed because no process was active; RunDelegate replays
        /// them after creating a process and then clears the list. Removed entries are set to null
        /// instead of being taken out, so later entries keep their positions.
        /// </summary>
        private List<BreakPointInfo> initialBreakpoints = new List<BreakPointInfo>();
        /// <summary>
        /// Holds the MTA worker while a synchronous CallDelegate waits on it; it is set back to
        /// null after Join.
        /// </summary>
        private Thread waitThread;

        /// <summary>
        /// Module name recorded by GetStopReason for exception and module-load stops;
        /// OnDebuggerStopped copies it into the event's File and then resets it to an empty string.
        /// </summary>
        private string m_lastModuleLoaded = "";

        /// <summary>
        /// Position captured before a step starts; WaitForApplicationToStop keeps stepping while
        /// the reported position still equals it.
        /// </summary>
        private TDPosition positionBeforeStep;

        /// <summary>
        /// Sentinel compared by reference in GetVariableAsString, so no string a variable might
        /// hold can be mistaken for the not-found case.
        /// </summary>
        private static object VARIABLE_NOT_FOUND = new object();

        /// <summary>
        /// Set once by the static constructor and read by RunBrowserAppDelegate to choose the
        /// runtime version to attach with.
        /// </summary>
        private static bool isNET4Installed;

        /// <summary>
        /// Creates a private engine and leaves the compiler null, so breakpoint conditions are
        /// evaluated locally.
        /// </summary>
        public TDDebugger() {
            debugger = new MDbgEngine();
            InitPrimitiveTypes();
        }
        public TDDebugger(ITDCompiler compiler)
        {
            this.compiler = compiler;
            debugger = new MDbgEngine();
            InitPrimitiveTypes();
        }
        /// <summary>
        /// Wraps an existing engine instead of creating one; GetTDDebugger uses this form, so the
        /// shared instance also has no compiler.
        /// </summary>
        public TDDebugger(MDbgEngine debugger)
        {
            compiler = null;
            this.debugger = debugger;
            InitPrimitiveTypes();
        }
        /// <summary>
        /// Reads and writes the engine's option directly; nothing is cached in this class.
        /// </summary>
        public bool StopOnException
        {
            get
            {
                return debugger.Options.StopOnException;
            }
            set
            {
                debugger.Options.StopOnException = value;
            }
        }
        public bool StopOnModuleLoad
        {
            get
            {
                return debugger.Options.StopOnModuleLoad;
            }
            set
            {
                debugger.Options.StopOnModuleLoad = value;
            }
        }

        /// <summary>
        /// Every operation below goes through this property, so changing it, as QuitDelegate does,
        /// points all of them at another process.
        /// </summary>
        internal MDbgProcess ActiveProcess
        {
            get
            {
                return debugger.Processes.Active;
            }
            set
            {
                debugger.Processes.Active = value;
            }
        }
        internal MDbgThread ActiveThread
        {
            get
            {
                return this.ActiveProcess.Threads.Active;
            }
        }
        internal MDbgFrame CurrentFrame
        {
            get
            {
                return this.ActiveProcess.Threads.Active.CurrentFrame;
            }
        }
        /// <summary>
        /// Any exception while reading the thread or its source position is swallowed and reported
        /// as null, the same result as when the engine has no source position for the current
        /// instruction.
        /// </summary>
        internal TDPosition CurrentPosition
        {
            get
            {
                try
                {
                    MDbgThread t = ActiveProcess.Threads.Active;
                    MDbgSourcePosition pos = t.CurrentSourcePosition;
                    return pos == null ? null : new TDPosition(pos);
                }
                catch
                {
                    // No current source position!
                }
                return null;
            }
        }
        internal MDbgDebuggerVarCollection DebuggerVariables
        {
            get
            {
                return this.ActiveProcess.DebuggerVars;
            }
        }
        internal MDbgProcessCollection Processes
        {
            get
            {
                return this.debugger.Processes;
            }
        }
        /// <summary>
        /// If reading the stop reason throws, a ProcessExitedStopReason is returned instead, so
        /// callers map the failure to StopReason.ProcessExited and their wait loops end rather than
        /// seeing an exception.
        /// </summary>
        private object CoreStopReason
        {
            get
            {
                try
                {
                    return this.ActiveProcess.StopReason;
                }
                catch
                {
                    return new ProcessExitedStopReason();
                }
            }
        }
        /// <summary>
        /// Fire-and-forget dispatch: from a non-MTA thread, such as an STA thread, the delegate
        /// runs on a new background MTA thread and this method returns before it finishes; on an
        /// MTA thread it runs inline.
        /// </summary>
        private void CallDelegate(AsynchronousDelegate theDelegate, object[] inputs)
        {
            if (Thread.CurrentThread.GetApartmentState() != ApartmentState.MTA)
            {
                Thread t = new Thread(new ThreadStart(() => theDelegate(inputs)));
                t.SetApartmentState(ApartmentState.MTA);
                t.IsBackground = true;
                t.Start();
            }
            else
            {
                theDelegate(inputs);
            }
        }
        /// <summary>
        /// Synchronous dispatch: on a non-MTA thread the delegate runs on a background MTA thread
        /// that this method joins, so the caller blocks until the result is ready. On either path
        /// an exception from the delegate becomes a boxed StopReason.DebuggerError, which callers
        /// that cast the result with as receive as null.
        /// </summary>
        private object CallDelegate(SynchronousDelegate theDelegate, object[] inputs)
        {
            object output = null;
            if (Thread.CurrentThread.GetApartmentState() != ApartmentState.MTA)
            {
                waitThread = new Thread(new ThreadStart(() =>
                {
                    try
                    {
                        theDelegate(inputs, out output);
                    }
                    catch
                    {
                        output = StopReason.DebuggerError;
                    }
                }));
                waitThread.SetApartmentState(ApartmentState.MTA);
                waitThread.IsBackground = true;
                waitThread.Start();
                waitThread.Join();
                waitThread = null;
            }
            else
            {
                try
                {
                    theDelegate(inputs, out output);
                }
                catch
                {
                    output = StopReason.DebuggerError;
                }
            }
            return output;
        }
        /// <summary>
        /// Only requests the stop and reports nothing itself; a wait already started by Go or a
        /// step method sees the stop as an AsyncStop and raises the event.
        /// </summary>
        public void Interrupt()
        {
            CallDelegate(this.InterruptDelegate, null);
        }
        private void InterruptDelegate(object[] inputs)
        {
            MDbgProcess proc = this.ActiveProcess;
            // Only a running process is asked to stop; calling this while the process is stopped
            // does nothing.
            if (proc.IsRunning)
            {
                proc.AsyncStop();
            }
        }
        /// <summary>
        /// Shared wait loop for Go and the step methods. Each pass waits on the handle, then either
        /// accepts the stop or resumes the process and waits on the new handle. Errors from
        /// breakpoint conditions collect across passes and go into the single DebuggerStopped event
        /// raised at the end.
        /// </summary>
        private void WaitForApplicationToStop(WaitHandle handle)
        {
            bool shouldStop = false;
            object coreStopReason = null;
            List<string> errors = new List<string>();
            WaitHandle theHandle = handle;
            TDPosition pos = null;
            // Cleared first, so StopEvent is null while the wait is in progress and holds this
            // stop only once the loop has finished.
            this.StopEvent = null;

            while (shouldStop == false)
            {
                theHandle.WaitOne();
                shouldStop = true;
                pos = null;
                coreStopReason = this.CoreStopReason;
                if (coreStopReason is BreakpointHitStopReason)
                {
                    BreakpointHitStopReason brReason = this.ActiveProcess.StopReason as BreakpointHitStopReason;
                    int breakpointNumber = brReason.Breakpoint.Number;
                    // A false condition resumes the process and keeps looping; a true, empty or
                    // unevaluable condition ends the loop. Example: if the condition text
                    // evaluates to FALSE, Go is called and the loop examines the next stop instead
                    // of reporting this one.
                    if (this.EvaluateBreakpointCondition(breakpointNumber, errors) == false)
                    {
                        shouldStop = false;
                        theHandle = this.ActiveProcess.Go();
                    }
                }
                else if (coreStopReason is StepCompleteStopReason)
                {
                    // Don't let the debugger step into any SAL assembly instructions.
                    // If we are there, keep going!
                    pos = CurrentPosition;
                    if (!IsSalCode(pos))
                    {
                        // Whoops, we're in native code, so we better step back out!
                        shouldStop = false;
                        theHandle = this.ActiveProcess.StepOut();
                    }
                    // Also, it seems that MDbg gets a little confused about its current position
                    // in step into operations.  For example, if you step into a function and then step over
                    // twice while in the function, the second time around, MDbg thinks it's once again at the
                    // call to the function.  Step over agains thinks is done, and the code keeps staying at the
                    // current position in the function.  What this boils down to is that the CurrentPosition property
                    // reports the same value twice in a row.  This is likely a bug and is exposed now that
                    // we have support for multiple files (and native code).  So, to get around this, if the
                    // reported CurentPosition is the same as the last position we stopped at, we're going to keep
                    // stepping.
                    else if ((pos.Equals(this.positionBeforeStep)) ||
                        ((pos.HItemHigh == 0 && pos.HItemLow == 0)))
                    {
                        // A HItemHigh and HItemLow pair of zero counts as no usable position as
                        // well, so another step into is taken.
                        shouldStop = false;
                        theHandle = this.ActiveProcess.StepInto(false);
                    }
                }
                else if (coreStopReason is AsyncStopStopReason)
                {
                    // This gets called when an async stop was started in a previous OS thread.
                    AsyncStopStopReason stopReason = this.ActiveProcess.StopReason as AsyncStopStopReason;
                    // The reported position is used when there is one; otherwise the first
                    // call-stack entry, if it exists, supplies the position.
                    pos = CurrentPosition;
                    if (pos == null)
                    {
                        // we might be in native code. let's see.
                        int nLength = this.CallStack.Length;
                        if (nLength > 0)
                        {
                            object topCallStack = this.CallStack.GetValue(0);
                            if (topCallStack is TDPosition)
                            {
                                pos = topCallStack as TDPosition;
                            }
                        }
                    }
                }
            }
            // reset this value in case of two stops in a row
            this.StopEvent = new DebuggerStoppedEventArgs(this, this.GetStopReason(coreStopReason), errors);
            // For an async stop with a known position, the event carries that position and file so
            // the front end can show where the break happened; other stops do not set these fields
            // here.
            if (coreStopReason is AsyncStopStopReason && pos != null)
            {
                this.StopEvent.HItemHigh = pos.HItemHigh;
                this.StopEvent.HItemLow = pos.HItemLow;
                this.StopEvent.File = pos.File;
            }
            // Must run after GetStopReason in the event construction above, because GetStopReason
            // records the module name that OnDebuggerStopped copies into the event.
            this.OnDebuggerStopped(this.StopEvent);
        }
        /// <summary>
        /// Resumes the process until a function evaluation set up by the caller finishes.
        /// Breakpoint and step stops met during the evaluation are passed over by resuming again;
        /// any other stop ends the loop and is returned through GetStopReason. A completed
        /// evaluation with a non-null result stores it in a new debugger variable whose name goes
        /// to variableName; otherwise variableName stays null.
        /// </summary>
        private StopReason WaitForEvalToComplete(out string variableName)
        {
            variableName = null;
            object coreStopReason;
            do
            {
                this.ActiveProcess.Go().WaitOne();
                coreStopReason = this.CoreStopReason;
                if (coreStopReason is EvalCompleteStopReason)
                {
                    CorEval eval = (this.ActiveProcess.StopReason as EvalCompleteStopReason).Eval;
                    CorValue ret = eval.Result;
                    if (ret != null)
                    {
                        MDbgDebuggerVar dVar = this.CreateDebuggerVariable();
                        dVar.Value = ret;
                        variableName = dVar.Name;
                    }
                    return StopReason.EvalComplete;
                }
            }
            while ((coreStopReason is BreakpointHitStopReason) || (coreStopReason is StepCompleteStopReason));
            return this.GetStopReason(this.ActiveProcess.StopReason);
        }
        protected internal virtual void OnDebuggerStopped(DebuggerStoppedEventArgs arg)
        {
            DebuggerStoppedEventHandler handler = debuggerStopped;  // copy delegate in case of a race condition
            // For exception and module-load stops the event's File is replaced by the module name
            // GetStopReason recorded; the field is reset after the handlers run so the name is not
            // reused by the next event.
            switch (arg.StopReason)
            {
                case StopReason.ExceptionThrown:
                case StopReason.FirstChanceException:
                case StopReason.FirstChanceUserException:
                case StopReason.ExceptionCaught:
                case StopReason.ModuleLoaded:
                    arg.File = m_lastModuleLoaded;
                    break;
            }
            if (handler != null)
            {
                handler(this, arg);
            }
            m_lastModuleLoaded = "";
        }
        private MDbgDebuggerVar CreateDebuggerVariable()
        {
            // Variable names come from a static counter, for example $elmerio0, then $elmerio1.
            // Names are never reused within the lifetime of the AppDomain, even across debugger
            // instances.
            return this.DebuggerVariables["$elmerio" + (nextDebuggerVariable++).ToString()];
        }
        /// <summary>
        /// Builds a primitive value in the debuggee: the parsed type name selects the element type,
        /// the value is created through a function-evaluation object, and the text is converted
        /// with Convert.ChangeType before being stored. Example: (short) 12 gives type short,
        /// element type I2 and the Int16 value 12. Text the parser does not accept gives null.
        /// </summary>
        private CorGenericValue CreatePrimitiveValue(string input)
        {
            CorEval eval = this.ActiveProcess.Threads.Active.CorThread.CreateEval();
            CorValue val = null;
            CorGenericValue v = null;
            string typeName;
            string valueText;
            ParsePrimitiveValueExpression(input, out typeName, out valueText);
            if (!(typeName == null) && !(valueText == null))
            {
                PrimitiveType type = primitiveTypes[typeName];

                val = eval.CreateValue(type.elementType, null);
                v = val.CastToGenericValue();
                object obj = Convert.ChangeType(valueText, type.type);
                v.SetValue(obj);
            }
            return v;
        }
        /// <summary>
        /// Creates a string in the debuggee and keeps it in a fresh debugger variable, returning
        /// that variable's name, for example $elmerio4. The text must include its surrounding
        /// double quotes, as CreateString requires.
        /// </summary>
        internal string NewString(string value)
        {
            CorReferenceValue stringRef = this.CreateString(value);
            MDbgDebuggerVar var = this.CreateDebuggerVariable();
            var.Value = stringRef;
            return var.Name;
        }
        /// <summary>
        /// Only text of at least two characters that begins and ends with a double quote is
        /// accepted; the quotes are stripped, so "abc" becomes abc. The process is resumed until
        /// the evaluation finishes, and a stop other than EvalComplete gives null.
        /// </summary>
        private CorReferenceValue CreateString(string value)
        {
            if ((value.Length >= 2) && value.StartsWith("\"") && value.EndsWith("\""))
            {
                CorEval eval = this.ActiveProcess.Threads.Active.CorThread.CreateEval();
                eval.NewString(value.Substring(1, (value.Length - 2)));
                this.Processes.Active.Go().WaitOne();
                if (!(this.ActiveProcess.StopReason is EvalCompleteStopReason))
                {
                    return null;
                }
                CorValue result = (this.ActiveProcess.StopReason as EvalCompleteStopReason).Eval.Result;
                return result.CastToReferenceValue();
            }
            return null;
        }
        /// <summary>
        /// Maps the engine's stop-reason objects to the StopReason enum. Exception and module-load
        /// stops also record a module name in m_lastModuleLoaded as a side effect; anything not
        /// matched, including null, becomes DebuggerError.
        /// </summary>
        private StopReason GetStopReason(object stopReason)
        {
            if (stopReason is BreakpointHitStopReason)
            {
                return StopReason.BreakpointHit;
            }
            if (stopReason is StepCompleteStopReason)
            {
                return StopReason.StepComplete;
            }
            if (stopReason is ProcessExitedStopReason)
            {
                return StopReason.ProcessExited;
            }
            if (stopReason is ExceptionThrownStopReason)
            {
                CorFrame exceptionFrame = (stopReason as ExceptionThrownStopReason).Frame;
                if (((exceptionFrame != null) && (exceptionFrame.Function != null)) && (exceptionFrame.Function.Module != null))
                {
                    m_lastModuleLoaded = exceptionFrame.Function.Module.Name;
                }
                // Exception callback kinds other than these four still map to ExceptionThrown.
                switch ((stopReason as ExceptionThrownStopReason).EventType)
                {
                    case (CorDebugExceptionCallbackType.DEBUG_EXCEPTION_UNHANDLED): return StopReason.ExceptionThrown;
                    case (CorDebugExceptionCallbackType.DEBUG_EXCEPTION_FIRST_CHANCE): return StopReason.FirstChanceException;
                    case (CorDebugExceptionCallbackType.DEBUG_EXCEPTION_USER_FIRST_CHANCE): return StopReason.FirstChanceUserException;
                    case (CorDebugExceptionCallbackType.DEBUG_EXCEPTION_CATCH_HANDLER_FOUND): return StopReason.ExceptionCaught;
                }
                return StopReason.ExceptionThrown;
            }
            if (stopReason is UserBreakStopReason)
            {
                return StopReason.UserBreak;
            }
            if (stopReason is EvalCompleteStopReason)
            {
                return StopReason.EvalComplete;
            }
            if (stopReason is AttachCompleteStopReason)
            {
                return StopReason.AttachComplete;
            }
            if (stopReason is ModuleLoadedStopReason)
            {
                if (((stopReason as ModuleLoadedStopReason).Module != null) && ((stopReason as ModuleLoadedStopReason).Module.CorModule != null))
                {
                    m_lastModuleLoaded = (stopReason as ModuleLoadedStopReason).Module.CorModule.Name;
                }
                return StopReason.ModuleLoaded;
            }
            if (stopReason is AsyncStopStopReason)
            {
                return StopReason.AsyncStop;
            }
            return StopReason.DebuggerError;
        }
        /// <summary>
        /// Registers twelve primitive types under two keys each, so the table holds 24 entries.
        /// Neither string nor decimal is included, so ParsePrimitiveValueExpression rejects casts
        /// such as (string) or (decimal).
        /// </summary>
        private void InitPrimitiveTypes()
        {
            this.primitiveTypes = new Dictionary<string, PrimitiveType>();
            PrimitiveType sbyteType = new PrimitiveType(typeof(System.SByte), CorElementType.ELEMENT_TYPE_I1);
            primitiveTypes.Add("sbyte", sbyteType);
            primitiveTypes.Add("System.SByte", sbyteType);
            PrimitiveType byteType = new PrimitiveType(typeof(System.Byte), CorElementType.ELEMENT_TYPE_U1);
            primitiveTypes.Add("byte", byteType);
            primitiveTypes.Add("System.Byte", byteType);
            PrimitiveType shortType = new PrimitiveType(typeof(System.Int16), CorElementType.ELEMENT_TYPE_I2);
            primitiveTypes.Add("short", shortType);
            primitiveTypes.Add("System.Int16", shortType);
            PrimitiveType intType = new PrimitiveType(typeof(System.Int32), CorElementType.ELEMENT_TYPE_I4);
            primitiveTypes.Add("int", intType);
            primitiveTypes.Add("System.Int32", intType);
            PrimitiveType longType = new PrimitiveType(typeof(System.Int64), CorElementType.ELEMENT_TYPE_I8);
            primitiveTypes.Add("long", longType);
            primitiveTypes.Add("System.Int64", longType);
            PrimitiveType ushortType = new PrimitiveType(typeof(System.UInt16), CorElementType.ELEMENT_TYPE_U2);
            primitiveTypes.Add("ushort", ushortType);
            primitiveTypes.Add("System.UInt16", ushortType);
            PrimitiveType uintType = new PrimitiveType(typeof(System.UInt32), CorElementType.ELEMENT_TYPE_U4);
            primitiveTypes.Add("uint", uintType);
            primitiveTypes.Add("System.UInt32", uintType);
            PrimitiveType ulongType = new PrimitiveType(typeof(System.UInt64), CorElementType.ELEMENT_TYPE_U8);
            primitiveTypes.Add("ulong", ulongType);
            primitiveTypes.Add("System.UInt64", ulongType);
            PrimitiveType floatType = new PrimitiveType(typeof(System.Single), CorElementType.ELEMENT_TYPE_R4);
            primitiveTypes.Add("float", floatType);
            primitiveTypes.Add("System.Single", floatType);
            PrimitiveType doubleType = new PrimitiveType(typeof(System.Double), CorElementType.ELEMENT_TYPE_R8);
            primitiveTypes.Add("double", doubleType);
            primitiveTypes.Add("System.Double", doubleType);
            PrimitiveType boolType = new PrimitiveType(typeof(System.Boolean), CorElementType.ELEMENT_TYPE_BOOLEAN);
            primitiveTypes.Add("bool", boolType);
            primitiveTypes.Add("System.Boolean", boolType);
            PrimitiveType charType = new PrimitiveType(typeof(System.Char), CorElementType.ELEMENT_TYPE_CHAR);
            primitiveTypes.Add("char", charType);
            primitiveTypes.Add("System.Char", charType);
        }

        /// <summary>
        /// Only files whose extension is .app, .apl or .apt count as places to stop after a step.
        /// The comparison is case-sensitive, so Main.APP is rejected; a null position or one with
        /// no file is rejected too.
        /// </summary>
        private bool IsSalCode(TDPosition pos)
        {
            if (pos == null || string.IsNullOrEmpty(pos.File))
                return false;

            string ext = Path.GetExtension(pos.File);
            return ext.Equals(".app") || ext.Equals(".apl") || ext.Equals(".apt");
        }

        /// <summary>
        /// Decides the type and value text of a literal, trying rules in order: a leading ( takes
        /// the text up to the first ) as a type name that must be in primitiveTypes, and the rest
        /// as the value; a quoted character gives char; any text with a dot gives double; a leading
        /// digit or sign gives int; true or false in any case gives bool. Examples: (byte)7 gives
        /// byte and 7, 'x' gives char and x, -2.5 gives double, -2 gives int. The input must not be
        /// empty, as its first character is read at once.
        /// </summary>
        private bool ParsePrimitiveValueExpression(string input, out string type, out string value)
        {
            type = null;
            value = null;
            bool bParsed = false;

            if (input[0] == '(')
            {
                int nIndex = input.IndexOf(')');
                if (nIndex == -1)
                {
                    return bParsed;
                }
                // The type name is trimmed, so ( long ) 5 also resolves to long, with value 5.
                type = input.Substring(1, nIndex - 1).Trim();
                if (!this.primitiveTypes.ContainsKey(type))
                {
                    return bParsed;
                }
                value = input.Substring(nIndex + 1).Trim();
            }
            else if (input[0] == '\'' && input[input.Length - 1] == '\'')
            {
                // Only the character right after the opening quote is taken, so 'ab' yields char
                // a.
                value = input.Substring(1, 1);
                type = "char";
            }
            else if (input.Contains("."))
            {
                type = "double";
                value = input;
            }
            else if (char.IsNumber(input[0]) || input[0] == '+' || input[0] == '-')
            {
                type = "int";
                value = input;
            }
            else if ((input.ToLowerInvariant() == "true") || (input.ToLowerInvariant() == "false"))
            {
                type = "bool";
                value = input;
            }
            else
            {
                return bParsed;
            }
            bParsed = true;
            return bParsed;
        }

        /// <summary>
        /// Creates an expression value.
        /// </summary>
        /// <param name="value">The value to parse.</param>
        /// <param name="process">The active process.</param>
        /// <param name="scope">The current frame.</param>
        /// <returns>The corresponding corvalue.</returns>
        private CorValue ParseExpression(string value, MDbgProcess process, MDbgFrame scope)
        {
            // Order matters: primitive literals first, then quoted strings, and only then a
            // variable lookup in the given frame. An empty string, or a name the engine cannot
            // resolve, gives null.
            if (value.Length == 0)
            {
                return null;
            }
            if (this.RepresentsPrimitiveValue(value))
            {
                return this.CreatePrimitiveValue(value);
            }
            if (value[0] == '"' && value[value.Length - 1] == '"')
            {
                return this.CreateString(value);
            }
            MDbgValue var = process.ResolveVariable(value, scope);
            return var != null ? var.CorValue : null;
        }

        /// <summary>
        /// Returns whether or not the given expression represents a primitive value.
        /// </summary>
        /// <param name="expression">The expression to evaluate.</param>
        /// <returns>Whether or not the expression represents a primitive value.</returns>
        private bool RepresentsPrimitiveValue(string expression)
        {
            // A first-character test only: a digit, (, +, -, . or a single quote marks the text as
            // a literal, as does true or false compared without case. It decides whether
            // CreatePrimitiveValue is tried; text such as 12abc passes here and then reaches
            // Convert.ChangeType as an int.
            if (expression.Length == 0)
            {
                return false;
            }
            return (char.IsNumber(expression[0]) ||
                expression[0] == '(' || expression[0] == '+' ||
                expression[0] == '-' || expression[0] == '.' ||
                expression[0] == '\'' || string.Compare(expression, "true", true) == 0 ||
                string.Compare(expression, "false", true) == 0);
        }

        #region frame stuff
        /// <summary>
        /// Selects the frameNum-th frame that is not info-only, counting from 0 in the engine's
        /// frame order. Example: for frames real, info-only, real, frameNum 1 selects the third. A
        /// negative or too large number returns false and leaves the current frame unchanged.
        /// </summary>
        private bool SwitchToFrame(int frameNum)
        {
            // 0 indexed
            if (frameNum < 0)
                return false;

            int i = 0;
            foreach (MDbgFrame mdFrame in this.ActiveProcess.Threads.Active.Frames)
            {
                if (!mdFrame.IsInfoOnly)
                {
                    if (frameNum == i)
                    {
                        this.ActiveProcess.Threads.Active.CurrentFrame = mdFrame;
                        return true;
                    }
                    i++;
                }
            }
            return false;
        }
        #endregion frame stuff
        #region debugger methods
        /// <summary>
        /// Gets the call stack.
        /// </summary>
        public TDPosition[] CallStack
        {
            get
            {
                // Runs through CallDelegate, so a failure yields null rather than an exception;
                // GetCallStackLength handles that null.
                return CallDelegate(this.CallStackDelegate, null) as TDPosition[];
            }
        }
        /// <summary>
        /// Event data of the last completed wait in WaitForApplicationToStop; null while a wait is
        /// in progress.
        /// </summary>
        public DebuggerStoppedEventArgs StopEvent { get; set; }
        /// <summary>
        /// Walks from the engine's BottomFrame through NextUp, skipping info-only frames and frames
        /// without a source position, so the array can be shorter than the thread's frame count and
        /// is empty when no frame has source.
        /// </summary>
        private void CallStackDelegate(object[] inputs, out object output)
        {
            MDbgThread activeThread = ActiveThread;
            MDbgFrame frame = activeThread.BottomFrame;
            List<TDPosition> positions = new List<TDPosition>();

            for (; frame != null; frame = frame.NextUp)
            {
                if (!frame.IsInfoOnly)
                {
                    if (frame.SourcePosition != null)
                        positions.Add(new TDPosition(frame.SourcePosition));
                }
            }
            output = positions.ToArray();
        }
        /// <summary>
        /// The worker reports failure as a message string, raised here as a plain Exception;
        /// otherwise the result is the Function that owns the current code block, or null when that
        /// block's parent is not a Function.
        /// </summary>
        public Function LocateActiveFrameDomFunction()
        {
            object o = CallDelegate(this.LocateDomFunctionDelegate, null);
            if (o is string)
                throw new Exception(o as string);
            return o as Function;
        }

        private void LocateDomFunctionDelegate(object[] inputs, out object output)
        {
            try
            {
                CodeBlock codeBlock = GetCurrentCodeBlock();

                if (codeBlock == null)
                {
                    output = "could not locate code block";
                    return;
                }
                output =  codeBlock.Parent as Function;
            }
            catch (Exception e)
            {
                output = e.Message;
            }
        }
        /// <summary>
        /// Maps the active frame's method back to a code block in the application's DOM. It takes
        /// the method and declaring type names from the frame, finds the DOM object for the type,
        /// then finds the function or menu inside it by naming patterns, and returns the first
        /// CodeBlock child of what it found. It throws when the type or a menu cannot be found or
        /// an application action is not supported, and returns null when nothing matches.
        /// </summary>
        internal CodeBlock GetCurrentCodeBlock()
        {
            MDbgFunction currentFunction = CurrentFrame.Function;

            string methodName = currentFunction.MethodInfo.Name;

            // DOM full names are compared both with and without single quotes around the method
            // name.
            string methodNameWithQuotes = "'" + methodName + "'";

            string typeName = currentFunction.MethodInfo.DeclaringType.Name;

            ParameterInfo[] methodParams = currentFunction.MethodInfo.GetParameters();

            // Only the part after the first dot is kept: Grp.frmMain becomes frmMain, and A.B.C
            // becomes B.C.
            if (typeName.Contains("."))
            {
                // we might be in a group, strip the group name
                typeName = typeName.Substring(typeName.IndexOf('.') + 1);
            }

            Application theApp = Application.GetApplication();
            SALDOMBase parentChild = null;

            // A static method is looked for directly under the application, so the search over its
            // children below is skipped.
            if (currentFunction.MethodInfo.IsStatic)
            {
                parentChild = theApp;
 
                // A static method is searched for among the application's children. For a method of
                // SAL$App other than SAM_AppStartup the block below is empty, so the name stays as it is.
                if (typeName == "SAL$App" && methodName != "SAM_AppStartup")
                {
                    // Each supported action gets its SAM_ name: StopApplicatoin becomes
                    // SAM_AppExit, SqlError becomes SAM_SqlError, SessionError becomes
                    // SAM_SessionError and NetException becomes SAM_NetException; any other name
                    // throws.
                    if (methodName == "StopApplicatoin")
                        methodName = "SAM_AppExit";
                    else if (methodName == "SqlError")
                        methodName = "SAM_SqlError";
                    else if (methodName == "SessionError")
                        methodName = "SAM_SessionError";
                    else if (methodName == "NetException")
                        methodName = "SAM_NetException";
                    else
                        throw new Exception("Application action " + methodName + " not supported");
                    
                }
            }

            // The first match wins: top-level children are compared by name, and inside each MDI
            // child that is not a GUIClass its direct children are compared too. Deeper nesting is
            // not searched.
            if (parentChild == null)
            {
                foreach (SALDOMBase appChild in theApp.Children)
                {
                    if (appChild.Name == typeName)
                    {
                        // could be a class, structure or group
                        parentChild = appChild;
                        break;
                    }
                    else if (appChild.Type == Datatype.MDI && !(appChild is GUIClass)) // special case this, MDI forms may contain methods so we have to search them if it return is null!!
                    {
                        foreach (SALDOMBase child in appChild.Children)
                        {
                            if (child.Name == typeName)
                            {
                                parentChild = child;
                                break;
                            }
                        }
                    }
                    if (parentChild != null)
                        break;
                }
            }
            if (parentChild == null)
                throw new Exception("could not find dom object for " + typeName);

            SALDOMBase code = null;
            // A single parameter named SAL$WindowsMsgArgs marks a form or toolbar message
            // function. The form name is the text before the first double underscore, so
            // frmMain__pbOk_OnClick gives frmMain. When that equals the type name this branch
            // finds nothing and the general search below handles the method.
            if (methodParams.Length == 1 && methodParams[0].Name == "SAL$WindowsMsgArgs")
            {
                // it is for a form/toolbar function!
                // looks like className___formName___menuMethod or ClassName__formName_methodName
                int nPos = methodName.IndexOf("__");
                if (nPos != -1)
                {
                    string formName = methodName.Substring(0, nPos);
                    // A child named after the form is searched for a Function whose full name ends
                    // with the method name, and the loop stops at that child whether or not a
                    // match was found. Toolbar children are searched one level deeper for the
                    // form.
                    if (formName != typeName)
                    {
                        // maybe its inside a mdi form which means we need to look insie the mdi
                        foreach (SALDOMBase child in parentChild.Children)
                        {
                            if (child.Name == formName)
                            {
                                // should be a form 
                                foreach (SALDOMBase formChild in child.Children)
                                {
                                    if (formChild is Function)
                                    {
                                        if (formChild.FullName.EndsWith(methodName) || formChild.FullName.EndsWith(methodNameWithQuotes))
                                        {
                                            // gotcha
                                            code = formChild;
                                            break;
                                        }
                                    }
                                }
                                break;
                            }

                            else if (child.Type == Datatype.Toolbar)
                            {
                                // maybe its inside a toolbar which means we need to look inside the toolbar
                                foreach (SALDOMBase mchild in child.Children)
                                {
                                    if (mchild.Name == formName)
                                    {
                                        // should be a form 
                                        foreach (SALDOMBase formChild in mchild.Children)
                                        {
                                            if (formChild is Function)
                                            {
                                                if (formChild.FullName.EndsWith(methodName) || formChild.FullName.EndsWith(methodNameWithQuotes))
                                                {
                                                    // gotcha
                                                    code = formChild;
                                                    break;
                                                }
                                            }
                                        }
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            else if (methodParams.Length == 2 && methodParams[0].Name == "SAL$MenuItem")
            {
                // for a menu function, methodname looks like formName_menuItemName and we don't know
                // how many levels deep the item is, so use a search
                Menu menu = null;
                // Two parameters with the first named SAL$MenuItem mark a menu event. The text
                // before the last underscore is the menu item name, found by a depth-first search
                // of each Menu child: mnuFile_Click gives mnuFile. If no menu matches, an
                // exception is raised.
                foreach (SALDOMBase child in parentChild.Children)
                {
                    if (child is Menu)
                    {
                        menu = child as Menu;
                        string shortWidgetName = methodName;
                        int nPos = shortWidgetName.LastIndexOf('_');
                        if (nPos != -1)
                        {
                            shortWidgetName = shortWidgetName.Substring(0, nPos);
                        }
                        menu = this.FindChildMenuItem(menu, shortWidgetName);
                        if (menu != null)
                            break;
                    }
                }

                if (menu == null)
                    throw new Exception("could not find menu dom for event " + methodName);
                code = menu;
            }
            if (code == null)
            {
                // could be a method or an event handler
                // only events have the methodname exactly like the one being debugged
                // so an event will be tLoginCntl_Visible and method will be  'tLoginCntl_OVisible' 
                string oMethodName = "";
                // The text after the first On in the quoted name, closing quote included, becomes
                // the suffix for event matching. Example: OnLoad is quoted as 'OnLoad', On is at
                // index 1, and the suffix is Load', so a Function whose full name ends in Load'
                // matches. Without On, only an exact name match counts.
                int nPos = methodNameWithQuotes.IndexOf("On");
                if (nPos != -1)
                {
                    oMethodName = methodNameWithQuotes.Substring(methodNameWithQuotes.IndexOf("On") + 2);
                }
                foreach (SALDOMBase child in parentChild.Children)
                {
                    if (child is Function)
                    {
                        if (child.Name == methodName || (nPos != -1 && child.FullName.EndsWith(oMethodName)))
                        {
                            // gotcha!
                            code = child;
                            break;
                        }
                    }
                }
            }

            // Only the first CodeBlock among the found object's children is returned; other kinds
            // of children are skipped.
            if (code != null)
            {
                foreach (ISALDOM child in code.Children)
                {
                    CodeBlock block = child as CodeBlock;
                    if (block != null)
                        return block;
                }
            }
            // nope, could not find it.
            return null;
        }
        /// <summary>
        /// Depth-first search by exact name, checking a menu before its children and returning the
        /// first match; children that are not Menu objects are not entered.
        /// </summary>
        private Menu FindChildMenuItem(Menu parentMenu, string childName)
        {
            if (parentMenu.Name == childName)
                return parentMenu;
            // now search children
            foreach (ISALDOM child in parentMenu.Children)
            {
                SALDOMBase menuChild = child as SALDOMBase;
                if (menuChild is Menu)
                {
                    Menu theMenu = FindChildMenuItem(child as Menu, childName);
                    if (theMenu != null)
                        return theMenu;
                }
            }
            return null;
        }
        /// <summary>
        /// Evalates a standard Typhoon Expression!
        /// </summary>
        /// <param name="expression"></param>
        /// <returns></returns>
        public string EvaluateTDExpression(string expression, bool bFormat)
        {
            // The format flag travels to EvaluateDelegate as the string true or false, since the
            // inputs array carries objects. Any failure in the evaluator becomes null here,
            // because the boxed error value is not a string.
            List<string> errors = new List<string>();
            string sFormat;
            if (bFormat)
                sFormat = "true";
            else
                sFormat = "false";

            object result = CallDelegate(this.EvaluateDelegate, new object[] { expression, errors, sFormat });
            return (result as string);
        }
        /// <summary>
        /// Always evaluates with formatting turned on.
        /// </summary>
        public string Evaluate(string expression, List<string> errors)
        {
            object result = CallDelegate(this.EvaluateDelegate, new object[] { expression, errors, "true" });
            return result as string;
        }
        /// <summary>
        /// A new ExpressionEvaluator is built for each call, bound to this debugger.
        /// </summary>
        private void EvaluateDelegate(object[] inputs, out object output)
        {
            string sExpression = inputs[0] as string;
            bool bFormat =  (inputs[2] as string).Equals("true");
            output = new ExpressionEvaluator(this).EvaluateExpression(sExpression, bFormat);
         }
        /// <summary>
        /// If a stop happens 
        /// </summary>
        /// <param name="breakpoint"></param>
        /// <returns></returns>
        private bool EvaluateBreakpointCondition(int breakpoint, List<string> errors)
        {
            // Decides whether a breakpoint stop stands. Breakpoint 0 never stops. Otherwise the
            // result is true when the condition is empty, when its value is true, or when
            // evaluation did not complete, so a condition that fails to evaluate stops the program
            // rather than being passed over.
            if (breakpoint == 0)
                return false;
            // Example: breakpoint 3 reads conditions[2].
            string condition = this.conditions[breakpoint - 1];
            if (string.IsNullOrEmpty(condition))
                return true;
            string value;
            StopReason result;
            // With a compiler, its Evaluate supplies both the value and the completion status, and
            // the value must be exactly true in lower case to stop.
            if (this.compiler != null)
                this.compiler.Evaluate(condition, this, errors, out value, out result);
            else
            {
                // Without the IDE's compiler the condition is evaluated here; any answer other
                // than TRUE or FALSE is the evaluator's error message.
                string text = this.EvaluateTDExpression(condition, false);
                value = text.ToLowerInvariant();
                // Example: TRUE lowers to true and counts as complete; any other answer, such as
                // an error message, is kept in errors and the breakpoint stops.
                result = (value == "true" || value == "false") ? StopReason.EvalComplete : StopReason.UserError;
                if (result != StopReason.EvalComplete)
                    errors.Add(text);
            }
            return (result != StopReason.EvalComplete) || "true".Equals(value);
        }
        /// <summary>
        /// Calls the selected function with the given arguments.
        /// </summary>
        /// <param name="method">The name of the function to call.</param>
        /// <param name="token">The token of the function to call.</param>
        /// <param name="arguments">The arguments to the function.</param>
        /// <param name="variableName">Return parameter. The name of the variable that holds the return result.  May be null.</param>
        /// <returns>The trace line of the function call, if a stop was triggered.</returns>
        public StopReason EvaluateFunctionCall(string method, int token, string[] arguments, out string variableName)
        {
            // Unlike most public methods this does not dispatch through CallDelegate; a caller on
            // any other apartment gets an exception.
            if (Thread.CurrentThread.GetApartmentState() != ApartmentState.MTA)
            {
                throw new Exception("EvaluateFunctionCall must be called from an MTA thread");
            }
            // resolve function
            MDbgFunction f = null;
            CorAppDomain ad = this.ActiveThread.CorThread.AppDomain;
            CorEval eval = this.ActiveThread.CorThread.CreateEval();
            CorValue[] parameters = new CorValue[arguments.Length];
            variableName = null;
            // resolve parameters
            for (int i = 0; i < arguments.Length; i++)
            {
                string arg = arguments[i];
                CorValue v = null;
                // Only the exact upper-case text NULL becomes a null object reference; NewObject,
                // by contrast, accepts null in any case.
                if (arg == "NULL")
                {
                    v = eval.CreateValue(CorElementType.ELEMENT_TYPE_CLASS, null);
                }
                else
                {
                    v = this.ParseExpression(arg, this.ActiveProcess, this.CurrentFrame);
                }
                // One unresolvable argument aborts the call with UserError before the function is
                // looked up.
                if (v == null)
                {
                    return StopReason.UserError;
                }
                CorGenericValue g = v as CorGenericValue;
                if (g != null)
                {
                    parameters[i] = v;
                    continue;
                }
                // Heap values are passed as a new class reference pointing at the same object
                // address, so the argument refers to that object.
                CorHeapValue hv = v.CastToHeapValue();
                if (hv != null)
                {
                    CorReferenceValue r = eval.CreateValue(CorElementType.ELEMENT_TYPE_CLASS, null).CastToReferenceValue();
                    r.Value = hv.Address;
                    parameters[i] = r;
                    continue;
                }
                parameters[i] = v;
            }
            // The function is found by name and token in the active thread's app domain; no match
            // gives UserError.
            f = this.ActiveProcess.ResolveFunctionNameFromScope(method, token, ad);
            if (f == null)
            {
                return StopReason.UserError;
            }
            // CallFunction only sets the call up; WaitForEvalToComplete resumes the process so the
            // call actually runs.
            eval.CallFunction(f.CorFunction, parameters);
            return this.WaitForEvalToComplete(out variableName);
        }
        /// <summary>
        /// Gets all the local variable names.
        /// </summary>
        /// <returns>The local variables, plus the parameters of the function.</returns>
        public string[] GetLocalVariableNames()
        {
            object result = CallDelegate(this.GetLocalVariableNamesDelegate, null);
            return result as string[];
        }
        /// <summary>
        /// Local names come first, then parameter names, both taken from the current frame, so a
        /// frame selected by SwitchToFrame changes the result.
        /// </summary>
        private void GetLocalVariableNamesDelegate(object[] inputs, out object output)
        {
            List<string> vars = new List<string>();
            MDbgFrame currentFrame = this.CurrentFrame;
            MDbgFunction function = currentFrame.Function;
            MDbgValue[] values = (currentFrame.Function.GetActiveLocalVars(currentFrame));
            foreach (MDbgValue v in values)
            {
                vars.Add(v.Name);
            }
            values = function.GetArguments(currentFrame);
            foreach (MDbgValue p in values)
            {
                vars.Add(p.Name);
            }
            output = vars.ToArray();
        }
        /// <summary>
        /// Gets a MDbgValue from ResolveVariable.  Always
        /// switches back to the top of the call stack for the
        /// active thread after it's completed
        /// </summary>
        /// <param name="name">Name of variable to resolve</param>
        /// <param name="frameNumber">Stack frame.  Topmost frame is 0.  
        /// Any other number switches to that frame before resolving the variable.</param>
        internal MDbgValue GetVariable(string name, int frameNumber)
        {
            // Frame 0 is never switched to or from here; any other number moves to that frame and
            // afterwards back to frame 0, whatever frame was current before.
            if (frameNumber != 0)
            {
                SwitchToFrame(frameNumber);
            }
            MDbgValue value = ActiveProcess.ResolveVariable(name, CurrentFrame);
            // A name not found as a local or argument is tried again as a member of this, so count
            // can resolve to this.count.
            if (value == null)
            {
                value = ActiveProcess.ResolveVariable("this." + name, CurrentFrame);
            }
            if (frameNumber != 0)
            {
                SwitchToFrame(0);
            }
            return value;
        }
        /// <summary>
        /// Returns a string representation of the given variable, and 
        /// puts the string representation in the last parameter.  
        /// </summary>
        /// <param name="name">The name of the variable.</param>
        /// <param name="frameNumber">Stack frame.  Topmost frame is 0.
        ///</param>
        /// <param name="value">The (out) string value of the variable.</param>
        /// <returns>False if the variable doesn't exist or it does exist but we couldn't get the value as a string</returns>
        public bool GetVariableAsString(string name, int frameNumber, out string value)
        {
            object result = CallDelegate(this.GetVariableAsStringDelegate, new object[] { name, frameNumber });

            // The sentinel is compared by reference; any other result counts as found and is cast
            // to string.
            if (result == VARIABLE_NOT_FOUND)
            {
                value = null;
                return false;
            }
            value = result as string;
            return true;
        }
        /// <summary>
        /// Exceptions while resolving are reported as not found, the same as a null value; an
        /// exception from GetStringValue instead reaches CallDelegate, which turns it into its
        /// error value.
        /// </summary>
        private void GetVariableAsStringDelegate(object[] inputs, out object output)
        {
            string name = inputs[0] as string;
            int frameNumber = (int)inputs[1];
            MDbgValue value = null;
            try
            {
                value = this.GetVariable(name, frameNumber);
            }
            catch
            {
                output = VARIABLE_NOT_FOUND;
                return;
            }
            if (value == null)
            {
                output = VARIABLE_NOT_FOUND;
                return;
            }
            output = value.GetStringValue(1, true);
        }
        /// <summary>
        /// Returns at once when called off an MTA thread; the stop is reported later through
        /// DebuggerStopped when WaitForApplicationToStop finishes.
        /// </summary>
        public void Go()
        {
            CallDelegate(this.GoDelegate, null);
        }
        private void GoDelegate(object[] inputs)
        {
            this.WaitForApplicationToStop((this.ActiveProcess.Go()));
        }
        public void KillActiveProcess()
        {
            CallDelegate(this.KillActiveProcessDelegate, null);
        }

        /// <summary>
        /// Kills through the engine and waits for it; if that throws, the operating-system process
        /// with the same id is killed instead, and any failure there is ignored. A forced garbage
        /// collection with a wait for finalizers follows before returning.
        /// </summary>
        private void KillActiveProcessDelegate(object[] inputs, out object output)
        {
            MDbgProcess proc = this.ActiveProcess;
            try
            {
                proc.Kill().WaitOne();
            }
            catch
            {
                try
                {
                    System.Diagnostics.Process p = System.Diagnostics.Process.GetProcessById(proc.CorProcess.Id);
                    p.Kill();
                }
                catch
                {
                }
            }
            proc = null;
            GC.Collect();
            GC.WaitForPendingFinalizers();
            output = null;
        }

        /// <summary>
        /// Calls the given constructor method with the provided arguments.
        /// </summary>
        /// <param name="className">The name of the class.</param>
        /// <param name="token">The token of the constructor method.</param>
        /// <param name="arguments">The arguments to pass to the constructor.</param>
        /// <param name="variableName">The name of the variable that is created.</param>
        /// <returns>The stop reason of the call, hopefully EvalComplete.</returns>
        public StopReason NewObject(string className, int token, string[] arguments, out string variableName)
        {
            // Like EvaluateFunctionCall, this requires an MTA caller. Each argument is first
            // resolved as a variable in the current frame; only unresolved text falls back to
            // literals: null in any case, text starting with a double quote, or an int. Example:
            // 42 becomes the I4 value 42, while 4.2 or true give UserError. The constructor is
            // found by class name, the .ctor name and the token.
            if (Thread.CurrentThread.GetApartmentState() != ApartmentState.MTA)
            {
                throw new Exception("EvaluateFunctionCall must be called from an MTA thread");
            }
            MDbgFunction f = null;
            CorEval eval;
            CorValue[] parameters = new CorValue[arguments.Length];
            CorType[] types = new CorType[arguments.Length];
            variableName = null;
            eval = this.ActiveProcess.Threads.Active.CorThread.CreateEval();
            for (int i = 0; i < arguments.Length; i++)
            {
                string arg = arguments[i];
                MDbgValue value = this.ActiveProcess.ResolveVariable(arg, this.CurrentFrame);
                if (value == null)
                {
                    //do a bit of custom checking
                    if (string.Compare(arg, "null", true) == 0)
                    {
                        parameters[i] = eval.CreateValue(CorElementType.ELEMENT_TYPE_CLASS, null);
                        types[i] = parameters[i].ExactType;
                    }
                    else if (arg.StartsWith("\""))
                    {
                        // CreateString also needs a closing quote, so "abc without one gives null
                        // and thus UserError.
                        CorReferenceValue v = this.CreateString(arg);
                        if (v == null)
                        {
                            return StopReason.UserError;
                        }
                        parameters[i] = v;
                        types[i] = v.ExactType;
                    }
                    else
                    {
                        int intArg;
                        if (!int.TryParse(arg, out intArg))
                        {
                            return StopReason.UserError;
                        }
                        CorGenericValue v = eval.CreateValue(CorElementType.ELEMENT_TYPE_I4, null).CastToGenericValue();
                        v.SetValue(intArg);
                        parameters[i] = v;
                        types[i] = parameters[i].ExactType;
                    }
                    continue;
                }
                parameters[i] = value.CorValue;
                types[i] = value.CorValue.ExactType;
            }
            f = this.ActiveProcess.ResolveFunctionName(null, className, ".ctor", token, this.ActiveThread.CorThread.AppDomain);
            if (f == null)
            {
                return StopReason.UserError;
            }
            // The object is created through a parameterized-object evaluation, and
            // WaitForEvalToComplete stores the new instance in a debugger variable.
            eval.NewParameterizedObject(f.CorFunction, null, parameters);
            return this.WaitForEvalToComplete(out variableName);
        }
        public void Quit()
        {
            CallDelegate(this.QuitDelegate, null);
        }

        /// <summary>
        /// Processes are copied into a separate list first, so the collection is not enumerated
        /// while processes are killed. Each live one is made active before KillActiveProcess, which
        /// acts on the active process; on this MTA worker that call runs inline.
        /// </summary>
        private void QuitDelegate(object[] input, out object output)
        {
            ArrayList procs = new ArrayList();
            foreach (MDbgProcess p in this.Processes)
            {
                procs.Add(p);
            }
            foreach (MDbgProcess proc in procs)
            {
                if (proc.IsAlive)
                {
                    this.ActiveProcess = proc;
                    this.KillActiveProcess();
                }
            }
            output = null;
        }
        public void RemoveBreakpoint(int breakpointNumber)
        {
            CallDelegate(this.RemoveBreakpointDelegate, new object[]{breakpointNumber});
        }
        /// <summary>
        /// Any engine error while finding or deleting the breakpoint is swallowed; the condition
        /// entry for the number is kept so later numbers still line up.
        /// </summary>
        private void RemoveBreakpointDelegate(object[] input, out object output)
        {
            int breakpointNumber = (int)input[0];
            try
            {
                MDbgBreakpoint bp = this.ActiveProcess.Breakpoints[breakpointNumber];
                if (bp != null)
                {
                    bp.Delete();
                }
            }
            catch
            {
            }
            // This clears the pending breakpoint with the same number, which follows the numbered
            // ones. Slots are set to null rather than removed, so the numbers of later entries do
            // not shift.
            int pending = breakpointNumber - this.conditions.Count;
            // Example: with 3 conditions and 2 pending breakpoints, number 5 gives pending 2 and
            // empties the second slot; number 2 gives a negative value and leaves the pending list
            // alone.
            if (pending > 0 && pending <= this.initialBreakpoints.Count)
            {
                this.initialBreakpoints[pending - 1] = null;
            }
            output = null;
        }
        /// <summary>
        /// Returns FileNotFound without touching the engine when the program file is missing;
        /// otherwise the first accepted stop of the new process is returned.
        /// </summary>
        public StopReason Run(string program, string arguments)
        {
            FileInfo info = new FileInfo(program);
            if (!info.Exists)
            {
                return StopReason.FileNotFound;
            }
            return (StopReason)CallDelegate(this.RunDelegate, new object[] { program, arguments });
        }
        private void RunDelegate(object[] inputs, out object output)
        {
            SortedList<int, object> l = new SortedList<int, object>();
            string program = inputs[0] as string;
            string arguments = inputs[1] as string;
 
 
            // The runtime version to debug with is read from the program file itself.
            string version = CorDebugger.GetDebuggerVersionFromFile(program);
            MDbgProcess newProc;
            // An existing active process is replaced: its breakpoint locations are saved by number
            // first, then it is killed.
            if (this.Processes.HaveActive)
            {
                // save all breakpoint locations by number so we can put them in the new debugging session.
                foreach (MDbgBreakpoint bp in this.ActiveProcess.Breakpoints)
                {
                    l.Add(bp.Number, bp.Location);
                }
                this.KillActiveProcess();
            }

            newProc = this.Processes.CreateLocalProcess(version);
            newProc.DebugMode = DebugModeFlag.Debug;
            newProc.CreateProcess(program, arguments);
            // The engine numbers a new process's breakpoints from 1 again. Each saved breakpoint is
            // created again under its own number, which its condition is kept by; the number of a
            // removed one is taken by a breakpoint deleted at once.
            for (int number = 1; number <= this.conditions.Count; number++)
            {
                // Example: with 3 conditions and saved breakpoints 1 and 3, breakpoints 1 and 3
                // are recreated at their locations and the placeholder created as number 2 is
                // deleted, so numbers and conditions still match.
                MDbgBreakpoint bp = newProc.Breakpoints.CreateBreakpoint(l.ContainsKey(number) ? l[number] : new BreakpointLineNumberLocation("", 0));
                if (!l.ContainsKey(number))
                    bp.Delete();
            }
            int bpNumber;
            // Pending breakpoints are applied after the process is created. Each is recorded again
            // through SetBreakpoint under the number it was given; a removed one takes its number
            // and is deleted at once. The pending list is then cleared.
            foreach (BreakPointInfo info in this.initialBreakpoints)
            {
                if (info == null)
                {
                    newProc.Breakpoints.CreateBreakpoint(new BreakpointLineNumberLocation("", 0)).Delete();
                    this.conditions.Add(null);
                    continue;
                }
                this.SetBreakpoint(info.file, info.line, info.condition, out bpNumber);
            }
            this.initialBreakpoints.Clear();
            // Resumes the new process; the loop below then passes over breakpoints whose
            // conditions are false.
            newProc.Go().WaitOne();
            // As in Go, a breakpoint whose condition is false is passed over. The stop is read
            // before the condition, whose evaluations stop the process again.
            object stop;
            while ((stop = this.CoreStopReason) is BreakpointHitStopReason &&
                !this.EvaluateBreakpointCondition(((BreakpointHitStopReason)stop).Breakpoint.Number, new List<string>()))
            {
                newProc.Go().WaitOne();
            }
            // This stop goes back to the caller as a value; no DebuggerStopped event is raised for
            // it.
            output = this.GetStopReason(stop);
        }
        public StopReason RunBrowserApp(string xbap)
        {
            FileInfo info = new FileInfo(xbap);
            if (!info.Exists)
            {
                return StopReason.FileNotFound;
            }
            return (StopReason)CallDelegate(this.RunBrowserAppDelegate, new object[] { xbap });
        }

        /// <summary>
        /// Starts the host from the system directory with -debug and the quoted path, then attaches
        /// by process id. The runtime is v2.0 unless the host's major file version is 4 and a .NET
        /// 4 runtime was found at startup, in which case v4.0 is used. Only the first stop after
        /// resuming is reported, with no breakpoint condition check.
        /// </summary>
        private void RunBrowserAppDelegate(object[] inputs, out object output)
        {
            string xbap = inputs[0] as string;
            ProcessStartInfo startInfo = new ProcessStartInfo();
            Process proc;
            MDbgProcess newProc;
            string runtime = "v2.0";
            if (string.IsNullOrEmpty(startInfo.FileName))
            {
                startInfo.FileName = Path.Combine(Environment.SystemDirectory, "PresentationHost.exe");
                FileVersionInfo ft = FileVersionInfo.GetVersionInfo(startInfo.FileName);
                if (ft.FileMajorPart == 4)
                {
                    if (isNET4Installed)
                        runtime = "v4.0";
                }
            }
 

            startInfo.Arguments = "-debug \"" + xbap + "\"";
            proc = Process.Start(startInfo);
            newProc = this.debugger.Attach(proc.Id, runtime);
            newProc.Go().WaitOne();
            output = this.GetStopReason(this.CoreStopReason);
        }
        public void SetBreakpoint(string file, int magicNumber, out int breakpointNumber)
        {
            this.SetBreakpoint(file, magicNumber, null, out breakpointNumber);
        }
        /// <summary>
        /// The shorter overload passes a null condition, so that breakpoint always stops. The
        /// number comes back through CallDelegate as an int.
        /// </summary>
        public void SetBreakpoint(string file, int magicNumber, string condition, out int breakpointNumber)
        {
            breakpointNumber = (int)CallDelegate(this.SetBreakpointDelegate, new object[] { file, magicNumber, condition});
        }

        private void SetBreakpointDelegate(object[] inputs, out object output)
        {
            string file = inputs[0] as string;
            int magicNumber = (int)inputs[1];
            string condition = inputs[2] as string;
            // Example: with 4 conditions and no pending entries, a failure here records a pending
            // breakpoint numbered 5, and RunDelegate later recreates it as breakpoint 5 after the
            // 4 existing numbers.
            try
            {
                // set breakpoint and add it to the condition dictionary
                BreakpointLineNumberLocation info = new BreakpointLineNumberLocation(file, magicNumber);
                // The returned number is the engine's, which numbers breakpoints as it creates
                // them, and conditions is appended in the same order. This keeps condition index
                // number minus one in step with the breakpoint number.
                output = this.ActiveProcess.Breakpoints.CreateBreakpoint(info).Number;
                this.conditions.Add(condition);
            }
            catch
            {
                // wasn't there, add it so when the next process starts, we'll stop
                this.initialBreakpoints.Add(new BreakPointInfo(file, magicNumber, condition));
                // Pending breakpoints are numbered as Run will number them: after the breakpoints
                // already numbered, in the order of the pending list.
                output = this.conditions.Count + this.initialBreakpoints.Count;
            }
        }

        /// <summary>
        /// Returns true only when the new value was stored.
        /// </summary>
        public bool SetVariable(string name, int frameNumber, string value)
        {
            return (bool)CallDelegate(this.SetVariableDelegate, new object[]{ name, frameNumber, value});
        }

        /// <summary>
        /// Turns the text into a debuggee value and stores it: a literal through
        /// CreatePrimitiveValue, quoted text through CreateString, or else another variable's value
        /// by name. Returns false for an unknown variable, empty text, an unresolved source name, a
        /// generic value aimed at a non-generic variable, or a type mismatch.
        /// </summary>
        private void SetVariableDelegate(object[] inputs, out object output)
        {
            string name = inputs[0] as string;
            int frameNumber = (int)inputs[1];
            string value = inputs[2] as string;
            MDbgValue vr = this.GetVariable(name, frameNumber);
            output = false;
            if (vr == null || value.Length == 0)
            {
                return;
            }
            // A Number or Date variable takes a number or text converted in the debuggee as the
            // evaluator converts it; that evaluation resumes the process, so the variable is
            // resolved again.
            foreach (Datatype salType in new Datatype[] { Datatype.Decimal, Datatype.Date })
            {
                // A variable counts as Number or Date when that Datatype's IL type string, built
                // with an empty prefix, ends in ] followed by the variable's type name.
                if (salType.ToILString("", false).EndsWith("]" + vr.TypeName) && (RepresentsPrimitiveValue(value) || value[0] == '"'))
                {
                    value = new ExpressionEvaluator(this).ConvertString(value, salType);
                    vr = this.GetVariable(name, frameNumber);
                }
            }
            CorValue val;
            if (RepresentsPrimitiveValue(value))
            {
                val = CreatePrimitiveValue(value);
            }
            else if (value[0] == '"' && value[value.Length - 1] == '"')
            {
                val = CreateString(value);
            }
            else
            {
                MDbgValue other = this.ActiveProcess.ResolveVariable(value, this.ActiveProcess.Threads.Active.CurrentFrame);
                if (other == null)
                {
                    return;
                }
                val = other.CorValue;
            }
            // A generic value is only stored into a variable that itself holds a generic value;
            // MDbgValueWrongTypeException leaves output false.
            CorGenericValue cgv = val as CorGenericValue;
            bool referenceValue = val is CorReferenceValue;
            if (cgv != null)
            {
                CorValue cVal = vr.CorValue;
                if ((cVal == null) || (cVal.CastToGenericValue() == null))
                {
                    return;
                }
                try
                {
                    vr.Value = val;
                }
                catch (MDbgValueWrongTypeException)
                {
                    return;
                }

            }
            else if (referenceValue)
            {
                // The variable is looked up again before storing a reference, since CreateString
                // may have resumed the process after vr was resolved.
                vr = this.GetVariable(name, frameNumber);
                vr.Value = val;
            }
            else
            {
                // Heap values are not stored; other values go in as generic values when they cast
                // to one, otherwise as references.
                if (val.CastToHeapValue() != null)
                {
                    return;
                }
                if (val.CastToGenericValue() != null)
                {
                    vr.Value = val.CastToGenericValue();
                }
                else
                {
                    vr.Value = val.CastToReferenceValue();
                }
            }

            output = true;
        }

        /// <summary>
        /// Like Go, this returns at once when called off an MTA thread; StepIntoDelegate records
        /// the starting position before stepping.
        /// </summary>
        public void StepInto()
        {
            CallDelegate(this.StepIntoDelegate, null);
        }
        /// <summary>
        /// Reports 0 when the call stack could not be read.
        /// </summary>
        public void GetCallStackLength(ref int nLength)
        {
            TDPosition[] TDCallStack = this.CallStack;
            if (TDCallStack != null)
                nLength = TDCallStack.Length;
            else
                nLength = 0;

        }
        public void GetCallStack(ref TDPosition[] TDCallStack)
        {
            TDCallStack = this.CallStack;
        }
        private void StepIntoDelegate(object[] inputs)
        {
            this.positionBeforeStep = this.CurrentPosition;
            this.WaitForApplicationToStop((this.ActiveProcess.StepInto(false)));
        }
        /// <summary>
        /// The starting position is recorded here and again inside StepOverDelegate just before the
        /// step is issued.
        /// </summary>
        public void StepOver()
        {
            this.positionBeforeStep = this.CurrentPosition;
            CallDelegate(this.StepOverDelegate, null);
        }
        private void StepOverDelegate(object[] inputs)
        {
            this.positionBeforeStep = this.CurrentPosition;
            this.WaitForApplicationToStop((this.ActiveProcess.StepOver(false)));
        }
        /// <summary>
        /// No starting position is recorded for a step out, so the comparison in
        /// WaitForApplicationToStop uses whatever the last step into or over stored.
        /// </summary>
        public void StepOut()
        {
            CallDelegate(this.StepOutDelegate, null);
        }

        private void StepOutDelegate(object[] inputs)
        {
            this.WaitForApplicationToStop((this.ActiveProcess.StepOut()));
        }
        #endregion debugger methods
        /// <summary>
        /// Runs once per AppDomain before the class is first used, so the .NET 4 check is made a
        /// single time.
        /// </summary>
        static TDDebugger()
        {
            TDDebugger.isNET4Installed = Typhoon.Utils.NETVersionIsInstalled(NetRuntimeTarget.FourX);
        }
    }
}
