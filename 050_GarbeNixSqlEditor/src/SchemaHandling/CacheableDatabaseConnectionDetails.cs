using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text;

namespace GarbeNix.SqlEditor.SchemaHandling
{
    /// <summary>
    /// Names the schema snapshot file of a database in the cache folder. The name comes from the
    /// server and database of the connection string only, so every login to one database shares
    /// one snapshot and no credential ends up in a file name.
    /// </summary>
    public static class CacheableDatabaseConnectionDetails
    {
        public static string GetCacheableFileName(string connectionDetails, string cacheLocation)
        {
            var csb = new SqlConnectionStringBuilder(connectionDetails ?? string.Empty);
            string name = Sanitize(csb.DataSource) + "_" + Sanitize(csb.InitialCatalog) + ".schema";
            return Path.Combine(cacheLocation ?? string.Empty, name);
        }

        private static string Sanitize(string value)
        {
            var invalid = Path.GetInvalidFileNameChars();
            var sb = new StringBuilder();
            foreach (char c in (value ?? string.Empty).ToLowerInvariant())
                sb.Append(invalid.Contains(c) || c == '\\' || c == ',' ? '_' : c);
            return sb.ToString();
        }
    }
}
