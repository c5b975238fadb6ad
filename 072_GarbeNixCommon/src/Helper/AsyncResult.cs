using System;

namespace GarbeNix.Common.Helper {
	/// <summary>
	/// An <see cref="T:System.IAsyncResult"/> implementation that carries a result.
	/// </summary>
	/// <typeparam name="T"> Type of the result.</typeparam>
	internal class AsyncResult<T> : AsyncResultNoResult {
		/// <summary>
		/// Assigned before the base marks completion, so any waiter released by the handle or
		/// callback reads the stored value.
		/// </summary>
		private T _result;

		/// <summary>
		/// Initializes a new instance of the <see cref="AsyncResult{T}"/> class.
		/// </summary>
		/// <param name="callback">The callback.</param>
		/// <param name="state">The state.</param>
		public AsyncResult(AsyncCallback callback, Object state) : base(callback, state) {
		}

		/// <summary>
		/// Helper method for setting the asynchronous operation as completed.
		/// </summary>
		/// <param name="result">The result of the asynchronous operation.</param>
		/// <param name="completedSynchronously">if set to <c>true</c> [completed synchronously].</param>
		public void SetAsCompleted(T result, bool completedSynchronously) {
			// Save the asynchronous operation's result
			_result = result;
			// A null exception marks success; the base then sets the handle and runs the callback.
			SetAsCompleted(null, completedSynchronously);
		}

		/// <summary>
		/// Helper method for waiting for the asynchronous operation to complete so we can return the final result.
		/// </summary>
		/// <returns> The result of the method's execution using BeginInvoke.</returns>
		/// <summary>
		/// Waits for completion and returns the result, throwing a stored exception instead.
		/// </summary>
		public T Result {
			get { return EndInvoke(); }
		}

		public new T EndInvoke() {
			// Blocks until completion and throws a stored exception before any result is returned.
			base.EndInvoke();
			return _result;
		}
	}
}
