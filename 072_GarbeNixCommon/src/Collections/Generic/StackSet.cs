/*
 * Stack that keeps LIFO order, but Push accepts each item at most once until Clear. The
 * constructor picks a mode and binds _pushDelegate. In performance mode _set records every item
 * that was loaded or pushed, and Pop leaves it there, so Push is one hash lookup. In memory mode
 * Push scans _stack, and _pushedSet holds only popped items. Clear, Contains and Pop branch on the
 * same flag to reach the set that exists.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.Common.Collections.Generic
{
    public class StackSet<T> : IEnumerable<T>
    {
        private readonly bool _optimizeForPerformance;
        private readonly Stack<T> _stack;
        /// <summary>
        /// Null in memory mode.
        /// </summary>
        private readonly HashSet<T> _set;
        /// <summary>
        /// Null in performance mode; Pop adds each popped item to it.
        /// </summary>
        private readonly HashSet<T> _pushedSet;
        private readonly Func<T, bool> _pushDelegate;

        public StackSet()
            : this(0, false)
        {
        }

        public StackSet(bool optimizeForPerformance)
            : this(0, optimizeForPerformance)
        {
        }

        public StackSet(int capacity)
            : this(capacity, false)
        {
        }

        public StackSet(IEnumerable<T> collection)
            : this(collection, false)
        {
        }

        public StackSet(IEnumerable<T> collection, bool optimizeForPerformance)
        {
            _optimizeForPerformance = optimizeForPerformance;

            // An array is used as is; any other sequence is enumerated once into an array.
            T[] array = collection as T[] ?? collection.ToArray();

            if (_optimizeForPerformance)
            {
                _pushDelegate = ItemPushPerformance;
                _set = new HashSet<T>(array);
            }
            else
            {
                _pushDelegate = ItemPushMemory;
                _pushedSet = new HashSet<T>();
            }

            // Pushes in array order, so from [a, b, c] Peek returns c; duplicates in the
            // collection all stay on the stack.
            _stack = new Stack<T>(array);
        }

        public StackSet(int capacity, bool optimizeForPerformance)
        {
            _optimizeForPerformance = optimizeForPerformance;

            if (_optimizeForPerformance)
            {
                _pushDelegate = ItemPushPerformance;
                _set = new HashSet<T>();
            }
            else
            {
                _pushDelegate = ItemPushMemory;
                _pushedSet = new HashSet<T>();
            }

            _stack = new Stack<T>(capacity);
        }

        /// <summary>
        /// Enumerates top first: after Push(a) and then Push(b) it yields b, then a.
        /// </summary>
        public IEnumerator<T> GetEnumerator()
        {
            return _stack.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public void Clear()
        {
            _stack.Clear();

            // Emptying the tracking set is what lets earlier items be pushed again.
            if (_optimizeForPerformance)
            {
                _set.Clear();
            }
            else
            {
                _pushedSet.Clear();
            }
        }

        public bool Contains(T item)
        {
            return _optimizeForPerformance ? _set.Contains(item) : _stack.Contains(item);
        }

        public void CopyTo(T[] array, int arrayIndex)
        {
            _stack.CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return _stack.Count; }
        }

        public bool Push(T item)
        {
            return _pushDelegate(item);
        }

        private bool ItemPushPerformance(T item)
        {
            // Add tests for and records the item in one O(1) step.
            if (!_set.Add(item)) return false;

            _stack.Push(item);

            return true;
        }

        private bool ItemPushMemory(T item)
        {
            // O(n) scan of the stack; popped items are caught by the hash lookup.
            if (_pushedSet.Contains(item) || _stack.Contains(item)) return false;

            _stack.Push(item);

            return true;
        }

        public T Pop()
        {
            // On an empty stack this throws InvalidOperationException before any set changes.
            T item = _stack.Pop();

            if (!_optimizeForPerformance) _pushedSet.Add(item);

            return item;
        }

        public T Peek()
        {
            return _stack.Peek();
        }
    }
}
