/*
 * Immutable carrier of an app key and an app password. The constructor rejects null for either
 * value but accepts empty strings, so both properties are always non-null.
 */
using System;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages
{
    public class GetTokenDialogMessage
    {
        private readonly string _appKey;
        private readonly string _appPassword;

        public string AppKey
        {
            get { return _appKey; }
        }

        public string AppPassword
        {
            get { return _appPassword; }
        }

        public GetTokenDialogMessage(string appKey, string appPassword)
        {
            if (appKey == null) throw new ArgumentNullException("appKey");
            if (appPassword == null) throw new ArgumentNullException("appPassword");
            _appKey = appKey;
            _appPassword = appPassword;
        }
    }
}
