namespace GarbeNix.Common.Providers.Ssas2016 {
    using CarbonFramework;

    /// <summary>
    /// The ssas synchronization provider.
    /// </summary>
    internal class SsasSynchronizationProvider : ISynchronizationProvider {
    }
}
