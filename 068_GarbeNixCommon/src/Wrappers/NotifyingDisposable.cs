using System;
using System.Runtime.CompilerServices;

namespace GarbeNix.Common.Wrappers
{
    /// <summary>
    /// Raises Disposing at most once, and only on an explicit Dispose call; the finalizer path
    /// marks it disposed without raising the event.
    /// </summary>
    public sealed class NotifyingDisposable : IDisposable
    {
        private bool disposed;

        public event EventHandler<EventArgs> Disposing;

        ~NotifyingDisposable()
        {
            this.Dispose(false);
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (this.disposed)
            {
                return;
            }
            this.disposed = true;
            if (disposing)
            {
                // Handlers run after disposed is set, so a handler that calls Dispose again returns
                // without firing the event a second time.
                this.FireEvent();
            }
        }

        private void FireEvent()
        {
            // Copying the delegate to a local keeps a handler removed on another thread from
            // turning the field null between the check and the call.
            EventHandler<EventArgs> eventHandler = this.Disposing;
            if (eventHandler != null)
            {
                eventHandler(this, EventArgs.Empty);
            }
        }
    }
}
