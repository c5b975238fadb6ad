/*
 * Immutable message that carries the text of a failed Facebook token request; construction throws
 * ArgumentNullException for null, but an empty string passes.
 */
using System;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages
{
    public class FacebookTokenRequestErrorReceivedMessage
    {
        private readonly string _errorMessage;

        public FacebookTokenRequestErrorReceivedMessage(string errorMessage)
        {
            if (errorMessage == null)
            {
                throw new ArgumentNullException("errorMessage");
            }

            _errorMessage = errorMessage;
        }

        public string ErrorMessage
        {
            get { return _errorMessage; }
        }
    }
}
