/*
 * Holds an integer object ID together with an IGClass and the object it is paired with. The
 * constructor sets all three, and each stays publicly settable afterwards.
 */
using System;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public class ClassInstanceMap : IClassInstanceMap
    {
        public int ObjectID { get; set; }
        public IGClass InternalGClass { get; set; }
        public Object InternalObject { get; set; }

        public ClassInstanceMap(int objectID, IGClass gClass, Object obj)
        {
            ObjectID = objectID;
            InternalGClass = gClass;
            InternalObject = obj;
        }
    }
}
