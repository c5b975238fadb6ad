/*
 * View-model base that scopes MVVM Light messages to a Guid token and hands work to an injected
 * dispatcher. Registering a handler sets a flag, and Cleanup runs the base cleanup only while that
 * flag is set.
 */
using System;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.UI.Dialog;

namespace GarbeNix.UI.Helper
{
    public abstract class MessengerViewModel : ViewModelBase
    {
        private readonly IDispatcher _dispatcher;
        private bool _messengerCleanupRequired;

        protected MessengerViewModel(Guid token, IDispatcher dispatcher, IExtendedDialogProvider dialogProvider)
        {
            if (dispatcher == null) { throw new ArgumentNullException("dispatcher"); }
            if (dialogProvider == null) { throw new ArgumentNullException("dialogProvider"); }

            DialogProvider = dialogProvider;
            _dispatcher = dispatcher;

            Token = token;
        }

        public Guid Token { get; private set; }

        protected IExtendedDialogProvider DialogProvider { get; private set; }

        public override void Cleanup()
        {
            // After one cleanup the flag is cleared, so repeated calls do nothing until another
            // handler is registered.
            if (_messengerCleanupRequired)
            {
                base.Cleanup();
                _messengerCleanupRequired = false;
            }
        }

        protected void BeginDispatch(Action action)
        {
            _dispatcher.BeginInvoke(action);
        }

        protected void Dispatch(Action action)
        {
            _dispatcher.Invoke(action);
        }

        protected void ReceiveMessage<T>(Action<T> handler)
        {
            _messengerCleanupRequired = true;
            // The handler is registered with this instance as recipient and with Token, so only
            // messages sent with the same token reach it.
            Messenger.Default.Register(this, Token, handler);
        }

        protected void SendMessage<T>(T message)
        {
            Messenger.Default.Send(message, Token);
        }
    }
}
