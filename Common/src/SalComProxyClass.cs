using System;

namespace Elmerio.TD.Runtime.Automation
{
    /// <summary>
    /// A SAL variable that stands for an ActiveX object: the hosting control hands it the created
    /// object once there is one.
    /// </summary>
    public class SalComProxyClass
    {
        public virtual object ComObject { get; set; }
    }
}
