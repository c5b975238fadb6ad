using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;

namespace GarbeNix.Common.Helper {
	/// <summary>
	/// An <see cref="T:System.IAsyncResult"/> implementation with no return value.
	/// </summary>
	[SuppressMessage("Microsoft.Design", "CA1063:ImplementIDisposableCorrectly", Justification = "Reviewed and ok.")]
	public class AsyncResultNoResult : IAsyncResult {
		/// <summary>
		/// Initializes a new instance of the <see cref="AsyncResultNoResult"/> class.
		/// </summary>
		/// <param name="callback">The callback.</param>
		/// <param name="state">The state.</param>
		public AsyncResultNoResult(AsyncCallback callback, Object state) {
			_callback = callback;
			_state = state;

			_completedSynchronously = false;
			_endCalled = false;
			_completed = false;
		}

		#region Fields

		private readonly AsyncCallback _callback;
		private readonly Object _state;

		private bool _completedSynchronously;
		private bool _endCalled;
		private Exception _exception;

		/// <summary>
		/// volatile so IsCompleted, polled from another thread, sees completion without a lock.
		/// </summary>
		private volatile bool _completed;
		/// <summary>
		/// Created lazily by AsyncWaitHandle, so callers that only poll or use the callback never
		/// allocate an event.
		/// </summary>
		private ManualResetEvent _waitHandle;

		#endregion

		#region IAsyncResult Members

		/// <summary>
		/// Gets a user-defined object that qualifies or contains information about an asynchronous operation.
		/// </summary>
		public Object AsyncState { get { return _state; } }

		/// <summary>
		/// Gets a <see cref="T:System.Threading.WaitHandle"/> that is used to wait for an asynchronous operation to complete.
		/// </summary>
		/// <returns>A <see cref="T:System.Threading.WaitHandle"/> that is used to wait for an asynchronous operation to complete.</returns>
		public WaitHandle AsyncWaitHandle {
			get {
				if(_waitHandle != null)
					return _waitHandle;

				var manualResetEvent = new ManualResetEvent(false);
				var existing = Interlocked.CompareExchange(ref _waitHandle, manualResetEvent, null);
				if(existing != null) {
					manualResetEvent.Close();
					return existing;
				}

				// Covers completion that happened before the handle existed, so a late waiter does
				// not block forever.
				if(_completed)
					manualResetEvent.Set();

				return manualResetEvent;
			}
		}

		/// <summary>
		/// Gets a value that indicates whether the asynchronous operation completed synchronously.
		/// </summary>
		/// <returns>true if the asynchronous operation completed synchronously; otherwise, false.</returns>
		public Boolean CompletedSynchronously { get { return _completedSynchronously; } }

		/// <summary>
		/// Gets a value that indicates whether the asynchronous operation has completed.
		/// </summary>
		/// <returns>true if the operation is complete; otherwise, false.</returns>
		public Boolean IsCompleted { get { return _completed; } }

		#endregion

		/// <summary>
		/// Helper method for setting the asynchronous operation as completed.
		/// </summary>
		/// <param name="exception">The <see cref="T:System.Exception"/> to return with the result.</param>
		/// <param name="completedSynchronously">if set to <c>true</c> [completed synchronously].</param>
		public void SetAsCompleted(Exception exception, bool completedSynchronously) {
			// Passing null for exception means no error occurred. 
			// This is the common case
			_exception = exception;

			// The m_CompletedSynchronously field shouldn't already be set
			_completedSynchronously = completedSynchronously;

			// Mark this object as being complete
			_completed = true;

			// Release anyone waiting on the handle
			var waitHandle = _waitHandle;
			// Set only after _completed is true. AsyncWaitHandle stores the handle before checking
			// _completed, so either path releases a waiter.
			if(waitHandle != null) waitHandle.Set();

			// If the callback method is set, call it
			if(_callback != null) _callback(this);
		}

		/// <summary>
		/// Helper method for waiting for the asynchronous operation to complete so we can return the final result.
		/// </summary>
		/// <exception cref="T:System.InvalidOperationException">Thrown if the operation has already had its result returned.</exception>
		/// <exception cref="T:System.InvalidOperationException">Thrown if the operation failed.</exception>
		public void EndInvoke() {
			// This method assumes that only 1 thread calls EndInvoke 
			// for this object
			if(!IsCompleted) {
				// If the operation isn't done, wait for it
				AsyncWaitHandle.WaitOne();
				// WaitOne returns only after SetAsCompleted. The handle is closed and dropped only
				// on this path; a later AsyncWaitHandle access builds a fresh event that is
				// already set.
				AsyncWaitHandle.Close();
				_waitHandle = null; // Allow early GC
			}

			// Operation is done: if an exception occured, throw it
			if(_exception != null) throw _exception;
		}
	}
}
