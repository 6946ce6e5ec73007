/*
 * Collects the types it is given into per-assembly selections of classes and enums. The type list
 * starts with Object. Analyze visits each listed type, registering its assembly in the proxy list
 * if missing, then adds a GEnum or GClass when none with that full name is selected yet. Analyze
 * returns true if anything new was added, so a caller can repeat the pass.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Elmerio.TD.DotNetExplorer.GAIL.Proxy
{
    public class TypeAnalyzer
    {
        private IGAssemblyList m_proxyAssemblies;

        public IGAssemblyList ProxyAssemblies
        {
            get { return m_proxyAssemblies; }
            set { m_proxyAssemblies = value; }
        }

        private IList<Type> m_types;
        public IList<Type> Types
        {
            get { return m_types; }
            set { m_types = value; }
        }

        public TypeAnalyzer(IGAssemblyList proxyAssemblies)
        {
            m_proxyAssemblies = proxyAssemblies;
            m_types = new List<Type>();
            m_types.Add(typeof(Object));
        }

        /// <summary>
        /// Every type is visited even after one adds an entry; the result is true when at least one
        /// did.
        /// </summary>
        public bool Analyze()
        {
            bool isAdded = false;
            bool newAdded = false;
            foreach (Type type in m_types)
            {
                newAdded = InternalAnalyze(type);
                if (newAdded)
                {
                    isAdded = true;
                }
            }

            return isAdded;
        }

        private bool InternalAnalyze(Type type)
        {
            bool needAnalyze = false;

            IGAssembly gAssembly = null;

            IGClass gClass = null;
            IGEnum gEnum = null;

            // When the assembly is not in the list yet, a GACAssembly is built from the
            // AssemblyName read from its file location and appended.
            if (!m_proxyAssemblies.TryGetValue(type.Assembly, ref gAssembly))
            {
                System.Reflection.AssemblyName name = System.Reflection.AssemblyName.GetAssemblyName(type.Assembly.Location);
                gAssembly = new GACAssembly( name);
                m_proxyAssemblies.Add(gAssembly);
            }

            // Types without a FullName, such as generic type parameters, are skipped.
            if (gAssembly != null && !String.IsNullOrEmpty(type.FullName))
            {
                if (type.IsEnum)
                {
                    if (!gAssembly.SelectedEnumes.TryGetValue(type.FullName, ref gEnum))
                    {
                        gEnum = new GEnum(gAssembly, type);
                        gAssembly.SelectedEnumes.Add(gEnum);
                        needAnalyze = true;
                    }
                }
                else if (Common.IsSupportParameterType(type))
                {
                    if (type.IsClass || type.IsAnsiClass || type.IsValueType)
                    {
                        if (!TypeMap.IsTDNativeType(type))
                        {
                            // Because && binds tighter than ||, this passes every non-array,
                            // non-by-ref type. Array and by-ref types pass only when their element
                            // type is not TD-native; for example int[] is skipped if int is
                            // native, while Foo[] passes.
                            if (!type.IsArray && !type.IsByRef || !TypeMap.IsTDNativeType(type.GetElementType()))
                            {
                                // Filtered types, filtered assemblies and classes already selected
                                // under the same full name are not added again, which keeps
                                // repeated passes from duplicating entries.
                                if (!Utils.IsFilteredType(type) && !IsFilteredAssembly(type.Assembly) && !gAssembly.SelectedClasses.TryGetValue(type.FullName, ref gClass))
                                {
                                    gClass = new GClass(gAssembly, type);
                                    gAssembly.SelectedClasses.Add(gClass);
                                    needAnalyze = true;
                                }
                            }
                        }
                    }
                }
            }

            return needAnalyze;
        }

        /// <summary>
        /// Excludes by prefix of the assembly full name.
        /// </summary>
        private bool IsFilteredAssembly(Assembly assembly)
        {
            return assembly.FullName.StartsWith("System.Windows.Forms") ||
                   assembly.FullName.StartsWith("PresentationCore") ||
                   assembly.FullName.StartsWith("PresentationFramework") ||
                   assembly.FullName.StartsWith("WindowsBase") ||
                   assembly.FullName.StartsWith("Elmerio.TD");
        }
    }
}
