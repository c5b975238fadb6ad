/*
 * Immutable message carrying a Facebook code, which SocialOAuthViewModel exchanges for an access
 * token. The constructor rejects null with ArgumentNullException but accepts an empty string.
 */
using System;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages
{
    public class FacebookCodeReceivedMessage
    {
        private readonly string _code;

        public FacebookCodeReceivedMessage(string code)
        {
            if (ReferenceEquals(code, null))
                throw new ArgumentNullException("code");

            _code = code;
        }

        public string Code
        {
            get
            {
                return _code;
            }
        }
    }
}
