using System;
using System.Globalization;
using System.Threading;

namespace GarbeNix.TaskFactory
{
    /// <summary>
    /// Wrapper class for watiung for slower running tasks with timeouts
    /// Use this to avoid a lacking Task.Wait() in the .NET Framework
    /// </summary>
    public sealed class WaitFor<TResult>
    {
        #region Fields

        private readonly TimeSpan _timeout;

        #endregion

        #region Instance Constructors

        /// <summary>
        /// Initializes new instance of the <see cref="WaitFor"/> class.
        /// </summary>
        /// <param name="timeout">The timeout for this Task</param>
        public WaitFor(TimeSpan timeout)
        {
            _timeout = timeout;
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Runs the specified function and waits for completion
        /// </summary>
        /// <param name="function">The function to run</param>
        public TResult Run(Func<TResult> function)
        {
            if (function == null)
                throw new ArgumentNullException("function");

            // to communicate between threads
            object sync = new object();
            bool isCompleted = false;

            // The watchdog runs on a pool thread and gets the caller's thread as state, so it can
            // abort that thread.
            WaitCallback watchdog = state =>
            {
                Thread t = state as Thread;

                #region Solution
                lock (sync)
                {
                    // If the function has already finished and pulsed, that pulse is gone.
                    // Checking the flag under the lock avoids waiting out the whole timeout for
                    // nothing.
                    if (isCompleted == false)
                    {
                        // Wait releases the lock and returns either on the Pulse after the function
                        // returns (or from the finally block) or after _timeout.
                        Monitor.Wait(sync, _timeout);
                    }

                    if (isCompleted == false)
                    {
                        // This raises ThreadAbortException in the caller's thread, and the catch below
                        // turns it into a TimeoutException.
                        t.Abort();
                    }
                }
                #endregion
            };

            try
            {
                // start the watchdog
                ThreadPool.QueueUserWorkItem(watchdog, Thread.CurrentThread);

                // call the user's function
                TResult result = function();
                lock (sync)
                {
                    isCompleted = true;
                    Monitor.Pulse(sync);
                }
                return result;
            }
            catch (ThreadAbortException)
            {
                // Without ResetAbort, the runtime raises the abort again at the end of this catch,
                // and the TimeoutException would never reach the caller.
                Thread.ResetAbort();

                throw new TimeoutException(
                    String.Format(CultureInfo.InvariantCulture,
                    "The operation has timed out after {0}.", _timeout));
            }
            finally
            {
                // tell the watchdog we're done

                #region Solution
                lock (sync)
                {
                    // This runs on success, failure and timeout alike. Setting the flag and
                    // pulsing lets the watchdog exit without aborting.
                    isCompleted = true;
                    Monitor.Pulse(sync);
                }
                #endregion
            }
        }

        /// <summary>
        /// Equivalent to using the constructor and calling Run()
        /// </summary>
        /// <param name="timeout">Timeout</param>
        /// <param name="function">the function to call</param>
        public static TResult Run(TimeSpan timeout, Func<TResult> function)
        {
            return new WaitFor<TResult>(timeout).Run(function);
        }

        #endregion
    }

    /// <summary>
    /// Same watchdog protocol as WaitFor&lt;TResult&gt;, for work that returns nothing.
    /// </summary>
    public sealed class WaitFor
    {
        #region Fields

        private readonly TimeSpan _timeout;

        #endregion

        /// <summary>
        /// Initializes new instance of the <see cref="WaitFor"/> class.
        /// </summary>
        /// <param name="timeout">The timeout for this Task</param>
        public WaitFor(TimeSpan timeout)
        {
            _timeout = timeout;
        }

        #region Public Methods

        /// <summary>
        /// Runs the specified function and wait for completion.
        /// </summary>
        /// <param name="function">The function to run.</param>
        public void Run(Action function)
        {
            if (function == null)
            {
                throw new ArgumentNullException("function");
            }

            // to communicate between threads
            object sync = new object();
            bool isCompleted = false;

            WaitCallback watchdog = state =>
            {
                Thread t = state as Thread;

                #region Solution
                lock (sync)
                {
                    if (isCompleted == false)
                    {
                        // Returns on the Pulse after the function returns (or from the finally block)
                        // or after _timeout, whichever comes first.
                        Monitor.Wait(sync, _timeout);
                    }

                    // we entered the wait and it hasn't completed
                    // abort it
                    if (isCompleted == false)
                    {
                        t.Abort();
                    }
                }
                #endregion
            };

            try
            {
                // start the watchdog
                // after logic gets to the wait there.
                ThreadPool.QueueUserWorkItem(watchdog, Thread.CurrentThread);

                // call the user's function
                function();
                lock (sync)
                {
                    isCompleted = true;
                    Monitor.Pulse(sync);
                }
            }
            catch (ThreadAbortException)
            {
                // Needed so the abort is not raised again after this catch and the
                // TimeoutException is what the caller sees.
                Thread.ResetAbort();

                throw new TimeoutException(
                    String.Format(CultureInfo.InvariantCulture,
                    "The operation has timed out after {0}.", _timeout));
            }
            finally
            {
                lock (sync)
                {
                    isCompleted = true;
                    Monitor.Pulse(sync);
                }
            }
        }

        /// <summary>
        /// Replacement for Task.Wait() in the .NET 4.0 Framework with timeout
        /// </summary>
        /// <param name="timeout">TimeSpan to wait</param>
        /// <param name="function">function to call</param>
        public static void Run(TimeSpan timeout, Action function)
        {
            WaitFor w = new WaitFor(timeout);
            w.Run(function);
        }

        #endregion
    }
}
