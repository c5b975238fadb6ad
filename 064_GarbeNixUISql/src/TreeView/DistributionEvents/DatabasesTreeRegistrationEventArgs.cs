using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// A base class for a packaged DatabasesTree event that has to do with a registration
    /// </summary>
    public abstract class DatabasesTreeRegistrationEventArgs : DatabasesTreeEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeRegistrationEventArgs"/> class.
        /// </summary>
        /// <param name="connectionDetails">The connection details.</param>
        /// <param name="registrationGroup">The registration group.</param>
        protected DatabasesTreeRegistrationEventArgs(string connectionDetails, GroupEntry registrationGroup)
        {
            // The connection string and group are stored as given. Either one may be null.
            ConnectionDetails = connectionDetails;
            RegistrationGroup = registrationGroup;
        }

        /// <summary>
        /// Gets the connection details.
        /// </summary>
        /// <value>The connection details.</value>
        public string ConnectionDetails { get; private set; }

        /// <summary>
        /// Gets the registration group.
        /// </summary>
        /// <value>The registration group.</value>
        public GroupEntry RegistrationGroup { get; private set; }
    }
}
