/*
 * Main connection dialog that binds SocialOAuthViewModel to the connection manager. When that view
 * model sends an OpenFacebookDialogMessage, the form first has the user confirm the scope list in
 * a modal FacebookPermissions dialog and then opens the login window. The messenger subscription
 * lasts from construction until the window is closing.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views
{
    using System;
    using System.Windows;
    using GalaSoft.MvvmLight.Messaging;
    using Microsoft.SqlServer.Dts.Runtime;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels;

    public partial class SocialOAuthForm : BaseWindow
    {
        public SocialOAuthForm(ConnectionManager connectionManager)
        {
            InitComponent();

            // Paired with the unregister in BaseWindow_Closing, so a closed form stops reacting to
            // later messages.
            Messenger.Default.Register<OpenFacebookDialogMessage>(this, OnOpenFacebookDialog);


            // Creating the ViewModel
            var viewModel = new SocialOAuthViewModel(connectionManager, new DialogService());

            // Telling the DataContext of the GUI to be the viewModel
            this.DataContext = viewModel;

            // This will allow the ViewModel to close this window
            viewModel.RequestClose += (sender, e) => this.Close();

            try
            {
                this.Icon = this.GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch
            {
                
            }
        }

        private void OnOpenFacebookDialog(OpenFacebookDialogMessage obj)
        {
            var fb = new FacebookPermissions(obj.Permissions);
            var dialogResult = fb.ShowDialog();
            // A cancelled or dismissed permissions dialog returns false or null. That stops the
            // sequence before the view model or the login window are touched.
            if (!dialogResult.HasValue || !dialogResult.Value)
            {
                return;
            }

            ((SocialOAuthViewModel)DataContext).Permissions = fb.Permissions;

            // The login window is modeless, so this handler returns while the user is still
            // signing in.
            var loginForm = new FacebookLoginForm(obj.AppId, fb.Permissions);
            loginForm.Show();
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
                ".UI;component/socialoauth/views/socialoauthform.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocator);
        }

        public new void Close()
        {
            // Makes the ShowDialog call in SocialOAuthConnectionUI.EditConnection return true. The
            // view model's RequestClose ends here because its lambda calls this new Close.
            this.DialogResult = true;
            base.Close();
        }

        private void BaseWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Messenger.Default.Unregister<OpenFacebookDialogMessage>(this, OnOpenFacebookDialog);
        }
    }
}
