/*
 * Modal window wrapping FacebookPermissionsViewModel. It lets the user edit the scope list and
 * exposes the result through Permissions once the view model asks it to close.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views
{
    using System;
    using System.Windows;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels;

    public partial class FacebookPermissions : BaseWindow
    {
        readonly FacebookPermissionsViewModel _viewModel;

        public FacebookPermissions(string permissions)
        {
            InitComponent();
            _viewModel = new FacebookPermissionsViewModel(permissions, new DialogService());

            this.DataContext = _viewModel;
            // This will allow the ViewModel to close this window
            _viewModel.RequestClose += (d, e) => this.Close();

            try
            {
                this.Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch
            {
            }
        }

        private void InitComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            var resourceLocator = new Uri(
                "/GarbeNix.TaskFactory.ConnectionManagers" + GarbeNix.TaskFactory.Common.GetVersionNumber() +
                ".UI;component/socialoauth/views/facebookpermissions.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocator);
        }

        /// <summary>
        /// Read after ShowDialog returns. The value comes from the view model, so its spaces are
        /// already removed.
        /// </summary>
        public string Permissions
        {
            get { return _viewModel.Permissions; }
        }

        public void Close()
        {
            // Setting DialogResult to true makes ShowDialog return true, which the caller treats
            // as acceptance. Closing the window any other way leaves the result not true, and the
            // caller then discards the edit.
            this.DialogResult = true;
            base.Close();
        }
    }
}
