using System;
using System.Collections.Generic;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// An event that represents a situation where a set of registered credentials
    /// needs to be presented to the user for decision making
    /// </summary>
    public class CredentialChoiceNeededEventArgs : DatabasesTreeViewActionEventArgs
    {
        private readonly List<KnownServerCredential> _availableCredentials;
        private readonly string _databaseName;
        private readonly string _serverName;

        /// <summary>
        /// Initializes a new instance of the <see cref="CredentialChoiceNeededEventArgs"/> class.
        /// </summary>
        /// <param name="availableCredentials">The available credentials.</param>
        /// <param name="serverName">Name of the server affected.</param>
        /// <param name="databaseName">Name of the database affected.</param>
        public CredentialChoiceNeededEventArgs(IEnumerable<KnownServerCredential> availableCredentials, string serverName, string databaseName)
        {
            // The credentials are copied into a new list. Later changes to the caller's sequence
            // do not reach the handler, but a handler can change this list through
            // AvailableCredentials. A null sequence throws.
            _availableCredentials = new List<KnownServerCredential>(availableCredentials);
            _serverName = serverName;
            _databaseName = databaseName;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CredentialChoiceNeededEventArgs"/> class.
        /// </summary>
        /// <param name="serverRecord">The server record.</param>
        public CredentialChoiceNeededEventArgs(KnownServerRecord serverRecord)
        {
            // Null is rejected here because the server record is dereferenced below. The other
            // constructor does no such check on its names.
            if (serverRecord == null)
            {
                throw new ArgumentNullException("serverRecord");
            }

            _serverName = serverRecord.ServerName;
            // This constructor leaves DatabaseName null, since the choice is for the whole server
            // and not for one database.
            _availableCredentials = new List<KnownServerCredential>(serverRecord.Credentials);
        }

        /// <summary>
        /// Gets or sets the available credentials.
        /// </summary>
        /// <value>The available credentials.</value>
        public IList<KnownServerCredential> AvailableCredentials
        {
            get
            {
                return _availableCredentials;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to cancel the entire operation.
        /// </summary>
        /// <value><c>true</c> if cancel; otherwise, <c>false</c>.</value>
        public bool Cancel { get; set; }

        /// <summary>
        /// Gets or sets the credential to use (to be set by the event handler)
        /// </summary>
        /// <value>The credential chosen.</value>
        public KnownServerCredential ChosenCredential { get; set; }

        /// <summary>
        /// Gets the name of the database affected.
        /// </summary>
        /// <value>The name of the database.</value>
        public string DatabaseName
        {
            get { return _databaseName; }
        }

        /// <summary>
        /// Gets the name of the server affected.
        /// </summary>
        /// <value>The name of the server.</value>
        public string ServerName
        {
            get { return _serverName; }
        }
    }
}
