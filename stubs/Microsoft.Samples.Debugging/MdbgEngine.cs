// Stand-in for the MDbg engine (outside code; ICorDebug does not exist under Mono). A process runs
// the run it is given for its program file: one call stack per step, each frame with its method,
// source position and variables. Go runs to the next breakpoint, the steps follow the stack depth,
// a step whose top frame has no source position waits (as in a message loop) until AsyncStop, and
// evaluations run when the process next goes.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Microsoft.Samples.Debugging.CorDebug;
using Microsoft.Samples.Debugging.CorDebug.NativeApi;

namespace Microsoft.Samples.Debugging.MdbgEngine
{
    public enum DebugModeFlag { Default, Debug }

    public class MDbgException : Exception
    {
        public MDbgException(string message) : base(message) { }
    }

    public class MDbgValueWrongTypeException : MDbgException
    {
        public MDbgValueWrongTypeException() : base("wrong type of value") { }
    }

    public class MDbgOptions
    {
        /// <summary>
        /// The stub never reads StopOnException, so runs never stop on exceptions, while in MDbg
        /// setting it stops the process when the debuggee throws.
        /// </summary>
        public bool StopOnException { get; set; }
        public bool StopOnModuleLoad { get; set; }
    }

    public class MDbgEngine
    {
        public MDbgEngine()
        {
            Options = new MDbgOptions();
            Processes = new MDbgProcessCollection(this);
        }

        public MDbgOptions Options { get; private set; }
        public MDbgProcessCollection Processes { get; private set; }

        /// <summary>
        /// Instead of joining the running process, this replays, from its first step, the run given
        /// for that process's main module file name, and version is ignored.
        /// </summary>
        public MDbgProcess Attach(int processId, string version)
        {
            MDbgProcess proc = Processes.CreateLocalProcess(version);
            proc.CreateProcess(System.Diagnostics.Process.GetProcessById(processId).MainModule.FileName, null);
            return proc;
        }
    }

    public class MDbgProcessCollection : IEnumerable
    {
        readonly MDbgEngine engine;
        readonly List<MDbgProcess> processes = new List<MDbgProcess>();
        MDbgProcess active;

        internal MDbgProcessCollection(MDbgEngine engine) { this.engine = engine; }

        public MDbgProcess Active
        {
            get
            {
                if (active == null)
                    throw new MDbgException("no active process");
                return active;
            }
            set { active = value; }
        }

        public bool HaveActive { get { return active != null; } }

        public MDbgProcess CreateLocalProcess(string version)
        {
            MDbgProcess proc = new MDbgProcess(engine, this);
            processes.Add(proc);
            active = proc;
            return proc;
        }

        internal void Remove(MDbgProcess proc)
        {
            processes.Remove(proc);
            if (active == proc)
                active = processes.LastOrDefault();
        }

        public IEnumerator GetEnumerator() { return processes.ToList().GetEnumerator(); }
    }

    public class MDbgProcess
    {
        /// <summary>The run each program is given, by program file name: one call stack (top frame first) per step.</summary>
        public static readonly Dictionary<string, IList<MDbgFrame[]>> GivenRuns = new Dictionary<string, IList<MDbgFrame[]>>(StringComparer.OrdinalIgnoreCase);

        readonly MDbgEngine engine;
        readonly MDbgProcessCollection owner;
        IList<MDbgFrame[]> run;
        int step = -1;
        object pendingStop;
        CorEval pendingEval;
        ManualResetEvent running;

        internal MDbgProcess(MDbgEngine engine, MDbgProcessCollection owner)
        {
            this.engine = engine;
            this.owner = owner;
            Breakpoints = new MDbgBreakpointCollection();
            DebuggerVars = new MDbgDebuggerVarCollection();
            Threads = new MDbgThreadCollection();
            Threads.Active.CorThread.Queue = e => { pendingEval = e; return true; };
            CorProcess = new CorProcess();
        }

        public DebugModeFlag DebugMode { get; set; }
        public MDbgBreakpointCollection Breakpoints { get; private set; }
        public MDbgDebuggerVarCollection DebuggerVars { get; private set; }
        public MDbgThreadCollection Threads { get; private set; }
        public CorProcess CorProcess { get; private set; }
        public object StopReason { get; private set; }
        public bool IsAlive { get; private set; }
        public bool IsRunning { get { return running != null; } }

        /// <summary>
        /// arguments are ignored because no program starts: the process only replays the run given
        /// under the program's file name.
        /// </summary>
        public void CreateProcess(string program, string arguments)
        {
            if (!GivenRuns.TryGetValue(Path.GetFileName(program), out run))
                throw new MDbgException("no run is given for " + program);
            IsAlive = true;
            if (engine.Options.StopOnModuleLoad)
                pendingStop = new ModuleLoadedStopReason(new MDbgModule(Path.GetFullPath(program)));
        }

        public WaitHandle Go() { return Resume(-1, false); }
        /// <summary>
        /// nativeStepping is ignored by all three steps.
        /// </summary>
        public WaitHandle StepInto(bool nativeStepping) { return Resume(int.MaxValue, true); }
        public WaitHandle StepOver(bool nativeStepping) { return Resume(Threads.Active.Stack.Length, true); }
        public WaitHandle StepOut() { return Resume(Threads.Active.Stack.Length - 1, true); }

        public WaitHandle AsyncStop()
        {
            lock (this)
            {
                ManualResetEvent handle = running;
                running = null;
                if (handle != null)
                {
                    StopReason = new AsyncStopStopReason();
                    handle.Set();
                }
                return new ManualResetEvent(true);
            }
        }

        public WaitHandle Kill()
        {
            lock (this)
            {
                if (running != null)
                    running.Set();
                running = null;
                Exit();
                owner.Remove(this);
                return new ManualResetEvent(true);
            }
        }

        void Exit()
        {
            IsAlive = false;
            StopReason = new ProcessExitedStopReason();
            Threads.Active.SetStack(new MDbgFrame[0]);
        }

        /// <summary>
        /// Runs the pending evaluation or stop, else steps on until a breakpoint, the end of the
        /// run, or (when stepping) a stack no deeper than maxDepth. Go waits at a native top frame.
        /// </summary>
        WaitHandle Resume(int maxDepth, bool stepping)
        {
            lock (this)
            {
                if (pendingEval != null)
                {
                    CorEval eval = pendingEval;
                    pendingEval = null;
                    try
                    {
                        eval.Result = eval.Work();
                        StopReason = new EvalCompleteStopReason(eval);
                    }
                    catch (Exception e)
                    {
                        // An evaluation that throws ends with ExceptionThrownStopReason, a null
                        // frame and the exception as Result, where MDbg reports an
                        // EvalExceptionStopReason.
                        eval.Result = CorValue.Of(e, e.GetType());
                        StopReason = new ExceptionThrownStopReason(null, CorDebugExceptionCallbackType.DEBUG_EXCEPTION_UNHANDLED);
                    }
                    return new ManualResetEvent(true);
                }
                if (pendingStop != null)
                {
                    StopReason = pendingStop;
                    pendingStop = null;
                    return new ManualResetEvent(true);
                }
                while (true)
                {
                    if (++step >= run.Count)
                    {
                        Exit();
                        return new ManualResetEvent(true);
                    }
                    MDbgFrame[] stack = run[step];
                    Threads.Active.SetStack(stack);
                    MDbgBreakpoint hit = Breakpoints.HitAt(stack[0].SourcePosition);
                    if (hit != null)
                    {
                        StopReason = new BreakpointHitStopReason(hit);
                        return new ManualResetEvent(true);
                    }
                    if (stepping && stack.Length <= maxDepth)
                    {
                        StopReason = new StepCompleteStopReason();
                        return new ManualResetEvent(true);
                    }
                    if (!stepping && stack[0].SourcePosition == null)
                    {
                        running = new ManualResetEvent(false);
                        return running;
                    }
                }
            }
        }

        /// <summary>Resolves "name", "this" or "$debuggerVar", followed by ".field" or ".property" parts.</summary>
        public MDbgValue ResolveVariable(string variableName, MDbgFrame scope)
        {
            string[] parts = variableName.Split('.');
            MDbgValue value;
            if (parts[0].StartsWith("$"))
            {
                MDbgDebuggerVar dv = DebuggerVars.Find(parts[0]);
                if (dv == null || dv.Value == null)
                    return null;
                value = new MDbgValue(parts[0], dv.Value.Type, () => dv.Value.Object, v => dv.Value = CorValue.Of(v, dv.Value.Type));
            }
            else if (scope == null)
                return null;
            else if (parts[0] == "this")
            {
                if (scope.This == null)
                    return null;
                value = new MDbgValue("this", scope.This.GetType(), () => scope.This, null);
            }
            else if (scope.Variables != null && scope.Variables.ContainsKey(parts[0]))
                value = MDbgValue.Of(scope.Variables, parts[0]);
            else
                return null;
            for (int i = 1; i < parts.Length && value != null; i++)
                value = value.Member(parts[i]);
            return value;
        }

        public MDbgFunction ResolveFunctionNameFromScope(string functionName, int token, CorAppDomain appDomain)
        {
            int dot = functionName.LastIndexOf('.');
            return dot < 0 ? null : ResolveFunctionName(null, functionName.Substring(0, dot), functionName.Substring(dot + 1), token, appDomain);
        }

        /// <summary>The class name may start with "module!"; the module is the assembly's name.</summary>
        public MDbgFunction ResolveFunctionName(string moduleName, string className, string functionName, int token, CorAppDomain appDomain)
        {
            int bang = className.IndexOf('!');
            if (bang >= 0)
            {
                moduleName = className.Substring(0, bang);
                className = className.Substring(bang + 1);
            }
            IEnumerable<Assembly> modules = AppDomain.CurrentDomain.GetAssemblies();
            if (moduleName != null)
            {
                // The named module is loaded into this process, the debuggee, when it is not yet.
                modules = modules.Where(a => string.Equals(a.GetName().Name, moduleName, StringComparison.OrdinalIgnoreCase));
                if (!modules.Any())
                    modules = new[] { Assembly.Load(moduleName) };
            }
            Type type = modules.Select(a => a.GetType(className)).FirstOrDefault(t => t != null);
            if (type == null)
                return null;
            const BindingFlags all = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;
            MethodBase[] candidates = functionName == ".ctor" ? (MethodBase[])type.GetConstructors(all)
                : type.GetMethods(all).Where(m => m.Name == functionName).ToArray();
            return candidates.Length == 0 ? null : new MDbgFunction(new CorFunction(candidates));
        }
    }

    public class MDbgModule
    {
        internal MDbgModule(string name) { CorModule = new CorModule(name); }
        public CorModule CorModule { get; private set; }
    }

    public class MDbgThreadCollection
    {
        /// <summary>
        /// Holds a single thread that owns every stack of the run and every evaluation, where MDbg
        /// lists each thread of the debuggee.
        /// </summary>
        internal MDbgThreadCollection() { Active = new MDbgThread(); }
        public MDbgThread Active { get; private set; }
    }

    public class MDbgThread
    {
        internal MDbgFrame[] Stack = new MDbgFrame[0];
        MDbgFrame current;

        internal MDbgThread() { CorThread = new CorThread(); }

        internal void SetStack(MDbgFrame[] stack)
        {
            Stack = stack;
            current = null;
            for (int i = 0; i < stack.Length; i++)
                stack[i].NextUp = i + 1 < stack.Length ? stack[i + 1] : null;
        }

        public CorThread CorThread { get; private set; }
        public IEnumerable Frames { get { return Stack; } }
        /// <summary>The innermost frame; NextUp leads to its callers.</summary>
        public MDbgFrame BottomFrame { get { return Stack.Length > 0 ? Stack[0] : null; } }
        public MDbgFrame CurrentFrame { get { return current ?? BottomFrame; } set { current = value; } }
        public MDbgSourcePosition CurrentSourcePosition { get { return CurrentFrame == null ? null : CurrentFrame.SourcePosition; } }
    }

    public class MDbgFrame
    {
        /// <summary>
        /// A frame of a given run: file null for a frame without source (native code). Variables
        /// holds the arguments and locals by name; frames of one call share the same dictionary.
        /// </summary>
        public MDbgFrame(MethodInfo method, string file, int line, int column, IDictionary<string, object> variables, object thisObject)
        {
            Function = new MDbgFunction(method);
            SourcePosition = file == null ? null : new MDbgSourcePosition(file, line, column);
            Variables = variables;
            This = thisObject;
        }

        internal IDictionary<string, object> Variables { get; private set; }
        internal object This { get; private set; }
        public MDbgFunction Function { get; private set; }
        public MDbgSourcePosition SourcePosition { get; private set; }
        public MDbgFrame NextUp { get; internal set; }
        public bool IsInfoOnly { get { return false; } }
    }

    public class MDbgFunction
    {
        internal MDbgFunction(MethodInfo method)
        {
            MethodInfo = method;
            CorFunction = new CorFunction(new MethodBase[] { method });
        }

        internal MDbgFunction(CorFunction function)
        {
            CorFunction = function;
            MethodInfo = function.Candidates[0] as MethodInfo;
        }

        public MethodInfo MethodInfo { get; private set; }
        public CorFunction CorFunction { get; private set; }

        /// <summary>
        /// Parameters with no entry in the frame's Variables are left out, so the array can be
        /// shorter than the method's parameter list, unlike MDbg.
        /// </summary>
        public MDbgValue[] GetArguments(MDbgFrame frame)
        {
            return MethodInfo.GetParameters().Select(p => frame.Variables != null && frame.Variables.ContainsKey(p.Name) ? p.Name : null)
                .Where(n => n != null).Select(n => MDbgValue.Of(frame.Variables, n)).ToArray();
        }

        public MDbgValue[] GetActiveLocalVars(MDbgFrame frame)
        {
            HashSet<string> args = new HashSet<string>(MethodInfo.GetParameters().Select(p => p.Name));
            return (frame.Variables ?? new Dictionary<string, object>()).Keys.Where(k => !args.Contains(k))
                .Select(n => MDbgValue.Of(frame.Variables, n)).ToArray();
        }
    }

    public class MDbgValue
    {
        readonly Type type;
        readonly Func<object> get;
        readonly Action<object> set;

        internal MDbgValue(string name, Type type, Func<object> get, Action<object> set)
        {
            Name = name;
            this.type = type;
            this.get = get;
            this.set = set;
        }

        /// <summary>A variable of a frame, typed by the value it holds.</summary>
        internal static MDbgValue Of(IDictionary<string, object> variables, string name)
        {
            object current = variables[name];
            return new MDbgValue(name, current != null ? current.GetType() : typeof(object), () => variables[name], v => variables[name] = v);
        }

        public string Name { get; private set; }
        public string TypeName { get { return type.FullName; } }
        public CorValue CorValue { get { return CorValue.Of(get(), type); } }

        /// <summary>A value of another type is converted only between primitive types.</summary>
        public CorValue Value
        {
            set
            {
                object v = value.Object;
                if (set == null)
                    throw new MDbgException(Name + " cannot be set");
                if (v == null ? type.IsValueType : !type.IsInstanceOfType(v))
                {
                    if (v == null || !type.IsPrimitive || !v.GetType().IsPrimitive)
                        throw new MDbgValueWrongTypeException();
                    v = Convert.ChangeType(v, type);
                }
                set(v);
            }
        }

        /// <summary>
        /// expandDepth and canDoFunceval are ignored: an object prints its own ToString from this
        /// process, where MDbg lists its fields down to expandDepth and calls ToString in the
        /// debuggee only when canDoFunceval allows.
        /// </summary>
        public string GetStringValue(int expandDepth, bool canDoFunceval)
        {
            object v = get();
            if (v == null)
                return "<null>";
            if (v is string)
                return "\"" + v + "\"";
            return v is IFormattable ? ((IFormattable)v).ToString(null, System.Globalization.CultureInfo.InvariantCulture) : v.ToString();
        }

        internal MDbgValue Member(string name)
        {
            object owner = get();
            if (owner == null)
                return null;
            const BindingFlags all = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
            FieldInfo f = owner.GetType().GetField(name, all);
            if (f != null)
                return new MDbgValue(Name + "." + name, f.FieldType, () => f.GetValue(owner), v => f.SetValue(owner, v));
            PropertyInfo p = owner.GetType().GetProperty(name, all);
            if (p != null && p.GetIndexParameters().Length == 0)
                return new MDbgValue(Name + "." + name, p.PropertyType, () => p.GetValue(owner, null), p.CanWrite ? (Action<object>)(v => p.SetValue(owner, v, null)) : null);
            return null;
        }
    }

    public class MDbgDebuggerVar
    {
        internal MDbgDebuggerVar(string name) { Name = name; }
        public string Name { get; private set; }
        public CorValue Value { get; set; }
    }

    public class MDbgDebuggerVarCollection
    {
        readonly Dictionary<string, MDbgDebuggerVar> vars = new Dictionary<string, MDbgDebuggerVar>();

        /// <summary>Gets the variable of that name, creating it when it is new.</summary>
        public MDbgDebuggerVar this[string name]
        {
            get
            {
                MDbgDebuggerVar v;
                if (!vars.TryGetValue(name, out v))
                    vars[name] = v = new MDbgDebuggerVar(name);
                return v;
            }
        }

        internal MDbgDebuggerVar Find(string name)
        {
            MDbgDebuggerVar v;
            vars.TryGetValue(name, out v);
            return v;
        }
    }

    public class MDbgSourcePosition
    {
        internal MDbgSourcePosition(string path, int line, int column)
        {
            Path = path;
            StartLine = line;
            StartColumn = column;
        }

        public string Path { get; private set; }
        public int StartLine { get; private set; }
        public int StartColumn { get; private set; }
    }

    public class BreakpointLineNumberLocation
    {
        public BreakpointLineNumberLocation(string fileName, int lineNumber)
        {
            FileName = fileName;
            LineNumber = lineNumber;
        }

        internal string FileName { get; private set; }
        internal int LineNumber { get; private set; }

        internal bool IsAt(MDbgSourcePosition pos)
        {
            return pos != null && pos.StartLine == LineNumber &&
                string.Equals(System.IO.Path.GetFileName(pos.Path), System.IO.Path.GetFileName(FileName), StringComparison.OrdinalIgnoreCase);
        }
    }

    public class MDbgBreakpoint
    {
        readonly MDbgBreakpointCollection owner;

        internal MDbgBreakpoint(MDbgBreakpointCollection owner, int number, object location)
        {
            this.owner = owner;
            Number = number;
            Location = location;
        }

        public int Number { get; private set; }
        public object Location { get; private set; }
        public void Delete() { owner.Remove(this); }
    }

    public class MDbgBreakpointCollection : IEnumerable
    {
        readonly List<MDbgBreakpoint> breakpoints = new List<MDbgBreakpoint>();
        int nextNumber = 1;

        public MDbgBreakpoint CreateBreakpoint(object location)
        {
            // Only line locations are accepted; MDbg also takes other locations, such as a
            // function, which this stub rejects with MDbgException.
            if (!(location is BreakpointLineNumberLocation))
                throw new MDbgException("unsupported breakpoint location");
            MDbgBreakpoint bp = new MDbgBreakpoint(this, nextNumber++, location);
            breakpoints.Add(bp);
            return bp;
        }

        public int Count { get { return breakpoints.Count; } }
        public MDbgBreakpoint this[int number] { get { return breakpoints.FirstOrDefault(b => b.Number == number); } }
        internal void Remove(MDbgBreakpoint bp) { breakpoints.Remove(bp); }

        internal MDbgBreakpoint HitAt(MDbgSourcePosition pos)
        {
            return breakpoints.FirstOrDefault(b => ((BreakpointLineNumberLocation)b.Location).IsAt(pos));
        }

        public IEnumerator GetEnumerator() { return breakpoints.ToList().GetEnumerator(); }
    }

    public class BreakpointHitStopReason
    {
        internal BreakpointHitStopReason(MDbgBreakpoint breakpoint) { Breakpoint = breakpoint; }
        public MDbgBreakpoint Breakpoint { get; private set; }
    }

    public class StepCompleteStopReason { }
    public class ProcessExitedStopReason { }
    public class UserBreakStopReason { }
    /// <summary>
    /// Attach here never produces this stop reason, while MDbg reports it when an attach completes;
    /// the first Go or step gives the module-load stop when StopOnModuleLoad is set, or else starts
    /// the run.
    /// </summary>
    public class AttachCompleteStopReason { }
    public class AsyncStopStopReason { }

    public class ExceptionThrownStopReason
    {
        internal ExceptionThrownStopReason(CorFrame frame, CorDebugExceptionCallbackType eventType)
        {
            Frame = frame;
            EventType = eventType;
        }

        public CorFrame Frame { get; private set; }
        public CorDebugExceptionCallbackType EventType { get; private set; }
    }

    public class EvalCompleteStopReason
    {
        internal EvalCompleteStopReason(CorEval eval) { Eval = eval; }
        public CorEval Eval { get; private set; }
    }

    public class ModuleLoadedStopReason
    {
        internal ModuleLoadedStopReason(MDbgModule module) { Module = module; }
        public MDbgModule Module { get; private set; }
    }
}
