using System;
using System.Data;
using System.Data.Common;
using System.Linq;

namespace GarbeNix.LegiTest.DataComparison.Helper
{
    /// <summary>
    /// Checks connection strings and ADO.NET provider names before they are used.
    /// </summary>
    public static class ConnectionStringValidator
    {
        /// <summary>
        /// True when the string is a non-empty list of key=value pairs.
        /// </summary>
        public static bool IsValid(string connectionString)
        {
            if (string.IsNullOrWhiteSpace(connectionString))
            {
                return false;
            }

            try
            {
                var builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
                return builder.Count > 0;
            }
            catch (ArgumentException)
            {
                return false;
            }
        }

        /// <summary>
        /// True when an ADO.NET provider of that invariant name is registered.
        /// </summary>
        public static bool IsValidProvider(string providerInvariantName)
        {
            if (string.IsNullOrWhiteSpace(providerInvariantName))
            {
                return false;
            }

            return DbProviderFactories.GetFactoryClasses().Rows.Cast<DataRow>()
                .Any(row => string.Equals(row["InvariantName"] as string, providerInvariantName, StringComparison.OrdinalIgnoreCase));
        }
    }
}
