/*
 * Immutable message carrying the error text of a failed Facebook token request. The constructor
 * throws ArgumentNullException for null but lets an empty string through. The text is exposed
 * read-only through ErrorMessage.
 */
using System;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.SocialOAuth.Messages
{
    public class FacebookTokenRequestErrorReceivedMessage
    {
        private readonly string _errorMessage;

        public FacebookTokenRequestErrorReceivedMessage(string errorMessage)
        {
            if (ReferenceEquals(errorMessage, null))
                throw new ArgumentNullException("errorMessage");

            _errorMessage = errorMessage;
        }

        public string ErrorMessage
        {
            get
            {
                return _errorMessage;
            }
        }
    }
}
