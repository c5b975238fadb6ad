/*
 * Turns a SQL Server connection string into a value that identifies one server, database and
 * credential combination, so that combinations already checked can be recognised again. The
 * constructor parses the string once, and the parsed values are never changed afterwards. Equality
 * and hashing compare those parsed values rather than the raw string, so two differently written
 * strings that parse to the same values count as one entry.
 */
namespace GarbeNix.Common.Sql.ConnectivityChecking
{
    using System;

    /// <summary>
    /// ConnectivityCheckedEntry is used for storing server/database combos that we have already checked
    /// </summary>
    internal class ConnectivityCheckedEntry : IEquatable<ConnectivityCheckedEntry>
    {
        /// <summary>
        /// Only five parsed settings are kept, so strings that differ only in other keywords, such
        /// as a timeout, produce equal entries; a string the builder cannot parse throws from the
        /// builder.
        /// </summary>
        public ConnectivityCheckedEntry(string connectionString)
        {
            var connectionStringBuilder = new System.Data.SqlClient.SqlConnectionStringBuilder(connectionString);
            this.ServerName = connectionStringBuilder.DataSource;
            this.DatabaseName = connectionStringBuilder.InitialCatalog;
            this.UserId = connectionStringBuilder.UserID;
            this.Password = connectionStringBuilder.Password;
            this.UsingIntegratedSecurity = connectionStringBuilder.IntegratedSecurity;
        }

        public string ServerName {get;private set;}

        public string DatabaseName { get; private set; }

        public string UserId { get; private set; }

        public string Password { get; private set; }

        public bool UsingIntegratedSecurity { get; private set; }

        /// <summary>
        /// All four strings are compared ignoring case, so "Srv1"/"Db" and "SRV1"/"db" with the
        /// same user, password and security flag are equal.
        /// </summary>
        public bool Equals(ConnectivityCheckedEntry other)
        {
            return
                other != null
                && string.Equals(other.ServerName, ServerName, StringComparison.OrdinalIgnoreCase)
                && string.Equals(other.DatabaseName, DatabaseName, StringComparison.OrdinalIgnoreCase)
                && string.Equals(other.UserId, UserId, StringComparison.OrdinalIgnoreCase)
                && string.Equals(other.Password, Password, StringComparison.OrdinalIgnoreCase)
                && other.UsingIntegratedSecurity == this.UsingIntegratedSecurity;
        }

        /// <summary>
        /// The integrated-security flag is left out of the hash; entries differing only in that
        /// flag share a hash but stay unequal in Equals.
        /// </summary>
        public override int GetHashCode()
        {
            return
                this.ServerName.ToUpperInvariant().GetHashCode()
                ^ this.DatabaseName.ToUpperInvariant().GetHashCode()
                ^ this.UserId.ToUpperInvariant().GetHashCode()
                ^ this.Password.ToUpperInvariant().GetHashCode();
        }

        public override bool Equals(object obj)
        {
            return this.Equals(obj as ConnectivityCheckedEntry);
        }

        public static bool operator ==(ConnectivityCheckedEntry left, ConnectivityCheckedEntry right)
        {
            // This covers both operands being null, which counts as equal.
            if (object.ReferenceEquals(left, right)) return true;
            if (object.ReferenceEquals(left, null) || object.ReferenceEquals(right, null)) return false;
            return left.Equals(right);
        }

        public static bool operator !=(ConnectivityCheckedEntry left, ConnectivityCheckedEntry right)
        {
            return !(left == right);
        }
    }
}
