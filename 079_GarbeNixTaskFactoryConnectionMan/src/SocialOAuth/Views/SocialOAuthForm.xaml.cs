/*
 * Dialog that configures the social OAuth connection manager, shown modally by
 * SocialOAuthConnectionUI.EditConnection. That method reports ShowDialog's result as the edit
 * outcome, and Close forces that result to true. An OpenFacebookDialogMessage runs a chain: the
 * permissions dialog opens modally, the accepted list is copied into the view model, and the
 * Facebook login form opens modelessly. The messenger registration lives from the constructor
 * until Closing.
 */
using System;
using System.Windows;
using System.Windows.Media;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views
{
    /// <summary>
    /// Dialog in which the social OAuth connection manager is configured. On request it opens 
    /// the Facebook permissions dialog and then the Facebook login form.
    /// </summary>
    public partial class SocialOAuthForm
    {
        #region Instantiation
        public SocialOAuthForm(ConnectionManager connectionManager)
        {
            InitComponent();
            // Any OpenFacebookDialogMessage sent on the default messenger while this form is open
            // runs the handler.
            Messenger.Default.Register<OpenFacebookDialogMessage>(this, OnOpenFacebookDialog);
            var viewModel = new SocialOAuthViewModel(connectionManager, new DialogService());
            DataContext = viewModel;
            // The view model requests closing through this event, and it goes through the Close
            // override below.
            viewModel.RequestClose += delegate
                                           {
                                               Close();
            };

            try
            {
                Icon = (ImageSource)GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch
            {
            }
        }

        private void OnOpenFacebookDialog(OpenFacebookDialogMessage obj)
        {
            FacebookPermissions form = new FacebookPermissions(obj.Permissions);
            bool? result = form.ShowDialog();

            // Closing the permissions dialog without its Close override leaves the result false,
            // so the login step is skipped.
            if (result == null) return;
            if (result == false) return;

            ((SocialOAuthViewModel) DataContext).Permissions = form.Permissions;
            
            // Show is modeless, so this handler returns at once. The permissions passed on are
            // already space-stripped by the view model getter.
            FacebookLoginForm loginForm = new FacebookLoginForm(obj.AppId, form.Permissions);
            loginForm.Show();
        }

        private void InitComponent()
        {
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + Common.GetVersionNumber() + ".UI;component/socialoauth/views/socialoauthform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }
        #endregion

        #region Events

        /// <summary>
        /// Setting DialogResult to true makes ShowDialog return true, so every close through here
        /// counts as a successful edit.
        /// </summary>
        public new void Close()
        {
            DialogResult = true;
            base.Close();
        }

        /// <summary>
        /// Unregisters so later Facebook dialog messages no longer reach this closed form.
        /// </summary>
        private void BaseWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Messenger.Default.Unregister<OpenFacebookDialogMessage>(this, OnOpenFacebookDialog);
        }
        #endregion

    }
}
