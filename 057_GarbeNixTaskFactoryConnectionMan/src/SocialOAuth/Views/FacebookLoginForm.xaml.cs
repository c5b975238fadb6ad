/*
 * Hosts the Facebook OAuth login page in a browser control. The constructor builds the authorize
 * URL from the app id and scope list and navigates to it, and each navigation is handed to
 * FacebookLoginViewModel. When that view model broadcasts a received code through the messenger,
 * this window closes itself. The messenger registration is removed again when the window is
 * closing.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views
{
    using System;
    using System.Web;
    using System.Windows;
    using System.Windows.Navigation;
    using GalaSoft.MvvmLight.Messaging;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;
    using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels;

    public partial class FacebookLoginForm : BaseWindow
    {
        readonly FacebookLoginViewModel _viewModel;

        public FacebookLoginForm(string appId, string permissions)
        {
            InitComponent();
            // Registered before navigation starts below, so a code reported by the very first
            // redirect still reaches this window.
            Messenger.Default.Register<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);

            _viewModel = new FacebookLoginViewModel();

            try
            {
                // A missing or unreadable icon resource is ignored, and the window keeps its
                // default icon.
                this.Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            }
            catch
            {
            }

            // The default scope list applies only when the caller passes null or empty. It differs
            // from the list that FacebookPermissionsViewModel fills in.
            if (string.IsNullOrEmpty(permissions))
            {
                permissions =
                    "user_about_me,user_actions.books,user_actions.fitness,user_actions.music,user_actions.news,user_actions.video,user_activities,user_birthday,user_education_history,user_events,user_friends,user_games_activity,user_groups,user_hometown,user_interests,user_likes,user_location,user_photos,user_posts,user_relationship_details,user_relationships,user_religion_politics,user_status,user_tagged_places,user_videos,user_website,user_work_history,email,manage_pages,read_friendlists,read_insights,read_mailbox,read_page_mailboxes,read_stream";
            }

            this.DataContext = _viewModel;
            LoginWebBrowser.Navigate(
                new Uri(string.Format(
                    "https://www.facebook.com/dialog/oauth?client_id={0}&scope={1}&redirect_uri=https://www.facebook.com/connect/login_success.html",
                    appId, permissions)));
        }

        void OnFacebookCodeReceived(FacebookCodeReceivedMessage fb)
        {
            Close();
        }

        void LoginWebBrowser_OnNavigated(object sender, NavigationEventArgs e)
        {
            _viewModel.NavigatedTo(e);
        }

        private void InitComponent()
        {
            if (_contentLoaded)
            {
                return;
            }

            _contentLoaded = true;
            // The assembly name in the component URI carries the current version number, so the
            // XAML resolves against the versioned assembly. The _contentLoaded flag keeps it from
            // loading twice.
            var resourceLocator = new Uri(
                "/GarbeNix.TaskFactory.ConnectionManagers" + GarbeNix.TaskFactory.Common.GetVersionNumber() +
                ".UI;component/socialoauth/views/facebookloginform.xaml", UriKind.Relative);
            Application.LoadComponent(this, resourceLocator);
        }

        private void BaseWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Messenger.Default.Unregister<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);
        }
    }
}
