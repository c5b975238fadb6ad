/*
 * Shows the permissions editor as a modal window over FacebookPermissionsViewModel and exposes the
 * edited scope list to its caller. The view model raises RequestClose only after a valid OK, and
 * that calls this window's Close, which sets DialogResult to true so ShowDialog returns true.
 * Closing the window any other way leaves the result false.
 */
using System;
using System.Windows;
using GalaSoft.MvvmLight.CommandWpf;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views
{
    /// <summary>
    /// Interaction logic for FacebookPermissions.xaml
    /// </summary>
    public partial class FacebookPermissions : BaseWindow
    {
        private readonly FacebookPermissionsViewModel _viewModel;

        public FacebookPermissions(string permissions)
        {
            InitComponent();

            _viewModel = new FacebookPermissionsViewModel(permissions, new DialogService());
            DataContext = _viewModel;

            _viewModel.RequestClose += (sender, e) => Close();

            try
            {
                Icon = GetIconFromResources(
                    "GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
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
            var uri = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + global::GarbeNix.TaskFactory.Common.GetVersionNumber() + ".UI;component/socialoauth/views/facebookpermissions.xaml", UriKind.Relative);
            Application.LoadComponent(this, uri);
        }

        public string Permissions
        {
            // Returns the view model's value with spaces removed. SocialOAuthForm reads it after
            // the dialog returns true.
            get { return _viewModel.Permissions; }
        }

        public new void Close()
        {
            this.DialogResult = true;
            base.Close();
        }
    }
}
