/*
 * Hosts the main social OAuth editing window over SocialOAuthViewModel and drives the Facebook
 * sign-in sequence. When an OpenFacebookDialogMessage arrives, it opens the permissions dialog
 * modally. Only if that dialog returns true are the chosen permissions copied back to the view
 * model and the login browser opened. The view model's RequestClose calls Close, which sets
 * DialogResult to true so SocialOAuthConnectionUI reports the edit as accepted. The Closing
 * handler unregisters the message subscription.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views
{
    public partial class SocialOAuthForm : BaseWindow
    {
        public SocialOAuthForm(ConnectionManager connectionManager)
        {
            InitComponent();
            Messenger.Default.Register<OpenFacebookDialogMessage>(this, OnOpenFacebookDialog);

            var viewModel = new SocialOAuthViewModel(connectionManager, new DialogService());
            DataContext = viewModel;

            viewModel.RequestClose += (sender, e) => Close();

            try
            {
                Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch
            {

            }
        }

        private void OnOpenFacebookDialog(OpenFacebookDialogMessage obj) {
            var form = new FacebookPermissions(obj.Permissions);
            var ok = form.ShowDialog();
            // A cancelled or closed permissions dialog, which returns false or null, stops here
            // and leaves the view model's permissions unchanged.
            if (!ok.HasValue || !ok.Value) {
                return;
            }
            ((SocialOAuthViewModel)DataContext).Permissions = form.Permissions;
            var login = new FacebookLoginForm(obj.AppId, form.Permissions);
            // Show is modeless, so this method returns while the login window is still open, and
            // the code arrives later by message.
            login.Show();
        }

        private void InitComponent()
        {
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            var uri = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + global::GarbeNix.TaskFactory.Common.GetVersionNumber() + ".UI;component/socialoauth/views/socialoauthform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, uri);
        }

        public new void Close()
        {
            DialogResult = true;
            base.Close();
        }

        private void BaseWindow_Closing(object sender, CancelEventArgs e) {
            Messenger.Default.Unregister<OpenFacebookDialogMessage>(this, OnOpenFacebookDialog);
        }
    }
}
