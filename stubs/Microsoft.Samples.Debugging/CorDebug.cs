// Stand-in for MDbg's CorDebug layer (outside code): values are live objects of this process, and
// evaluations call the named .NET functions through reflection when the process next goes.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Samples.Debugging.CorDebug.NativeApi;

namespace Microsoft.Samples.Debugging.CorDebug.NativeApi
{
    public enum CorElementType
    {
        ELEMENT_TYPE_BOOLEAN = 0x02, ELEMENT_TYPE_CHAR = 0x03, ELEMENT_TYPE_I1 = 0x04, ELEMENT_TYPE_U1 = 0x05,
        ELEMENT_TYPE_I2 = 0x06, ELEMENT_TYPE_U2 = 0x07, ELEMENT_TYPE_I4 = 0x08, ELEMENT_TYPE_U4 = 0x09,
        ELEMENT_TYPE_I8 = 0x0a, ELEMENT_TYPE_U8 = 0x0b, ELEMENT_TYPE_R4 = 0x0c, ELEMENT_TYPE_R8 = 0x0d,
        ELEMENT_TYPE_CLASS = 0x12
    }

    public enum CorDebugExceptionCallbackType
    {
        DEBUG_EXCEPTION_FIRST_CHANCE = 1, DEBUG_EXCEPTION_USER_FIRST_CHANCE = 2,
        DEBUG_EXCEPTION_CATCH_HANDLER_FOUND = 3, DEBUG_EXCEPTION_UNHANDLED = 4
    }
}

namespace Microsoft.Samples.Debugging.CorDebug
{
    public static class CorDebugger
    {
        /// <summary>Every managed program runs on this process's runtime; a file that is not one throws.</summary>
        public static string GetDebuggerVersionFromFile(string pathToExe)
        {
            AssemblyName.GetAssemblyName(pathToExe);
            return "v" + Environment.Version.ToString(3);
        }
    }

    public class CorValue
    {
        internal object Object;
        internal readonly Type Type;

        internal CorValue(object value, Type type)
        {
            Object = value;
            Type = type;
        }

        internal static CorValue Of(object value, Type type)
        {
            return type.IsValueType ? new CorGenericValue(value, type) : (CorValue)new CorReferenceValue(value, type);
        }

        public CorType ExactType { get { return new CorType(Object != null ? Object.GetType() : Type); } }
        public CorGenericValue CastToGenericValue() { return this as CorGenericValue; }
        public CorReferenceValue CastToReferenceValue() { return this as CorReferenceValue; }
        public CorHeapValue CastToHeapValue() { return this as CorHeapValue; }
    }

    public class CorGenericValue : CorValue
    {
        internal CorGenericValue(object value, Type type) : base(value, type) { }

        public void SetValue(object value)
        {
            // Only this wrapper's copy changes, and the variable or field the value was read from
            // keeps its old value, unlike MDbg, where SetValue writes into the debuggee's memory.
            Object = Convert.ChangeType(value, Type);
        }
    }

    public class CorReferenceValue : CorValue
    {
        internal CorReferenceValue(object value, Type type) : base(value, type) { }

        /// <summary>The address of the object referred to: a handle of this process.</summary>
        public long Value
        {
            // Each read allocates a new GCHandle, so two reads for the same object give different
            // numbers, unlike MDbg, which returns the object's address in the debuggee.
            get { return Object == null ? 0 : GCHandle.ToIntPtr(GCHandle.Alloc(Object)).ToInt64(); }
            set { Object = value == 0 ? null : GCHandle.FromIntPtr(new IntPtr(value)).Target; }
        }
    }

    public class CorHeapValue : CorValue
    {
        internal CorHeapValue(object value, Type type) : base(value, type) { }

        public long Address { get { return GCHandle.ToIntPtr(GCHandle.Alloc(Object)).ToInt64(); } }
    }

    public class CorType
    {
        internal readonly Type Type;
        internal CorType(Type type) { Type = type; }
    }

    public class CorModule
    {
        internal CorModule(string name) { Name = name; }
        public string Name { get; private set; }
    }

    public class CorFunction
    {
        /// <summary>The methods or constructors of one name; the call picks the one its arguments fit.</summary>
        internal readonly MethodBase[] Candidates;
        internal CorFunction(MethodBase[] candidates) { Candidates = candidates; }
        public CorModule Module { get { return new CorModule(Candidates[0].Module.FullyQualifiedName); } }
    }

    public class CorFrame
    {
        internal CorFrame(CorFunction function) { Function = function; }
        public CorFunction Function { get; private set; }
    }

    public class CorAppDomain { }

    public class CorProcess
    {
        /// <summary>
        /// Gives the id of the process running this code, not of a debuggee as in MDbg.
        /// </summary>
        public int Id { get { return System.Diagnostics.Process.GetCurrentProcess().Id; } }
    }

    public class CorThread
    {
        internal Func<CorEval, bool> Queue;
        public CorAppDomain AppDomain { get { return new CorAppDomain(); } }
        public CorEval CreateEval() { return new CorEval(Queue); }
    }

    public class CorEval
    {
        readonly Func<CorEval, bool> queue;
        internal Func<CorValue> Work;
        internal CorEval(Func<CorEval, bool> queue) { this.queue = queue; }

        /// <summary>Set when the process has run the evaluation.</summary>
        public CorValue Result { get; internal set; }

        static readonly Dictionary<CorElementType, Type> types = new Dictionary<CorElementType, Type>
        {
            { CorElementType.ELEMENT_TYPE_BOOLEAN, typeof(bool) }, { CorElementType.ELEMENT_TYPE_CHAR, typeof(char) },
            { CorElementType.ELEMENT_TYPE_I1, typeof(sbyte) }, { CorElementType.ELEMENT_TYPE_U1, typeof(byte) },
            { CorElementType.ELEMENT_TYPE_I2, typeof(short) }, { CorElementType.ELEMENT_TYPE_U2, typeof(ushort) },
            { CorElementType.ELEMENT_TYPE_I4, typeof(int) }, { CorElementType.ELEMENT_TYPE_U4, typeof(uint) },
            { CorElementType.ELEMENT_TYPE_I8, typeof(long) }, { CorElementType.ELEMENT_TYPE_U8, typeof(ulong) },
            { CorElementType.ELEMENT_TYPE_R4, typeof(float) }, { CorElementType.ELEMENT_TYPE_R8, typeof(double) },
            { CorElementType.ELEMENT_TYPE_CLASS, typeof(object) }
        };

        /// <summary>
        /// managedClass is ignored, though MDbg uses it as the class of a non-primitive value, and
        /// an element type missing from the table throws KeyNotFoundException.
        /// </summary>
        public CorValue CreateValue(CorElementType type, object managedClass)
        {
            Type t = types[type];
            return CorValue.Of(t.IsValueType ? Activator.CreateInstance(t) : null, t);
        }

        public void NewString(string value) { Queue(() => CorValue.Of(value, typeof(string))); }

        public void CallFunction(CorFunction function, CorValue[] args)
        {
            Queue(() => Invoke(function, args));
        }

        /// <summary>
        /// typeArguments are ignored, unlike MDbg, which uses them to instantiate a generic type.
        /// </summary>
        public void NewParameterizedObject(CorFunction function, CorType[] typeArguments, CorValue[] args)
        {
            Queue(() => Invoke(function, args));
        }

        void Queue(Func<CorValue> work)
        {
            Work = work;
            queue(this);
        }

        /// <summary>An instance method takes its object as the first argument.</summary>
        static CorValue Invoke(CorFunction function, CorValue[] args)
        {
            object[] values = args.Select(a => a.Object).ToArray();
            foreach (MethodBase m in function.Candidates)
            {
                int offset = m.IsStatic || m.IsConstructor ? 0 : 1;
                ParameterInfo[] ps = m.GetParameters();
                if (ps.Length + offset != values.Length)
                    continue;
                object[] callArgs = new object[ps.Length];
                bool fits = true;
                for (int i = 0; i < ps.Length && fits; i++)
                {
                    object v = values[i + offset];
                    Type p = ps[i].ParameterType;
                    if (v == null || p.IsInstanceOfType(v))
                        callArgs[i] = v;
                    else if (v.GetType().IsPrimitive && p.IsPrimitive)
                        callArgs[i] = Convert.ChangeType(v, p);
                    else
                        fits = false;
                }
                if (!fits)
                    continue;
                try
                {
                    if (m.IsConstructor)
                        return CorValue.Of(((ConstructorInfo)m).Invoke(callArgs), m.DeclaringType);
                    object result = m.Invoke(offset == 1 ? values[0] : null, callArgs);
                    Type returns = ((MethodInfo)m).ReturnType;
                    return returns == typeof(void) ? null : CorValue.Of(result, result != null ? result.GetType() : returns);
                }
                catch (TargetInvocationException e)
                {
                    throw e.InnerException;
                }
            }
            throw new MissingMethodException(function.Candidates[0].DeclaringType.FullName, function.Candidates[0].Name);
        }
    }
}
