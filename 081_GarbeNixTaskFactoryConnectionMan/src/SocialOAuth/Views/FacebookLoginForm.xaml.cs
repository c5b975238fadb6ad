/*
 * Hosts the embedded browser that runs the Facebook OAuth login. The constructor loads the XAML,
 * subscribes to FacebookCodeReceivedMessage, and navigates the browser to the OAuth dialog for the
 * given app id and scope. Each browser navigation is passed to FacebookLoginViewModel.NavigatedTo,
 * which sends that message once the login-success redirect carries a code, and the window then
 * closes itself. The Closing handler removes the messenger subscription so the closed window stays
 * unregistered.
 */
using System.Windows;
using System.Windows.Navigation;
using GalaSoft.MvvmLight.Messaging;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages;
using GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels;
using System.ComponentModel;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Views
{
    /// <summary>
    /// Interaction logic for FacebookLoginForm.xaml
    /// </summary>
    public partial class FacebookLoginForm :BaseWindow
    {
        private readonly FacebookLoginViewModel _viewModel;

        public FacebookLoginForm(string appId, string permissions)
        {
            InitComponent();

            Messenger.Default.Register<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);

            _viewModel = new FacebookLoginViewModel();

            try {
                Icon = GetIconFromResources("GarbeNix.TaskFactory.ConnectionManagers.UI.Resources.TaskFactoryIcon.ico");
            } catch {

            }

            // Empty scopes fall back to a default list, and this list differs from the default in
            // FacebookPermissionsViewModel.
            if (string.IsNullOrEmpty(permissions)) {
                permissions = "user_about_me,user_actions.books,user_actions.fitness,user_actions.music,user_actions.news," +
                              "user_actions.video,user_activities,user_birthday,user_education_history,user_events,user_friends,user_games_activity,user_groups," +
                              "user_hometown,user_interests,user_likes,user_location,user_photos,user_posts,user_relationship_details," +
                              "user_relationships,user_religion_politics,user_status,user_tagged_places,user_videos,user_website," +
                              "user_work_history,email,manage_pages,read_friendlists,read_insights,read_mailbox,read_page_mailboxes,read_stream";
            }

            DataContext = _viewModel;
            // The scope string is put into the URL exactly as given. The redirect target must
            // match the prefix that NavigatedTo checks for, or no code is ever sent.
            LoginWebBrowser.Navigate(new System.Uri($"https://www.facebook.com/dialog/oauth?client_id={appId}&scope={permissions}&redirect_uri=https://www.facebook.com/connect/login_success.html"));
        }

        private void OnFacebookCodeReceived(FacebookCodeReceivedMessage fb) {
            // The code payload is not used here, so receiving the message only closes this window.
            Close();
        }

        private void LoginWebBrowser_OnNavigated(object sender, NavigationEventArgs e)
        {
            _viewModel.NavigatedTo(e);
        }

        private void InitComponent()
        {
            // The _contentLoaded flag stops the XAML from being loaded twice into the same window.
            if (_contentLoaded) {
                return;
            }
            _contentLoaded = true;
            // The resource URI embeds the version number from Common.GetVersionNumber in the
            // assembly name, so it must match the built assembly's name.
            var uri = new System.Uri("/GarbeNix.TaskFactory.ConnectionManagers" + global::GarbeNix.TaskFactory.Common.GetVersionNumber() + ".UI;component/socialoauth/views/facebookloginform.xaml", System.UriKind.Relative);
            Application.LoadComponent(this, uri);
        }

        private void BaseWindow_Closing(object sender, CancelEventArgs e) {
            Messenger.Default.Unregister<FacebookCodeReceivedMessage>(this, OnFacebookCodeReceived);
        }
    }
}
