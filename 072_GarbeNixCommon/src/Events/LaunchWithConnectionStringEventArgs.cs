using System;

namespace GarbeNix.Common.Events
{
    /// <summary>
    /// Event that defines a connection string to be used when launching something.
    /// </summary>
    public sealed class LaunchWithConnectionStringEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="LaunchWithConnectionStringEventArgs"/> class.
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        public LaunchWithConnectionStringEventArgs(string connectionString)
        {
            // Stored as given with no null or format check, so receivers must handle a null
            // connection string.
            ConnectionString = connectionString;
        }

        /// <summary>
        /// Gets the connection string.
        /// </summary>
        public string ConnectionString { get; private set; }
    }
}
