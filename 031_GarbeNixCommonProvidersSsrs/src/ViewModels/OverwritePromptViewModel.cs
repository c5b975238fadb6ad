/*
 * Backs an overwrite prompt. It holds the OverwriteMessage to display, and when OverwriteCommand
 * runs it marks the CopyItemMessage it receives as an overwrite with no further prompt and sends
 * it back through the default messenger.
 */
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.Common.Providers.Ssrs.Messages;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    public class OverwritePromptViewModel : ViewModelBase
    {
        private OverwriteMessage _overwriteMessage;

        public OverwritePromptViewModel()
        {
            OverwriteCommand = new RelayCommand<CopyItemMessage>(Overwrite);
        }

        public ICommand OverwriteCommand { get; private set; }

        public OverwriteMessage OverwriteMessage
        {
            get { return _overwriteMessage; }
            set
            {
                if (_overwriteMessage == value)
                {
                    return;
                }

                _overwriteMessage = value;

                RaisePropertyChanged("OverwriteMessage");
            }
        }

        private void Overwrite(CopyItemMessage message)
        {
            // The flags are set on the same message object the command received, and that object
            // is then broadcast without a token.
            if (message != null)
            {
                message.IsOverwrite = true;
                message.PromptOverwrite = false;
            }

            Messenger.Default.Send(message);
        }
    }
}
