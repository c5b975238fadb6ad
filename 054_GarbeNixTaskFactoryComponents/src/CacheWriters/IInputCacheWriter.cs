/*
 * Defines a writer that consumes a cache provider between start and finish calls.
 */
namespace GarbeNix.TaskFactory.Components.CacheWriters
{
    public interface IInputCacheWriter
    {
        void StartWriter();

        void Write(IInputCacheDataProvider provider);

        void FinishWriter();
    }
}
