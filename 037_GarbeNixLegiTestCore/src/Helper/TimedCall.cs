/*
 * Runs an action on a dispatcher after a delay without blocking the caller. A thread-pool task
 * sleeps, then queues the action with BeginInvoke. The WPF Dispatcher overload wraps its argument
 * and defers to the IDispatcher overload.
 */
namespace GarbeNix.LegiTest.Core.Helper
{
    using System;
    using System.Threading;
    using System.Threading.Tasks;
    using System.Windows.Threading;

    using GarbeNix.UI.Helper;

    public static class TimedCall
    {
        public static void Start(int milliseconds, Action action, Dispatcher dispatcher)
        {
            if (dispatcher == null)
            {
                throw new ArgumentNullException("dispatcher");
            }

            Start(milliseconds, action, new DispatcherWrapper(dispatcher));
        }

        public static void Start(int milliseconds, Action action, IDispatcher dispatcher)
        {
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }

            if (dispatcher == null)
            {
                throw new ArgumentNullException("dispatcher");
            }

            // Start returns at once. There is no way to cancel, and a sleep of 0 still posts the
            // action through the dispatcher queue.
            Task.Factory.StartNew(() =>
                                      {
                                          // Thread.Sleep throws inside the task for negative
                                          // values other than -1, and -1 sleeps forever; either
                                          // way the action is not posted.
                                          Thread.Sleep(milliseconds);
                                          dispatcher.BeginInvoke(action);
                                      });
        }
    }
}
