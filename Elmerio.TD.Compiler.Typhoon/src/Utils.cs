using System;
using System.Text;

namespace Elmerio.TD.Compiler.Typhoon
{
    /// <summary>
    /// Text helpers for the IL the compiler writes: assembly prefixes, quoted names and attribute
    /// blobs.
    /// </summary>
    public static class Utils
    {
        public enum GetUniqueType
        {
            YYMMDD
        }

        /// <summary>
        /// The bracketed assembly that holds a runtime type, for the current compile target,
        /// e.g. "[Elmerio.TD.Runtime.System]".
        /// </summary>
        public static string GetIL(RuntimeAssembly assembly)
        {
            return "[" + AssemblyUtils.GetAssemblyName(assembly) + "]";
        }

        /// <summary>
        /// A name in single quotes, so IL takes it whatever characters or keywords it holds.
        /// Callers rely on the closing quote being the last character.
        /// </summary>
        public static string GetILSafeValue(string value)
        {
            if (value == null)
                return value;
            return "'" + value.Replace("\\", "\\\\").Replace("'", "\\'") + "'";
        }

        /// <summary>
        /// The interface a GUI class implements: its full name with "I" before the class name, so
        /// "App.'Base'" gives "App.'IBase'".
        /// </summary>
        public static string GetInterfaceName(string fullName)
        {
            int dot = fullName.LastIndexOf('.');
            string ns = dot >= 0 ? fullName.Substring(0, dot + 1) : "";
            string name = fullName.Substring(dot + 1);
            if (name.StartsWith("'"))
                return ns + "'I" + name.Substring(1);
            return ns + "I" + name;
        }

        /// <summary>
        /// Every character that cannot stand in an identifier becomes '_'.
        /// </summary>
        public static string MakeValidIdentifier(string name)
        {
            StringBuilder sb = new StringBuilder(name.Length);
            foreach (char c in name)
            {
                sb.Append(char.IsLetterOrDigit(c) || c == '_' ? c : '_');
            }
            if (sb.Length == 0 || char.IsDigit(sb[0]))
                sb.Insert(0, '_');
            return sb.ToString();
        }

        /// <summary>
        /// Puts className in place of the class of a member reference "type NS.Class::member".
        /// </summary>
        public static string ReplaceClassName(string reference, string className)
        {
            int colons = reference.IndexOf("::");
            if (colons < 0)
                return reference;
            int start = reference.LastIndexOf('.', colons) + 1;
            int space = reference.LastIndexOf(' ', colons) + 1;
            start = Math.Max(start, space);
            return reference.Substring(0, start) + GetILSafeValue(className) + reference.Substring(colons);
        }

        /// <summary>
        /// Custom attribute blob for a one-argument constructor, as hex bytes: prolog, the string
        /// (length and UTF-8 bytes), no named arguments.
        /// </summary>
        public static string EncodeAttributeData(string value)
        {
            byte[] data = Encoding.UTF8.GetBytes(value);
            StringBuilder sb = new StringBuilder("01 00 ");
            sb.Append(data.Length.ToString("X2"));
            foreach (byte b in data)
            {
                sb.Append(' ').Append(b.ToString("X2"));
            }
            return sb.Append(" 00 00").ToString();
        }

        public static string EncodeAttributeData(int value)
        {
            StringBuilder sb = new StringBuilder("01 00");
            foreach (byte b in BitConverter.GetBytes(value))
            {
                sb.Append(' ').Append(b.ToString("X2"));
            }
            return sb.Append(" 00 00").ToString();
        }

        /// <summary>
        /// The nearest symbol above item (item itself included) of the given kind, or null.
        /// </summary>
        public static ISymbol GetParentOfType(ISymbol item, SymbolType type)
        {
            while (item != null && item.SymbolType != type)
            {
                item = item.ParentSymbol;
            }
            return item;
        }

        /// <summary>
        /// A version that differs from day to day: 1.yy.mmdd.(seconds since midnight / 2).
        /// </summary>
        public static Version GetUniqueVersion(GetUniqueType type)
        {
            DateTime now = DateTime.Now;
            return new Version(1, now.Year % 100, now.Month * 100 + now.Day, (int)now.TimeOfDay.TotalSeconds / 2);
        }

        /// <summary>
        /// The .NET 4 targets are present when the running runtime is version 4 or later; 2.0 is
        /// taken as present with any runtime.
        /// </summary>
        public static bool NETVersionIsInstalled(NetRuntimeTarget target)
        {
            if (target == NetRuntimeTarget.V_20)
                return true;
            return Environment.Version.Major >= 4;
        }
    }
}
