using System;
using System.Collections.Generic;
using SalCDK;

namespace Elmerio.TD.DotNetExplorer.GAIL
{
    public class GEnumList : List<IGEnum>, IGEnumList
    {
        public GEnumList()
        {
            
        }

        /// <summary>
        /// Linear search on exact, case-sensitive FullName. Returns the first match, or null when
        /// the name is absent.
        /// </summary>
        public IGEnum this[string qualifiedEnumName]
        {
            get
            {
                IGEnum foundEnum = null;
                foreach (IGEnum item in this)
                {
                
                    if (item.FullName.Equals(qualifiedEnumName))
                    {
                        foundEnum = item;
                        break;
                    }
                }
            
                return foundEnum;
            
            }
        }

        /// <summary>
        /// This method functions exactly as does in C++, returns true if key found; in addtion, out param is set
        /// </summary>
        /// <param name="qualifiedEnumName"></param>
        /// <param name="gEnum"></param>
        /// <returns></returns>
        public bool TryGetValue(string qualifiedEnumName, ref IGEnum gEnum)
        {

            // gEnum is overwritten even on failure, where it is set to null.
            gEnum = this[qualifiedEnumName];
            if (gEnum != null)
                return true;

            return false;
        }

		public void GenerateProxy(CSalFile proxyFile) {
			foreach(IGEnum e in this) {
				proxyFile.AddEnum(e.GetSalEnum());
			}
		}

    }
}
