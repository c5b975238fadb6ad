/*
 * Holds a SQL Server choice, built either from a connection string or from its separate parts. The
 * first constructor parses the string with SqlConnectionStringBuilder and fills the parts from it.
 * The second stores the parts and builds the string from them. Sender and MessageOrigin are kept
 * as given in both cases.
 */
using System;
using System.Data.SqlClient;
using GarbeNix.Common.Enums;

namespace GarbeNix.Common.Messages {
    public class SelectSqlServerPostedMessage {
        public SelectSqlServerPostedMessage(object sender, object messageOrigin, string connectionString) {
            Sender = sender;
            MessageOrigin = messageOrigin;
            
            // A null or empty string ends construction here: ConnectionString and every connection
            // part keep their defaults (null strings, false flags), while Sender and MessageOrigin
            // are already set.
            if (string.IsNullOrEmpty(connectionString)) {
                return;
            }

            ConnectionString = connectionString;

            SqlConnectionStringBuilder conStr;

            // SqlConnectionStringBuilder throws ArgumentException for a string it cannot parse. It
            // is rethrown with a localized message that includes the string and names the
            // parameter connectionString.
            try {
                conStr = new SqlConnectionStringBuilder(connectionString);
            }
            catch (ArgumentException) {
                // ReSharper disable once LocalizableElement
                throw new ArgumentException(string.Format(System.Globalization.CultureInfo.CurrentCulture, Resources.SelectSqlServerPostedMessage_SelectSqlServerPostedMessage_Connection_string_is_not_in_a_valid_format___0_, connectionString), "connectionString");
            }

            InstanceName = conStr.DataSource;
            DatabaseName = conStr.InitialCatalog;
            IsWindowsAuthentication = conStr.IntegratedSecurity;
            // Under Windows authentication any user ID or password in the string is dropped. For
            // example, "Integrated Security=True;User ID=x" leaves UserName null.
            UserName = IsWindowsAuthentication ? null : conStr.UserID;
            Password = IsWindowsAuthentication ? null : conStr.Password;
            // IsTrustedConnection follows the string's TrustServerCertificate setting, not its
            // integrated security setting.
            IsTrustedConnection = conStr.TrustServerCertificate;
        }

        public SelectSqlServerPostedMessage(object sender, object messageOrigin, string instanceName, string databaseName, bool isWindowsAuthentication, string userName, string password, bool isTrustedConnection) {
            Sender = sender;
            MessageOrigin = messageOrigin;
            InstanceName = instanceName;
            DatabaseName = databaseName;
            IsWindowsAuthentication = isWindowsAuthentication;
            UserName = userName;
            Password = password;
            IsTrustedConnection = isTrustedConnection;

            // The parts are stored exactly as passed, so UserName and Password keep their values
            // even under Windows authentication, although the built string leaves them out.
            var conStr = new SqlConnectionStringBuilder {
                DataSource = InstanceName,
                InitialCatalog = DatabaseName,
                IntegratedSecurity = IsWindowsAuthentication,
                TrustServerCertificate = IsTrustedConnection
            };

            // Credentials are written into the string only for SQL authentication; otherwise the
            // string relies on integrated security alone.
            if (!IsWindowsAuthentication) {
                conStr.UserID = UserName;
                conStr.Password = Password;
            }

            ConnectionString = conStr.ConnectionString;
        }

        public string ConnectionString { get; private set; }
        public string DatabaseName { get; private set; }
        public string InstanceName { get; private set; }
        public bool IsTrustedConnection { get; private set; }
        public bool IsWindowsAuthentication { get; private set; }
        public object MessageOrigin { get; private set; }
        public string Password { get; private set; }
        public object Sender { get; private set; }
        public string UserName { get; private set; }
    }
}
