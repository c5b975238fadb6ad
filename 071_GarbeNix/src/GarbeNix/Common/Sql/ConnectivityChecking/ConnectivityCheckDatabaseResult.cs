/*
 * Base for results that carry a database name alongside the server record passed to the base
 * result. The name is stored once and is not checked.
 */
namespace GarbeNix.Common.Sql.ConnectivityChecking
{
    using GarbeNix.Common.Sql.Grouping;

    public abstract class ConnectivityCheckDatabaseResult : ConnectivityCheckResult
    {
        private readonly string databaseName;

        protected ConnectivityCheckDatabaseResult(KnownServerRecord serverRecord, string databaseName)
            : base(serverRecord)
        {
            this.databaseName = databaseName;
        }

        public string DatabaseName { get { return this.databaseName; } }
    }
}
