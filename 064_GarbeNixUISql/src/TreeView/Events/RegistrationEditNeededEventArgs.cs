namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Event args to convey the need to show the database connection string dialog to the user
    /// </summary>
    public class RegistrationEditNeededEventArgs : DatabasesTreeViewActionEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RegistrationEditNeededEventArgs"/> class.
        /// </summary>
        /// <param name="connectionDetails">The connection details.</param>
        public RegistrationEditNeededEventArgs(string connectionDetails)
        {
            // The raiser reads this back only when ConnectionDetailsChanged is set, so a handler
            // that edits the string should also set that flag.
            ConnectionDetails = connectionDetails;
        }

        /// <summary>
        /// Gets or sets the connection details.
        /// </summary>
        /// <value>The connection details.</value>
        public string ConnectionDetails { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="RegistrationEditNeededEventArgs"/> is modified.
        /// </summary>
        /// <value><c>true</c> if modified; otherwise, <c>false</c>.</value>
        public bool ConnectionDetailsChanged { get; set; }
    }
}
