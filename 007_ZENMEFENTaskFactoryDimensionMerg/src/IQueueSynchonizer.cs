/*
 * A contract for a set of queues addressed by key. It has per-queue and global completion flags,
 * first and last peeks, row and queue counts, a comparer for values, and both a keyed and a
 * keyless Dequeue. QueueStatus names three states.
 */
using System.Collections.Generic;

namespace ZENMEFEN.TaskFactory.DimensionMerge
{
    public interface IQueueSynchonizer<TQueueKey, TQueueValue>
    {
        IComparer<TQueueValue> Comparer { get; }
        int Count { get; }
        bool AllQueuesComplete { get; }
        QueueStatus Status { get; }

        int QueueCount(TQueueKey key);

        void Add(TQueueKey key);
        void Remove(TQueueKey key);
        ulong CountRows(TQueueKey key);
        void Enqueue(TQueueKey key, TQueueValue value);
        void EnqueueRange(TQueueKey key, IEnumerable<TQueueValue> values);
        QueueResult<TQueueKey, TQueueValue> Dequeue(TQueueKey key);
        QueueResult<TQueueKey, TQueueValue> Dequeue();
        void MarkQueueComplete(TQueueKey key);
        void MarkAllComplete();
        bool IsQueueComplete(TQueueKey key);
        TQueueValue Peek(TQueueKey key);
        TQueueValue PeekLast(TQueueKey key);
        bool OtherQueuesComplete(TQueueKey key);
    }

    public enum QueueStatus
    {
        Available,
        Waiting,
        Complete
    }
}
