/*
 * Maps integer object ids to class instance maps. It adds linear lookups by class name and by
 * object reference, and a generator of ids not yet used as keys.
 */
using System;
using System.Collections.Generic;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public class ObjectTable : Dictionary<int, ClassInstanceMap>, IObjectTable
    {
        #region Constructors
        public ObjectTable()
        {
        }
        #endregion
        #region Properties

        /// <summary>
        /// Gets the first IClassInstanceMap whose class full name contains the passed name.
        /// </summary>
        /// <value>The classMap.</value>
        public IClassInstanceMap this[string qualifiedClassName]
        {
            get 
            {
                // Matches by case-sensitive substring, so Foo also matches NS.FooBar. The first
                // match in Dictionary enumeration order wins, and null means there is no match.
                IClassInstanceMap retClassMap = null;
                foreach (IClassInstanceMap classMap in this.Values)
                {
                    if(classMap.InternalGClass.FullName.Contains(qualifiedClassName))
                    {
                        retClassMap = classMap; 
                        break;
                    }
                }

                return retClassMap;
            }
        }
        #endregion
        #region Methods
        /// <summary>
        /// Generates the unique object id.
        /// </summary>
        /// <returns>Unique object id.</returns>
        public int GenerateUniqueObjectId()
        {
            // Draws random numbers until one is not a key. The id is only returned, not added, so
            // two calls without an insert between them may return the same id.
            int sDelegateObjId = Utils.GetRandomNumber();
            ClassInstanceMap cim;
            if (!this.TryGetValue(sDelegateObjId, out cim))
            {
                return sDelegateObjId;
            }
            else
            {
                return GenerateUniqueObjectId();
            }
        }

        /// <summary>
        /// Finds the object.
        /// </summary>
        /// <param name="obj">The object.</param>
        /// <returns></returns>
        public IClassInstanceMap FindObject(object obj)
        {
            IClassInstanceMap retClassMap = null;
            foreach (IClassInstanceMap classMap in this.Values)
            {
                // Compares references, so an equal but distinct object, or a separately boxed
                // value, is not found.
                if(classMap.InternalObject == obj)
                {
                    retClassMap = classMap;
                    break;
                }
            }
            
            return retClassMap;
        }
        #endregion
    }
}
