namespace GarbeNix.TaskFactory.Components.QueueWrappers
{
    /// <summary>
    /// Interface implementing a queue with only a subset of methods makings it stackable
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public interface IQueueWrapper<T>
    {
        /// <summary>
        /// Return an item from the queue but leave it in the queue
        /// </summary>
        /// <returns></returns>
        T Peek();

        /// <summary>
        /// Returns true if there are any items in the collection
        /// </summary>
        /// <returns></returns>
        bool Any();

        /// <summary>
        /// Return the count of items in the queue
        /// </summary>
        int Count { get; }

        /// <summary>
        /// Adds an item to the queue
        /// </summary>
        /// <param name="item"></param>
        void Enqueue(T item);

        /// <summary>
        /// Returns an item from the queue and removes it
        /// </summary>
        /// <returns></returns>
        T Dequeue();
    }
}
