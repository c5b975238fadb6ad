namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Synchronizes changes between two trees; a provider set carries one for its source.
    /// </summary>
    public interface ISynchronizationProvider
    {
    }
}
