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

        /// <summary>The class id of the ActiveX class; a compiled class with an ActiveX GUID sets it in its constructor.</summary>
        public string ClassGUID { get; set; }
    }
}
