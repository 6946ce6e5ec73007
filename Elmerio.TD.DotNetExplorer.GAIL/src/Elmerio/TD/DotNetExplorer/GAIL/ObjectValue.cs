using System;
using System.Collections.Generic;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    /// <summary>
    /// Represents a type among a bunch of supported types used in serialization
	/// and deserialization.
    /// </summary>
    public class ObjectValue
    {
        #region Properties
        /// <summary>
        /// Sal Prefix
        /// </summary>
        public string Prefix { get; set; }
        
        /// <summary>
        /// Value of type System.Object
        /// </summary>
        public object Value { get; set; }

        /// <summary>
        /// Indicates a complex object and consists of composite values 
        /// with prefix.
        /// </summary>
        public bool IsComplexObject { get; set; }

        /// <summary>
        /// Indicates an enum value and class name.
        /// </summary>
        public bool IsEnum { get; set; }

		/// <summary>
		/// Contains the complex assembly the object data type is in. For GAC Assemblies, this
		/// will be an emptystring, however for custom assemblies, this will be an absolute
		/// path to an assembly that is expected or may be loaded by the physical file.
		/// This should resolve to the friendly name of the assembly added to the
		/// CustomGAC.
		/// </summary>
		public string Assembly {get;set;}

        /// <summary>
        /// Complex Type Name
        /// </summary>
        public string ClassName { get; set; }

        /// <summary>
        /// Indicates whether this is an out parameter
        /// </summary>
        public bool IsRefValue { get; set; }

        /// <summary>
        /// NumType: used in Serialization context to explicitly pass 
        /// over the number types through the payload
        /// </summary>
        public string NumType { get; set; }

        /// <summary>
        /// BinaryType: used if the prefix is binary type used  
        /// to explicitly pass binary types through the payload
        /// </summary>
        public string BinaryType { get; set; }

        /// <summary>
        /// Indicates whether this is a null value
        /// </summary>
        public bool IsNull { get; set; }

        #endregion
    }

    /// <summary>
	/// Represents an array of values used in serialization
	/// and deserialization.
	/// </summary>
	public class ArrayValue: ObjectValue
	{
		#region Properties
        /// <summary>
		/// List comprising the items with in the array
		/// </summary>
		public ObjectValueList Items { get; set; }

        #endregion
    }

    /// <summary>
    /// Represents an object that has null value and is used to differentiate at a higher level of 
    /// abstraction where we need it to be processed in a type specific way.
    /// </summary>
    public class NullValue : ObjectValue
    {
        /// <summary>
        /// Single shared instance. Changing one of its properties changes it for every user.
        /// </summary>
        private NullValue()
        {
            base.Prefix = string.Empty;
            base.Value = string.Empty;
        }

        public static NullValue Value = new NullValue();
    }

    /// <summary>
    /// List Represent a collection of ObjectValue class. This comes handy when we need to serialize/deserialize
    /// a method call with multiple arguments.
    /// </summary>
	public class ObjectValueList: List<ObjectValue>
	{
		/// <summary>
		/// Return an array of object after stripping of the Sal data type information.
		/// </summary>
		/// <returns></returns>
		public object[] GetValues()
		{
			// An array contributes its Items list as an ObjectValueList, not a typed .NET array.
			// The shared NullValue contributes "". An ObjectNull element from Deserialize is a
			// plain ObjectValue whose Value is null.
			List<object> outValues = new List<object>();
			foreach (ObjectValue value in this)
			{
				if (value is ArrayValue)
				{
					outValues.Add(((ArrayValue)value).Items);
				}
				else
				{
					outValues.Add(value.Value);
				}
			}
			return outValues.ToArray();
		}
	}
}
