using System;
using System.Data.Common;
using System.Data.SqlClient;
namespace GarbeNix.Common.Providers.Ssrs.Messages {
    /// <summary>
    ///     Encapsulates the information necessary to attempt to connect to a database server.
    /// </summary>
    [Serializable]
    public class ConnectToServerMessage {
        /// <summary>
        ///     Initializes a new instance of the <see cref="ConnectToServerMessage"/> class.
        /// </summary>
        public ConnectToServerMessage() {
            // Thirty seconds matches the SqlConnection default and is copied into ConnectTimeout
            // by FormulateConnectionString.
            this.ConnectTimeoutInSeconds = 30;
        }

        /// <summary>
        ///     Gets or sets the database name that should be connected to.
        /// </summary>
        public String Database { get; set; }

        /// <summary>
        ///     Gets or sets the instance name to use.
        /// </summary>
        public String Instance { get; set; }

        /// <summary>
        ///     Gets or sets the value that indicates whether or not Windows authentication should be used.
        /// </summary>
        public Boolean IsWindowsAuthentication { get; set; }

        /// <summary>
        ///     Gets or sets the password to use in establishing the database connection when SQL Server authentication is selected.
        /// </summary>
        public String Password { get; set; }

        /// <summary>
        ///     Gets or sets the server name.
        /// </summary>
        public String Server { get; set; }

        /// <summary>
        ///     Gets or sets the username to use in establishing the database connection when SQL Server authentication is selected.
        /// </summary>
        public String UserName { get; set; }

        /// <summary>
        ///     Gets or sets the amount of time, in seconds, that the connection should attempt to connect before failing.
        /// </summary>
        public Int32 ConnectTimeoutInSeconds { get; set; }

        /// <summary>
        ///     Builds the full database name that needs to be selected if the instance is supplied.
        /// </summary>
        public String BuildFullDatabaseInfo() {
            // Include the server.
            var path = (Server ?? "LOCALHOST") + "\\";

            // Include the instance name if supplied.
            if(!String.IsNullOrWhiteSpace(Instance))
                path = path + Instance + "\\";

            // Include the database name.
            return path + (Database ?? "msdb");
        }

        /// <summary>
        ///     Formulates the connection string.
        /// </summary>
        /// <returns>The connection string representing the provider settings.</returns>
        public String FormulateConnectionString() {
            // Set the database.  Note that the default database needs to be master because different users can have different
            // visibility to various databases and not just what their server role accounts for.
            var database = this.Database;
            // A blank database falls back to master here, whereas BuildFullDatabaseInfo falls back
            // to msdb; the two defaults differ.
            if(String.IsNullOrWhiteSpace(database))
                database = "master";

            // Create the connection string based upon the current context.
            var builder = new SqlConnectionStringBuilder {
                DataSource = this.Server + (String.IsNullOrWhiteSpace(this.Instance) ? String.Empty : "\\" + this.Instance),
                InitialCatalog = database,
                ApplicationName = "BI xPress Reporting Monitor",
                ConnectTimeout = this.ConnectTimeoutInSeconds,
                IntegratedSecurity = this.IsWindowsAuthentication
            };

            // Only set credentials if not using Windows authentication.
            if(this.IsWindowsAuthentication)
                return builder.ConnectionString;

            // Otherwise setup the credentials.
            builder.UserID = this.UserName ?? String.Empty;
            // A null UserName or Password is passed to the builder as an empty value.
            builder.Password = this.Password ?? String.Empty;

            // Now return the corrected results.
            return builder.ConnectionString;
        }
    }
}
