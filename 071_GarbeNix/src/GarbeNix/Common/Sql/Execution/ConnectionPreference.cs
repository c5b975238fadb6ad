using System;

namespace GarbeNix.Common.Sql.Execution
{
    /// <summary>
    /// Defines the set of actions available when opening the SQL
    /// connection required for executing the SqlBatch, creating
    /// the StoredProcedure, for counting the maximum
    /// affected rows, and creating GridTable from a StoredProcedure
    /// </summary>
    [Serializable]
    public enum ConnectionPreference
    {
        /// <summary>
        /// The SQL connection is opened before any actions occur utilizing the SQL connection.
        /// </summary>
        Preconnect,

        /// <summary>
        /// The SQL connection is opened prior to right before the connection is used for the first time.
        /// </summary>
        OnFirstUse,

        /// <summary>
        /// The SQL connection is opened prior and closed after each call involving a utilization of the SQL connection.
        /// </summary>
        OnDemand
    }
}
