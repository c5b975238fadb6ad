using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.Common.Sql.ConnectivityChecking
{
    /// <summary>
    /// Enum used to declare the current status of the connectivity test for the display
    /// </summary>
    public enum ConnectivityTestStatus
    {
        /// <summary>
        /// Initial state
        /// </summary>
        None,
        
        /// <summary>
        /// The connectivity test has identified the host name is not available.
        /// </summary>
        HostNameNotAvailable,

        /// <summary>
        /// The connectivity test has identified the host was available but the server might not have been.
        /// </summary>
        CannotConnectToServer,

        /// <summary>
        /// The connectivity test has identified that a database login for the credentials indicated was not allowed.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Login", Justification = "In keeping with SQL Server parlance.")]
        DatabaseLoginDenied,

        /// <summary>
        /// The connectivity test has identified that a database with the given name does not exist.
        /// </summary>
        DatabaseDoesNotExist,

        /// <summary>
        /// The connectivity test has identified that the connection was successful
        /// </summary>
        ConnectedOk,

        /// <summary>
        /// The Server requires a password change to proceed.
        /// </summary>
        PasswordChangeRequired
    }
}
