namespace GarbeNix.LegiTest.VsExtension.ViewModels
{
    using System;
    using System.ComponentModel;
    using System.Runtime.InteropServices;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;
    using UI.Dialog;
    using UI.Helper;
    using GarbeNix.LegiTest.Contracts.Core;

    /// <summary>
    /// Class that represents a wizard dialogs view model.
    /// </summary>
    [ComVisible(false)]
    #pragma warning disable 1591
    public class NewItemWizardDialogViewModel : DialogViewModel
    #pragma warning restore 1591
    {
        private const string EditorPropertyName = "Editor";
        private WizardEditor _editor;

        /// <summary>
        /// Initializes a new instance of the <see cref="NewItemWizardDialogViewModel"/> class.
        /// </summary>
        /// <param name="dispatcher">The dispatcher.</param>
        /// <param name="dialogProvider">The dialog provider.</param>
        /// <param name="wizardEditor">The wizard editor.</param>
        #pragma warning disable 1591
        public NewItemWizardDialogViewModel(IDispatcher dispatcher, IExtendedDialogProvider dialogProvider, WizardEditor wizardEditor)
        #pragma warning restore 1591
            : base(dispatcher, dialogProvider)
        {
            if (wizardEditor == null)
            {
                throw new ArgumentNullException("wizardEditor");
            }

            _editor = wizardEditor;
            // Every editor property change re-queries both commands, so their enabled state
            // follows IsBusy and IsFirstPage.
            _editor.PropertyChanged += this.EditorOnPropertyChanged;
            // The completion callback is ignored here. Plain Next never closes the dialog, only OK
            // does.
            this.NextCommand = new RelayCommand(() =>
            {
                _editor.MoveToNextPage(_ => { });
            }, () => !_editor.IsBusy);
            this.PreviousCommand = new RelayCommand(() =>
            {
                _editor.MoveToPreviousPage();
            }, () => !_editor.IsBusy && !_editor.IsFirstPage);
        }

        /// <summary>
        /// Any property change triggers re-evaluation, because the commands depend on more than one
        /// editor property.
        /// </summary>
        private void EditorOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            this.NextCommand.RaiseCanExecuteChanged();
            this.PreviousCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Gets or sets the next command.
        /// </summary>
        /// <value>The next command.</value>
        #pragma warning disable 1591
        public RelayCommand NextCommand { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the previous command.
        /// </summary>
        /// <value>The previous command.</value>
        #pragma warning disable 1591
        public RelayCommand PreviousCommand { get; private set; }
        #pragma warning restore 1591

        /// <summary>
        /// Gets or sets the editor.
        /// </summary>
        /// <value>The editor.</value>
        #pragma warning disable 1591
        public WizardEditor Editor
        {
            get { return _editor; }
            set
            {
                if (_editor == value)
                {
                    return;
                }

                _editor = value;
                this.RaisePropertyChanged(EditorPropertyName);
            }
        }
        #pragma warning restore 1591

        /// <summary>
        /// Okeys this instance.
        /// </summary>
        protected override void OK()
        {
            this.Editor.MoveToNextPage(complete =>
                                           {
                                               if (complete)
                                               {
                                                   base.OK();
                                               }
                                           });
        }
    }
}
