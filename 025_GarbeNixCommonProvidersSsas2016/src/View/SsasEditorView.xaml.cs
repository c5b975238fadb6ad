/*
 * Code-behind for the SSAS provider editor, which works through the view model found in its
 * DataContext. After the view model loads the option values, it copies the stored password into
 * the password box. Committing and opening the filter editor are both gated on the view model's
 * validation; on failure, the error messages are shown in one dialog, one per line. Password box
 * changes are passed to PasswordHelper.
 */
namespace GarbeNix.Common.Providers.Ssas2016.View {
    using System;
    using System.Linq;
    using System.Security;
    using System.Windows;
    using System.Windows.Controls;

    using GalaSoft.MvvmLight.Command;
    using GalaSoft.MvvmLight.Messaging;

    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Options;
    using GarbeNix.Common.Wrappers;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.UI;
    using GarbeNix.CarbonFramework.UI.Views;
    using GarbeNix.Common.Providers.Ssas2016.Messages;
    using GarbeNix.Common.Providers.Ssas2016.ViewModel;
    using GarbeNix.UI.Sql.Helpers;

    using Telerik.Windows.Controls;

    using ValidationResult = GarbeNix.Common.Wrappers.ValidationResult;

    public partial class SsasEditorView : CarbonProviderEditor {
        private readonly SsasEditorViewModel _viewModel;

        public SsasEditorView() {
            // A theme that is already set application-wide is left in place.
            if(StyleManager.ApplicationTheme == null)
                StyleManager.ApplicationTheme = new Windows8Theme();
            InitializeComponent();

            // Read straight after InitializeComponent, so the markup must supply a
            // SsasEditorViewModel; the methods below use _viewModel without a null check.
            _viewModel = DataContext as SsasEditorViewModel;

            
        }

        private void EditFilterClick(object sender, RoutedEventArgs e) {
            // A passing validation also writes the edited connection values into their options, so
            // the filter editor is created from committed values.
            ValidationResult validationResult = _viewModel.ValidateForCommit();

            if(!validationResult.IsValid) {
                DialogProvider.ShowError("Connection information not set",
                                         validationResult.ValidationErrorMessages.Aggregate((x, y) => x + Environment.NewLine + y));
                return;
            }

            ProviderFilterWindow filterWindow = _viewModel.FilterProviderOption.CreateFilterEditor();
            bool? result = filterWindow.ShowDialog();
            // Only an accepted dialog returns true; a cancelled or closed one leaves the filter
            // unchanged. Only DirtyValue is set here, and it becomes Value at the next
            // ValidateForCommit.
            if(result != null && result.Value) {
                _viewModel.FilterProviderOption.DirtyValue = filterWindow.ViewModel.FilterProvider;
            }
        }

        public override void TryCommit(Action<bool> onComplete) {
            ValidationResult validationResult = _viewModel.ValidateForCommit();

            if(!validationResult.IsValid) {
                DialogProvider.ShowError("Connection information not set",
                                         validationResult.ValidationErrorMessages.Aggregate((x, y) => x + Environment.NewLine + y));
                // The caller learns the outcome only through onComplete: false after the error
                // dialog, true when validation passes.
                onComplete.Raise(false);
                return;
            }

            onComplete.Raise(true);
        }

        public override void SetEditableParameters(IOptionGroup editableParameters) {
            _viewModel.SetEditableParameters(editableParameters);

            // The view model is loaded first so its password can fill the box; when no password is
            // stored, the box is left as it is.
            if(_viewModel.Password != null) {
                AzurePasswordBox.Password = _viewModel.Password.ConvertToInsecureString();
            }
        }

        private void PasswordBoxPasswordChanged(object sender, RoutedEventArgs e) {
            var passwordBox = sender as PasswordBox;

            if(passwordBox != null) {
                // The box's SecurePassword is handed to PasswordHelper on every change.
                PasswordHelper.SetEncryptedPassword(passwordBox, passwordBox.SecurePassword);
            }
        }

        
    }
}
