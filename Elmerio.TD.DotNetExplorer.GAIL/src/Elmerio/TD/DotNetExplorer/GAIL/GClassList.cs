/*
 * Holds the wrapped classes of a load and drives proxy generation for them. Lookup by name is a
 * linear, case-insensitive scan. GenerateProxy calls GetSalClass on each class before adding that
 * class's static methods. The class and its constants are then added to the proxy file, or the
 * class is logged as skipped.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Linq;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public class GClassList : List<IGClass>, IGClassList
    {
        public GClassList()
        {
        }

        /// <summary>
        /// This hides List.Add, so it runs only for calls made through a GClassList reference;
        /// calls through List&lt;IGClass&gt; go straight to the base.
        /// </summary>
        public new void Add(IGClass gClass)
        {
            base.Add(gClass);
        }

        /// <summary>
        /// Returns the first class whose FullName matches ignoring case, or null when none does;
        /// the scan runs over a ToArray copy.
        /// </summary>
        public IGClass this[string qualifiedClassName]
        {
            get
            {
                IGClass classValue = null;
                foreach (IGClass value in base.ToArray())
                {
                    if (value.FullName.Equals(qualifiedClassName, StringComparison.OrdinalIgnoreCase))
                    {
                        classValue = value;
                        break;
                    }
                }

                return classValue;
            }
        }

        /// <summary>
        /// Returns true and sets gClass when the indexer finds the class; otherwise gClass is left
        /// null and false is returned.
        /// </summary>
        public bool TryGetValue(string qualifiedClassName, ref IGClass gClass)
        {
            gClass = this[qualifiedClassName];
            if (gClass != null)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// GetSalClass runs first so ConstantList and the instance members exist. A non-enum is
        /// always added to the proxy file. An enum is added only when at least one of its static
        /// methods yields a function.
        /// </summary>
        public void GenerateProxy(CSalFile proxyFile, bool allowArrayReturns)
        {
            foreach(var gClass in this)
            {
                CSalClass salClass = gClass.GetSalClass(allowArrayReturns);
                bool isAtValidClass = false;
                if (!gClass.InternalObjectType.IsEnum)
                {
                    isAtValidClass = true;
                }

                Type type = gClass.InternalObjectType;
                // Every public static method declared on the type is added to GStaticMethodList,
                // but ProxyGenerated is set only when GetSalFunction returns a function.
                MethodInfo[] mInfo = type.GetMethods(BindingFlags.Public | BindingFlags.Static | BindingFlags.DeclaredOnly);
                foreach (MethodInfo info in mInfo)
                {
                    GMethod instanceMethod = new GMethod(gClass, info);
                    gClass.GStaticMethodList.Add((IGBaseMethod)instanceMethod);
                    CSalFunction salFunction = instanceMethod.GetSalFunction(allowArrayReturns);
                    if (salFunction != null)
                    {
                        isAtValidClass = true;
                        instanceMethod.ProxyGenerated = true;
                        proxyFile.AddFunction(salFunction);
                    }
                }

                if (isAtValidClass)
                {
                    // IsClass is false for value types and interfaces, so structs and enums get no
                    // release function.
                    if (type.IsClass && !type.IsByRef)
                    {
                        string releaseFuncName = gClass.Name + "_Release";
                        salClass.AddFunction(gClass.GMethodListObject.GetReleaseFunction(releaseFuncName));
                    }

                    proxyFile.AddClass(salClass);
                    foreach (CSalConstant constant in gClass.ConstantList)
                    {
                        proxyFile.AddConstant(constant);
                    }
                }
                else
                {
                    Utils.Log("GenerateProxy: Class skipped." + gClass.FullName);
                }
            }
        }
    }
}
