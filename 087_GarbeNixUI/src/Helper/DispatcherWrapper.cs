using System;
using System.Windows.Threading;

namespace GarbeNix.UI.Helper
{
    /// <summary>
    /// An <see cref="IDispatcher"/> over a WPF <see cref="Dispatcher"/>.
    /// </summary>
    public class DispatcherWrapper : IDispatcher
    {
        private readonly Dispatcher _dispatcher;

        public DispatcherWrapper(Dispatcher dispatcher)
        {
            if (dispatcher == null)
            {
                throw new ArgumentNullException("dispatcher");
            }

            _dispatcher = dispatcher;
        }

        public void BeginInvoke(Action action)
        {
            _dispatcher.BeginInvoke(action);
        }

        public void Invoke(Action action)
        {
            // Already on the dispatcher's thread: run at once rather than queue behind ourselves.
            if (_dispatcher.CheckAccess())
            {
                action();
            }
            else
            {
                _dispatcher.Invoke(action);
            }
        }
    }
}
