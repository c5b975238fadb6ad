namespace GarbeNix.Common.Helper
{
    using System;
    using System.Threading;

    /// <summary>
    /// This is a very simple implementation of the IAsyncResult interface.  This result is intended for
    /// a method that returns no value.
    /// </summary>
    public class AsyncResultNoResult : IAsyncResult
    {
        private readonly AsyncCallback _callback;
        private readonly object _state;
        private ManualResetEvent _waitHandle;
        /// <summary>
        /// 0 = pending, 1 = completed synchronously, 2 = completed asynchronously. It is written
        /// once through Interlocked.Exchange.
        /// </summary>
        private int _completed;
        private Exception _exception;

        public AsyncResultNoResult(AsyncCallback asyncCallback, object state)
        {
            this._callback = asyncCallback;
            this._state = state;
        }

        public object AsyncState
        {
            get { return this._state; }
        }

        /// <summary>
        /// The event is created lazily. Completion is read before creating it, so a completion that
        /// races with publishing the event is still signalled below.
        /// </summary>
        public WaitHandle AsyncWaitHandle
        {
            get
            {
                if (this._waitHandle != null)
                {
                    return this._waitHandle;
                }

                bool done = IsCompleted;
                ManualResetEvent mre = new ManualResetEvent(done);

                if (Interlocked.CompareExchange(ref this._waitHandle, mre, null) != null)
                {
                    // another thread already created the event
                    mre.Close();
                }
                else
                {
                    // SetAsCompleted may have run after 'done' was read but before the event was
                    // published, seen no handle and skipped Set. Signal here instead.
                    if (!done && IsCompleted)
                    {
                        this._waitHandle.Set();
                    }
                }

                return this._waitHandle;
            }
        }

        public bool CompletedSynchronously
        {
            get { return this._completed == 1; }
        }

        public bool IsCompleted
        {
            get { return this._completed != 0; }
        }

        /// <summary>
        /// Blocks until SetAsCompleted runs, then throws any stored exception on the caller's
        /// thread.
        /// </summary>
        public void EndInvoke()
        {
            if (!IsCompleted)
            {
                AsyncWaitHandle.WaitOne();
                AsyncWaitHandle.Close();
                _waitHandle = null;
            }

            if (_exception != null)
            {
                throw _exception;
            }
        }

        /// <summary>
        /// The exception is stored before the Interlocked.Exchange, so any thread that sees
        /// completion also sees the error. The callback runs on the thread that calls this method.
        /// </summary>
        public void SetAsCompleted(Exception exception, bool completedSynchronously)
        {
            _exception = exception;

            // Passing null for exception means no error occurred. 
            // This is the common case

            // The completion state is set to 1 when completed synchronously and to 2 otherwise.
            // If the operation was already completed, the state cannot be set again.
            if (Interlocked.Exchange(ref this._completed, completedSynchronously ? 1 : 2) != 0)
            {
                throw new InvalidOperationException(Resources.Common_AsyncResultNoResult_StateAlreadySet);
            }

            // If the event exists, signal it
            if (this._waitHandle != null)
            {
                this._waitHandle.Set();
            }

            // If there is a callback, call it
            if (this._callback != null)
            {
                this._callback(this);
            }
        }
    }
}
