using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using GarbeNix.UI.Events;

namespace GarbeNix.UI.Extensibility {
    /// <summary>
    /// Routes app-wide events to handlers that must only touch the control on its UI thread, and
    /// never after it is gone.
    /// </summary>
    public abstract class ActionRouter<T> where T : Control {
        readonly T _Control;
        readonly List<object> _Subscribers = new List<object>();

        protected ActionRouter(T control) {
            if (control == null) {
                throw new ArgumentNullException("control");
            }

            _Control = control;
        }

        protected T Control {
            get { return _Control; }
        }

        public void PostEvent<TEvent>(TEvent @event) {
            GlobalEventRouter.PostEvent(@event);
        }

        protected void SubscribeAlways<TEvent>(Action<TEvent> action) {
            // Every handler is wrapped so the disposal and thread checks in FireAction always
            // apply.
            Action<TEvent> netAction = x => FireAction(action, x);
            Subscribe(netAction);
        }

        protected void SubscribeWithCondition<TEvent>(Action<TEvent> action, Predicate<TEvent> condition) {
            // The condition runs on whichever thread posts the event, before any marshalling. Only
            // the action is moved to the UI thread.
            Action<TEvent> netAction = x => {
                                           if (condition(x)) { FireAction(action, x); }
                                       };
            Subscribe(netAction);
        }

        void FireAction<TParam>(Action<TParam> action, TParam parameter) {
            // Events arriving before the handle exists or after disposal are dropped, since
            // BeginInvoke needs a live handle.
            if (!_Control.IsHandleCreated || _Control.IsDisposed) {
                return;
            }

            try {
                if (_Control.InvokeRequired) {
                    // The call is queued rather than waited on, so a posting thread never blocks
                    // on the UI thread.
                    _Control.BeginInvoke(new MethodInvoker(() => action(parameter)));
                } else {
                    action(parameter);
                }
            } catch (ObjectDisposedException) {
                // An ObjectDisposedException can be thrown here without the controls IsDisposed and IsHandleCreated showing true.
                // The wrapping try/catch was added and this comment was made to prevent future confusion and try/catch removals.
                // Because of race conditions we have to try/catch around the call here.
            }
        }

        void Subscribe<TEvent>(Action<TEvent> action) {
            // Keeps a reference to each wrapped delegate alongside its global registration.
            _Subscribers.Add(action);
            GlobalEventRouter.SubscribeTo(action);
        }
    }
}
