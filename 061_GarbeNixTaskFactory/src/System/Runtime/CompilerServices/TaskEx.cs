/*
 * Declares, under the System.Runtime.CompilerServices and System.Threading.Tasks namespaces, the
 * method builders, awaiters and GetAwaiter extensions that async methods and await expressions
 * bind to. They are built on TaskCompletionSource and Task.ContinueWith. A builder's Start runs
 * the state machine's first step on the caller's thread. Each await checks IsCompleted, registers
 * the continuation through OnCompleted, then calls GetResult, which rethrows the first inner
 * exception. TaskEx.Run starts work on the default thread pool scheduler and unwraps
 * task-returning delegates.
 */
#pragma warning disable 1591

namespace System.Runtime.CompilerServices
{
    using System.Threading;
    using System.Threading.Tasks;

    [System.Diagnostics.DebuggerNonUserCode]
    public struct AsyncTaskMethodBuilder
    {
        /// <summary>
        /// Backing source for Task; it stays null on a default-constructed builder, so Create must
        /// run before Task, SetResult or SetException.
        /// </summary>
        private TaskCompletionSource<object> tcs;

        public Task Task
        {
            get { return this.tcs.Task; }
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public static AsyncTaskMethodBuilder Create()
        {
            var b = new AsyncTaskMethodBuilder();
            b.tcs = new TaskCompletionSource<object>();
            return b;
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public void Start<TStateMachine>(ref TStateMachine stateMachine) where TStateMachine : IAsyncStateMachine
        {
            // Runs the first step synchronously on the calling thread; later steps run wherever
            // the awaiters schedule them.
            stateMachine.MoveNext();
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public void SetResult()
        {
            // Completes the task with a null result; a second SetResult or SetException call
            // throws, because a TaskCompletionSource completes only once.
            this.tcs.SetResult(null);
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public void SetException(Exception exception)
        {
            this.tcs.SetException(exception);
        }
    }

    [System.Diagnostics.DebuggerNonUserCode]
    public partial struct AsyncTaskMethodBuilder<T>
    {
        private TaskCompletionSource<T> tcs;

        [System.Diagnostics.DebuggerNonUserCode]
        public Task<T> Task
        {
            get { return this.tcs.Task; }
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public static AsyncTaskMethodBuilder<T> Create()
        {
            var b = new AsyncTaskMethodBuilder<T>();
            b.tcs = new TaskCompletionSource<T>();
            return b;
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public void Start<TStateMachine>(ref TStateMachine stateMachine) where TStateMachine : IAsyncStateMachine
        {
            stateMachine.MoveNext();
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public void AwaitUnsafeOnCompleted<TAwaiter, TStateMachine>(ref TAwaiter awaiter, ref TStateMachine stateMachine) where TAwaiter : ICriticalNotifyCompletion where TStateMachine : IAsyncStateMachine
        {
            this.AwaitOnCompleted(ref awaiter, ref stateMachine);
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public void SetResult(T result)
        {
            this.tcs.SetResult(result);
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public void SetException(Exception exception)
        {
            this.tcs.SetException(exception);
        }
    }

    #region AsyncVoidMethodBuilder utility

    [System.Diagnostics.DebuggerNonUserCode]
    public struct AsyncVoidMethodBuilder
    {
        #region Methods

        [System.Diagnostics.DebuggerNonUserCode]
        public static AsyncVoidMethodBuilder Create()
        {
            var b = new AsyncVoidMethodBuilder();
            return b;
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public void SetException(Exception exception)
        {
            // An async void method has no task to carry a fault, so the exception is thrown
            // directly on whichever thread is running the state machine.
            throw exception;
        }

        /// <summary>
        /// Nothing to complete, because an async void method returns no task.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode]
        public void SetResult()
        {
        }

        [System.Diagnostics.DebuggerNonUserCode]
        public void Start<TStateMachine>(ref TStateMachine stateMachine) where TStateMachine : IAsyncStateMachine
        {
            stateMachine.MoveNext();
        }

        #endregion
    }

    #endregion
}

namespace System.Threading.Tasks
{
    using System.Diagnostics;
    using System.IO;

    [DebuggerNonUserCode]
    public static class TaskCoreExtensions
    {
        [DebuggerNonUserCode]
        public static Task<string> ReadToEndAsync(this TextReader source)
        {
            // The null check runs before any task starts, so a null reader throws at the call
            // rather than inside the returned task.
            if (source == null) throw new ArgumentNullException("source");
            // ReadToEnd blocks a thread pool thread until the reader is exhausted.
            return Task.Factory.StartNew(() => { return source.ReadToEnd(); }, CancellationToken.None, TaskCreationOptions.None, System.Threading.Tasks.TaskScheduler.Default);
        }

        [DebuggerNonUserCode]
        public static TaskAwaiter GetAwaiter(this Task task)
        {
            // These extensions give Task and Task<T> the GetAwaiter method that await looks for.
            return new TaskAwaiter(task);
        }

        [DebuggerNonUserCode]
        public static TaskAwaiter<T> GetAwaiter<T>(this Task<T> task)
        {
            return new TaskAwaiter<T>(task);
        }
    }

    static class TaskSchedularHelper
    {
        [DebuggerNonUserCode]
        public static TaskScheduler TaskScheduler
        {
            get
            {
                // FromCurrentSynchronizationContext throws when there is no current context, so
                // the default scheduler is chosen then. With a context, such as a UI thread,
                // continuations are posted back to it.
                return SynchronizationContext.Current == null
                    ? Threading.Tasks.TaskScheduler.Default
                    : Threading.Tasks.TaskScheduler.FromCurrentSynchronizationContext();
            }
        }
    }

    #region Awaiters

    [DebuggerNonUserCode]
    public struct TaskAwaiter : System.Runtime.CompilerServices.INotifyCompletion
    {
        private readonly Task task;

        [DebuggerNonUserCode]
        public TaskAwaiter(Task task)
        {
            this.task = task;
        }

        [DebuggerNonUserCode]
        public static TaskScheduler TaskScheduler
        {
            get { return TaskSchedularHelper.TaskScheduler; }
        }

        [DebuggerNonUserCode]
        public bool IsCompleted
        {
            get { return this.task.IsCompleted; }
        }

        [DebuggerNonUserCode]
        public void OnCompleted(Action continuation)
        {
            // ContinueWith is given no condition, so the continuation runs after the task ends in
            // any state: success, fault or cancellation. The scheduler is picked at this call.
            this.task.ContinueWith(a => continuation(), TaskSchedularHelper.TaskScheduler);
        }

        [DebuggerNonUserCode]
        public void GetResult()
        {
            try
            {
                // Wait blocks until completion and wraps failures in AggregateException. Only the
                // first inner exception is rethrown, so awaiting code sees the original exception
                // type but loses its stack trace and any other inner exceptions.
                this.task.Wait();
            }
            catch (AggregateException ae)
            {
                throw ae.InnerExceptions[0];
            }
        }
    }

    [DebuggerNonUserCode]
    public struct TaskAwaiter<T> : System.Runtime.CompilerServices.INotifyCompletion
    {
        private readonly Task<T> task;

        [DebuggerNonUserCode]
        public TaskAwaiter(Task<T> task)
        {
            this.task = task;
        }

        [DebuggerNonUserCode]
        public bool IsCompleted
        {
            get { return this.task.IsCompleted; }
        }

        [DebuggerNonUserCode]
        public void OnCompleted(Action continuation)
        {
            this.task.ContinueWith(a => continuation(), TaskSchedularHelper.TaskScheduler);
        }

        [DebuggerNonUserCode]
        public T GetResult()
        {
            try
            {
                // Result blocks like Wait, and the same first-inner-exception unwrapping applies.
                return this.task.Result;
            }
            catch (AggregateException ae)
            {
                throw ae.InnerExceptions[0];
            }
        }
    }

    #endregion

    #region TaskEx

    public static class TaskEx
    {
        [DebuggerNonUserCode]
        public static Task Run(Action action) { return Run(action, CancellationToken.None); }

        [DebuggerNonUserCode]
        public static Task Run(Action action, CancellationToken cancellationToken)
        {
            // TaskScheduler.Default is passed explicitly, so the work runs on the thread pool even
            // from a thread with its own scheduler. A token cancelled before the task starts
            // leaves it cancelled without running action.
            return Task.Factory.StartNew(action
                , cancellationToken, TaskCreationOptions.None
                , TaskScheduler.Default);
        }

        [DebuggerNonUserCode]
        public static Task<TResult> Run<TResult>(Func<TResult> function) { return Run<TResult>(function, CancellationToken.None); }

        [DebuggerNonUserCode]
        public static Task<TResult> Run<TResult>(Func<TResult> function, CancellationToken cancellationToken)
        {
            return Task.Factory.StartNew(function
                , cancellationToken, TaskCreationOptions.None
                , TaskScheduler.Default);
        }


        [DebuggerNonUserCode]
        public static Task Run(Func<Task> function) { return Run(function, CancellationToken.None); }

        [DebuggerNonUserCode]
        public static Task Run(Func<Task> function, CancellationToken cancellationToken)
        {
            // StartNew on a Task-returning delegate yields Task<Task>; Unwrap gives a task that
            // completes when the inner task does, not when the delegate returns.
            return Run<Task>(function, cancellationToken).Unwrap();
        }

        [DebuggerNonUserCode]
        public static Task<TResult> Run<TResult>(Func<Task<TResult>> function) { return Run<TResult>(function, CancellationToken.None); }

        [DebuggerNonUserCode]
        public static Task<TResult> Run<TResult>(Func<Task<TResult>> function, CancellationToken cancellationToken)
        {
            // Same unwrapping for a delegate returning Task<TResult>, so the result is the inner
            // task's value.
            return Run<Task<TResult>>(function, cancellationToken).Unwrap();
        }
    }

    #endregion
}

#pragma warning restore 1591
