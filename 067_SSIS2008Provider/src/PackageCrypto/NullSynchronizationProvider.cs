/*
 * An ISynchronizationProvider that adds no members of its own beyond a parameterless constructor.
 */
using GarbeNix.CarbonFramework;

namespace PackageCrypto
{
    internal class NullSynchronizationProvider : ISynchronizationProvider
    {
        #region Constructors
        public NullSynchronizationProvider()
        {
        }
        #endregion
    }
}
