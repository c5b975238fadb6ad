using System;
using System.Data.EntityClient;
using System.Data.SqlClient;
using GarbeNix.Common.Providers.Ssrs.Context;
using GarbeNix.Common.Providers.Ssrs.Messages;
namespace GarbeNix.Common.Providers.Ssrs.Helpers {
    /// <summary>
    ///     Encapsulates the need to create an Entity Connection object.
    /// </summary>
    public static class EntityConnectionStringHelper {
        /// <summary>
        ///     Formatted connection string for metadata.
        /// </summary>
        private const String ConnectionStringMetadata = "res://{0}/Context.ReportServerDb.csdl|res://{0}/Context.ReportServerDb.ssdl|res://{0}/Context.ReportServerDb.msl";

        /// <summary>
        ///     Connection string for provider name.
        /// </summary>
        private const String ConnectionStringProviderName = "System.Data.SqlClient";

        /// <summary>
        ///     Gets the entity connection string for the specified connection message.
        /// </summary>
        /// <param name="connectToServerMessage">The connection to server message.</param>
        /// <returns>
        ///     The entity connection for the <paramref name="connectToServerMessage" />.
        /// </returns>
        /// <exception cref="ArgumentNullException">Thrown when the <paramref name="connectToServerMessage" /> argument is <see langword="null" />.</exception>
        internal static EntityConnection GetEntityConnectionString(ConnectToServerMessage connectToServerMessage) {
            // Determine if the message to connect is null or not.
            if(connectToServerMessage == null)
                throw new ArgumentNullException("connectToServerMessage");

            // Construct the connection string for our report server datacontext.
            return new EntityConnection(new EntityConnectionStringBuilder {
                Metadata = string.Format(ConnectionStringMetadata, typeof(ReportServerDb).Assembly.FullName),
                Provider = ConnectionStringProviderName,
                ProviderConnectionString = GetSqlConnectionString(connectToServerMessage),
            }.ToString());
        }

        /// <summary>
        ///     Gets the SQL connection string for the specified message.
        /// </summary>
        /// <param name="connectToServerMessage">The connection to server message.</param>
        /// <returns>
        ///     The SQL connection string.
        /// </returns>
        internal static string GetSqlConnectionString(ConnectToServerMessage connectToServerMessage) {
            // Construct the connection string for the report server database.
            var builder = new SqlConnectionStringBuilder();
            // This application name matches the one set in
            // ConnectToServerMessage.FormulateConnectionString.
            builder.ApplicationName = "BI xPress Reporting Monitor";
            // Asynchronous processing must be enabled on .NET Framework 4.0 for the Begin/End
            // SqlCommand calls to work.
            builder.AsynchronousProcessing = true;
            // Unlike FormulateConnectionString, this does not default the database, so a null or
            // blank Database leaves InitialCatalog unset and the login's default database is used.
            builder.DataSource = String.IsNullOrWhiteSpace(connectToServerMessage.Instance)
                ? connectToServerMessage.Server
                : connectToServerMessage.Server + "\\" + connectToServerMessage.Instance;
            if(!String.IsNullOrWhiteSpace(connectToServerMessage.Database))
                builder.InitialCatalog = connectToServerMessage.Database;
            builder.IntegratedSecurity = connectToServerMessage.IsWindowsAuthentication;
            // MARS lets Entity Framework keep one reader open while it runs further queries on the
            // same connection.
            builder.MultipleActiveResultSets = true;
            builder.ConnectTimeout = connectToServerMessage.ConnectTimeoutInSeconds;

            // Check if Windows authentication is requested.
            if(connectToServerMessage.IsWindowsAuthentication) {
                // Credentials are cleared explicitly so that no user id or password sits next to
                // Integrated Security.
                builder.UserID = String.Empty;
                builder.Password = String.Empty;
            } else {
                builder.UserID = connectToServerMessage.UserName ?? String.Empty;
                builder.Password = connectToServerMessage.Password ?? String.Empty;
            }

            // Return the constructed string.
            return builder.ToString();
        }
    }
}
