namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Event args that convey the need to show a database credentials for a connection string
    /// </summary>
    public class CredentialEditNeededEventArgs : DatabasesTreeViewActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CredentialEditNeededEventArgs"/> class.
        /// </summary>
        /// <param name="connectionDetails">The connection details.</param>
        public CredentialEditNeededEventArgs(string connectionDetails)
        {
            // The details are settable, so a handler can hand back an edited string.
            // CredentialChanged tells the raiser whether to read it.
            ConnectionDetails = connectionDetails;
        }

        /// <summary>
        /// Gets or sets the connection details.
        /// </summary>
        /// <value>The connection details.</value>
        public string ConnectionDetails { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether flag to indicate
        /// that the credential has been changed or not
        /// </summary>
        /// <value>
        ///   <c>true</c> if [credential changed]; otherwise, <c>false</c>.
        /// </value>
        public bool CredentialChanged { get; set; }
    }
}
