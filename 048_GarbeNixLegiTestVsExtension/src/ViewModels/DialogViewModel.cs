namespace GarbeNix.LegiTest.VsExtension.ViewModels
{
    using System;
    using System.ComponentModel;
    using System.Runtime.InteropServices;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using UI.Dialog;
    using UI.Helper;

    /// <summary>
    /// Class that represents a Dialog view model.
    /// </summary>
    [ComVisible(false)]
    #pragma warning disable 1591
    public abstract class DialogViewModel : MessengerViewModel
    #pragma warning restore 1591
    {
        private bool? _dialogResult;

        /// <summary>
        /// Initializes a new instance of the <see cref="DialogViewModel"/> class.
        /// </summary>
        /// <param name="dispatcher">The dispatcher.</param>
        /// <param name="dialogProvider">The dialog provider.</param>
        #pragma warning disable 1591
        protected DialogViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider)
        #pragma warning restore 1591
            : base(Guid.NewGuid(), dispatcher, dialogProvider)
        {
            // OK is enabled only while OkValid returns true. Overrides decide when the dialog may
            // be confirmed.
            this.OkCommand = new RelayCommand(this.OK, this.OkValid);
            this.CancelCommand = new RelayCommand(this.Cancel);
        }

        /// <summary>
        /// Gets or sets the ok command.
        /// </summary>
        /// <value>The ok command.</value>
        #pragma warning disable 1591
        public RelayCommand OkCommand { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the cancel command.
        /// </summary>
        /// <value>The cancel command.</value>
        #pragma warning disable 1591
        public RelayCommand CancelCommand { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Okays the valid.
        /// </summary>
        /// <returns>A value indicating whether this instance is ok valid.</returns>
        protected virtual bool OkValid()
        {
            return true;
        }

        /// <summary>
        /// Gets the result of the view models dialog.
        /// </summary>
        [Localizable(false)]
        #pragma warning disable 1591
        public bool? DialogResult
        #pragma warning restore 1591
        {
            get
            {
                return _dialogResult;
            }

            private set
            {
                // Raising the change only on a real change keeps a repeated OK or Cancel from
                // notifying the view twice.
                if (_dialogResult == value)
                {
                    return;
                }

                _dialogResult = value;
                this.RaisePropertyChanged("DialogResult");
            }
        }

        /// <summary>
        /// Canceles this instance.
        /// </summary>
        protected virtual void Cancel()
        {
            // False signals cancellation to the view. Overrides should call the base to actually
            // close the dialog.
            this.DialogResult = false;
        }

        /// <summary>
        /// Okeys this instance.
        /// </summary>
        protected virtual void OK()
        {
            // True signals confirmation. Overrides can defer this call, as the wizard dialog does
            // until its last page completes.
            this.DialogResult = true;
        }
    }
}
