using System;
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.Model
{
    public class AdvancedLookupColumnNameComparer : IComparer<AdvancedLookupColumn>
    {
        /// <summary>
        /// Null sorts before any column. Names compare by ordinal, so case counts and "B" sorts
        /// before "a".
        /// </summary>
        public int Compare(AdvancedLookupColumn x, AdvancedLookupColumn y)
        {
            if (x == null)
            {
                if (y == null)
                {
                    // If x is null and y is null, they're
                    // equal. 
                    return 0;
                }
                
                return -1;
            }

            if (y == null)
            {
                // If x is not null and y is null, x
                // is greater.
                return 1;
            }

            return string.Compare(x.Name, y.Name, StringComparison.Ordinal);
        }
    }
}
