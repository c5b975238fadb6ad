/*
 * Backs the permissions dialog. It holds the comma-separated Facebook scope list that the user
 * edits and refuses to accept an empty list. It asks its window to close through the RequestClose
 * event, which the view subscribes to.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels
{
    using System;
    using System.Diagnostics;
    using System.Windows.Input;
    using GalaSoft.MvvmLight;
    using GalaSoft.MvvmLight.Command;

    public class FacebookPermissionsViewModel : ViewModelBase
    {
        private string _permissions;
        private readonly ITfDialogService _service;

        /// <summary>
        /// Starts with an empty handler so it can be invoked when nothing has subscribed.
        /// </summary>
        public event EventHandler RequestClose = (d, e) => { };

        public FacebookPermissionsViewModel(string permissions, ITfDialogService service)
        {
            // Null is rejected, but an empty string is replaced by the default scope list below.
            if (permissions == null)
                throw new ArgumentNullException("permissions");
            if (String.IsNullOrEmpty(permissions))
            {
                permissions =
                    "user_about_me,user_actions.books,user_actions.fitness,user_actions.music,user_actions.news,user_actions.video,user_birthday,user_education_history,user_events,user_friends,user_games_activity,user_hometown,user_likes,user_location,user_photos,user_posts,user_relationship_details,user_relationships,user_religion_politics,user_status,user_tagged_places,user_videos,user_website,user_work_history,email,manage_pages,read_insights,read_page_mailboxes";
            }
            OkCommand = new RelayCommand(Ok);
            NavigateToUrlCommand = new RelayCommand(NavigateToUrl);
            _permissions = permissions;
            _service = service;
        }

        public string Permissions
        {
            // Spaces are stripped on read, so "email, user_likes" comes out as "email,user_likes",
            // ready for the OAuth scope parameter. The stored text keeps its spaces.
            get { return _permissions.Replace(" ", string.Empty); }
            set
            {
                _permissions = value;
                RaisePropertyChanged("Permissions");
            }
        }

        public RelayCommand NavigateToUrlCommand { get; private set; }

        private void NavigateToUrl()
        {
            Process.Start("https://developers.facebook.com/docs/facebook-login/permissions");
        }

        public ICommand OkCommand { get; private set; }
        private void Ok()
        {
            // A list made only of spaces reads back as empty here as well. It is refused with a
            // message, and the window stays open.
            if (Permissions.Trim().Length == 0)
            {
                _service.ShowMessage("Permissions cannot be empty.", "Permissions empty");
                return;
            }
            RequestClose.Invoke(this, null);
        }

        public void Close()
        {
            if (RequestClose != null)
            {
                RequestClose.Invoke(this, null);
            }
        }
    }
}
