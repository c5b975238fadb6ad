/*
 * Immutable request, sent by SocialOAuthViewModel.GetFacebookToken, to open a Facebook dialog for
 * an app ID with a permission string. The app ID must be non-empty, and permissions may be empty
 * but not null. Either violation throws ArgumentNullException.
 */
using System;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages
{
    public class OpenFacebookDialogMessage
    {
        private readonly string _appId;
        private readonly string _permissions;

        public OpenFacebookDialogMessage(string appId, string permissions)
        {
            if (string.IsNullOrEmpty(appId))
                throw new ArgumentNullException("appId");
            if (ReferenceEquals(permissions, null))
                throw new ArgumentNullException("permissions");

            _appId = appId;
            _permissions = permissions;
        }

        public string Permissions
        {
            get { return _permissions; }
        }

        public string AppId
        {
            get
            {
                return _appId;
            }
        }
    }
}
