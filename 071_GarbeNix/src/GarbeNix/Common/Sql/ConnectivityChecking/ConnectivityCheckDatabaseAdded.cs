/*
 * A result carrying a server record and a database name. Process hands it to the processor's
 * ProcessDatabaseAdded, and it throws ArgumentNullException for a null processor.
 */
namespace GarbeNix.Common.Sql.ConnectivityChecking
{
    using System;

    using GarbeNix.Common.Sql.Grouping;

    public class ConnectivityCheckDatabaseAdded : ConnectivityCheckDatabaseResult
    {
        public ConnectivityCheckDatabaseAdded(KnownServerRecord serverRecord, string databaseName)
            : base(serverRecord, databaseName)
        {
        }

        public override void Process(IConnectivityCheckResultProcessor processor)
        {
            if (processor == null) throw new ArgumentNullException("processor");

            processor.ProcessDatabaseAdded(this);
        }
    }
}
