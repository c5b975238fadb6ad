using GarbeNix.CarbonFramework;

namespace GarbeNix.Common.Providers.Ssas
{
    /// <summary>
    /// Holds no state and adds no members of its own.
    /// </summary>
    public class SsasSynchronizationProvider : ISynchronizationProvider
    {

        /// <summary>
        /// Initializes a new instance of the <see cref="SsasSynchronizationProvider"/> class.
        /// </summary>
        public SsasSynchronizationProvider()
        {
        }
    }
}
