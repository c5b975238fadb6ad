using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Threading;

namespace GarbeNix.Common.Events.Routing
{
    /// <summary>
    /// Routes events to the appropriate receivers.
    /// </summary>
    public class EventRouter
    {
        /// <summary>
        /// Guards the dictionary and its lists; delivery runs on copies taken under this lock, so
        /// handlers run without holding it.
        /// </summary>
        private readonly object syncRoot = new object();
        /// <summary>
        /// Keyed by the exact event type T; a handler for a base type gets no events posted as a
        /// derived type.
        /// </summary>
        private readonly Dictionary<Type, List<WeakReference>> subscriptions = new Dictionary<Type, List<WeakReference>>();

        /// <summary>
        /// Subscribes to an event of the provided type.
        /// </summary>
        /// <typeparam name="T">Type of the event.</typeparam>
        /// <param name="delegate">The delegate assigned to receive the event.</param>
        public void SubscribeTo<T>(Action<T> @delegate)
        {
            var key = typeof(T);

            lock (syncRoot)
            {
                List<WeakReference> refs;
                if (!subscriptions.TryGetValue(key, out refs))
                {
                    refs = new List<WeakReference>();
                    subscriptions[key] = refs;
                }

                // Only a weak reference is kept, so a delegate the caller does not hold elsewhere,
                // such as a lambda, can be collected and silently stop receiving. Duplicates are
                // allowed and each is called.
                refs.Add(new WeakReference(@delegate));
            }
        }

        /// <summary>
        /// Posts the event asynchronously.
        /// </summary>
        /// <typeparam name="T">Type of event to post.</typeparam>
        /// <param name="event">The event.</param>
        public void PostEvent<T>(T @event)
        {
            // The single-argument overload always delivers on a thread-pool thread.
            PostEvent(@event, false);
        }

        /// <summary>
        /// Posts the event.
        /// </summary>
        /// <typeparam name="T">Type of event to post.</typeparam>
        /// <param name="event">The event.</param>
        /// <param name="synchronous">Specifies whether the event routing should be synchronous.</param>
        public void PostEvent<T>(T @event, bool synchronous)
        {
            var key = typeof(T);
            // Works on a snapshot, so subscriptions added during delivery are not called for this
            // event.
            var refs = GetAliveSubscriptions(key);

            var listeners = new List<Action>();
            var mustCleanup = false;

            foreach (var item in refs)
            {
                // A dead or wrongly typed entry is skipped and flags the list for a cleanup pass
                // afterwards.
                if (item.Target == null || !(item.Target is Action<T>))
                {
                    mustCleanup = true;
                    continue;
                }

                // Target is read again here; holding it in the closure keeps the delegate alive
                // until delivery finishes.
                var @delegate = (Action<T>)item.Target;

                // ReSharper disable ImplicitlyCapturedClosure
                listeners.Add(() => @delegate(@event));
                // ReSharper restore ImplicitlyCapturedClosure
            }

            if (listeners.Count > 0)
            {
                // All listeners run in order on one thread; an exception in one stops those after
                // it.
                Action<object> callListeners = _ => listeners.ForEach(h => h());

                if (synchronous)
                {
                    callListeners(null);
                }
                else
                {
                    // Asynchronous delivery returns before any handler runs, so the event must
                    // stay usable after the caller continues.
                    ThreadPool.QueueUserWorkItem(new WaitCallback(callListeners));
                }
            }

            if (mustCleanup)
            {
                lock (syncRoot)
                {
                    // Only collected entries are removed; the key is present because the snapshot
                    // found entries for it.
                    subscriptions[key].RemoveAll(r => r == null || r.Target == null);
                }
            }
        }

        private IEnumerable<WeakReference> GetAliveSubscriptions(Type type)
        {
            List<WeakReference> refs = null;

            lock (syncRoot)
            {
                List<WeakReference> found;
                if (subscriptions.TryGetValue(type, out found))
                {
                    refs = new List<WeakReference>(found);
                }
            }

            // The copy lets callers enumerate without holding the lock while others subscribe.
            if (refs != null) { return refs.Where(r => r != null); }

            // An unknown event type yields an empty sequence rather than null.
            return Enumerable.Empty<WeakReference>();
        }

        /// <summary>
        /// Determines whether the event router has listeners for the specified event type.
        /// </summary>
        /// <typeparam name="T">Type of the event to check.</typeparam>
        [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter", Justification = "Creating an instance of a type just to satisfy the request would be wasteful.")]
        public bool HasListeners<T>()
        {
            // Counts only live targets of the exact Action<T> type; the answer can change as soon
            // as a collection happens.
            return GetAliveSubscriptions(typeof(T)).Any(r => r.Target is Action<T>);
        }
    }
}
