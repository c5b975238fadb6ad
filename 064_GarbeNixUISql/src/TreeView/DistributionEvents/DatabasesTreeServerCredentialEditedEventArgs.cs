using System;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A packaged event saying that a DatabasesTree server credential was edited
    /// </summary>
    public class DatabasesTreeServerCredentialEditedEventArgs : DatabasesTreeEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeServerCredentialEditedEventArgs"/> class.
        /// </summary>
        /// <param name="serverName">Name of the server.</param>
        /// <param name="userName">Name of the user.</param>
        /// <param name="newPassword">The new password.</param>
        public DatabasesTreeServerCredentialEditedEventArgs(string serverName, string userName, string newPassword)
        {
            // This event is keyed by server and user name instead of a server record, so
            // processors have to match those names themselves.
            ServerName = serverName;
            UserName = userName;
            // The new password is carried exactly as given in the event arguments to every
            // processor that receives the event.
            NewPassword = newPassword;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is a data modifying event. Typically
        /// events that are considered modifications here are modifications to the tree structure only
        /// as edits, registrations and the like have descrete functions to act on received modifying events 
        /// </summary>
        public override bool IsDataModificationEvent
        {
            // Editing a server credential counts as a data modification.
            get { return true; }
        }

        /// <summary>
        /// Gets the new password.
        /// </summary>
        /// <value>The new password.</value>
        public string NewPassword { get; private set; }

        /// <summary>
        /// Gets the name of the server.
        /// </summary>
        /// <value>The name of the server.</value>
        public string ServerName { get; private set; }

        /// <summary>
        /// Gets the name of the user.
        /// </summary>
        /// <value>The name of the user.</value>
        public string UserName { get; private set; }

        /// <summary>
        /// Dispatches the specific event type using an operational processor
        /// </summary>
        /// <param name="processor">The processor.</param>
        public override void Process(IDistributionEventProcessor processor)
        {
            if (processor == null)
            {
                throw new ArgumentNullException("processor");
            }

            // Dispatches to the processor's server credential-edited handler.
            processor.ProcessServerCredentialEdited(this);
        }
    }
}
