using System.Reflection.Emit;

namespace FastReflectionLib
{
    #region Constructor

    /// <summary>
    /// Constructor Invoker
    /// </summary>
    public interface IConstructorInvoker
    {
        /// <summary>
        /// Create a new instance with the given parameters
        /// </summary>
        object Invoke(params object[] parameters);
    }

    #endregion

    #region Method

    /// <summary>
    /// Method invoker
    /// </summary>
    public interface IMethodInvoker
    {
        /// <summary>
        /// Call the method on the given instance and return it's value, with 
        /// the given parameters
        /// </summary>
        object Invoke(object instance, params object[] parameters);
    }

    #endregion

    #region Fields

    /// <summary>
    /// Accessor of the field value
    /// </summary>
    public interface IFieldAccessor
    {
        /// <summary>
        /// Get the value of the field for the given instance
        /// </summary>
        object GetValue(object instance);
    }

    #endregion

    #region Property

    /// <summary>
    /// Accessor of the property
    /// </summary>
    public interface IPropertyAccessor
    {
        /// <summary>
        /// Get the property value of the given instance
        /// </summary>
        object GetValue(object instance);

        /// <summary>
        /// Set the property value of the given instance to the specified value
        /// </summary>
        void SetValue(object instance, object value);
    }

    #endregion
}
