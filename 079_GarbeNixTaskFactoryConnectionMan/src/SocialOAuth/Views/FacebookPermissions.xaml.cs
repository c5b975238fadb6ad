using System;
using System.Windows.Media;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views
{
    /// <summary>
    /// This form will allow the developer to set all the permissions to be used
    /// by the Facebook connection manager.  As of this time no determination is 
    /// made as to whether the permission exists or not.
    /// </summary>
    public partial class FacebookPermissions
    {
        #region Member Variables
        private readonly FacebookPermissionsViewModel _viewModel;
        #endregion
        #region Constructor
        /// <summary>
        /// permissions must not be null, because the view model throws ArgumentNullException. An
        /// empty string gets the default list.
        /// </summary>
        public FacebookPermissions(string permissions)
        {
            InitComponent();
            
            _viewModel = new FacebookPermissionsViewModel(permissions, new DialogService());
            DataContext = _viewModel;
            // The view model raises RequestClose after OK passes its empty check, and also from
            // its Close method.
            _viewModel.RequestClose += delegate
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
        #endregion

        private void InitComponent()
        {
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + Common.GetVersionNumber() + ".UI;component/socialoauth/views/facebookpermissions.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }

        #region Properties
        /// <summary>
        /// Returns the permissions to the calling class.
        /// </summary>
        public string Permissions
        {
            // The view model strips spaces, so "email, user_likes" comes back as
            // "email,user_likes".
            get { return (_viewModel.Permissions); }
        }
        #endregion

        public new void Close()
        {
            // The caller's ShowDialog returns true whenever this method closes the window. This
            // method hides Window.Close, so a close through a Window reference or the title bar
            // still gives false.
            DialogResult = true;
            base.Close();
        }
    }
}
