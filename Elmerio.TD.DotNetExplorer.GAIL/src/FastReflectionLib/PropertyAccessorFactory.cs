/*
 * Creates a new PropertyAccessor on every call, with no caching; the explicit interface method
 * forwards to the public Create.
 */
using System.Reflection;

namespace FastReflectionLib
{
  public class PropertyAccessorFactory : IFastReflectionFactory<PropertyInfo, IPropertyAccessor>
  {
    #region IFastReflectionFactory<PropertyInfo,IPropertyAccessor> Members

    public IPropertyAccessor Create(PropertyInfo key)
    {
      return new PropertyAccessor(key);
    }

    IPropertyAccessor IFastReflectionFactory<PropertyInfo, IPropertyAccessor>.Create(PropertyInfo key)
    {
      return Create(key);
    }

    #endregion
  }
}
