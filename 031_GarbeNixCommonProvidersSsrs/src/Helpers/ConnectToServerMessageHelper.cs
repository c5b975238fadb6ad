using System;
using System.ComponentModel.Composition;
using System.Data.SqlClient;
using GarbeNix.Common.Providers.Ssrs.Messages;
using GarbeNix.Common.Providers.Ssrs.Properties;
namespace GarbeNix.Common.Providers.Ssrs.Helpers {
    /// <summary>
    ///     Encapsulates the behavior of creating server connection messages from connection strings.
    /// </summary>
    public static class ConnectToServerMessageHelper {
        /// <summary>
        ///     Creates the connection message from the specified connection string.
        /// </summary>
        /// <param name="connectionString">The connection string to use to create from.</param>
        /// <returns>A <c>ConnectToServerMessage</c> object created from the connection string.</returns>
        public static ConnectToServerMessage Create(String connectionString) {
            // Cannot be null or empty.
            if(String.IsNullOrWhiteSpace(connectionString))
                throw new ArgumentException(Strings.ParameterValueInvalid, "connectionString");

            // Parse the connection string.
            var connectionStringBuilder = new SqlConnectionStringBuilder(connectionString);

            // Extract data from the builder.
            var instanceStartIndex = connectionStringBuilder.DataSource.LastIndexOf('\\') + 1;

            // Return the populated message.
            return new ConnectToServerMessage {
                ConnectTimeoutInSeconds = connectionStringBuilder.ConnectTimeout,
                Database = connectionStringBuilder.InitialCatalog,
                Server = (instanceStartIndex < connectionStringBuilder.DataSource.Length && instanceStartIndex > 0) ? connectionStringBuilder.DataSource.Substring(0, instanceStartIndex).Trim(new[] { '\\' }).Trim() : connectionStringBuilder.DataSource,
                Instance = (instanceStartIndex >= connectionStringBuilder.DataSource.Length || instanceStartIndex < 1) ? null : connectionStringBuilder.DataSource.Substring(instanceStartIndex),
                IsWindowsAuthentication = connectionStringBuilder.IntegratedSecurity,
                UserName = connectionStringBuilder.IntegratedSecurity ? null : connectionStringBuilder.UserID,
                Password = connectionStringBuilder.IntegratedSecurity ? null : connectionStringBuilder.Password
            };
        }
    }
}
