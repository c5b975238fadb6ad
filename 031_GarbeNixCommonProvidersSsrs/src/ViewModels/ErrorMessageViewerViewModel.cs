using GalaSoft.MvvmLight;

using GarbeNix.Common.Providers.Ssrs.Messages;

namespace GarbeNix.Common.Providers.Ssrs.ViewModels
{
    /// <summary>
    /// View model for viewing error message.
    /// </summary>
    public class ErrorMessageViewerViewModel : ViewModelBase
    {
        private ErrorEncounteredMessage _errorEncounteredMessage;

        /// <summary>
        /// Gets or sets the error encountered message.
        /// </summary>
        /// <value>
        /// The error encountered message.
        /// </value>
        public ErrorEncounteredMessage ErrorEncounteredMessage
        {
            get
            {
                return _errorEncounteredMessage;
            }

            set
            {
                if (_errorEncounteredMessage == value)
                {
                    return;
                }

                _errorEncounteredMessage = value;
                RaisePropertyChanged("ErrorEncounteredMessage");
            }
        }
    }
}
