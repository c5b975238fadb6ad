using System;
using System.Windows;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;

namespace GarbeNix.UI.SoftSecure
{
    /// <summary>
    /// The licensing wizard window over <see cref="SoftwareActivationViewModel"/>: it shows the view
    /// model's page for the requested application code (null for any) and closes when the view
    /// model asks. The licence manager must exist (ClientLicenseManager.CreateInstance) first.
    /// </summary>
    public partial class SoftwareActivation : Window
    {
        private readonly SoftwareActivationViewModel _viewModel;

        public SoftwareActivation(string requestedApplicationCode)
        {
            InitializeComponent();
            DataContext = _viewModel = new SoftwareActivationViewModel(requestedApplicationCode, new DispatcherWrapper(Dispatcher),
                DialogProviderFactory.ForWpfObject(this), ClientLicenseManager.Instance, new ActivationHandler(), new TokenProvider());
            _viewModel.CloseRequested += OnCloseRequested;
            PasswordBox.Password = _viewModel.Password ?? string.Empty;
        }

        private void OnCloseRequested(object sender, EventArgs e)
        {
            _viewModel.CloseRequested -= OnCloseRequested;
            Close();
        }

        /// <summary>
        /// A PasswordBox does not bind, so its text is handed to the view model on each change.
        /// </summary>
        private void OnPasswordChanged(object sender, RoutedEventArgs e)
        {
            _viewModel.Password = PasswordBox.Password;
        }
    }
}
