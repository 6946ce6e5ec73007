/*
 * Supplies static helpers shared by the proxy generator: a BindingFlags set, a test of which .NET
 * parameter types can be bridged, and the reserved-word list with the renaming it drives.
 * TD_RESERVE_WORDS is a public, mutable array, so editing it changes both IsReserveWord and
 * SalParameterName.
 */
using System;
using System.Reflection;
using System.Security.Cryptography;
using System.Xml.Serialization;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public static class Common
    {
        #region Constants
        public const string BASECLASS_QUALIFIED_NAME = "Elmerio_TD_GAIL_CNETBase";
        public const string OVERLOAD_METHOD_NAME_POSTFIX = "_Overload";

        internal static String[] METHOD_SKIP_LIST = new String[] { "GetType", "GetHashCode", "Equals" };

        #endregion

        #region Variables


        public static string[] TD_RESERVE_WORDS = new string[] { "Set", "When", "Break" };

        #endregion

        #region Methods

        public static BindingFlags GetMethodBindings()
        {
            // Selects only public instance members declared on the type itself; inherited and
            // static members are left out.
            return BindingFlags.IgnoreCase | BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Public;
        }
        public static bool IsSupportParameterType(Type parameterType)
        {
            // Pointers, generic types and generic parameters are rejected, and a non-public type
            // passes only when it is by-ref. So int* and List<int> fail, while string passes.
            if (!parameterType.IsPointer && (!parameterType.IsNotPublic || parameterType.IsByRef)
                        && !parameterType.IsGenericType && !parameterType.IsGenericParameter
                )
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// The name a parameter takes in the generated SAL code: a reserved word gets a leading "_",
        /// so "Set" becomes "_Set".
        /// </summary>
        public static string SalParameterName(string name)
        {
            return IsReserveWord(name) ? "_" + name : name;
        }

        public static bool IsReserveWord(string value)
        {
            foreach (string word in TD_RESERVE_WORDS)
            {
                // The match is case-sensitive, so "set" is not a reserved word; value must not be
                // null.
                if (value.Equals(word))
                {
                    return true;
                }
            }
            return false;
        }
        #endregion

    }
}
