/*
 * Gathers the input and working state of a connectivity check from a GroupingDatabaseList. It
 * holds two registration lists, a working list of server records built anew from the list's known
 * servers, and a result list that starts empty. The internal properties return these lists
 * themselves, so code that adds to them changes this object.
 */
namespace GarbeNix.Common.Sql.ConnectivityChecking
{
    using System;
    using System.Collections.Generic;

    using GarbeNix.Common.Sql.Grouping;

    public class ConnectivityCheckData
    {
        private readonly IList<string> afterConnectionString;
        private readonly IList<string> beforeConnectionString;

        private readonly List<KnownServerRecord> workingKnownServerRecords = new List<KnownServerRecord>();

        private readonly List<ConnectivityCheckResult> workingResults = new List<ConnectivityCheckResult>();

        public ConnectivityCheckData(GroupingDatabaseList databaseList, bool refresh)
        {
            if (databaseList == null) throw new ArgumentNullException("databaseList");

            // With refresh true both lists come from AllRegistrations(false); with refresh false
            // the first list uses true instead.
            this.beforeConnectionString = databaseList.AllRegistrations(!refresh);
            this.afterConnectionString = databaseList.AllRegistrations(false);

            foreach (var knownServerRecord in databaseList.KnownServers)
            {
                this.workingKnownServerRecords.Add(new KnownServerRecord(knownServerRecord));
            }
        }

        internal IList<string> FreshRegistrations { get { return this.afterConnectionString; } }

        internal IList<string> Registrations { get { return this.beforeConnectionString; } }

        internal IList<KnownServerRecord> KnownServerRecords { get { return this.workingKnownServerRecords; } }

        internal IList<ConnectivityCheckResult> Results { get { return this.workingResults; } }
    }
}
