/*
 * Maps between .NET types, type-name strings and SalDataType values, and converts incoming
 * argument values to the .NET parameter types a reflected call expects. The Sal runtime types
 * SalDecimal and SalDate count as number and date. ByRef and array types are mostly judged by
 * their element type, with byte and sbyte arrays mapped to binary. ConvertToType tries a chain of
 * conversions per parameter. When one throws, it falls back to type defaults for empty strings and
 * to SalDate parsing for dates.
 */
using System;
using System.Collections.Generic;
using Elmerio.TD.Runtime.SalSystem;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public static class TypeMap
    { 
        /// <summary>
        /// Null counts as simple. Unlike IsSimpleType, double, float and short values are not
        /// included here, while enum values are.
        /// </summary>
        public static bool IsSimpleTypeObject(object obj)
        {
            if (obj == null)
                return true;

            return obj is Int32 || 
                    obj is String || 
                    obj is Int64 || 
                    obj is DateTime || 
                    obj is Boolean ||
                    TypeMap.IsRuntimeDatatype(obj.GetType()) ||
                    obj.GetType().IsEnum;
        }

        /// <summary>
        /// Arrays are judged by their element type, one level only, so int[] is simple but int[][]
        /// is not.
        /// </summary>
        public static bool IsSimpleType(Type type)
        {
            if (type.IsArray)
                type = type.GetElementType(); //get base type

            return type == typeof(Int32) ||
                type == typeof(String) ||
                type == typeof(Int64) ||
                type == typeof(DateTime) ||
                type == typeof(Boolean) ||
                type == typeof(Double) ||
                type == typeof(float) ||
                type == typeof(Int16) ||
                TypeMap.IsRuntimeDatatype(type);
        }

        /// <summary>
        /// Decides which parameters ConvertToType converts with Convert.ChangeType. Besides
        /// numbers, the set also holds String, DateTime and Boolean.
        /// </summary>
        public static bool IsSystemNumberType(Type type)
        {
            return type == typeof(Int32) ||
                type == typeof(String) ||
                type == typeof(Int64) ||
                type == typeof(DateTime) ||
                type == typeof(Boolean) ||
                type == typeof(Double) ||
                type == typeof(float) ||
                type == typeof(Int16);
        }

        /// <summary>
        /// Both checks compare FullName strings, so a type with that full name matches whichever
        /// assembly it was loaded from.
        /// </summary>
        public static bool IsRuntimeDatatype(Type type)
        {
            return TypeMap.IsSalNumber(type) || TypeMap.IsSalDate(type);
        }

        public static bool IsSalNumber(Type type)
        {
            return type.FullName == "Elmerio.TD.Runtime.SalSystem.SalDecimal";
        }

        public static bool IsSalDate(Type type)
        {
            return type.FullName == "Elmerio.TD.Runtime.SalSystem.SalDate";
        }

        /// <summary>
        /// Returns one value per entry in parameterTypes, reading parameterValues by the same
        /// index, so the values array must be at least as long. The first failure that cannot be
        /// recovered rethrows and aborts the whole conversion.
        /// </summary>
        public static object[] ConvertToType(Type[] parameterTypes, object[] parameterValues)
        {
            List<object> paramList = new List<object>();

            int i = 0;
            foreach (Type t in parameterTypes)
            {
                Type parameterType = t;
                
                try
                {
                    // ByRef parameter types are unwrapped so that a ref int is converted like an
                    // int.
                    if(parameterType.IsByRef)
                    {
                        parameterType = parameterType.GetElementType();
                    }

                    //Logic to convert CSharp enums from the value coming from Sal.
                    if (parameterType.IsEnum)
                    {
                        // Enum values arrive as numbers or numeric strings, e.g. "2" becomes 2 and
                        // then the enum member whose underlying value is 2.
                        int enumIntValue = Convert.ToInt32(parameterValues[i]);
                        paramList.Add(Enum.ToObject(parameterType, enumIntValue));
                    }
                    else if (parameterType.Name == "Byte[]")
                    {
                        // Byte arrays are passed through unchanged and must be tested before the
                        // general array branch.
                        paramList.Add(parameterValues[i]);
                    }
                    else if (parameterType.IsArray)
                    {
                        // Other arrays must arrive as an ObjectValueList; any other value becomes
                        // a null argument. Each element is converted to the element type, e.g.
                        // values "1" and "2" for an int[] parameter give {1, 2}.
                        ObjectValueList listVal = (parameterValues[i] as ObjectValueList);
                        if (listVal == null)
                        {
                            paramList.Add(null);
                        }
                        else
                        {
                            Array array = Array.CreateInstance(parameterType.GetElementType(), listVal.Count);
                            for (int j = 0; j < listVal.Count; j++)
                            {
                                array.SetValue(Convert.ChangeType(listVal[j].Value, parameterType.GetElementType()), j);
                            }

                            paramList.Add(array);
                        }
                    }
                    else if (IsRuntimeDatatype(parameterType)) //convert from inbuilt datatype to Runtime datatype
                    {
                        paramList.Add(Utils.ConvertTDRuntimeType(parameterType, parameterValues[i]));
                    }
                    else if (IsSystemNumberType(parameterType))
                    {
                        paramList.Add(Convert.ChangeType(parameterValues[i], parameterType));
                    }
                    else
                    {
                        #region Handle object parameterType
                        // Object parameters given as a string of a non-zero integer, e.g. "17",
                        // are replaced by the library object stored under ID 17. That object is
                        // used as is if it fits the parameter type and converted otherwise.
                        // Strings such as "0" or "abc" go to Convert.ChangeType unchanged.
                        bool isConverted = false;
                        //if the parameter is an object value given as an ID string,
                        //look up the stored library object for that ID first
                        if (parameterValues[i] is string)
                        {
                            int id = 0;
                            Object obj = null;
                            if (Int32.TryParse(parameterValues[i] as string, out id) && id != 0)
                            {
                                obj = LibManager.Instance.GetObjectFromID(id);
                                paramList.Add(parameterType.IsInstanceOfType(obj) ? obj : Convert.ChangeType(obj, parameterType));
                                isConverted = true;
                            }
                        }

                        if (!isConverted)
                        {
                            paramList.Add(Convert.ChangeType(parameterValues[i], parameterType));
                        }
                        #endregion
                    }
                }
                catch (Exception)
                {
                    // Recovery applies only to the parameter that failed. A null value is not a
                    // string, so only an empty string takes the default branch.
                    object value = parameterValues[i];
                    if (value is string && String.IsNullOrEmpty(value as string))
                    {
                        object nullValue = null;
                        // Defaults follow the mapped type: Number value types get their zero, e.g.
                        // 0 or 0m, while DateTime gets default(DateTime), Boolean gets false and
                        // anything else gets null.
                        SalDataType salType = TypeMap.ToSalType(parameterType);
                        switch (salType)
                        {
                            case SalDataType.Number:
                                // Value-type targets get their own zero default; others keep a boxed int 0.
                                nullValue = parameterType.IsValueType ? Activator.CreateInstance(parameterType) : 0;
                                break;
                            case SalDataType.DateTime: //date
                                nullValue = new DateTime();
                                break;
                            case SalDataType.Boolean: //logical
                                nullValue = false;
                                break;
                            case SalDataType.String: //string
                                nullValue = null;
                                break;
                            default:
                                nullValue = null;
                                break;
                        }

                        paramList.Add(nullValue);
                    }
                    //In Sal, we can pass strings as DateTime. It internally handle the conversion.
                    //added fix for handling conversion from string to Datetime
                    else if (value is string && parameterType == typeof(DateTime))
                    {
                        // A string for a DateTime parameter gets a second chance through
                        // SalDate.StringToDate.
                        bool isCast = false;

                        try
                        {
                            SalDate date = SalDate.StringToDate(value as string);
                            DateTime dateConverted = date.Value;
                            paramList.Add(dateConverted);
                            isCast = true;
                        }
                        catch (Exception) 
                        {
                        }

                        if (!isCast) //throw actual exception
                        {
                            // A bare throw here rethrows the original conversion exception, not
                            // the one from the SalDate parse.
                            throw;
                        }
                    }
                    else
                    {
                        // Any other failure rethrows, so no partial result is returned.
                        throw;
                    }
                }

                // The index advances after the catch too, keeping values aligned with types when a
                // fallback value was added.
                i++;
            }

            return paramList.ToArray();
        }

        public static object ConvertToType(object value, Type targetType)
        {
            return Convert.ChangeType(value, targetType);
        }

        /// <summary>
        /// Unwraps ByRef and then array, so ref int[] is judged as int. SalDecimal and SalDate are
        /// compared by type identity here, not by name.
        /// </summary>
        public static bool IsTDNativeType(Type type)
        {
            if (type.IsByRef)
                type = type.GetElementType();

            if (type.IsArray)
                type = type.GetElementType();

            return type == typeof(string) ||
                type == typeof(int) ||
                type == typeof(bool) ||
                type == typeof(DateTime) ||
                type == typeof(long) ||
                type == typeof(float) ||
                type == typeof(short) ||
                type == typeof(double) ||
                type == typeof(byte) ||
                type == typeof(UInt32) ||
                type == typeof(UInt16) ||
                type == typeof(UInt64) ||
                type == typeof(UIntPtr) ||
                type == typeof(sbyte) ||
                type == typeof(char) ||
                type == typeof(decimal) ||
                type == typeof(SalDecimal) ||
                type == typeof(SalDate);
        }

        /// <summary>
        /// Returns the name of the type for the proxy. Numbers, enums and SalDecimal give "NUMBER",
        /// and DateTime or SalDate give "DATE/TIME". A byte gives "NUMBER" while byte[] gives
        /// "BINARY", and any other type gives its converted full name.
        /// </summary>
        public static string MapToSalType(Type netType)
        {
            Type dataType = netType;
            if (netType.IsByRef)
                dataType = netType.GetElementType();

            if (netType.IsArray)
                dataType = dataType.GetElementType();

            string netTypeName = String.Empty;
            if (dataType == typeof(int) || dataType == typeof(Int64) || dataType == typeof(double) || dataType == typeof(float) ||
                dataType == typeof(short) || dataType == typeof(UInt16) || dataType == typeof(UInt64) || dataType == typeof(UIntPtr) ||
                dataType == typeof(decimal) || dataType == typeof(char) || dataType == typeof(UInt32) || dataType.IsEnum || IsSalNumber(dataType))
            {
                netTypeName = "NUMBER";
            }
            else if (dataType == typeof(string))
            {
                netTypeName = "STRING";
            }
            else if (dataType == typeof(bool))
            {
                netTypeName = "BOOLEAN";
            }
            else if (dataType == typeof(DateTime) || IsSalDate(dataType))
            {
                netTypeName = "DATE/TIME";
            }
            else if (dataType == typeof(byte) || dataType == typeof(sbyte)) //byte is treated us numeric - but byte array is treated as binary datatype
            {
                if (netType.IsArray)
                {
                    netTypeName = "BINARY";
                }
                else
                {
                    netTypeName = "NUMBER";
                }
            }
            else
            {
                netTypeName = Utils.ConvertToTDString(dataType.FullName);
            }

            return netTypeName;
        }

        /// <summary>
        /// Keys are .NET type Name strings; anything unlisted, e.g. "Byte", falls back to Int32.
        /// </summary>
        public static Type MapNumberType(string numType)
        {
            switch(numType)
            {
                case "Int32":
                    return typeof(int);
                case "Int64":
                    return typeof(Int64);
                case "Single":
                    return typeof(float);
                case "Double":
                    return typeof(double);
                case "Int16":
                    return typeof(short);
                case "Decimal":
                    return typeof(decimal);
                case "SalDecimal":
                    return typeof(SalDecimal);
                case "SalDate":
                    return typeof(SalDate);
                default:
                    return typeof(Int32);
            }
        }

        /// <summary>
        /// Maps array type names to their element type, with byte as the fallback.
        /// </summary>
        public static Type MapBinaryType(string binaryType)
        {
            switch (binaryType)
            {
                case "Byte[]":
                    return typeof(byte);
                case "SByte[]":
                    return typeof(sbyte);
                default:
                    return typeof(byte);
            }
        }

        /// <summary>
        /// Example: "number" maps to SalDataType.Number, then to int, then to "Int32".
        /// </summary>
        public static string ToNETTypeToString(string tdDataType)
        {
            return ToNETType(tdDataType).Name;
        }

        public static Type ToNETType(string tdDataType)
        {
            return ToNETType(ToSalType(tdDataType));
        }

        /// <summary>
        /// Unlike MapToSalType, ByRef unwraps netType too, so the IsArray test also sees ref
        /// arrays. The branch order is bool, date, numbers, string, then byte and sbyte, giving
        /// Binary only for their arrays. Any other type, such as a class, stays Undefined.
        /// </summary>
        public static SalDataType ToSalType(Type netType)
        {
            SalDataType salType = SalDataType.Undefined;

            Type dataType = netType;
            if(netType.IsByRef)
            {
                netType = netType.GetElementType();
                dataType = dataType.GetElementType();
            }

            if(netType.IsArray)
            {
                dataType = dataType.GetElementType();
            }

            if(dataType == typeof(bool))
            {
                salType = SalDataType.Boolean;
            }
            else if(dataType == typeof(DateTime) || IsSalDate(dataType))
            {
                salType = SalDataType.DateTime;
            }
            else if(dataType == typeof(int) || dataType == typeof(Int64) || dataType == typeof(double) || dataType == typeof(float) ||
                dataType == typeof(short) || dataType == typeof(UInt16) || dataType == typeof(UInt64) || dataType == typeof(UIntPtr) ||
                dataType == typeof(decimal) || dataType == typeof(char) || dataType == typeof(UInt32) || dataType.IsEnum || IsSalNumber(dataType))
            {
                salType = SalDataType.Number;
            }
            else if(dataType == typeof(string))
            {
                salType = SalDataType.String;
            }
            else if(dataType == typeof(byte) || dataType == typeof(sbyte)) //byte is treated us numeric - but byte array is treated as binary datatype
            {
                if (netType.IsArray)
                {
                    salType = SalDataType.Binary;
                }
                else
                {
                    salType = SalDataType.Number;
                }
            }
            return salType;
        }

        public static SalDataType ToSalType(string tdDataType)
        {
            SalDataType salType = SalDataType.Undefined;
            // The match ignores case. "DATE/TIME" and "DATETIME" are the same, and FUNCTIONALVAR
            // and any unknown name give Undefined.
            switch (tdDataType.ToUpper())
            {
                case "BOOLEAN":
                    salType = SalDataType.Boolean;
                    break;
                case "DATE/TIME":
                case "DATETIME":
                    salType = SalDataType.DateTime;
                    break;
                case "NUMBER":
                    salType = SalDataType.Number;
                    break;
                case "STRING":
                    salType = SalDataType.String;
                    break;
                case "FUNCTIONALVAR":
                    salType = SalDataType.Undefined;
                    break;
                case "BINARY":
                    salType = SalDataType.Binary;
                    break;
            }

            return salType;
        }

        /// <summary>
        /// Every Number maps to int. Binary, Undefined and any other value are logged and throw, so
        /// ToNETType("BINARY") throws.
        /// </summary>
        public static Type ToNETType(SalDataType salType)
        {
            switch(salType)
            {
                case SalDataType.Boolean:
                    return typeof(bool);

                case SalDataType.DateTime:
                    return typeof(DateTime);

                case SalDataType.Number:
                    return typeof(int);

                case SalDataType.String:
                    return typeof(string);

                default:
                    Utils.Log("ToNETType : Unable to convert Sal data type to .net data type." + salType);
                    throw new Exception("Unable to convert Sal data type to .net data type.");
            }
        }
    }
}
