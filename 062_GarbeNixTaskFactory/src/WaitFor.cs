    using System;
using System.Globalization;
using System.Threading;

namespace GarbeNix.TaskFactory
{

	//In its most elementary form, a timeout simply executes a function and if it does not complete within 
	//a given timeout, a System.TimeoutException is thrown at the call site.

	/// <summary>
	/// Useful class for handling network timeout expired calls from executing SQL statements.
	/// </summary>
	public sealed class WaitFor
	{
		private readonly TimeSpan timeout;

		public WaitFor(TimeSpan timeout)
		{
			this.timeout = timeout;
		}

		public void Run(Action function)
		{
			// Runs function on the calling thread while a thread-pool item watches the clock. If
			// the time runs out first, the calling thread is aborted and the abort is turned into
			// a TimeoutException.
			if (function == null) throw new ArgumentNullException("function");

			var inAction = new object();
			var actionCompleted = false;

			Action<object> abortThread = state =>
			{
				var thread = state as Thread;

				// The flag check and Wait share the lock with the finally block. A completion that
				// happens before the watcher starts waiting is therefore seen through the flag,
				// not lost as an unheard Pulse.
				bool timedOut;
				lock (inAction)
				{
					if (!actionCompleted)
						Monitor.Wait(inAction, timeout);
					// If Monitor.Wait timed out (rather than being Pulsed after a completed action), actionCompleted will still be false.
					timedOut = !actionCompleted;
					actionCompleted = true;
				}

				if (timedOut)
					thread.Abort();
			};

			try
			{
				ThreadPool.QueueUserWorkItem(new WaitCallback(abortThread), Thread.CurrentThread);

				function();
				lock (inAction)
				{
					// The watcher has already committed to aborting this thread; wait here for it.
					if (actionCompleted)
						Monitor.Wait(inAction);
					actionCompleted = true;
					Monitor.Pulse(inAction);
				}
				return;
			}
			catch (ThreadAbortException)
			{
				// Without ResetAbort, the ThreadAbortException would be raised again at the end of
				// this catch block.
				Thread.ResetAbort();

				var ex = string.Format(CultureInfo.InvariantCulture, "The operation has timed out after {0}.", timeout);
				throw new TimeoutException(ex);
			}
			finally
			{
				// Runs on success, timeout or any other exception, and releases the watcher early.
				lock (inAction)
				{
					actionCompleted = true;
					Monitor.Pulse(inAction);
				}
			}
		}

		public static void Run(TimeSpan timeout, Action function)
		{
			WaitFor wait = new WaitFor(timeout);
			wait.Run(function);
		}
	}
	   /// <summary>
	   /// Useful class for handling network timeout expired calls from executing SQL statements.
	   /// </summary>
	public sealed class WaitFor<TResult>
	{
		private readonly TimeSpan timeout;

		public WaitFor(TimeSpan timeout)
		{
			this.timeout = timeout;
		}

		public TResult Run(Func<TResult> function)
		{
			// Same scheme as the non-generic WaitFor, returning the function's result.
			if (function == null) throw new ArgumentNullException("function");

			var inAction = new object();
			var actionCompleted = false;

			Action<object> abortThread = state =>
			{
				var thread = state as Thread;

				bool timedOut;
				lock (inAction)
				{
					if (!actionCompleted)
						Monitor.Wait(inAction, timeout);
					// If Monitor.Wait timed out (rather than being Pulsed after a completed action), actionCompleted will still be false.
					timedOut = !actionCompleted;
					actionCompleted = true;
				}

				if (timedOut)
					thread.Abort();
			};

			try
			{
				ThreadPool.QueueUserWorkItem(new WaitCallback(abortThread), Thread.CurrentThread);

				var result = function();
				lock (inAction)
				{
					// The watcher has already committed to aborting this thread; wait here for it.
					if (actionCompleted)
						Monitor.Wait(inAction);
					actionCompleted = true;
					Monitor.Pulse(inAction);
				}
				return result;
			}
			catch (ThreadAbortException)
			{
				Thread.ResetAbort();

				var ex = string.Format(CultureInfo.InvariantCulture, "The operation has timed out after {0}.", timeout);
				throw new TimeoutException(ex);
			}
			finally
			{
				lock (inAction)
				{
					actionCompleted = true;
					Monitor.Pulse(inAction);
				}
			}
		}

		public static TResult Run(TimeSpan timeout, Func<TResult> function)
		{
			WaitFor<TResult> wait = new WaitFor<TResult>(timeout);
			return wait.Run(function);
		}
	}
}
