using System;
using GarbeNix.Common.Events.Routing;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// The application-wide event router: one <see cref="EventRouter"/> shared by every feature,
    /// activity and window of the process.
    /// </summary>
    public static class GlobalEventRouter
    {
        private static readonly EventRouter Router = new EventRouter();

        /// <summary>Subscribes to events of type T. The router holds the delegate weakly, so the
        /// subscriber keeps it in a field for as long as it wants to receive.</summary>
        public static void SubscribeTo<T>(Action<T> @delegate)
        {
            Router.SubscribeTo(@delegate);
        }

        /// <summary>Posts the event to its subscribers on a thread-pool thread.</summary>
        public static void PostEvent<T>(T @event)
        {
            Router.PostEvent(@event);
        }

        /// <summary>True when a live subscriber for events of type T exists.</summary>
        public static bool HasListeners<T>()
        {
            return Router.HasListeners<T>();
        }
    }
}
