using System;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// A simple basic class for passing around a connection string in an event
    /// </summary>
    public class ConnectionDetailsEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ConnectionDetailsEventArgs"/> class.
        /// </summary>
        /// <param name="connectionDetails">The connection details.</param>
        public ConnectionDetailsEventArgs(string connectionDetails)
        {
            // The string is stored as given. Null is not rejected, and the value cannot be changed
            // after construction.
            ConnectionDetails = connectionDetails;
        }

        /// <summary>
        /// Gets the connection details.
        /// </summary>
        /// <value>The connection details.</value>
        public string ConnectionDetails { get; private set; }
    }
}
