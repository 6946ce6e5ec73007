/*
 * Builds a map from namespaces to assembly names for generated markup. BuildMap receives each
 * namespace with its inherited class text and takes the assembly name from square brackets in that
 * text. PostBuildMap then registers a fixed set of runtime and system namespaces, with the
 * application namespace mapped to an empty assembly name. The three constants are the standard
 * XAML presentation, XML and XAML namespace URIs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Elmerio.TD.Compiler.Typhoon;

namespace Elmerio.TD.Compiler.DOM
{
    public class NamespaceParser
    {
        public const string DEFAULT_NAMESPACE = "http://schemas.microsoft.com/winfx/2006/xaml/presentation";
        public const string XML_NAMESPACE = "http://www.w3.org/XML/1998/namespace";
        public const string XAML_NAMESPACE = "http://schemas.microsoft.com/winfx/2006/xaml";
        public NamespaceMap NSMap { get; set; }

        public NamespaceParser()
        {
            NSMap = new NamespaceMap();
        }
        public void PostBuildMap()
        {
            NSMap.TryAdd(CompilationContext.AppNamespace, "");
            NSMap.TryAdd("Elmerio.TD.Runtime.Wpf.Emulation", "Elmerio.TD.Runtime.Wpf.Emulation");
            NSMap.TryAdd("Elmerio.TD.Runtime.Wpf.Emulation.DataGrid", "Elmerio.TD.Runtime.Wpf.Emulation");
            NSMap.TryAdd("System", "mscorlib");
        }

        /// <summary>
        /// Skips empty namespaces, namespaces already mapped, namespaces under the excluded runtime
        /// prefix, and the one excluded database namespace. Because of the ContainsKey check, the
        /// first class seen for a namespace decides its assembly.
        /// </summary>
        internal void BuildMap(string ns, string trueInheritedClass)
        {

            if (!String.IsNullOrEmpty(ns)
                && !NSMap.ContainsKey(ns)
                && !ns.StartsWith("Elmerio.TD.Runtime.SalSystem")
                && !ns.Equals("Elmerio.TD.Runtime.Database"))
            {
                    NSMap.TryAdd(ns, GetAssemblyName(trueInheritedClass));
            }
        }

        /// <summary>
        /// Returns the text between the first '[' and the first ']'. For example, "Form[App]" gives
        /// a start of 5 and a length of 8-5 = 3, which yields "App". Text with no '[' gives an
        /// empty string.
        /// </summary>
        private string GetAssemblyName(string trueInheritedClass)
        {
            string result = String.Empty;
            //fix to fetch assembly name end separate class name

            if (trueInheritedClass.Contains("["))
            {
                int assemblyStart = trueInheritedClass.IndexOf("[") + 1;
                int assemblyLength = trueInheritedClass.IndexOf("]") - assemblyStart;
                result = trueInheritedClass.Substring(assemblyStart, assemblyLength);
            }

            return result;
        }

    }
}
