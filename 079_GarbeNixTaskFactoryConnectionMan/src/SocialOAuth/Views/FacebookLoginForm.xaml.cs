/*
 * Shows the Facebook OAuth dialog in a browser control and closes itself once an authorization
 * code arrives. The constructor registers for FacebookCodeReceivedMessage on the default
 * messenger, builds the login URL from the app id and permissions, and navigates to it. Each
 * navigation goes to FacebookLoginViewModel.NavigatedTo, which sends that message when the
 * redirect page carries a code. The handler closes the window, and Closing unregisters.
 */
using System;
using System.Windows.Controls;
using System.Windows.Media;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views
{
    /// <summary>
    /// This form is opened with the Application ID and the permissions to request.  
    /// It then uses a url built from the Application ID and the permissions to login the user 
    /// to their Facebook page.  This requires them to have a facebook account setup 
    /// to use this tool.
    /// </summary>
    public partial class FacebookLoginForm
    {
        #region MemberVariables
        private readonly FacebookLoginViewModel _viewModel;
        #endregion

        #region Constructor
        public FacebookLoginForm(string appId, string permissions)
        {
            // Loads the XAML first, since LoginWebBrowser and the DataContext binding only exist
            // after it.
            InitComponent();

            // Paired with the Unregister in BaseWindow_Closing so the messenger drops this window
            // once it closes.
            Messenger.Default.Register<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);
            _viewModel = new FacebookLoginViewModel();
            try
            {
                // A missing or unreadable icon resource is swallowed and the window keeps its
                // default icon.
                Icon = (ImageSource)GetIconFromResources(
                    "GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch
            {
            }

            // Null or empty permissions fall back to this default scope list.
            if (String.IsNullOrEmpty(permissions))
            {
                permissions =
                    "user_about_me,user_actions.books,user_actions.fitness,user_actions.music,user_actions.news,user_actions.video,user_activities,user_birthday,user_education_history,user_events,user_friends,user_games_activity,user_groups,user_hometown,user_interests,user_likes,user_location,user_photos,user_posts,user_relationship_details,user_relationships,user_religion_politics,user_status,user_tagged_places,user_videos,user_website,user_work_history,email,manage_pages,read_friendlists,read_insights,read_mailbox,read_page_mailboxes,read_stream";
            }

            DataContext = _viewModel;
            // The app id and permissions are inserted as given, e.g. "123" and "email" give
            // client_id=123&scope=email. The redirect_uri matches the prefix NavigatedTo checks
            // for.
            LoginWebBrowser.Navigate(new Uri(String.Format(
                "https://www.facebook.com/dialog/oauth?client_id={0}&scope={1}&redirect_uri=https://www.facebook.com/connect/login_success.html",
                appId, permissions)));
        }
        #endregion

        private void InitComponent()
        {
            // The flag makes the XAML load only once. The version number from
            // Common.GetVersionNumber becomes part of the assembly name in the component URI.
            if (_contentLoaded)
            {
                return;
            }
            _contentLoaded = true;
            var resourceLocator = new Uri("/GarbeNix.TaskFactory.ConnectionManagers" + Common.GetVersionNumber() + ".UI;component/socialoauth/views/facebookloginform.xaml", UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocator);
        }

        #region Events

        /// <summary>
        /// The message content is ignored, so any code sent on the default messenger closes this
        /// window.
        /// </summary>
        private void OnFacebookCodeReceived(FacebookCodeReceivedMessage fb)
        {
            Close();
        }

        private void LoginWebBrowser_OnNavigated(object sender, System.Windows.Navigation.NavigationEventArgs e)
        {
            _viewModel.NavigatedTo(e);
        }
        #endregion

        /// <summary>
        /// Unregistering here stops the messenger from calling back into a closed window.
        /// </summary>
        private void BaseWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Messenger.Default.Unregister<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);
        }
    }
}
