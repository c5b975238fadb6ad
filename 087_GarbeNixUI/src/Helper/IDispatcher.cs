/*
 * Runs an action either synchronously (Invoke) or queued (BeginInvoke).
 */
using System;

namespace GarbeNix.UI.Helper
{
    public interface IDispatcher
    {
        void BeginInvoke(Action action);
        void Invoke(Action action);
    }
}
