using System;
using System.Collections.Generic;

namespace Elmerio.TD.Compiler.DOM
{
    /// <summary>
    /// Keyed by namespace. Each entry gives one XAML prefix and the assembly it maps to.
    /// </summary>
    public class NamespaceMap : Dictionary<string, AssemblyPrefix> // string - the key: SALNamespace.AssemblyName
    {
        public const string NAMESPACE_PREFIX = "Sal";
        public string Namespace { get; set; }

        public NamespaceMap() : base() { }

        /// <summary>
        /// Only add if the assembly/namespace have not already been added,
        /// assigning each namespace-assembly name a unique incremented number
        /// after the prefix "Sal", starting at 1
        /// (these prefixes the properties in the XAML)
        /// </summary>
        public void TryAdd(string ns, string assemblyName)
        {
            if (!this.ContainsKey(ns))
            {
                // Prefixes follow insertion order: the first namespace gets Sal1, the second Sal2.
                // Entries are never removed, so Count + 1 is always unused.
                int value = this.Count + 1;
                AssemblyPrefix assemblyPrefix = new AssemblyPrefix(NAMESPACE_PREFIX + value, assemblyName);
                this.Add(ns, assemblyPrefix);
            }               
        }

        /// <summary>
        /// Get the prefix of the namespace
        /// </summary>
        public string GetPrefix(string ns)
        {
            // An unknown namespace returns an empty string rather than throwing.
            string prefix = string.Empty;
            AssemblyPrefix value;

            if (this.TryGetValue(ns, out value))
            {
                prefix = value.Prefix;
            }

            return prefix;
        }

        /// <summary>
        /// Get the assembly associated with the namespace
        /// </summary>
        public string GetAssemblyName(string ns)
        {
            string assemblyName = string.Empty;
            AssemblyPrefix value;

            if (this.TryGetValue(ns, out value))
            {
                assemblyName = value.AssemblyName;
            }

            return assemblyName;
        }
    }

    /// <summary>
    /// Class for setting the prefix assigned to the namespace
    /// </summary>
    public class AssemblyPrefix
    {
        public string Prefix { get; set; }
        public string AssemblyName { get; set; }

        public AssemblyPrefix(string prefix, string assemblyName)
        {
            this.Prefix = prefix;
            this.AssemblyName = ConvertToCougarAssemblyName(assemblyName);
        }

        private string ConvertToCougarAssemblyName(string assemblyName)
        {
            // Only this exact, case-sensitive name is redirected to the WPF emulation assembly;
            // any other name is passed through unchanged.
            if (assemblyName.Equals("Elmerio.TD.Runtime.Windows"))
            {
                return "Elmerio.TD.Runtime.Wpf.Emulation";
            }
            else
            {
                return assemblyName;
            }
        }
    }
}
