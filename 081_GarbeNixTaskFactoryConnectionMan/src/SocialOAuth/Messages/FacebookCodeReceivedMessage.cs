/*
 * Immutable message that carries a Facebook authorization code to SocialOAuthViewModel; a null
 * code throws, while an empty string is accepted.
 */
using System;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages
{
    public class FacebookCodeReceivedMessage
    {
        private readonly string _code;

        public FacebookCodeReceivedMessage(string code)
        {
            if (code == null)
            {
                throw new ArgumentNullException("code");
            }

            _code = code;
        }

        public string Code
        {
            get { return _code; }
        }
    }
}
