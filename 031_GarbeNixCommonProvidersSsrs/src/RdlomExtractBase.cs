using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssrs
{
    /// <summary>
    /// Abstract extract base object for RDLOM objects.
    /// </summary>
    public abstract partial class RdlomExtractBase : ProviderExtractBase
    {
        /// <summary>
        /// Base constructor.
        /// </summary>
        protected RdlomExtractBase()
        {
        }
    }
}
