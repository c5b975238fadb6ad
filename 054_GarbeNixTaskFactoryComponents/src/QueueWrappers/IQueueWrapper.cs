/*
 * Basic queue operations: peek, emptiness check, enqueue, dequeue and count.
 */
namespace GarbeNix.TaskFactory.Components.QueueWrappers
{
    public interface IQueueWrapper<T>
    {
        T Peek();

        bool Any();

        void Enqueue(T item);

        T Dequeue();

        int Count { get; }
    }
}
