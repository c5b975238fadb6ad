namespace GarbeNix.TaskFactory.Components.CacheWriters
{
    /// <summary>
    /// Interface for cachewriters who lookup and store data in a data cache with in memory storage
    /// </summary>
    public interface IInputCacheWriter
    {
        /// <summary>
        /// Start the writer listening for events
        /// </summary>
        void StartWriter();

        /// <summary>
        /// Write the rows to the data source for the table
        /// </summary>
        /// <param name="provider"></param>
        void Write(IInputCacheDataProvider provider);

        /// <summary>
        /// Clean up the buffer
        /// </summary>
        void FinishWriter();
    }
}
