/*
 * Holds the comma-separated Facebook permission list that the permissions dialog edits, and asks
 * that dialog to close only when the list is not blank. A null list is rejected, while an empty
 * one is replaced by a default list. The view subscribes to RequestClose, and the Permissions
 * getter hands back the list with spaces removed. Ok shows its message through the supplied dialog
 * service.
 */
using System;
using System.Windows.Input;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.ViewModels
{
    /// <summary>
    /// This viewmodel controls all the styling of the FacebookPermissions form.  It instantiates and 
    /// fills a list of the permissions to be vusualized by the FacebookPermissions form.
    /// </summary>
    public class FacebookPermissionsViewModel : ViewModelBase
    {
        #region Member Variables

        /// <summary>
        /// Holds the persmissions being used by Facebook.
        /// </summary>
        private string _permissions = null;

        /// <summary>
        /// Supplied by the caller and used only by Ok to report an empty list without closing.
        /// </summary>
        private readonly ITfDialogService _service;
        #endregion
        
        /// <summary>
        /// Starting with an empty delegate lets Ok call Invoke without a null check; the
        /// FacebookPermissions view adds the handler that closes the window.
        /// </summary>
        public event EventHandler RequestClose = delegate { };

        #region Constructor
        public FacebookPermissionsViewModel(string permissions, ITfDialogService service)
        {
            // Null throws, but an empty string is allowed and falls through to the default list
            // below.
            if (permissions == null)
            {
                throw new ArgumentNullException("permissions");
            }

            if(String.IsNullOrEmpty(permissions))
            {
                permissions = "user_about_me,user_actions.books,user_actions.fitness,user_actions.music,user_actions.news,user_actions.video,user_birthday,user_education_history,user_events,user_friends,user_games_activity,user_hometown,user_likes,user_location,user_photos,user_posts,user_relationship_details,user_relationships,user_religion_politics,user_status,user_tagged_places,user_videos,user_website,user_work_history,email,manage_pages,read_insights,read_page_mailboxes";
            }

            OkCommand = new RelayCommand(Ok);
            NavigateToUrlCommand = new RelayCommand(NavigateToUrl);
            this._permissions = permissions;
            _service = service;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Holds the persmissions being used by Facebook.
        /// </summary>
        public string Permissions
        {
            // Every space is stripped on read, e.g. "email, user_likes" becomes
            // "email,user_likes"; the setter stores the raw value.
            get { return (_permissions.Replace(" ", string.Empty)); }
            set
            {
                _permissions = value;
                RaisePropertyChanged("Permissions");
            }
        }

        public RelayCommand NavigateToUrlCommand { get; private set; }

        private void NavigateToUrl()
        {
            System.Diagnostics.Process.Start("https://developers.facebook.com/docs/facebook-login/permissions");
        }

        public ICommand OkCommand { get; private set; }

        private void Ok()
        {
            // Trim also drops tabs or newlines left after space stripping, so a value of only
            // whitespace shows the message and keeps the dialog open.
            if (Permissions.Trim().Length == 0)
            {
                _service.ShowMessage("Permissions cannot be empty.", "Permissions empty");
                return;
            }

            RequestClose.Invoke(this, null);
        }

        #endregion
        
        /// <summary>
        /// Raises the same close request as Ok but skips the empty-list check.
        /// </summary>
        public void Close()
        {
            if (RequestClose != null)
            {
                RequestClose(this, null);
            }
        }
    }
}
