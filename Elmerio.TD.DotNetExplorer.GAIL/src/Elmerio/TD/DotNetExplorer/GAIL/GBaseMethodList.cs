/*
 * Collects the method wrappers of one class and turns them into SAL proxy functions.
 * GetOverloadedMethodName gives methods that share a name a numbered suffix based on their order
 * in the list. GenerateProxy asks each wrapper for its function and adds it to the SAL class only
 * when no other entry has the same TDName. GetReleaseFunction builds the Release function under
 * the same uniqueness check. Entries are identified by position, so the list order decides both
 * the overload numbers and which entry a uniqueness check ignores.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public abstract class GBaseMethodList : List<IGBaseMethod>, IGBaseMethodList
    {
        #region Properties
        public string ClassName
        {
            get;
            set;
        }

        #endregion
        #region Methods

        
        /// <summary>
        /// A name found only once in the list is returned unchanged; otherwise the suffix is the
        /// method's position among its namesakes, so the second Foo gives Foo_Overload2.
        /// </summary>
        public virtual string GetOverloadedMethodName(IGBaseMethod method)
        {
            string name = method.Name;
            int index = 1;
            if (IsOverloaded(method, ref index))
            {
                name += Common.OVERLOAD_METHOD_NAME_POSTFIX + index;
            }
            return name;
        }

        /// <summary>
        /// Walks the namesakes in list order, comparing names case-insensitively; for a static
        /// method the names are prefixed with each entry's class full name. Take Foo(int),
        /// Foo(string), Foo(double). Foo(string) raises index to 2 at its own entry and stops.
        /// Foo(double) reaches 3. Foo(int) matches the first entry, so at the second namesake index
        /// resets to 1. index must start at 1, and the result is true only when a second namesake
        /// exists.
        /// </summary>
        protected virtual bool IsOverloaded(IGBaseMethod method, ref int index)
        {
            string name = method.Name;
            bool nameFound = false;
            bool overloaded = false;
            bool exactDuplicate = false;
            bool isStatic = false;

            if (method.InternalMethodBase.IsStatic == true)
            {
                isStatic = true;
                name = method.GClassObject.FullName + "_" + name;
            }


            foreach (IGBaseMethod gMethod in this)
            {
                string name2 = gMethod.Name;

                if (isStatic == true)
                {
                    name2 = gMethod.GClassObject.FullName + "_" + name2;
                }
                if (string.Equals(name, name2, StringComparison.OrdinalIgnoreCase))
                {
                    if (nameFound == false)
                    {
                        nameFound = true;
                        if (IsSameMethod(method.InternalMethodBase, gMethod.InternalMethodBase))
                        {
                            exactDuplicate = true;
                        }
                    }
                    else
                    {
                        overloaded = true;
                        index++;
                        if (exactDuplicate)
                        {
                            index = 1;
                            break;
                        }
                        else
                        {
                            if (IsSameMethod(method.InternalMethodBase, gMethod.InternalMethodBase))
                            {
                                break;
                            }
                        }

                    }
                }
            }
            return overloaded;
        }
        /// <summary>
        /// Two MethodInfos with different return types never count as the same. Otherwise both need
        /// the same number of parameters, with exactly equal types in order. Constructors are
        /// compared by their parameters only.
        /// </summary>
        protected virtual bool IsSameMethod(MethodBase methodA, MethodBase methodB)
        {
            bool rc = false;
            if (methodA is MethodInfo && methodB is MethodInfo)
            {
                if ((methodA as MethodInfo).ReturnType != (methodB as MethodInfo).ReturnType)
                {
                    //Even method names are same, if return types are different consider as non-overloaded method. 
                    //Because return type also component of the overloaded method.
                    return rc;
                }
            }
            ParameterInfo[] parametersA = methodA.GetParameters();
            ParameterInfo[] parametersB = methodB.GetParameters();

            if (parametersA.Length == parametersB.Length)
            {
                for (int i = 0; i < parametersA.Length; i++)
                {
                    if (parametersA[i].ParameterType != parametersB[i].ParameterType)
                    {
                        return rc;
                    }
                }
                rc = true;
            }
            return rc;
        }

        public virtual void GenerateProxy(CSalClass salClass, bool allowArrayReturns)
        {
            // counter is the position of the current entry, so IsUniqueMethodName ignores the
            // entry itself. The clash check runs both ways, so two entries sharing a TDName are
            // both skipped, even if the other produced no function.
            int counter = 0;
            foreach (IGBaseMethod method in this)
            {
                CSalFunction function = method.GetSalFunction(allowArrayReturns);
                if (function != null)
                {
                    if (IsUniqueMethodName(counter, method.TDName))
                    {
                        method.ProxyGenerated = true;
                        salClass.AddFunction(function);
                    }
                    else
                    {
                        Utils.Log(" GenerateProxy: Function skipped becuase of same TD method name." + method.TDName);
                    }
                }
                else
                {
                    Utils.Log(" GenerateProxy: Function skipped." + method.Name + " [" + method.GClassObject.FullName + "]");
                }
                counter++;
            }
        }
        /// <summary>
        /// Returns Release function for the proxy object.
        /// </summary>
        /// <returns>Release function for the proxy object.</returns>
        public CSalFunction GetReleaseFunction(String sName)
        {
            CSalFunction function = null;
            // Count is an index that no entry has, so sName is checked against every entry, and a
            // clash returns null. The generated function returns the Boolean result of
            // __Base_Release().
            int count = this.Count;
            if (IsUniqueMethodName(count, sName))
            {
                function = new CSalFunction(sName, new CSalVariable("", SalDataType.Boolean));
                function.AddLine("Return __Base_Release()");
            }
            else
            {
                Utils.Log(" GenerateProxy: Release Function skipped." + sName);
            }
            return function;

        }
        private bool IsUniqueMethodName(int methodCounter, string tdName)
        {
            // The comparison is case-sensitive, and entries with a null TDName never clash.
            bool rc = true;
            int counter = 0;
            foreach (IGBaseMethod method in this)
            {
                if ((counter != methodCounter) && (method.TDName != null) && (method.TDName.Equals(tdName)))
                {
                    rc = false;
                    break;
                }
                counter++;
            }
            return rc;
        }

        #endregion
    }
}
