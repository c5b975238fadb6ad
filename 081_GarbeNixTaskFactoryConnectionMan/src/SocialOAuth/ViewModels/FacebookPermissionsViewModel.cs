/*
 * Backs the permissions dialog and holds the comma-separated Facebook scope list that the user
 * edits. The constructor rejects null, substitutes a built-in default list for an empty string,
 * and wires up the commands. OkCommand requires a non-blank list, showing a message through the
 * dialog service if it is blank, and otherwise raises RequestClose so the hosting window closes.
 * NavigateToUrlCommand opens the Facebook permissions reference page in the default browser.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System;
using System.Diagnostics;
using System.IO.Packaging;
using System.Windows.Input;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels
{
    public class FacebookPermissionsViewModel : ViewModelBase {
     
        private string _permissions;
        private readonly ITfDialogService _service;

        /// <summary>
        /// Initialised with an empty delegate, so it can be raised without a null check.
        /// </summary>
        public event EventHandler RequestClose = delegate { };

        public FacebookPermissionsViewModel(string permissions, ITfDialogService service) {
            if (permissions == null) {
                throw new ArgumentNullException(nameof(permissions));
            }

            // Null has already thrown above, but an empty string falls back to this default scope
            // list, so the dialog opens pre-filled.
            if (string.IsNullOrEmpty(permissions)) {
                permissions = "user_about_me,user_actions.books,user_actions.fitness,user_actions.music,user_actions.news," +
                              "user_actions.video,user_birthday,user_education_history,user_events,user_friends,user_games_activity,user_hometown," +
                              "user_likes,user_location,user_photos,user_posts,user_relationship_details," +
                              "user_relationships,user_religion_politics,user_status,user_tagged_places,user_videos,user_website," +
                              "user_work_history,email,manage_pages,read_insights,read_page_mailboxes";
            }

            OkCommand =new  RelayCommand(Ok);
            NavigateToUrlCommand = new RelayCommand(NavigateToUrl);
            _permissions = permissions;
            _service = service;

        }

        public string Permissions {
            // Spaces are removed on read, so "email, user_likes" is returned as
            // "email,user_likes". The stored field keeps what was typed.
            get { return _permissions.Replace(" ", string.Empty); }
            set {
                _permissions = value;
                RaisePropertyChanged(()=> Permissions);
            }
        }

        public RelayCommand NavigateToUrlCommand { get; private set; }

        private void NavigateToUrl()
        {
            Process.Start("https://developers.facebook.com/docs/facebook-login/permissions");
        }

        public ICommand OkCommand { get; private set; }

        private void Ok() {
            // The getter has already stripped spaces, so an entry made only of spaces counts as
            // empty here.
            if (Permissions.Trim().Length == 0) {
                _service.ShowMessage("Permissions cannot be empty.", @"Permissions empty");
                return;
            }
            RequestClose(this, null);
        }

        public void Close() {
            if (RequestClose != null) {
                RequestClose(this, null);
            }
        }
    }
}
