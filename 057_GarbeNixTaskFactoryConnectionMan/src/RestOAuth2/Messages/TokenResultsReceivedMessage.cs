/*
 * Immutable carrier of a results string. The constructor rejects null, so Results is never null,
 * although it may be empty.
 */
using System;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI.RestOAuth2.Messages
{
    public class TokenResultsReceivedMessage
    {
        private readonly string _results;

        public string Results
        {
            get { return _results; }
        }

        public TokenResultsReceivedMessage(string results)
        {
            if (results == null) throw new ArgumentNullException("results");
            _results = results;
        }
    }
}
