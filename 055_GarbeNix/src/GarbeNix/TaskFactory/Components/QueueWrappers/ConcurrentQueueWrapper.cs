using System.Collections.Concurrent;
using System.Linq;

namespace GarbeNix.TaskFactory.Components.QueueWrappers
{
    /// <summary>
    /// Thread-safe queue behind the IQueueWrapper surface, shared by the input caches' reader and writer threads.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class ConcurrentQueueWrapper<T> : IQueueWrapper<T>
    {
        private readonly ConcurrentQueue<T> _queue = new ConcurrentQueue<T>();

        public T Peek()
        {
            T item;
            _queue.TryPeek(out item);
            return item;
        }

        public bool Any()
        {
            return !_queue.IsEmpty;
        }

        public int Count
        {
            get { return _queue.Count; }
        }

        public void Enqueue(T item)
        {
            _queue.Enqueue(item);
        }

        public T Dequeue()
        {
            T item;
            _queue.TryDequeue(out item);
            return item;
        }
    }
}
